Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing

''' <summary>
''' Report source for the pension report, so the Crystal viewer can reuse created documents between
''' requests.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class Cachedpension
    Inherits Component
    Implements ICachedReport
    ''' <summary>
    ''' These setters ignore assigned values, so IsCacheable, ShareDBLogonInfo and CacheTimeOut
    ''' always return their getter values.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(value As Boolean)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    ''' <summary>
    ''' False keeps each cached document's database logon separate from the other reports.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Return False
        End Get
        Set(value As Boolean)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(value As TimeSpan)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim oRpt As pension = New pension()
        ' The report shares this component's site and therefore its host container.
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
