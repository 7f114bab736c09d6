Imports CrystalDecisions.CrystalReports.Engine

' The pension report document; its .rpt design is not part of this code.
Public Class pension
    Inherits ReportClass
End Class
