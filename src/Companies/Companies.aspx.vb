Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

''' <summary>
''' Where Site.Master sends a user who has no default company: lists the user's active companies
''' and saves the one chosen as the default.
''' </summary>
Public Class _Companies
    Inherits System.Web.UI.Page
    Protected WithEvents lstCompanies As DropDownList
    Protected WithEvents btnChoose As Button
    Public strErrorMsg As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsNothing(Session("UIDuserID")) Then Response.Redirect("~/Default.aspx")
        If Not Page.IsPostBack Then
            ' List the active companies that belong to the current user
            Dim strSQL As String = "SELECT [ID], [CompanyName] FROM [Companies] WHERE [IsActive] = 1 AND [USERID] = @UserId ORDER BY [CompanyName]"
            Using myConnection As New SqlConnection(SQL_CONNECTION_STRING)
                Dim myCommand As New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@UserId", Session("UIDuserID").ToString)
                myConnection.Open()
                lstCompanies.DataSource = myCommand.ExecuteReader
                lstCompanies.DataBind()
            End Using
        End If
    End Sub

    ' Save the chosen company as the user's default and work in it from now on
    Private Sub btnChoose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChoose.Click
        Dim strSQL As String = "UPDATE [aspnet_Membership] SET [DefaultCompanyID] = @CompanyID WHERE [UserId] = @UserId"
        Dim myConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim myCommand As New SqlCommand(strSQL, myConnection)
        myCommand.Parameters.Add(New SqlParameter("@CompanyID", SqlDbType.VarChar, 50)).Value = lstCompanies.SelectedValue
        myCommand.Parameters.AddWithValue("@UserId", Session("UIDuserID").ToString)

        Try
            myConnection.Open()
            myCommand.ExecuteNonQuery()
            Session("UIDuserCO") = lstCompanies.SelectedValue
            Session("sUserCOname") = lstCompanies.SelectedItem.Text.Trim.ToUpper
        Catch ex As Exception
            strErrorMsg = "Database error! Company not saved to the database. Error message: " & ex.Message
            Exit Sub
        Finally
            myConnection.Close()
        End Try
        Response.Redirect("~/Default.aspx")
    End Sub

End Class
