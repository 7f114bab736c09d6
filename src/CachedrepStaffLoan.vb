Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing

''' <summary>
''' Report source for the staff loan report, cached the same way as the pension and C7 sources.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedrepStaffLoan
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' Always cacheable; assigning False has no effect because the setter discards the value.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(value As Boolean)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            ' Not shared, so a logon set on one cached report does not reach the others.
            Return False
        End Get
        Set(value As Boolean)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            ' The timeout comes from a shared constant, so editing it changes the pension and C7
            ' reports as well.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(value As TimeSpan)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim oRpt As repStaffLoan = New repStaffLoan()
        ' The report takes this component's site to stay within the same host container.
        oRpt.Site = Site

        Return oRpt
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        '
        ' The default is to return a null reference (Nothing in Visual Basic)
        ' which means to use Default Caching Behavior. Default Caching Behavior 
        ' is based on the URL and the ASP.NET session ID (if exists).
        '
        Return Nothing
    End Function
End Class
