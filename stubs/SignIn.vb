' STAND-IN for the hospital's sign-in, which is not part of this page: it checks no password.
' /SignIn.ashx?UserCode=&UserName=&ReturnUrl= stores the user in the session and goes back to
' ReturnUrl. An empty UserCode is refused.
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request("UserCode") & "" = "" Then
            context.Response.StatusCode = 403
            context.Response.Write("UserCode is required.")
            Return
        End If
        context.Session("UserCode") = context.Request("UserCode")
        context.Session("UserName") = context.Request("UserName")
        context.Response.Redirect(If(context.Request("ReturnUrl"), "~/"), False)
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property
End Class
