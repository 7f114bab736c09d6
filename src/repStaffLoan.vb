Imports CrystalDecisions.CrystalReports.Engine

' The repStaffLoan report document; its .rpt design is not part of this code.
Public Class repStaffLoan
    Inherits ReportClass
End Class
