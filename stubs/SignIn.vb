' Stand-in for the application's sign-in page (/logout.aspx), which is not rebuilt: GET signs out
' and shows a one-field form; POST with a user name issues the Forms ticket and goes on to
' ReturnUrl when one is given. No passwords.
Imports System.Web.Security

Public Class SignInHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim userName As String = context.Request.Form("UserName")
        Dim returnUrl As String = context.Request.QueryString("ReturnUrl")
        If context.Request.HttpMethod = "POST" AndAlso Not String.IsNullOrEmpty(userName) Then
            FormsAuthentication.SetAuthCookie(userName, False)
            If Not String.IsNullOrEmpty(returnUrl) Then
                context.Response.Redirect(returnUrl, False)
                Return
            End If
            context.Response.Write("<html><body>Signed in as " & HttpUtility.HtmlEncode(userName) & ".</body></html>")
            Return
        End If
        FormsAuthentication.SignOut()
        context.Response.ContentType = "text/html"
        context.Response.Write("<html><body><form method=""post"">User name <input name=""UserName"" /> <button type=""submit"">Sign in</button></form></body></html>")
    End Sub
End Class
