' Sends the visitor to an external login provider when the posted form names one, and lists the
' external providers the OWIN pipeline has registered. On postback, the posted provider and
' ReturnUrl are built into a callback address for the external-login registration page. An
' authentication challenge is then issued, and the response ends with status 401.
Imports System.Globalization
Imports System.Web
Imports Microsoft.AspNet.Identity
Imports Microsoft.Owin.Security


Partial Public Class OpenAuthProviders
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If IsPostBack Then
            Dim provider As String = Request.Form("provider")

            If provider IsNot Nothing Then
                ' Request a redirect to the external login provider
                Dim redirectUrl = ResolveUrl(String.Format(CultureInfo.InvariantCulture, "~/Account/RegisterExternalLogin?{0}={1}&returnUrl={2}", "providerName", provider, Me.ReturnUrl))
                Dim properties = New AuthenticationProperties With {.RedirectUri = redirectUrl}
                If Context.User.Identity.IsAuthenticated Then
                    ' For a signed-in user, the user id rides along in the challenge properties
                    ' under xsrfKey, so it comes back with the external login result.
                    properties.Dictionary("xsrfKey") = Context.User.Identity.GetUserId()
                End If
                Context.GetOwinContext().Authentication.Challenge(properties, provider)
                ' OWIN authentication middleware acts on a challenge when the response is 401, and
                ' Response.End stops the page from rendering its normal output.
                Response.StatusCode = 401
                Response.[End]()
            End If
        End If
    End Sub

    Public Property ReturnUrl As String

    Public Function GetProviderNames() As IEnumerable(Of String)
        ' Yields only the authentication type names; it is empty when no external provider is
        ' registered.
        Return Context.GetOwinContext().Authentication.GetExternalAuthenticationTypes().Select(Function(t) t.AuthenticationType)
    End Function

End Class
