Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Web.UI.WebControls

''' <summary>
''' Lets a logged-in user list, sort, page, add, edit and delete rows of the Categories table for
''' their company, and upload an image for a category. Grid refreshes go through BindCategoriesGrid,
''' which calls GetDataSource to take the company's DataView from the application cache or load it
''' with CreateDataSet, then re-sorts it by the hidden sort field. Whether a save inserts or updates
''' depends on btnSave.CommandArgument: the add button sets it to "Add" and a grid command clears
''' it, with the edited row's key kept in ViewState("EditID"). Each successful write removes the
''' cache entry before rebinding, so the grid reloads from the database.
''' </summary>
Public Class _Categories
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each database method opens its own connection with this string, read once per page instance.
    ''' </summary>
    Public SQL_CONNECTION_STRING As String = System.Configuration.ConfigurationManager.ConnectionStrings("ApplicationServices").ToString()
    ''' <summary>
    ''' DeleteItem and SaveItem fill these with a success or error text; the page object is new on
    ''' every request, so both start empty each time.
    ''' </summary>
    Public strMsg As String = ""
    Public strErrorMsg As String = ""
    ''' <summary>
    ''' GetDataSource assigns this per-request sorted view, and BindCategoriesGrid hands it to the
    ''' grid.
    ''' </summary>
    Private dvCategories As DataView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A request without UIDuserID in session is redirected before any other handler logic
        ' runs.
        If IsNothing(Session("UIDuserID")) Then Response.Redirect("../Default.aspx")
        ' The grid binds itself only on first load; on postbacks, the handlers rebind after they
        ' change the page, the sort or the data.
        If Not Page.IsPostBack Then
            lblTitle.Text = "My Categories"
            BindCategoriesGrid()
        End If
    End Sub

    Private Sub btnAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNew.Click
        ' Closing the form clears its five boxes, while opening it keeps whatever they hold;
        ' either way CommandArgument becomes "Add", so the next save inserts.
        If pnlForm.Visible = True Then
            txtCategoryName.Text = ""
            txtShortDesc.Text = ""
            txtDescription.Text = ""
            txtParent.Text = ""
            txtImage.Text = ""

            pnlForm.Visible = False
            btnAddNew.Text = "Add New Category"
        Else
            pnlForm.Visible = True
            btnAddNew.Text = "Close this Form"
        End If
        btnSave.CommandArgument = "Add"
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If Me.IsValid = True Then
            SaveItem()
        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        Cache.Remove(CategoriesCacheKey())
        BindCategoriesGrid()
    End Sub

    Private Sub dgCategories_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dgCategories.ItemCommand
        ' Throw out Header and Pager
        If e.Item.ItemType = ListItemType.Pager Or e.Item.ItemType = ListItemType.Header Then Exit Sub

        ' Any command button whose text is not "Edit" is treated as delete.
        Dim cmdbtn As Button = CType(e.CommandSource, Button)
        If cmdbtn.Text = "Edit" Then
            ' Set values into ControlBox for user to change; an empty cell holds &nbsp;
            txtCategoryName.Text = e.Item.Cells(1).Text
            txtShortDesc.Text = e.Item.Cells(2).Text
            txtDescription.Text = If(e.Item.Cells(3).Text = "&nbsp;", "", e.Item.Cells(3).Text)
            txtParent.Text = e.Item.Cells(4).Text
            txtImage.Text = If(e.Item.Cells(5).Text = "&nbsp;", "", e.Item.Cells(5).Text)
            Dim strFilePath As String = "uploads/" & Session("sUserName").ToString.ToLower & "/Categories/" & txtImage.Text

            If txtImage.Text.Length = 0 Then
                Image1.ImageUrl = "~/Images/button4.png"
            Else
                Image1.ImageUrl = Session("HTTP_HOST").ToString.ToLower & strFilePath.ToLower
            End If

            ' set visible true
            pnlForm.Visible = True
            ' remember the row being edited, and its category for saving
            dgCategories.SelectedIndex = e.Item.ItemIndex
            ' DataKeys holds the key field of each row on the current page, indexed by ItemIndex;
            ' SaveItem later reads this value back as @ID.
            ViewState("EditID") = dgCategories.DataKeys(e.Item.ItemIndex)
        Else
            ' Delete uses the same row key as edit, taken as a string.
            DeleteItem(dgCategories.DataKeys(e.Item.ItemIndex).ToString)
        End If
        ' An empty CommandArgument sends the next SaveItem down its UPDATE branch.
        btnSave.CommandArgument = ""
    End Sub

    Private Sub dgCategories_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles dgCategories.SortCommand
        ' The sort expression lives in a hidden field so it survives postbacks and is reapplied on
        ' paging and after writes; GetDataSource reads it.
        htmlHiddenSortExpression.Value = e.SortExpression
        BindCategoriesGrid()
    End Sub

    Private Sub dgCategories_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles dgCategories.PageIndexChanged
        ' Reset The CurrentPageIndex Of The DataGrid Before We Bind Its DataSource, And DataBind.
        dgCategories.CurrentPageIndex = e.NewPageIndex
        BindCategoriesGrid()
    End Sub

    Private Sub BindCategoriesGrid()
        ' GetDataSource must run first because it sets dvCategories and refills lstCategories.
        GetDataSource()
        With dgCategories
            .DataSource = dvCategories
            .DataBind()
        End With
    End Sub

    Private Function CreateDataSet() As DataSet
        ' Only the session company's rows are loaded, and the same rows also feed the parent
        ' dropdown below.
        Dim strSQL As String = "SELECT * FROM Categories WHERE CompanyID = @CompanyID ORDER BY CategoryName ASC"
        Dim myConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim myCommand As New SqlCommand(strSQL, myConnection)
        ' Session UIDuserCO must be set, because ToString on a missing value throws.
        myCommand.Parameters.Add(New SqlParameter("@CompanyID", SqlDbType.VarChar, 50)).Value = Session("UIDuserCO").ToString
        Dim myDataAdapter As New SqlDataAdapter(myCommand)

        Dim ds As New DataSet
        ' Fill opens the closed connection itself and closes it again afterwards.
        myDataAdapter.Fill(ds)

        'Create the parent dropdown:  
        lstCategories.Items.Clear()
        ' "Root" always comes first with value 0, the parent value used for a top-level category.
        lstCategories.Items.Add(New ListItem("Root", "0"))
        If ds.Tables.Count > 0 Then
            For Each dt As DataTable In ds.Tables
                If dt.Rows.Count > 0 Then
                    For Each myRow As DataRow In dt.Rows
                        ' Each category is listed by name with its ID as the value, which
                        ' Selection_Change copies into txtParent.
                        lstCategories.Items.Add(New ListItem(myRow("CategoryName"), myRow("ID").ToString))
                    Next
                End If
            Next
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Rebuilds the parent dropdown from a given dataset, in the same way as CreateDataSet.
    ''' </summary>
    Private Sub FillCategoryBox(ByVal ds As DataSet)
        lstCategories.Items.Clear()
        lstCategories.Items.Add(New ListItem("Root", "0"))
        If ds.Tables.Count > 0 Then
            For Each dt As DataTable In ds.Tables
                If dt.Rows.Count > 0 Then
                    For Each myRow As DataRow In dt.Rows
                        lstCategories.Items.Add(New ListItem(myRow("CategoryName"), myRow("ID").ToString))
                    Next
                End If
            Next
        End If
    End Sub

    Sub Selection_Change(ByVal sender As Object, ByVal e As EventArgs)
        'Handle the event for the Parent box
        txtParent.Text = lstCategories.Items(lstCategories.SelectedIndex).Value
    End Sub

    Private Sub DeleteItem(ByVal strCategoryID As String)
        Dim strSQL As String = "DELETE FROM [Categories] WHERE [ID] = @ID"
        Dim myConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim myCommand As New SqlCommand(strSQL, myConnection)
        myCommand.Parameters.AddWithValue("@ID", strCategoryID)

        Try
            myConnection.Open()
            myCommand.ExecuteNonQuery()
            ' The cache entry is dropped before rebinding so that GetDataSource reloads the rows
            ' without the deleted one.
            Cache.Remove(CategoriesCacheKey())
            ' Step back a page when the deleted row was the only one on the last page
            If dgCategories.Items.Count = 1 AndAlso dgCategories.CurrentPageIndex > 0 Then dgCategories.CurrentPageIndex -= 1
            ' Items.Count is read before rebinding, so it still counts the deleted row; with ten
            ' rows per page and 21 rows, deleting the lone row on page index 2 binds page index 1.
            BindCategoriesGrid()
            strMsg = "Category successfully deleted from the database."
            pnlForm.Visible = False
            btnAddNew.Text = "Add New Category"
        Catch ex As Exception
            ' On failure, the grid is not rebound and the form keeps its state, and only the error
            ' text is set.
            strErrorMsg = "Database error! Category not deleted from database." & vbCrLf & _
                "Error message: " & ex.Message
        Finally
            myConnection.Close()
        End Try
    End Sub

    ' Cache key for the categories dataview of the current user's company
    Private Function CategoriesCacheKey() As String
        ' One cached view is shared by all users of the same company and kept apart from other
        ' companies.
        Return "dvCategories" & Convert.ToString(Session("UIDuserCO"))
    End Function

    Private Sub GetDataSource()
        ' On a cache hit, CreateDataSet is skipped, so the dropdown has to be rebuilt here from
        ' the cached table's rows.
        If Not IsNothing(Cache(CategoriesCacheKey())) Then
            dvCategories = CType(Cache(CategoriesCacheKey()), DataView)

            'Create the parent dropdown:  
            lstCategories.Items.Clear()
            lstCategories.Items.Add(New ListItem("Root", "0"))
            ' The cached table's rows are read in load order, which is by CategoryName, regardless
            ' of the grid's current sort.
            For Each myRow As DataRow In dvCategories.Table.Rows
                lstCategories.Items.Add(New ListItem(myRow("CategoryName"), myRow("ID").ToString))
            Next

        Else
            dvCategories = CreateDataSet.Tables(0).DefaultView
            ' No expiry is given here; refresh, save and delete remove the entry.
            Cache(CategoriesCacheKey()) = dvCategories
        End If
        ' Sort a view of this request's own, as the cached one is shared
        dvCategories = New DataView(dvCategories.Table, "", htmlHiddenSortExpression.Value, DataViewRowState.CurrentRows)
    End Sub

    Private Sub SaveItem()
        Dim strSQL As String
        ' The mode comes from the last add-button click ("Add") or grid command (empty).
        If btnSave.CommandArgument = "Add" Then
            strSQL = "INSERT INTO [Categories] " & _
                "   ([CompanyID], [CategoryName], [shortdesc], [description], [subof], [FeaturedImage]) VALUES " & _
                "   (@CompanyID, @CategoryName, @shortdesc, @description, @Parent, @FeaturedImage)"
        Else
            strSQL = "UPDATE [Categories] SET [CategoryName] = @CategoryName, " & _
                "    [shortdesc] = @shortdesc, " & _
                "    [description] = @description, " & _
                "    [subof] = @Parent, " & _
                "    [FeaturedImage] = @FeaturedImage WHERE [ID] = @ID"
        End If

        Dim myConnection As New SqlConnection(SQL_CONNECTION_STRING)
        Dim myCommand As New SqlCommand(strSQL, myConnection)

        Try
            Dim params As SqlParameterCollection = myCommand.Parameters

            If btnSave.CommandArgument <> "Add" Then
                ' When no row key was stored, CInt(Nothing) gives 0 and @ID is sent as 0.
                If CInt(ViewState("EditID")) > 0 Then
                    params.Add(New SqlParameter("@ID", SqlDbType.Int)).Value = ViewState("EditID").ToString
                Else
                    params.Add(New SqlParameter("@ID", SqlDbType.Int)).Value = 0
                End If
            End If

            ' The UPDATE text has no @CompanyID, so only an insert uses this value, and an edit
            ' leaves the row's company as it was.
            params.Add(New SqlParameter("@CompanyID", SqlDbType.VarChar, 50)).Value = Session("UIDuserCO")
            params.Add(New SqlParameter("@CategoryName", SqlDbType.VarChar, 50)).Value = txtCategoryName.Text
            params.Add(New SqlParameter("@shortdesc", SqlDbType.VarChar, 255)).Value = txtShortDesc.Text
            params.Add(New SqlParameter("@description", SqlDbType.VarChar, 9192)).Value = txtDescription.Text
            ' CInt throws on an empty or non-numeric parent; the Catch below reports that under
            ' the database-error text.
            params.Add(New SqlParameter("@Parent", SqlDbType.Int)).Value = CInt(txtParent.Text)
            params.Add(New SqlParameter("@FeaturedImage", SqlDbType.VarChar, 160)).Value = txtImage.Text

            myConnection.Open()
            myCommand.ExecuteNonQuery()
            ' The cache is cleared here as in DeleteItem, so the rebind shows the saved values.
            Cache.Remove(CategoriesCacheKey())
            BindCategoriesGrid()
            strMsg = "Category successfully saved to the database."
            pnlForm.Visible = False
            btnAddNew.Text = "Add New Category"
        Catch ex As Exception
            strErrorMsg = "Database error! Category not saved to the database. " & _
                "Error message: " & ex.Message
        Finally
            myConnection.Close()
        End Try
    End Sub

    Public Sub btnUploadButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUploadButton.Click
        ' Builds uploads\<username>\categories\ under the site root one level at a time, creating
        ' each missing folder; these folders are created even when no file is posted.
        Dim strFilePath As String = Server.MapPath("~/uploads") & "\"
        ' check for directory & create if not

        If Not (My.Computer.FileSystem.DirectoryExists(strFilePath)) Then
            My.Computer.FileSystem.CreateDirectory(strFilePath)
        End If

        strFilePath = strFilePath & Session("sUserName").ToString.ToLower & "\"
        ' check for directory & create if not
        If Not (My.Computer.FileSystem.DirectoryExists(strFilePath)) Then
            My.Computer.FileSystem.CreateDirectory(strFilePath)
        End If
        strFilePath = strFilePath & "categories\"
        ' check for directory & create if not
        If Not (My.Computer.FileSystem.DirectoryExists(strFilePath)) Then
            My.Computer.FileSystem.CreateDirectory(strFilePath)
        End If

        If (FileUpload1.HasFile) Then 'Make sure they actually uploaded something
            'Save the file
            Dim fileName As String = Path.GetFileName(FileUpload1.FileName)

            ' The name is checked before anything is written to disk.
            If Not IsImageFileName(fileName) Then
                UploadStatusLabel.Text = " . The file you specified is not an image."
                Exit Sub
            End If

            strFilePath = strFilePath & fileName.ToLower
            FileUpload1.SaveAs(strFilePath)

            Dim strImagePath As String = "uploads/" & Session("sUserName").ToString.ToLower & "/Categories/" & fileName
            Image1.ImageUrl = Session("HTTP_HOST").ToString.ToLower & strImagePath.ToLower
            ' txtImage keeps the name in the case the user gave, while the saved file and the URL
            ' are lowercased; SaveItem stores this text as FeaturedImage.
            txtImage.Text = fileName
        Else 'No file was uploaded

            UploadStatusLabel.Text = " . You did not specify a file to upload."
        End If
    End Sub

    ''' <summary>
    ''' Accepts a name whose extension matches a pattern of an installed GDI+ image decoder,
    ''' ignoring case; only the name is examined.
    ''' </summary>
    Private Shared Function IsImageFileName(ByVal fileName As String) As Boolean
        Dim ext As String = Path.GetExtension(fileName)
        ' A name without an extension is rejected at once.
        If String.IsNullOrEmpty(ext) Then Return False
        For Each codec As ImageCodecInfo In ImageCodecInfo.GetImageDecoders()
            If String.IsNullOrEmpty(codec.FilenameExtension) Then Continue For
            ' Each entry, such as "*.JPG", reduces to ".JPG" through GetExtension, which is then
            ' compared with the file's extension, such as ".jpg".
            For Each pattern As String In codec.FilenameExtension.Split(";"c)
                If String.Equals(Path.GetExtension(pattern.Trim()), ext, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Next
        Return False
    End Function

End Class
