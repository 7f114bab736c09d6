Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports TerminalHRM
Imports Xunit

Public Class ReportSourceTests
    <Fact>
    Public Sub EachSourceCreatesANewReportOfItsOwnInItsSite()
        Dim sources As ICachedReport() = {New Cachedpension(), New CachedrepC7(), New CachedrepStaffLoan()}
        Dim reports = {GetType(pension), GetType(repC7), GetType(repStaffLoan)}
        Using container As New Container()
            For i = 0 To 2
                container.Add(DirectCast(sources(i), IComponent))
                ' The opposite values are written first, so the checks below show that the getters
                ' still report cacheable and unshared logon info after these writes and a
                ' CreateReport call.
                sources(i).IsCacheable = False
                sources(i).ShareDBLogonInfo = True
                Dim report = sources(i).CreateReport()
                Assert.IsType(reports(i), report)
                ' The report is sited in the same container that the source was added to.
                Assert.Same(container, report.Site.Container)
                ' A second call must give a different report object, not a reused one.
                Assert.NotSame(report, sources(i).CreateReport())
                Assert.True(sources(i).IsCacheable)
                Assert.False(sources(i).ShareDBLogonInfo)
                Assert.Equal(CachedReportConstants.DEFAULT_TIMEOUT, sources(i).CacheTimeOut)
            Next
        End Using
    End Sub
End Class
