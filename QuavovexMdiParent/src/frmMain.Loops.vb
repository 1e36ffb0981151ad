' The main window's join of 008 SelLoops: the Loops window of the open recipe or batch, and what
' follows a change of its loops.
Partial Public Class frmMain

    Private WithEvents moLoops As SelLoops.frmSelLoops

    ''' <summary>Opens the Loops window of the open recipe or batch as a child window.</summary>
    Public Function ShowLoops() As String
        If msDBType = "" Then Return "Open a recipe or a batch first."
        ' A starting logger writes the batch's loop rows back, so the window waits until it has started.
        BatchLogger(msDBName)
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

    ' A running batch's logger rebuilds its current-status table from the loops and sends their
    ' initial setpoints.
    Private Sub LoopsChanged(ByVal BatchName As String)
        If moCurrStat.ContainsKey(BatchName) Then RefreshLogger(BatchName)
    End Sub

End Class
