Imports DbSetup

' The main window's join to 005's synoptic views (process diagrams) of the open recipe or batch.
Partial Public Class frmMain

    ''' <summary>The views of the open recipe or batch: their "View" rows in table Synoptic.</summary>
    Public Function SynopticViews() As List(Of Synoptic)
        Dim lst As New List(Of Synoptic)
        Dim arl As New ArrayList
        If msDBType = "Batch" Then
            moDB.GetDb(arl, msDBName, "Synoptic")
        ElseIf msDBType = "Recipe" Then
            moDB.GetDb(arl, FindRecipe(msDBName).RecipeID, RecipeDB, "Synoptic")
        End If
        For Each oRow As Synoptic In arl
            If oRow.Element = "View" Then lst.Add(oRow)
        Next
        Return lst
    End Function

    Public Function OpenSynoptic(ByVal ViewName As String) As String
        For Each oView As Synoptic In SynopticViews()
            If oView.SynopticViewName = ViewName Then
                ShowSynoptic(New SynopticView.frmSynoptic(msDBName, msDBType, CInt(oView.SynopticID), SynopticStatus(), moErrLog))
                Return ""
            End If
        Next
        Return "There is no synoptic view '" & ViewName & "'."
    End Function

    ''' <summary>A new view under the next free SynopticID; it asks for its name when it closes.</summary>
    Public Function NewSynoptic() As String
        If msDBType = "" Then Return "Open a recipe or a batch first."
        Dim iID As Integer = 0
        For Each oView As Synoptic In SynopticViews()
            iID = Math.Max(iID, CInt(oView.SynopticID))
        Next
        iID += 1
        ShowSynoptic(New SynopticView.frmSynoptic(msDBName, msDBType, iID, SynopticStatus(), moErrLog, "Synoptic View " & iID))
        Return ""
    End Function

    ' A running batch's views show the loop values of its current-status table.
    Private Function SynopticStatus() As DataTable
        If msDBType = "Batch" AndAlso moCurrStat.ContainsKey(msDBName) Then Return moCurrStat(msDBName)
        Return Nothing
    End Function

    Private Sub ShowSynoptic(ByVal frm As SynopticView.frmSynoptic)
        If moBatch IsNot Nothing Then frm.DisplayDecimalEFT = moBatch.DisplayDecimalHours
        frm.MdiParent = Me
        frm.Show()
    End Sub

    ' The menu lists the views each time it opens.
    Private Sub mnuSynoptic_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView.DropDownOpening
        mnuSynoptic.DropDownItems.Clear()
        For Each oView As Synoptic In SynopticViews()
            mnuSynoptic.DropDownItems.Add(oView.SynopticViewName, Nothing, AddressOf mnuSynopticView_Click)
        Next
        mnuSynoptic.DropDownItems.Add("&New View", Nothing, AddressOf mnuSynopticNew_Click)
    End Sub

    Private Sub mnuSynopticView_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(OpenSynoptic(CType(sender, ToolStripItem).Text))
    End Sub

    Private Sub mnuSynopticNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(NewSynoptic())
    End Sub

End Class
