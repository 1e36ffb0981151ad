''' <summary>
''' The report class Crystal Reports generates from CrystalReportDisplayPV.rpt (not in the
''' repository). FrmReport's designer creates it and names nothing in it.
''' </summary>
Public Class CrystalReportDisplayPV
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass
End Class
