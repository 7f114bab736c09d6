Imports Microsoft.AspNet.Identity
Imports Microsoft.AspNet.Identity.Owin


Partial Public Class Confirm
    Inherits Page

    ''' <summary>
    ''' Confirms the account named by the emailed link's userId with the link's code.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim code As String = Request.QueryString("code")
        Dim userId As String = Request.QueryString("userId")
        Dim manager = Context.GetOwinContext().GetUserManager(Of ApplicationUserManager)()
        ' Each test short-circuits, so a missing code or userId, an id with no user, and a code
        ' that ConfirmEmail rejects all end in the same error message, and ConfirmEmail runs only
        ' for a user that exists.
        If code IsNot Nothing AndAlso userId IsNot Nothing AndAlso manager.FindById(userId) IsNot Nothing AndAlso manager.ConfirmEmail(userId, code).Succeeded Then
            StatusMessage.Text = "Thank you for confirming your account."
        Else
            StatusMessage.Text = "An error has occurred: the account could not be confirmed."
        End If
    End Sub

End Class
