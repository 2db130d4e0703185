' Renders a frameset page for one map. The left frame loads a catalog page, the upper right frame
' loads a map viewer page, and the bottom frame loads a revision page. The query values type,
' mapid, filename and projectfile are attribute-encoded and passed on in the frame URLs, and type
' also picks the page title. The page runs in ASP compatibility mode, with the asynchronous
' handler calls routed through the AspCompat helpers.
Imports System.Web
Imports System.Web.UI

Namespace ASP
    Public Class map_aspx
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState
        Implements System.Web.IHttpAsyncHandler

        Public Sub New()
            Server.ScriptTimeout = 30000000
            ' Compatibility mode pairs with BeginProcessRequest and EndProcessRequest below, which
            ' hand the request to the AspCompat helpers.
            AspCompatMode = True
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' False turns off automatic wiring of handlers such as Page_Load, so the
                ' overridden Render carries the page's output.
                Return False
            End Get
        End Property

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' The Chinese literals in Render need an output encoding that covers them.
            ResponseEncoding = "gb2312"
            EnableViewStateMac = True
            ' After this call, later reads of QueryString are checked and throw if a value looks
            ' like markup.
            Request.ValidateInput()
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Response.Expires = 0
            writer.Write("<html>" & vbCrLf & vbTab & "<head>" & vbCrLf & vbTab & vbTab & vbCrLf & _
                vbTab & "<!--<script src=""/js/prototype.js"" type=""text/javascript""></script>-->" & vbCrLf & vbTab)
            Dim strType As String = Request.QueryString("type")
            ' The match is case-sensitive, so "H" and "h" give different titles, and any other or
            ' missing type writes no title element.
            Select Case strType
                Case "H"
                    Response.Write("<title>高空航路--CHART.NET（基于.NET和WebGIS技术的航空资料服务）</title>")
                Case "L"
                    Response.Write("<title>中低空航路--CHART.NET（基于.NET和WebGIS技术的航空资料服务）</title>")
                Case "h"
                    Response.Write("<title>高空区域--CHART.NET（基于.NET和WebGIS技术的航空资料服务）</title>")
                Case "l"
                    Response.Write("<title>中低空区域--CHART.NET（基于.NET和WebGIS技术的航空资料服务）</title>")
            End Select
            writer.Write(vbCrLf & vbTab & vbTab & vbCrLf & vbTab & "</head>" & vbCrLf & " " & vbCrLf & _
                vbTab & "<frameset cols=""21%,*"" name = ""set1"">" & vbCrLf)
            ' Attribute encoding keeps a quote in a query value from ending the src attribute, and
            ' "&amp;" separates the parameters inside it.
            Response.Write("<frame name=""left"" src=""/ais/ais_catalog.aspx?catalogtype=" & HttpUtility.HtmlAttributeEncode(Request.QueryString("type")) & "&amp;mapid=" & HttpUtility.HtmlAttributeEncode(Request.QueryString("mapid")) & "&amp;optionid=I"">")
            writer.Write(vbCrLf & vbTab & vbTab & "<frameset rows=""85%,*"" name = ""set2"">" & vbCrLf)
            ' The filename query value is forwarded under the name dgn.
            Response.Write("<frame name=""right"" scrolling=""no"" src=""/ais/dgn.aspx?mapid=" & HttpUtility.HtmlAttributeEncode(Request.QueryString("mapid")) & "&amp;dgn=" & HttpUtility.HtmlAttributeEncode(Request.QueryString("filename")) & "&amp;type=" & HttpUtility.HtmlAttributeEncode(Request.QueryString("type")) & "&amp;projectfile=" & HttpUtility.HtmlAttributeEncode(Request.QueryString("projectfile")) & """>")
            writer.Write(vbCrLf & vbTab & vbTab & vbTab & "<frame name=""bottom"" src=""/ais/revision.aspx"">" & vbCrLf & _
                vbTab & vbTab & "</frameset>" & vbCrLf & _
                vbTab & vbTab & "<noframes>" & vbCrLf & _
                vbTab & vbTab & vbTab & "<body>" & vbCrLf & _
                vbTab & vbTab & vbTab & vbTab & "<p>此网页使用了框架，但您的浏览器不支持框架。</p>" & vbCrLf & _
                vbTab & vbTab & vbTab & "</body>" & vbCrLf & _
                vbTab & vbTab & "</noframes>" & vbCrLf & _
                vbTab & "</frameset>" & vbCrLf & _
                "</html>" & vbCrLf)
        End Sub

        Public Overridable Function BeginProcessRequest(ByVal context As HttpContext, ByVal cb As AsyncCallback, ByVal data As Object) As IAsyncResult Implements IHttpAsyncHandler.BeginProcessRequest
            ' Compatibility mode needs the request to start through this helper rather than the
            ' normal synchronous path.
            Return AspCompatBeginProcessRequest(context, cb, data)
        End Function

        Public Overridable Sub EndProcessRequest(ByVal ar As IAsyncResult) Implements IHttpAsyncHandler.EndProcessRequest
            AspCompatEndProcessRequest(ar)
        End Sub
    End Class
End Namespace
