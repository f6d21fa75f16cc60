' Stand-in for the site's sign-in page, which is not part of this code: it signs in the login name it is given,
' with no password and no look-up (the dashboard turns unknown users away itself)
Public Class CydeTec_Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtLoginName As TextBox
    Protected WithEvents btnLogin As Button

    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        ' Mono's RedirectFromLoginPage goes to index.aspx, not to web.config's defaultUrl
        If IsValid Then
            FormsAuthentication.SetAuthCookie(txtLoginName.Text, False)
            Response.Redirect(FormsAuthentication.DefaultUrl)
        End If
    End Sub

End Class
