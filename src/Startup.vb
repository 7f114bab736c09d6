Imports System.Configuration
Imports Microsoft.AspNet.Identity
Imports Microsoft.AspNet.Identity.Owin
Imports Microsoft.Owin.Security.Cookies
Imports Owin

''' <summary>
''' Started by OWIN with the site: one database context, user manager and sign-in manager per request,
''' the application and external sign-in cookies, and the Google provider.
''' </summary>
Public Class Startup
    Public Sub Configuration(app As IAppBuilder)
        app.CreatePerOwinContext(AddressOf ApplicationDbContext.Create)
        app.CreatePerOwinContext(Of ApplicationUserManager)(AddressOf ApplicationUserManager.Create)
        app.CreatePerOwinContext(Of ApplicationSignInManager)(AddressOf ApplicationSignInManager.Create)
        app.UseCookieAuthentication(New CookieAuthenticationOptions With {.AuthenticationType = DefaultAuthenticationTypes.ApplicationCookie})
        app.UseExternalSignInCookie(DefaultAuthenticationTypes.ExternalCookie)
        app.UseGoogleAuthentication(ConfigurationManager.AppSettings("GoogleClientId"), ConfigurationManager.AppSettings("GoogleClientSecret"))
    End Sub
End Class
