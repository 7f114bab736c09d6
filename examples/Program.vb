' Does a Crystal report viewer's part with the three cached report sources: each is placed in a
' container, asked how to cache its report, and then for the report.
Imports System.ComponentModel
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports TerminalHRM

Module Program
    Sub Main()
        Using container As New Container()
            For Each source As ICachedReport In {New Cachedpension(), New CachedrepC7(), New CachedrepStaffLoan()}
                container.Add(source)
                Console.WriteLine("{0}: cacheable {1}, timeout {2}, cache key {3}", source.GetType().Name, source.IsCacheable,
                                  source.CacheTimeOut, If(source.GetCustomizedCacheKey(New RequestContext()), "(the viewer's default)"))
                Dim report = source.CreateReport()
                Console.WriteLine("  report {0}, in the source's site: {1}", report.GetType().Name, report.Site Is CType(source, IComponent).Site)
            Next
        End Using
    End Sub
End Module
