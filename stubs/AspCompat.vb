' Stand-in for System.Web.UI.Page's AspCompatBeginProcessRequest and AspCompatEndProcessRequest,
' which Mono's System.Web leaves unimplemented (they throw NotImplementedException). It runs the
' page off the request thread, as ASP.NET's AspCompat mode does, and completes the IAsyncResult.
Namespace ASP
    Partial Class map_aspx
        Protected Shadows Function AspCompatBeginProcessRequest(ByVal context As HttpContext, ByVal cb As AsyncCallback, ByVal extraData As Object) As IAsyncResult
            Dim work As Task = Task.Factory.StartNew(Sub(state) ProcessRequest(context), extraData)
            If cb IsNot Nothing Then work.ContinueWith(Sub(done) cb(done))
            Return work
        End Function

        Protected Shadows Sub AspCompatEndProcessRequest(ByVal result As IAsyncResult)
            ' Waits, and rethrows what the page threw, so the host shows its error page.
            CType(result, Task).GetAwaiter().GetResult()
        End Sub
    End Class
End Namespace
