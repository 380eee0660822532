' Stand-in for the site's sign-in page (~/Obsalia/Login.aspx, not part of this step): a plain form
' whose user name and password are checked against the forms-authentication credentials in
' web.config; a user who passes is signed in and sent back to the ReturnUrl.

''' <summary>
''' Sign-in form mapped at ~/Obsalia/Login.aspx.
''' </summary>
Public Class LoginHandler
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim message As String = String.Empty
        If context.Request.HttpMethod = "POST" Then
            Dim userName As String = context.Request.Form("UserName")
            If FormsAuthentication.Authenticate(userName, context.Request.Form("Password")) Then
                FormsAuthentication.RedirectFromLoginPage(userName, False)
                Return
            End If
            message = "<p>The user name or password is not right.</p>"
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write("<html><head><title>Sign in</title></head><body><form method=""post"">" & message &
            "<p><label>User name <input name=""UserName"" /></label></p><p><label>Password <input name=""Password"" type=""password"" /></label></p>" &
            "<p><input type=""submit"" value=""Sign in"" /></p></form></body></html>")
    End Sub

End Class
