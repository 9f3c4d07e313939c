' Stand-in for the sign-in page of the larger rewards site (a sign-in service is not rebuilt): answers
' /mobile/cydetec/Login.aspx, signs in the user name it is given and returns to ReturnUrl.
Imports System.Web
Imports System.Web.Security

Public Class LoginHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim userName = context.Request("UserName")
        If String.IsNullOrEmpty(userName) Then
            context.Response.Write("<form method=""post"">User name: <input name=""UserName"" /> <input type=""submit"" value=""Sign in"" /></form>")
        Else
            FormsAuthentication.SetAuthCookie(userName, False)
            context.Response.Redirect(If(context.Request("ReturnUrl"), "/rewardstatus.aspx"), False)
        End If
    End Sub
End Class
