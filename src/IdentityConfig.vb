Imports System.Configuration
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Security.Claims
Imports Microsoft.AspNet.Identity
Imports Microsoft.AspNet.Identity.EntityFramework
Imports Microsoft.AspNet.Identity.Owin
Imports Microsoft.Owin
Imports Microsoft.Owin.Security

''' <summary>
''' Sends Identity's messages as HTML mail, as Web.config's mailSettings say.
''' </summary>
Public Class EmailService
    Implements IIdentityMessageService

    ''' <summary>
    ''' Reads the smtp section on every call and sends synchronously, then hands back an
    ''' already-completed task, so a send failure is thrown from this call itself rather than
    ''' carried in the returned task.
    ''' </summary>
    Public Function SendAsync(message As IdentityMessage) As Task Implements IIdentityMessageService.SendAsync
        Dim settings = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
        Using client As New SmtpClient()
            ' Mono's SmtpClient does not read these two settings itself.
            client.DeliveryMethod = settings.DeliveryMethod
            ' Together with the delivery method, a pickup-directory setting makes the mail be
            ' written as a file into this folder, which is where the site tests read the
            ' confirmation mail from.
            client.PickupDirectoryLocation = settings.SpecifiedPickupDirectory.PickupDirectoryLocation
            ' The sender is the section's From address; the body is marked HTML because the
            ' confirmation link is expected inside an href.
            client.Send(New MailMessage(settings.From, message.Destination, message.Subject, message.Body) With {.IsBodyHtml = True})
        End Using
        Return Task.FromResult(0)
    End Function
End Class

Public Class ApplicationUserManager
    Inherits UserManager(Of ApplicationUser)

    Public Sub New(store As IUserStore(Of ApplicationUser))
        MyBase.New(store)
    End Sub

    ''' <summary>
    ''' Startup registers this per OWIN context after ApplicationDbContext.Create, so context.Get
    ''' finds the request's own database context for the user store.
    ''' </summary>
    Public Shared Function Create(options As IdentityFactoryOptions(Of ApplicationUserManager), context As IOwinContext) As ApplicationUserManager
        Dim manager = New ApplicationUserManager(New UserStore(Of ApplicationUser)(context.Get(Of ApplicationDbContext)()))
        ' User names are "ID: First Last", so they hold spaces and punctuation.
        manager.UserValidator = New UserValidator(Of ApplicationUser)(manager) With {.AllowOnlyAlphanumericUserNames = False}
        manager.EmailService = New EmailService()
        ' Tokens such as email-confirmation codes are protected with this purpose name, and
        ' ConfirmEmail checks them with the same provider, so an altered code fails.
        manager.UserTokenProvider = New DataProtectorTokenProvider(Of ApplicationUser)(options.DataProtectionProvider.Create("ASP.NET Identity"))
        Return manager
    End Function
End Class

Public Class ApplicationSignInManager
    Inherits SignInManager(Of ApplicationUser, String)

    Public Sub New(userManager As ApplicationUserManager, authenticationManager As IAuthenticationManager)
        MyBase.New(userManager, authenticationManager)
    End Sub

    ''' <summary>
    ''' The base class holds the manager as a plain UserManager, hence the cast, and the claims come
    ''' from ApplicationUser's own identity builder.
    ''' </summary>
    Public Overrides Function CreateUserIdentityAsync(user As ApplicationUser) As Task(Of ClaimsIdentity)
        Return user.GenerateUserIdentityAsync(DirectCast(UserManager, ApplicationUserManager))
    End Function

    ''' <summary>
    ''' Needs the user manager already created in this OWIN context, which Startup's registration
    ''' order provides.
    ''' </summary>
    Public Shared Function Create(options As IdentityFactoryOptions(Of ApplicationSignInManager), context As IOwinContext) As ApplicationSignInManager
        Return New ApplicationSignInManager(context.GetUserManager(Of ApplicationUserManager)(), context.Authentication)
    End Function
End Class

Public Class IdentityHelper
    Public Shared Function GetUserConfirmationRedirectUrl(code As String, userId As String, request As HttpRequest) As String
        Return New Uri(request.Url, VirtualPathUtility.ToAbsolute("~/Confirm.aspx") & "?code=" & HttpUtility.UrlEncode(code) & "&userId=" & HttpUtility.UrlEncode(userId)).AbsoluteUri
    End Function

    Public Shared Sub RedirectToReturnUrl(returnUrl As String, response As HttpResponse)
        ' Only a path on this site, not "//host" or "/\host", is followed.
        If returnUrl IsNot Nothing AndAlso returnUrl.StartsWith("/") AndAlso Not returnUrl.StartsWith("//") AndAlso Not returnUrl.StartsWith("/\") Then
            response.Redirect(returnUrl)
        Else
            response.Redirect("~/")
        End If
    End Sub
End Class
