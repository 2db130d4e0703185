' Starts the page as the README does: fastcgi-mono-server4 on src/, with nginx in front.
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly Client As New HttpClient()
    Private ReadOnly Processes As New List(Of Process)

    Public Sub New()
        ' The root is four directories above the test binary's base directory, and both the src
        ' application path and nginx's prefix come from it.
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
        Processes.Add(Process.Start(New ProcessStartInfo("fastcgi-mono-server4", "/applications=/:" & Path.Combine(root, "src") & " /socket=tcp:127.0.0.1:9000") With {.UseShellExecute = False}))
        Processes.Add(Process.Start(New ProcessStartInfo("nginx", "-p """ & root & """ -c nginx.conf -e stderr") With {.UseShellExecute = False}))
        ' This polls map.aspx up to 60 times, one second apart, and returns on the first success
        ' status.
        For tries As Integer = 1 To 60
            Try
                If Client.GetAsync("http://127.0.0.1:8080/map.aspx").Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(1000)
        Next
        ' The constructor is about to throw, so no fixture object exists for the test framework to
        ' dispose; the started processes are stopped here instead.
        Dispose()
        Throw New TimeoutException("map.aspx did not answer on 127.0.0.1:8080")
    End Sub

    ''' <summary>
    ''' GetAsync does not throw on error statuses, so a 500 still returns its body, with the code
    ''' passed back through status.
    ''' </summary>
    Public Function Fetch(ByVal query As String, ByRef status As Integer) As String
        Dim response As HttpResponseMessage = Client.GetAsync("http://127.0.0.1:8080/map.aspx?" & query).Result
        status = CInt(response.StatusCode)
        ' The body is always decoded as GB2312, whatever the response headers say.
        Return Encoding.GetEncoding("gb2312").GetString(response.Content.ReadAsByteArrayAsync().Result)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In Processes
            If Not p.HasExited Then p.Kill()
            ' This waits even for processes that had already exited, so the fixture only returns
            ' once every process is gone.
            p.WaitForExit()
        Next
    End Sub
End Class

''' <summary>
''' One SiteFixture is shared by every test in this class, so the servers start once.
''' </summary>
Public Class MapTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly Site As SiteFixture
    Private Status As Integer

    Public Sub New(ByVal site As SiteFixture)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub AnswersTheFramesetWithTheQueryValues()
        ' The %22 decodes to a quote, which the frame src must show as &quot;.
        Dim page As String = Site.Fetch("type=H&mapid=7&filename=a%22b.dgn&projectfile=c.prj", Status)
        Assert.Equal(200, Status)
        Assert.Contains("<title>高空航路--", page)
        Assert.Contains("<frame name=""left"" src=""/ais/ais_catalog.aspx?catalogtype=H&amp;mapid=7&amp;optionid=I"">", page)
        Assert.Contains("<frame name=""right"" scrolling=""no"" src=""/ais/dgn.aspx?mapid=7&amp;dgn=a&quot;b.dgn&amp;type=H&amp;projectfile=c.prj"">", page)
        Assert.Contains("<frame name=""bottom"" src=""/ais/revision.aspx"">", page)
    End Sub

    <Theory>
    <InlineData("H", "高空航路")>
    <InlineData("L", "中低空航路")>
    <InlineData("h", "高空区域")>
    <InlineData("l", "中低空区域")>
    <InlineData("x", Nothing)>
    Public Sub TitleFollowsTheCaseSensitiveType(ByVal type As String, ByVal title As String)
        Dim page As String = Site.Fetch("type=" & type & "&mapid=1", Status)
        If title Is Nothing Then
            Assert.DoesNotContain("<title>", page)
            Assert.Contains("<frameset", page)
        Else
            Assert.Contains("<title>" & title & "--", page)
        End If
    End Sub

    <Fact>
    Public Sub RefusesAPotentiallyDangerousValue()
        ' This decodes to <script>; the test expects request validation to reject it with a 500
        ' whose body names the exception.
        Dim page As String = Site.Fetch("type=H&mapid=%3Cscript%3E", Status)
        Assert.Equal(500, Status)
        Assert.Contains("HttpRequestValidationException", page)
    End Sub
End Class
