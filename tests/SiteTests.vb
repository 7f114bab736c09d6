Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Through the site that start.sh serves, with its staff directory and mail pickup folder.
Public Class SiteTests
    Const Site As String = "http://localhost:8080/"
    ''' <summary>
    ''' Redirects are not followed, so the Google test can see the 302 and its Location itself.
    ''' </summary>
    Shared ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    ' Posts the register page's form, as the page was served, back with the given fields.
    Private Shared Function Post(page As String, ParamArray fields As String()) As HttpResponseMessage
        ' Gathers the page's WebForms hidden fields, such as the view state that the postback
        ' needs, assuming the attribute order type, name, id, value; the given fields then
        ' override or add entries.
        Dim form = Regex.Matches(page, "type=""hidden"" name=""(\w+)"" id=""\w+"" value=""([^""]*)""").Cast(Of Match).ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
        ' The fields come as name/value pairs, so an odd count would index past the end.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Client.PostAsync(Site & "Register.aspx", New FormUrlEncodedContent(form)).Result
    End Function

    ' Registers, and gives the page's message.
    Private Shared Function Register(email As String, password As String) As String
        Dim page = Client.GetStringAsync(Site & "Register.aspx").Result
        ' The button's generated name is found by its value; posting that name tells the page
        ' which button was pressed.
        Dim button = Regex.Match(page, "name=""(\w+)"" value=""Register""").Groups(1).Value
        Dim answer = Post(page, button, "Register", "Email", email, "Password", password, "ConfirmPassword", password).Content.ReadAsStringAsync().Result
        ' The page's message is taken from its first paragraph.
        Return Regex.Match(answer, "<p>(.*?)</p>").Groups(1).Value
    End Function

    ' Adds an employee, new on every run, to the staff directory.
    Private Shared Function NewEmployee() As (Id As String, Email As String)
        ' A random eight-digit id keeps each run's employee and address apart from earlier ones in
        ' the same database.
        Dim id = New Random().Next(10000000, 99999999).ToString()
        Dim email = "staff" & id & "@terminalhrm.local"
        Using conn As New SqlConnection("Data Source=127.0.0.1,1433;User ID=terminalhrm;Password=terminalhrm"),
              command As New SqlCommand("INSERT INTO empDetail VALUES (@id, 'kofi ', 'boateng'); INSERT INTO empDirectory VALUES (@id, @email)", conn)
            command.Parameters.AddWithValue("@id", id)
            command.Parameters.AddWithValue("@email", email)
            conn.Open()
            command.ExecuteNonQuery()
        End Using
        Return (id, email)
    End Function

    <Fact>
    Public Sub StaffEmailRegistersAndTheMailedLinkConfirms()
        Dim staff = NewEmployee()
        Assert.StartsWith("An email has been sent to " & staff.Email, Register(staff.Email, "Secret#123"))
        ' Single requires exactly one mail file addressed to this run's employee.
        Dim mail = Directory.GetFiles("/tmp/terminalhrm-mail").Select(AddressOf File.ReadAllText).Single(Function(m) m.Contains("To: " & staff.Email))
        Assert.Contains("Hi " & staff.Id & ": Kofi Boateng,", mail)
        Dim link = Regex.Match(mail, "href=""(http://localhost:8080/Confirm\.aspx\?code=[^""]+)""").Groups(1).Value
        ' Prefixing the code with x must be refused before the untouched link confirms the
        ' account.
        Assert.Contains("could not be confirmed", Client.GetStringAsync(link.Replace("code=", "code=x")).Result)
        Assert.Contains("Thank you for confirming your account.", Client.GetStringAsync(link).Result)
    End Sub

    <Fact>
    Public Sub RefusedRegistrationsSayWhy()
        ' An address not in the staff directory is refused.
        Assert.StartsWith("User identity failure", Register("nobody@terminalhrm.local", "Secret#123"))
        Dim staff = NewEmployee()
        ' After the short password fails, the same address still registers, so the failure created
        ' no account; registering again then reports the name as taken.
        Assert.Equal("Passwords must be at least 6 characters.", Register(staff.Email, "abc"))
        Assert.StartsWith("An email has been sent", Register(staff.Email, "Secret#123"))
        Assert.Equal("Name " & staff.Id & ": kofi boateng is already taken.", Register(staff.Email, "Secret#123"))
    End Sub

    <Fact>
    Public Sub ChoosingGoogleRedirectsToItsSignIn()
        Dim page = Client.GetStringAsync(Site & "Register.aspx").Result
        Assert.Contains("<button type=""submit"" name=""provider"" value=""Google"">Google</button>", page)
        Dim answer = Post(page, "provider", "Google")
        Assert.Equal(HttpStatusCode.Redirect, answer.StatusCode)
        Assert.StartsWith("https://accounts.google.com/", answer.Headers.Location.AbsoluteUri)
        ' The callback is the Google middleware's /signin-google path on this site, URL-encoded.
        Assert.Contains("redirect_uri=http%3A%2F%2Flocalhost%3A8080%2Fsignin-google", answer.Headers.Location.AbsoluteUri)
    End Sub
End Class
