' Sign-in page that checks credentials through forms authentication. Its Authenticate handler
' takes the typed user name and password from the Login control that raised the event, and it
' reports the result through the event arguments.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System


Partial Public Class _Default
    Inherits System.Web.UI.Page
    Protected WithEvents HeadLoginView As Global.System.Web.UI.WebControls.LoginView
    Public strMsg As String = ""
    Public strErrorMsg As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ' Checks the sign-in against the credentials of Web.config
    Protected Sub LoginUser_Authenticate(ByVal sender As Object, ByVal e As AuthenticateEventArgs)
        ' The cast throws InvalidCastException if the sender is not a Login control.
        Dim loginUser As Login = CType(sender, Login)
        ' A False result leaves the user on the sign-in page.
        e.Authenticated = FormsAuthentication.Authenticate(loginUser.UserName, loginUser.Password)
    End Sub
End Class
