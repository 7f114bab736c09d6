' Defines the identity user and its Entity Framework context. GenerateUserIdentity has the
' supplied ApplicationUserManager build a claims identity for the application-cookie scheme, and
' Create returns a new context on each call.
Imports Microsoft.AspNet.Identity
Imports Microsoft.AspNet.Identity.EntityFramework
Imports Microsoft.AspNet.Identity.Owin
Imports Microsoft.Owin.Security
Imports System.Security.Cryptography
Imports System.Data.SqlTypes
Public Class ApplicationUser
    Inherits IdentityUser
    Public Function GenerateUserIdentity(ByVal manager As ApplicationUserManager) As System.Security.Claims.ClaimsIdentity
        ' Note the authenticationType must match the one defined in CookieAuthenticationOptions.AuthenticationType
        Dim userIdentity = manager.CreateIdentity(Me, DefaultAuthenticationTypes.ApplicationCookie)
        Return userIdentity
    End Function

    Public Function GenerateUserIdentityAsync(ByVal manager As ApplicationUserManager) As Task(Of System.Security.Claims.ClaimsIdentity)
        ' The identity is built synchronously on the calling thread and then wrapped in an
        ' already-completed task.
        Return Task.FromResult(GenerateUserIdentity(manager))
    End Function
End Class


Public Class ApplicationDbContext
    Inherits IdentityDbContext(Of ApplicationUser)
    Public Sub New()
        MyBase.New("TerminalHRConnection", throwIfV1Schema:=False)
    End Sub
    Shared Function Create() As ApplicationDbContext
        Return New ApplicationDbContext()
    End Function
End Class
