Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Drawing

''' <summary>
''' Report source for the C7 report; it behaves like the pension and staff loan sources, so a change
''' here usually belongs in all three.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedrepC7
    Inherits Component
    Implements ICachedReport
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Return True
        End Get
        Set(value As Boolean)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    ''' <summary>
    ''' False gives this cached document its own database logon rather than a shared one.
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
            ' The shared constant also drives the other cached reports, so editing it changes
            ' every timeout.
            Return CachedReportConstants.DEFAULT_TIMEOUT
        End Get
        Set(value As TimeSpan)
            '** DO NOT REMOVE THE SETTER **
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim oRpt As repC7 = New repC7()
        ' Passes on this component's site so the report uses the same container.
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
