' Registers a site account only for email addresses found in the employee tables. Clicking the
' create button first looks up the email with a parameterized query. Only when a match exists does
' it create an Identity user named after the employee, generate a confirmation token and email the
' link. The user is signed in at once only if the email is already confirmed; otherwise a
' check-your-email message is shown. Every failure ends up in ErrorMessage, which the text-change
' handlers clear.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports Microsoft.AspNet.Identity
Imports Microsoft.AspNet.Identity.Owin
Imports System.Configuration


Partial Public Class Register
    Inherits Page

    Protected Sub CreateUser_Click(sender As Object, e As EventArgs)
        Dim conn As SqlConnection = Nothing
        Try
            Dim manager = Context.GetOwinContext().GetUserManager(Of ApplicationUserManager)()
            Dim signInManager = Context.GetOwinContext().[Get](Of ApplicationSignInManager)()

            Dim connStr As String = ConfigurationManager.AppSettings.Get("ConnectionString")

            conn = New SqlConnection(connStr)

            ' empName is composed as "ID: First Last" with each part trimmed, so empID "E12 " with
            ' "ANN" and "LEE" gives "E12: ANN LEE".
            Dim empQuery As String = "SELECT empDetail.empID, empEmail, empName =  rtrim(empDetail.empID) + ': ' + rtrim(empFirstName) +  ' ' + rtrim(empLastName) FROM empDetail, empDirectory Where empDetail.empID = empDirectory.empID And empEmail = @emailAddr"
            Dim empCMD As New SqlCommand(empQuery)
            Dim emailAddr_param = New SqlParameter("@emailAddr", Email.Text)
            empCMD.Parameters.Add(emailAddr_param)

            empCMD.Connection = conn
            conn.Open()

            Dim empReader As SqlDataReader
            Dim blnstaffExist As Boolean = False
            Dim strEmpName As String = String.Empty

            ' CloseConnection makes closing the reader also close conn.
            empReader = empCMD.ExecuteReader(CommandBehavior.CloseConnection)
            ' With no rows, blnstaffExist stays False; with several rows, the last row's name
            ' wins.
            While (empReader.Read())
                blnstaffExist = True
                strEmpName = empReader.GetValue(empReader.GetOrdinal("empName"))
            End While

            empReader.Close()

            ' The user name is the composed employee string, not the email address.
            Dim user = New ApplicationUser() With {.UserName = strEmpName, .Email = Email.Text}
            If (blnstaffExist = True) Then
                Dim result = manager.Create(user, Password.Text)
                If result.Succeeded And blnstaffExist Then
                    Dim code = manager.GenerateEmailConfirmationToken(user.Id)
                    Dim callbackUrl = IdentityHelper.GetUserConfirmationRedirectUrl(code, user.Id, Request)

                    ' ProperCase on the trimmed name turns "E12: ANN LEE" into "E12: Ann Lee" in
                    ' the greeting.
                    manager.SendEmail(user.Id, "OASys Registration - Account Confirmation", "Hi " & StrConv(strEmpName.Trim, VbStrConv.ProperCase) & ", Please confirm your account by clicking <a href=""" & callbackUrl & """>here</a>.")


                    ' Sign-in and redirect happen only for an already confirmed email; otherwise
                    ' the page stays and shows instructions.
                    If user.EmailConfirmed Then
                        signInManager.SignIn(user, isPersistent:=False, rememberBrowser:=False)
                        IdentityHelper.RedirectToReturnUrl(Request.QueryString("ReturnUrl"), Response)
                    Else
                        ErrorMessage.Text = "An email has been sent to " & HttpUtility.HtmlEncode(Email.Text.Trim) & " . <br/> Please view the email and confirm your identity by clicking on the link in the email to complete the registration process. <br/> "
                    End If
                Else
                    ' Only the first Identity error is shown, HTML-encoded.
                    ErrorMessage.Text = HttpUtility.HtmlEncode(result.Errors.FirstOrDefault())
                End If
            Else
                ErrorMessage.Text = "User identity failure ('The email address is not registered in OASys') - Please Contact the Human Resource Department.."
            End If

        Catch ex As Exception
            ' Err.Description carries the caught exception's message.
            ErrorMessage.Text = Err.Description
        Finally
            ' Disposing here also closes the connection when an exception skips empReader.Close.
            If conn IsNot Nothing Then conn.Dispose()
        End Try

    End Sub

    Protected Sub Email_TextChanged(sender As Object, e As EventArgs) Handles Email.TextChanged
        ' Editing either field clears a stale message from the previous attempt.
        ErrorMessage.Text = ""
    End Sub

    Protected Sub Password_TextChanged(sender As Object, e As EventArgs) Handles Password.TextChanged
        ErrorMessage.Text = ""
    End Sub

End Class
