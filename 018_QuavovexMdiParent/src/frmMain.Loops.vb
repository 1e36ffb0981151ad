' The main window's join of 008 SelLoops: the Loops window of the open recipe or batch, and what
' follows a change of its loops.
Partial Public Class frmMain

    Private WithEvents moLoops As SelLoops.frmSelLoops

    ''' <summary>Opens the Loops window of the open recipe or batch as a child window.</summary>
    Public Function ShowLoops() As String
        If msDBType = "" Then Return "Open a recipe or a batch first."
        If moLoops Is Nothing Then
            moLoops = New SelLoops.frmSelLoops(msDBName, msDBType, moErrLog)
            If moBatch IsNot Nothing Then moLoops.DisplayDecimalEFT = moBatch.DisplayDecimalHours
            moLoops.MdiParent = Me
        End If
        moLoops.Show()
        moLoops.Activate()
        Return ""
    End Function

    Private Sub mnuLoops_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLoops.Click
        Report(ShowLoops())
    End Sub

    Private Sub mnuView_Loops(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView.DropDownOpening
        mnuLoops.Enabled = msDBType <> ""
    End Sub

    Private Sub moLoops_ParentNotify(ByVal Sender As Object, ByVal e As SelLoops.ChildFormEventArgs) Handles moLoops.ParentNotify
        Select Case e.Text
            Case "Loops Table Changed", "Loops Table Edit", "Deactivate Loop"
                LoopsChanged(e.BatchName)
            Case "Loops Closing"
                moLoops = Nothing
                LoopsChanged(e.BatchName)
        End Select
    End Sub

    ''' <summary>
    ''' Brings what depends on a running batch's loops up to date: its current-status table gets a
    ''' row for each active loop (a new loop starts with Bad quality) under its alias, and loses the
    ''' rows of removed loops; the other loops keep their values.
    ''' </summary>
    Private Sub LoopsChanged(ByVal BatchName As String)
        If Not moCurrStat.ContainsKey(BatchName) Then Exit Sub
        Dim dtStat As DataTable = moCurrStat(BatchName)
        Dim dtLoops As New DataTable
        If moDB.GetDb(False, dtLoops, BatchName, "Loops").SqlError <> DbSetup.SqlInformation.SqlExceptionType.Success Then Exit Sub
        For Each drStat As DataRow In dtStat.Select()
            If dtLoops.Select("LoopID = " & drStat("LoopID").ToString).Length = 0 Then dtStat.Rows.Remove(drStat)
        Next
        For Each drLoop As DataRow In dtLoops.Rows
            Dim drFound() As DataRow = dtStat.Select("LoopID = " & drLoop("LoopID").ToString)
            If drFound.Length = 0 Then
                Dim drNew As DataRow = dtStat.NewRow
                drNew("LoopID") = drLoop("LoopID")
                drNew("Quality") = "Bad"
                drNew("PV") = 0.0
                drNew("SP") = 0.0
                drNew("Output") = 0.0
                drNew("Units") = ""
                drNew("Mode") = "Off"
                dtStat.Rows.Add(drNew)
                drFound = New DataRow() {drNew}
            End If
            drFound(0)("Loop Name") = drLoop("AliasName")
        Next
    End Sub

End Class
