''' <summary>
''' The report class Crystal Reports generates from CrystalReportMain.rpt (not in the repository):
''' what FrmReport names in it. Batch header texts, the CountOfLoops formula, table 0 that takes the
''' PV table, and 18 subreports, each with its title Text1; the 13 PV subreports with the formula
''' fields Loop0 to Loop8 and their column labels col1 to col8.
''' </summary>
Public Class CrystalReportMain
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        AddTable("dtTimeStamp")
        AddTextObjects("BatchName", "Description", "StartTime", "EndTime", "RecipeName", "Text1")
        AddFormulaFields("CountOfLoops")
        For Each sName As String In New String() {"DataLog SP, PV, Output, Mode and Units", "DataLog PI, DeadBand and Totalizer", "Batch Alarm Log", "Batch Event Log", "User Defined Event Log"}
            AddSubreport(sName).AddTextObjects("Text1")
        Next
        For iFirst As Integer = 1 To 97 Step 8
            Dim oPV As CrystalDecisions.CrystalReports.Engine.ReportDocument = AddSubreport("DataLog Process Values( Loops " & iFirst & " to " & (iFirst + 7) & ")")
            oPV.AddTextObjects("Text1", "col1", "col2", "col3", "col4", "col5", "col6", "col7", "col8")
            oPV.AddFormulaFields("Loop0", "Loop1", "Loop2", "Loop3", "Loop4", "Loop5", "Loop6", "Loop7", "Loop8")
        Next
    End Sub
End Class
