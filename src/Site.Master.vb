' Master page that, on each load, records the site's base URL and a per-session hit counter. It
' then loads the signed-in user's membership data into Session and uses it for the page title.
' FindUserId finds the user ID by lowered user name and increments the login counter through
' RecordUserVisit. EvaluateMembership reads the default company and access level, gets the company
' name from GetCompanyName, and stores everything in Session. Because this only runs while
' sUserName is absent from Session, it happens once per session, and signing out clears the same
' keys.
Imports System.Data.SqlClient
Imports System.Configuration

Public Class Site
    Inherits System.Web.UI.MasterPage

    ''' <summary>
    ''' Read from the ApplicationServices entry each time the master page is constructed; if that
    ''' entry is missing, the lookup returns Nothing and ToString throws.
    ''' </summary>
    Public SQL_CONNECTION_STRING As String = ConfigurationManager.ConnectionStrings("ApplicationServices").ToString()

    Public strMsg As String = ""
    ''' <summary>
    ''' Database failures are written here instead of being thrown, so the page still renders.
    ''' </summary>
    Public strErrorMsg As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim strUri As String = ""
        Dim sUserID As String = ""
        Dim sUserName As String = ""

        'CHECK THE SERVER URL
        If IsNothing(Session.Item("HTTP_HOST")) Then
            strUri = Request.ServerVariables("SCRIPT_NAME")
            strUri = strUri.Substring(0, strUri.LastIndexOf("/") + 1)
            Session.Item("HTTP_HOST") = "http://" & Request.ServerVariables("HTTP_HOST") & strUri
        End If

        'HIT COUNTER
        If IsNothing(Session.Item("iHitCounter")) Then
            Session.Item("iHitCounter") = 0
        End If
        ' This counts every load of a page using this master, postbacks included.
        Session.Item("iHitCounter") += 1

        'RETRIEVE THE CURRENT USER AND EVALUTE MEMBERSHIP
        ' See if the user is using a current logged in account or if they are an Admin.
        If Context.User.Identity.IsAuthenticated = True Then

            ' EvaluateMembership stores sUserName, so this block runs only on the first
            ' authenticated load of a session.
            If IsNothing(Session.Item("sUserName")) Then
                sUserName = Context.User.Identity.Name.Trim().ToLower
                sUserID = FindUserId(sUserName)
                EvaluateMembership(sUserID, sUserName)

                ' A user with no default company is sent to pick one; this check only happens on
                ' the load that fills the session.
                If Me.Session("UIDuserCO") = "" Then
                    Response.Redirect("~/Companies/Companies.aspx")
                End If
            End If
        Else
            ' Clearing these keys for anonymous requests means a later sign-in repopulates them
            ' through the block above.
            Session.Item("sUserName") = Nothing
            Session.Item("UIDuserID") = Nothing
            Session.Item("UIDuserCO") = Nothing
            Session.Item("sUserCOname") = Nothing
            Session.Item("sAccessLevel") = Nothing
        End If

        'SET THE TITLE
        If IsNothing(Session.Item("sUserCOname")) Then
            ' Without a company name in session, the title is just the site name.
            MyTitle.Text = "MyInventory"
        Else
            MyTitle.Text = "MyInventory :: " & Session.Item("sUserCOname").ToString
        End If

    End Sub


    Private Function FindUserId(ByVal sUserName As String) As String
        Dim conn As New SqlConnection(SQL_CONNECTION_STRING)
        Dim cmd As New SqlCommand
        Dim sqlstrg As String = "SELECT [UserId] FROM [aspnet_Users] WHERE [LoweredUserName] = @UserName"
        Dim dr As SqlDataReader
        Dim sUserID As String = ""

        'Find the user ID from the Membership|Profiles tables
        cmd.CommandText = sqlstrg
        cmd.CommandType = CommandType.Text
        cmd.Parameters.AddWithValue("@UserName", sUserName)
        cmd.Connection = conn
        Try
            conn.Open()
            dr = cmd.ExecuteReader
            Do While (dr.Read)
                ' If no row matches, the result stays an empty string; if several rows match, the
                ' last one read wins; the value is uppercased.
                sUserID = dr(0).ToString.ToUpper
            Loop
        Finally
            conn.Close()
        End Try

        'Update Logging Counters
        RecordUserVisit(sUserID)

        Return sUserID
    End Function

    Private Sub RecordUserVisit(ByVal sUserID As String)
        Dim sqlstrg As String = "UPDATE [aspnet_Membership] SET [LogginCount] = ([LogginCount] + 1) WHERE [UserId] = @UserId"
        Dim conn As New SqlConnection(SQL_CONNECTION_STRING)
        Dim cmd As New SqlCommand(sqlstrg, conn)
        cmd.Parameters.AddWithValue("@UserId", sUserID)

        Try
            conn.Open()
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            strErrorMsg = "Database error! LogginCounter not saved to the database. Error message: " & ex.Message

        Finally
            conn.Close()

        End Try
    End Sub

    Private Sub EvaluateMembership(ByVal sUserID As String, ByVal sUserName As String)
        Dim conn As New SqlConnection(SQL_CONNECTION_STRING)
        Dim cmd As New SqlCommand
        Dim sqlstrg As String
        Dim dr As SqlDataReader
        Dim sUserCO As String = ""
        Dim sUserCOid As String = ""
        Dim sAccessLevel As String = ""
        Dim bIsEmailVerified As Boolean = False

        'Find the user ID from the Membership|Profiles tables
        sqlstrg = "SELECT [IsEmailVerified], [DefaultCompanyID], [AccessLevel]" _
            & "FROM [aspnet_Membership] " _
            & "WHERE [UserId] = @UserId"

        cmd.CommandText = sqlstrg
        cmd.CommandType = CommandType.Text
        cmd.Parameters.AddWithValue("@UserId", sUserID)
        cmd.Connection = conn
        Try
            conn.Open()
            dr = cmd.ExecuteReader

            Do While (dr.Read)
                ' One row per user is expected; with several rows, the last row's values are kept.
                bIsEmailVerified = dr(0)
                sUserCOid = dr(1).ToString.Trim
                sAccessLevel = dr(2).ToString.Trim
            Loop
            dr.Close()
        Finally
            conn.Close()
        End Try


        'CHECK THE HC user asset
        If sUserCOid <> "" Then
            sUserCO = GetCompanyName(sUserCOid)
        Else
            sUserCO = ""
        End If

        'Update the SESSIONs vars
        Me.Session("UIDuserID") = sUserID
        Me.Session("sUserName") = sUserName
        Me.Session("UIDuserCO") = sUserCOid
        Me.Session("sUserCOname") = sUserCO
        Me.Session("sAccessLevel") = sAccessLevel

    End Sub


    Private Function GetCompanyName(ByVal sUserCOid As String) As String
        Dim conn As New SqlConnection(SQL_CONNECTION_STRING)
        Dim cmd As New SqlCommand
        Dim sqlstrg As String = "SELECT [CompanyName] FROM [Companies] WHERE [ID] = @ID"
        Dim dr As SqlDataReader
        Dim sUserCOname As String = ""

        cmd.CommandText = sqlstrg
        cmd.CommandType = CommandType.Text
        ' The ID is lowercased before the comparison; the name comes back trimmed and uppercased,
        ' or as an empty string when no row matches.
        cmd.Parameters.AddWithValue("@ID", sUserCOid.ToLower)
        cmd.Connection = conn
        Try
            conn.Open()
            dr = cmd.ExecuteReader
            Do While (dr.Read)
                sUserCOname = dr(0).ToString.Trim.ToUpper
            Loop
        Finally
            conn.Close()
        End Try

        Return sUserCOname
    End Function

    Private Sub ActivateActiveCompany()
        'Find all the companies that belong to the current user,
        'order them alphabetically and
        'return the first active company
        Dim sqlstrg As String = "SELECT ID, CompanyName FROM [Companies] WHERE  [IsActive] = 1 AND  [USERID] = @UserId"
        Dim bCompanyActive As Boolean = False

        ' Both keys are cleared first, so they stay Nothing when the user has no active company.
        Me.Session.Item("UIDuserCO") = Nothing
        Me.Session.Item("sUserCOname") = Nothing

        'EVALUATE
        Using conn As New SqlConnection(SQL_CONNECTION_STRING)
            Dim cmd As New SqlCommand(sqlstrg, conn)
            ' Expects UIDuserID to already be set by EvaluateMembership; if it is Nothing,
            ' ToString throws.
            cmd.Parameters.AddWithValue("@UserId", Me.Session("UIDuserID").ToString)
            Dim dr As SqlDataReader
            conn.Open()

            'CHECK THE HC user asset
            dr = cmd.ExecuteReader
            ' Each row overwrites the session values, so the session ends up holding the last row
            ' the reader returned.
            Do While (dr.Read)
                Me.Session.Item("UIDuserCO") = String.Format("{0}", dr(0))
                Me.Session.Item("sUserCOname") = String.Format("{0}", dr(1))
                bCompanyActive = True
            Loop
            dr.Close()
        End Using

        'MUST ENFORCE ALL TIMES AT LEAST ONE ACTIVE COMPANY PER ACCOUNT
        If bCompanyActive = False Then
            ' Only the message is set here; the company keys stay cleared.
            strErrorMsg = "At least one Company must be active at all times."
        End If
    End Sub

End Class
