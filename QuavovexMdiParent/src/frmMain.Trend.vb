Imports DbSetup

' The trend views (013 TrendView) of the open batch or recipe, as MDI children.
Partial Public Class frmMain

    Private moTrends As New List(Of TrendView.frmTrend)

    ''' <summary>
    ''' The stored trend views of the open batch or recipe by TrendID: the names of their
    ''' graph-settings rows (TrendPOS 8) in table Trend.
    ''' </summary>
    Public Function TrendViews() As SortedList(Of Integer, String)
        Dim lst As New SortedList(Of Integer, String)
        For Each oTrend As Trend In TrendRows()
            If oTrend.TrendPOS = 8 Then lst(CInt(oTrend.TrendID)) = oTrend.TrendViewName
        Next
        Return lst
    End Function

    ''' <summary>Opens (or brings up) a stored trend view of the open batch or recipe.</summary>
    Public Function OpenTrend(ByVal TrendID As Integer) As String
        If Not TrendViews().ContainsKey(TrendID) Then Return "There is no trend view " & TrendID & "."
        For Each frm As TrendView.frmTrend In moTrends
            If frm.TrendID = TrendID Then
                frm.Activate()
                Return ""
            End If
        Next
        ShowTrend(New TrendView.frmTrend(msDBName, msDBType, TrendID, TrendStatus(), moErrLog))
        Return ""
    End Function

    ''' <summary>Opens a new trend view under the next free TrendID; closing it asks for its name.</summary>
    Public Function NewTrend() As String
        If msDBType = "" Then Return "No batch or recipe is open."
        Dim iID As Integer = 0
        For Each oTrend As Trend In TrendRows()
            iID = Math.Max(iID, CInt(oTrend.TrendID))
        Next
        For Each frm As TrendView.frmTrend In moTrends
            iID = Math.Max(iID, frm.TrendID)
        Next
        iID += 1
        ShowTrend(New TrendView.frmTrend(msDBName, msDBType, iID, TrendStatus(), moErrLog, "Trend View " & iID))
        Return ""
    End Function

    ''' <summary>New rows in the batch's AlarmLog: its open trend views show their markers.</summary>
    Public Sub AlarmsLogged(ByVal BatchName As String)
        If msDBType <> "Batch" Or msDBName <> BatchName Then Exit Sub
        For Each frm As TrendView.frmTrend In moTrends
            frm.RefreshAlarmMarkers()
        Next
    End Sub

    Private Function TrendRows() As ArrayList
        Dim arl As New ArrayList
        If msDBType = "Batch" Then
            moDB.GetDb(arl, msDBName, "Trend")
        ElseIf msDBType = "Recipe" Then
            moDB.GetDb(arl, FindRecipe(msDBName).RecipeID, RecipeDB, "Trend")
        End If
        Return arl
    End Function

    ' The running batch's current-status table; a recipe or an ended batch has none.
    Private Function TrendStatus() As DataTable
        If msDBType = "Batch" AndAlso moCurrStat.ContainsKey(msDBName) Then Return moCurrStat(msDBName)
        Return Nothing
    End Function

    Private Sub ShowTrend(ByVal frm As TrendView.frmTrend)
        AddHandler frm.ParentNotify, AddressOf Trend_ParentNotify
        moTrends.Add(frm)
        frm.MdiParent = Me
        frm.Show()
    End Sub

    Private Sub Trend_ParentNotify(ByVal Sender As Object, ByVal e As TrendView.ChildFormEventArgs)
        If e.Text = "Trend Closing" Then moTrends.Remove(Sender)
    End Sub

    Private Sub mnuView_Trend_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView.DropDownOpening
        mnuTrend.Enabled = msDBType <> ""
    End Sub

    ' The menu lists the stored views each time it opens, then "New Trend View".
    Private Sub mnuTrend_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrend.DropDownOpening
        mnuTrend.DropDownItems.Clear()
        For Each kv As KeyValuePair(Of Integer, String) In TrendViews()
            mnuTrend.DropDownItems.Add(kv.Value, Nothing, AddressOf mnuTrendOpen_Click).Tag = kv.Key
        Next
        mnuTrend.DropDownItems.Add("&New Trend View", Nothing, AddressOf mnuTrendNew_Click)
    End Sub

    Private Sub mnuTrendOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(OpenTrend(CType(sender, ToolStripItem).Tag))
    End Sub

    Private Sub mnuTrendNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(NewTrend())
    End Sub

End Class
