''' <summary>
''' Login page. The button checks the user and password with FormsAuthentication.Authenticate
''' against the configured credentials. When they match, it signs the user in with a non-persistent
''' cookie and returns to the requested page; otherwise it shows an error.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents txtUser As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnLogin As System.Web.UI.WebControls.Button
    Protected WithEvents msgLogin As System.Web.UI.WebControls.Label

    Protected Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        If FormsAuthentication.Authenticate(txtUser.Text, txtPassword.Text) Then
            FormsAuthentication.RedirectFromLoginPage(txtUser.Text, False)
        Else
            msgLogin.Text = "Wrong user or password"
        End If
    End Sub

End Class
