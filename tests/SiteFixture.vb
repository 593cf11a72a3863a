''' <summary>
''' Starts the site with start.sh on a fresh database for the tests, and stops it afterwards.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public Const Address As String = "http://127.0.0.1:8080/"
    Public ReadOnly Root As String
    Public ReadOnly DatabaseFile As String = Path.Combine(Path.GetTempPath(), "MyInventory-" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly Server As Process

    Public Sub New()
        Root = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(Root, "start.sh"))
            Root = Path.GetDirectoryName(Root)
        Loop
        Server = Process.Start(New ProcessStartInfo("bash", {Path.Combine(Root, "start.sh"), DatabaseFile}))
        Using client As New HttpClient()
            For attempt As Integer = 1 To 180
                Try
                    If client.GetAsync(Address & "Help.aspx").Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(1000)
            Next
        End Using
        Throw New TimeoutException("The site did not start.")
    End Sub

    ' Runs one query on the stand-in's SQLite file and returns the first column of the first row.
    Public Function Scalar(ByVal sql As String) As Object
        Using connection As New SqliteConnection("Data Source=" & DatabaseFile)
            connection.Open()
            Using cmd As SqliteCommand = connection.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill(True)
        Server.WaitForExit()
        File.Delete(DatabaseFile)
    End Sub
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>
''' A browser's part: keeps the cookies, reads the page's form and posts it back with a button.
''' </summary>
Public Class Browser
    Private ReadOnly Client As New HttpClient(New HttpClientHandler() With {.CookieContainer = New Net.CookieContainer()})
    Public Page As String
    Public Url As Uri

    Public Function Open(ByVal path As String) As String
        Return Take(Client.GetAsync(SiteFixture.Address & path).Result)
    End Function

    Public Shared Function SignedIn(ByVal user As String, Optional ByVal password As String = Nothing) As Browser
        Dim browser As New Browser()
        browser.Open("Default.aspx")
        browser.Click("LoginButton", New Dictionary(Of String, String) From {
            {browser.Name("UserName"), user}, {browser.Name("Password"), If(password, user & "-pass")}})
        Return browser
    End Function

    ' The full name of the form field whose name ends in suffix.
    Public Function Name(ByVal suffix As String) As String
        Return Regex.Match(Page, "name=""([^""]*" & Regex.Escape(suffix) & ")""").Groups(1).Value
    End Function

    ' The __doPostBack target of the link that reads text.
    Public Function Link(ByVal text As String) As String
        Return Regex.Match(Page, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">" & text & "<").Groups(1).Value
    End Function

    ' The texts in column index of the grid's rows.
    Public Function Column(ByVal index As Integer) As List(Of String)
        Return Regex.Matches(Page, "<tr>\s*<td><input[^>]*value=""Edit"" /></td>(.*?)</tr>", RegexOptions.Singleline).Select(Function(row) Regex.Matches(row.Groups(1).Value, "<td>(.*?)</td>")(index - 1).Groups(1).Value).ToList()
    End Function

    ' The name of the button labelled caption in the grid row that shows text.
    Public Function RowButton(ByVal text As String, ByVal caption As String) As String
        Dim row As Match = Regex.Match(Page, "<tr>((?:(?!</tr>).)*<td>" & text & "</td>.*?)</tr>", RegexOptions.Singleline)
        Return Regex.Match(row.Value, "name=""([^""]*)"" value=""" & caption & """").Groups(1).Value
    End Function

    ' The value of the text box whose name ends in suffix.
    Public Function Value(ByVal suffix As String) As String
        Return Fields()(Name(suffix))
    End Function

    Public Function Title() As String
        Return Regex.Match(Page, "id=""ctl00_MyTitle"">([^<]*)<").Groups(1).Value
    End Function

    ' Posts the form back as a click on the button whose name ends in button, with a file if given.
    Public Function Click(ByVal button As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing, Optional ByVal fileName As String = Nothing, Optional ByVal fileBytes As Byte() = Nothing) As String
        Dim form As Dictionary(Of String, String) = Fields()
        form(Name(button)) = "x"
        Return Post(form, changes, fileName, fileBytes)
    End Function

    ' Posts the form back as __doPostBack does for the control named target.
    Public Function PostBack(ByVal target As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing) As String
        Dim form As Dictionary(Of String, String) = Fields()
        form("__EVENTTARGET") = target
        Return Post(form, changes, Nothing, Nothing)
    End Function

    Private Function Post(ByVal form As Dictionary(Of String, String), ByVal changes As Dictionary(Of String, String), ByVal fileName As String, ByVal fileBytes As Byte()) As String
        If changes IsNot Nothing Then
            For Each change As KeyValuePair(Of String, String) In changes
                form(change.Key) = change.Value
            Next
        End If
        Dim action As New Uri(Url, Net.WebUtility.HtmlDecode(Regex.Match(Page, "<form[^>]* action=""([^""]*)""").Groups(1).Value))
        Dim body As New MultipartFormDataContent()
        For Each field As KeyValuePair(Of String, String) In form
            body.Add(New StringContent(field.Value), field.Key)
        Next
        If fileName IsNot Nothing Then body.Add(New ByteArrayContent(fileBytes), Name("FileUpload1"), fileName)
        Return Take(Client.PostAsync(action, body).Result)
    End Function

    ' The fields a browser would send: text and hidden inputs, text areas and selected options.
    Private Function Fields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Page, "<input ([^>]*)>")
            Dim attributes As String = input.Groups(1).Value
            If Regex.IsMatch(attributes, "type=""(submit|file|checkbox|image)""") Then Continue For
            form(Regex.Match(attributes, "name=""([^""]*)""").Groups(1).Value) = Net.WebUtility.HtmlDecode(Regex.Match(attributes, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each area As Match In Regex.Matches(Page, "<textarea[^>]* name=""([^""]*)""[^>]*>\s*(.*?)</textarea>", RegexOptions.Singleline)
            form(area.Groups(1).Value) = Net.WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
        For Each list As Match In Regex.Matches(Page, "<select name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim chosen As Match = Regex.Match(list.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            If Not chosen.Success Then chosen = Regex.Match(list.Groups(2).Value, "<option value=""([^""]*)""")
            form(list.Groups(1).Value) = chosen.Groups(1).Value
        Next
        form.Remove("")
        Return form
    End Function

    Private Function Take(ByVal response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri
        Page = response.Content.ReadAsStringAsync().Result
        Return Page
    End Function
End Class
