' Stand-in for the larger program's sign-in, served as SignIn.axd (src/Web.config):
' puts UserCode and HoCode from the query string into the session and goes on to ReturnUrl.
' It checks no password and grants nothing else.
Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request("UserCode")
        context.Session("HoCode") = context.Request("HoCode")
        context.Response.Redirect(context.Request("ReturnUrl"))
    End Sub
End Class
