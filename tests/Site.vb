' The site that ./run test serves: a browser on it, and its database
Public Class Site
    ''' <summary>
    ''' SITE_URL is the base that relative paths resolve against. The default handler keeps cookies
    ''' and follows redirects, which lets SignIn stay signed in and land on the page it is sent to.
    ''' </summary>
    Private ReadOnly client As New HttpClient With {.BaseAddress = New Uri(Environment.GetEnvironmentVariable("SITE_URL"))}
    Public Url As Uri
    Public Html As String

    Public Function [Get](path As String) As String
        Return Load(client.GetAsync(path))
    End Function

    ' Posts the page back, as a browser does, with its hidden fields and these names and values
    Public Function Post(ParamArray fields() As String) As String
        ' Only hidden inputs whose attributes appear in exactly this order are picked up. Their
        ' values are HTML-decoded to undo the page's encoding, and the fields given next overwrite
        ' any hidden field of the same name.
        Dim form = Regex.Matches(Html, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""").
            ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
        ' Fields alternate name and value, so an odd count would read past the end.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' Posts back to Url, the page last loaded.
        Return Load(client.PostAsync(Url, New FormUrlEncodedContent(form)))
    End Function

    Public Function ClickImage(name As String) As String
        ' An image button reports its click as name.x and name.y coordinates.
        Return Post(name & ".x", "1", name & ".y", "1")
    End Function

    Private Function Load(request As Task(Of HttpResponseMessage)) As String
        Dim response = request.Result
        ' After redirects, RequestMessage is the last request made, so Url is the page actually
        ' reached, such as the login page when an anonymous user is sent away.
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Public Sub SignIn(loginName As String)
        ' Loading the login page first gives Post its hidden fields.
        [Get]("CydeTec/Login.aspx")
        Post("txtLoginName", loginName, "btnLogin", "Sign in")
    End Sub

    ' Adds a user and the user's items: "(ClientID, PurchaseDate, SubmissionID, SubmissionDate), ..."
    Public Sub AddUser(loginName As String, uniqueIdentifierID As Integer, Optional items As String = Nothing)
        ' Both inserts run in one call: the CartItems insert takes UserID from the new Users row
        ' by login name and pairs it with each values tuple through v.*.
        Sql($"INSERT INTO Users (LoginName, UniqueIdentifierID, FirstName, LastName, Address, City, State, Zip, Phone) VALUES " &
            $"('{loginName}', {uniqueIdentifierID}, 'Ann', 'O''Hara & Co', '1 Main St', 'Springfield', 'IL', '62701', '555-0100');" &
            If(items Is Nothing, "", "INSERT INTO CartItems (UserID, ClientID, PurchaseDate, SubmissionID, SubmissionDate) " &
            $"SELECT UserID, v.* FROM Users, (VALUES {items}) v WHERE LoginName = '{loginName}';"))
    End Sub

    Public Shared Function Sql(statements As String) As String
        ' The database path and the statements reach sqlite3 as separate arguments. The trimmed
        ' output lets a single value compare directly with a string such as "2".
        Dim sqlite = Process.Start(New ProcessStartInfo("sqlite3", {Environment.GetEnvironmentVariable("SITE_DB"), statements}) With {.RedirectStandardOutput = True})
        Dim output = sqlite.StandardOutput.ReadToEnd().Trim()
        sqlite.WaitForExit()
        Return output
    End Function
End Class
