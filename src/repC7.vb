Imports CrystalDecisions.CrystalReports.Engine

' The repC7 report document; its .rpt design is not part of this code.
Public Class repC7
    Inherits ReportClass
End Class
