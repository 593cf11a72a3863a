Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Configuration
Imports System.Data.SqlClient
Imports System
Imports System.Collections.Generic

Partial Public Class _Departments
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Read whenever a page object is created; if the ApplicationServices entry is absent, ToString
    ''' fails and the page cannot load.
    ''' </summary>
    Public SQL_CONNECTION_STRING As String = ConfigurationManager.ConnectionStrings("ApplicationServices").ToString()
    Public strMsg As String = ""
    Public strErrorMsg As String = ""

    ' Private members
    Private dvDepartments As DataView

    ' Page Load event
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If IsNothing(Session("UIDuserID")) Then Response.Redirect("../Default.aspx")
        ' Only the first request binds here. Postbacks rebind from the handlers that change data,
        ' sort or page.
        If Not Page.IsPostBack Then
            lblTitle.Text = "My Departments"
            BindDepartmentsGrid()
        End If
    End Sub

    ' Add New Department Button
    Private Sub btnAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNew.Click
        If pnlForm.Visible = True Then
            ' The form is currently displayed, so close it
            txtDepartmentName.Text = ""
            txtShortDesc.Text = ""
            TxtDescription.Text = ""
            txtParent.Text = ""
            pnlForm.Visible = False
            btnAddNew.Text = "Add New Department"
        Else
            ' The form is not currently displayed, so show it
            pnlForm.Visible = True
            btnAddNew.Text = "Close this Form"
        End If
        ' This is set in both branches so the next Save inserts. ItemCommand clears it so that
        ' Save takes the update path.
        btnSave.CommandArgument = "Add"
    End Sub

    ' Save/Update Department Button
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Only write the data to the database if all the validation
        ' controls are valid
        If IsValid Then
            SaveItem()
        End If
    End Sub

    ' Refresh Departments Grid Button
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' Dropping this company's cached view makes the next bind query the database and rebuild
        ' the parent list.
        Cache.Remove(DepartmentsCacheKey())
        BindDepartmentsGrid()
    End Sub

    ' ItemCommand event
    Private Sub dgDepartments_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles dgDepartments.ItemCommand
        ' Header and pager commands come from the sort and paging links. Only item rows carry the
        ' Edit and Delete buttons cast below.
        If e.Item.ItemType = ListItemType.Pager Or _
                e.Item.ItemType = ListItemType.Header Then

            Exit Sub
        Else
            Dim btnState As Button = CType(e.CommandSource, Button)
            If btnState.Text = "Edit" Then
                ' Editing items at the itemindex equal to e.Item.ItemIndex
                dgDepartments.SelectedIndex = e.Item.ItemIndex
                ' SaveItem takes the update key kept here, which a later sort or page leaves as it
                ' is. Cells 1 to 4 must follow the grid's column order: name, short description,
                ' description and parent. An empty cell holds &nbsp;.
                ViewState("EditID") = dgDepartments.DataKeys(e.Item.ItemIndex)
                txtDepartmentName.Text = e.Item.Cells(1).Text
                txtShortDesc.Text = e.Item.Cells(2).Text
                TxtDescription.Text = If(e.Item.Cells(3).Text = "&nbsp;", "", e.Item.Cells(3).Text)
                txtParent.Text = e.Item.Cells(4).Text
                pnlForm.Visible = True
            Else
                ' DataKeys hold each row's ID. The delete also matches CompanyID, so an ID from
                ' another company removes nothing.
                DeleteItem(dgDepartments.DataKeys(e.Item.ItemIndex).ToString())
            End If
            btnSave.CommandArgument = ""
        End If
    End Sub

    ' Sort Order for the DataGrid
    Private Sub dgDepartments_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles dgDepartments.SortCommand
        ' The hidden field carries the sort column across postbacks, and GetDataSource applies it
        ' on every bind.
        htmlHiddenSortExpression.Value = e.SortExpression
        BindDepartmentsGrid()
    End Sub

    ' Paging for the DataGrid
    Private Sub dgDepartments_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles dgDepartments.PageIndexChanged
        dgDepartments.CurrentPageIndex = e.NewPageIndex
        BindDepartmentsGrid()
    End Sub

    ' Helper Routine that binds the departments to the datagrid
    Private Sub BindDepartmentsGrid()
        GetDataSource()
        With dgDepartments
            .DataSource = dvDepartments
            .DataBind()
        End With
    End Sub

    'This routine generate a dataset
    Private Function CreateDataSet() As Data.DataSet
        ' get a dataset of the company's departments from the database
        ' Lets build our query using a secure parameter to only retrieve records assigned to the current logged on user.
        Dim strSQL As String = "SELECT * FROM Departments WHERE CompanyID = @CompanyID"
        ' Create the objects needed to execute the SQL Select Statement
        Dim objConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim objCommand As New SqlCommand(strSQL, objConnection)
        ' Requires Session("UIDuserCO") to be set; with no value, ToString throws and nothing is
        ' loaded.
        objCommand.Parameters.Add(New SqlParameter("@CompanyID", SqlDbType.VarChar, 50)).Value = Session("UIDuserCO").ToString
        Dim objDataAdapter As New SqlDataAdapter(objCommand)
        ' Create a new dataset and fill it from the data adapter
        Dim dsSelection As New Data.DataSet
        objDataAdapter.Fill(dsSelection)
        ' Return the DataSet
        CreateDataSet = dsSelection
    End Function
    ' This routine runs when there is a change in the selection of the Departments dropdownlist
    Public Sub Selection_Change(sender As Object, e As EventArgs)
        txtParent.Text = lstDepartments.SelectedValue
    End Sub

    ' Delete a Department from the database
    Private Sub DeleteItem(ByVal strDepartmentID As String)
        Dim strDeleteSQL As String = "DELETE FROM [Departments] WHERE [ID] = @ID AND [CompanyID] = @CompanyID"
        ' Create the objects needed to execute the SQL delete statement
        Dim objConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim objCommand As New SqlCommand(strDeleteSQL, objConnection)
        objCommand.Parameters.AddWithValue("@ID", strDepartmentID)
        objCommand.Parameters.Add(New SqlParameter("@CompanyID", SqlDbType.VarChar, 50)).Value = Session("UIDuserCO").ToString

        ' Errors are caught and reported through strErrorMsg rather than thrown. Finally closes
        ' the connection whether or not the delete ran.
        Try
            ' Open the connection and execute the Command
            objConnection.Open()
            objCommand.ExecuteNonQuery()

            ' Remove the Cache Data
            Cache.Remove(DepartmentsCacheKey())

            ' Step back a page when the deleted row was the only one on the last page
            If dgDepartments.Items.Count = 1 AndAlso dgDepartments.CurrentPageIndex > 0 Then dgDepartments.CurrentPageIndex -= 1
            ' Rebind the DataGrid
            BindDepartmentsGrid()

            ' Set the success message
            strMsg = "Department successfully deleted from the database."

            ' Hide the form and change the text of the button
            pnlForm.Visible = False
            btnAddNew.Text = "Add New Department"

        Catch err As Exception
            ' Reference the Err object and inform the user
            strErrorMsg = "Database error! Department not deleted from database." & vbCrLf & "Error message: " & err.Message
        Finally
            objConnection.Close()
        End Try
    End Sub

    ' Cache key for the departments dataview of the current user's company
    Private Function DepartmentsCacheKey() As String
        ' Keyed by company so that users of different companies never share one cached view.
        Return "dvDepartments" & Convert.ToString(Session("UIDuserCO"))
    End Function

    ' Helper routine that loads the departments dataview
    Private Sub GetDataSource()
        Dim strCacheKey As String = DepartmentsCacheKey()
        ' First, check the cache
        If Not IsNothing(Cache(strCacheKey)) Then
            dvDepartments = CType(Cache(strCacheKey), DataView)
        Else
            ' Data not in Cache;  rebind
            dvDepartments = CreateDataSet.Tables(0).DefaultView
            ' Put in Cache
            Cache(strCacheKey) = dvDepartments
        End If

        ' Set the sort column and sort order, on a view of this request's own as the cached one
        ' is shared
        dvDepartments = New DataView(dvDepartments.Table, "", htmlHiddenSortExpression.Value, DataViewRowState.CurrentRows)
        ' Fill in the dropdownlist with the departments and add the root department
        lstDepartments.Items.Clear()
        ' Root carries the value 0, so a parent number of 0 means a top-level department.
        lstDepartments.Items.Insert(0, New ListItem("Root", "0"))
        For Each row As DataRow In dvDepartments.Table.Rows
            ' Each item carries its department's ID, which Selection_Change stores as the parent ID.
            lstDepartments.Items.Add(New ListItem(row("DepartmentName"), row("ID").ToString))
        Next

    End Sub

    ' Save/Update a Department into the database
    Private Sub SaveItem()
        Dim strSQL As String
        ' Check whether we are adding/updating a Departments
        If btnSave.CommandArgument = "Add" Then
            ' Add a Departments to the Database
            strSQL = "INSERT INTO [Departments] " & _
                "   ([CompanyID], [DepartmentName], [shortdesc], [description], [subof]) VALUES " & _
                "   (@CompanyID, @DepartmentName, @shortdesc, @description, @Parent)"
        Else
            ' Update an existing Department
            strSQL = "UPDATE [Departments] SET " & _
                "[DepartmentName] = @DepartmentName, " & _
                "    [shortdesc] = @shortdesc, " & _
                "    [description] = @description, " & _
                "    [subof] = @Parent " & _
                "WHERE [ID] = @ID AND [CompanyID] = @CompanyID"
        End If
        ' Create the objects needed to execute the SQL insert/update statement
        Dim objConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim objCommand As New SqlCommand(strSQL, objConnection)
        Try
            With objCommand.Parameters
                If btnSave.CommandArgument <> "Add" Then
                    ' Only updates need @ID, that of the row chosen by Edit.
                    .Add(New SqlParameter("@ID", SqlDbType.Int)).Value = CInt(ViewState("EditID"))
                End If
                ' Inserts are tied to the signed-in user's company, and updates only match rows of
                ' that company.
                .Add(New SqlParameter("@CompanyID", SqlDbType.VarChar, 50)).Value = Session("UIDuserCO")
                .Add(New SqlParameter("@DepartmentName", SqlDbType.NVarChar, 50)).Value = Me.txtDepartmentName.Text
                .Add(New SqlParameter("@shortdesc", SqlDbType.NVarChar, 255)).Value = Me.txtShortDesc.Text
                .Add(New SqlParameter("@description", SqlDbType.NVarChar, 9192)).Value = Me.TxtDescription.Text
                ' txtParent must hold a whole number for this conversion, else the save is refused
                ' below; 0 means Root.
                .Add(New SqlParameter("@Parent", SqlDbType.Int)).Value = CInt(Me.txtParent.Text)
            End With
            ' Open the connection and execute the Command
            objConnection.Open()
            ' The cache is cleared only after a successful write, so a failed save leaves the
            ' cached view unchanged.
            objCommand.ExecuteNonQuery()

            ' Remove the Cache Data
            Cache.Remove(DepartmentsCacheKey())

            ' Rebind the DataGrid
            BindDepartmentsGrid()

            ' Set the success message
            strMsg = "Department successfully saved to the database."

            ' Hide the form and change the text of the button
            pnlForm.Visible = False
            btnAddNew.Text = "Add New Department"

        Catch err As Exception
            ' Reference the Err object and inform the user
            strErrorMsg = "Database error! Department not saved to the database. " & "Error message: " & err.Message
        Finally
            objConnection.Close()
        End Try
    End Sub
End Class
