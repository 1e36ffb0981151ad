Imports DbSetup
Imports ProgramView

' The program views (007) of the open batch or recipe: the stored ones from table Program and new
' ones, each a child window.
Partial Public Class frmMain

    ' The settings the child screens are handed.
    Private moGV As New GlobalVariables.GlobalVar
    Private WithEvents mnuPrograms As New ToolStripMenuItem("&Program Views")

#Region " Jobs "

    ''' <summary>The program views of the open batch or recipe: view name by ProgramID.</summary>
    Public Function ProgramViews() As SortedList(Of Integer, String)
        Dim lst As New SortedList(Of Integer, String)
        For Each oProg As Program In ReadPrograms()
            If oProg.Element = "View" Then lst(CInt(oProg.ProgramID)) = oProg.ProgramViewName
        Next
        Return lst
    End Function

    ''' <summary>Opens the stored program view as a child window, or brings it to the front.</summary>
    Public Function OpenProgramView(ByVal ProgramID As Integer) As String
        If Not ProgramViews().ContainsKey(ProgramID) Then Return "There is no program view " & ProgramID & "."
        For Each frm As Form In Me.MdiChildren
            If TypeOf frm Is frmProgram AndAlso frm.Tag = ProgramID Then
                frm.Activate()
                Return ""
            End If
        Next
        ShowProgram(New frmProgram(msDBName, msDBType, ProgramID, moErrLog, moGV), ProgramID)
        Return ""
    End Function

    ''' <summary>Opens a new program view with the next free ProgramID; it asks for its name when it closes.</summary>
    Public Function NewProgramView() As String
        If msDBType = "" Then Return "No recipe or batch is open."
        Dim iID As Integer = 1
        For Each oProg As Program In ReadPrograms()
            iID = Math.Max(iID, CInt(oProg.ProgramID) + 1)
        Next
        ShowProgram(New frmProgram(msDBName, msDBType, iID, moErrLog, "Program View " & iID, moGV), iID)
        Return ""
    End Function

    Private Function ReadPrograms() As ArrayList
        Dim arl As New ArrayList
        If msDBType = "Batch" Then
            moDB.GetDb(arl, msDBName, "Program")
        ElseIf msDBType = "Recipe" Then
            moDB.GetDb(arl, FindRecipe(msDBName).RecipeID, RecipeDB, "Program")
        End If
        Return arl
    End Function

    Private Sub ShowProgram(ByVal frm As frmProgram, ByVal ProgramID As Integer)
        frm.Tag = ProgramID
        If moBatch IsNot Nothing Then frm.DisplayDecimalEFT = moBatch.DisplayDecimalHours
        AddHandler frm.ParentNotify, AddressOf Program_ParentNotify
        AddHandler frm.FormRenamed, AddressOf Program_FormRenamed
        frm.MdiParent = Me
        frm.Show()
    End Sub

#End Region

#Region " Menus and child events "

    Private Sub frmMain_LoadPrograms(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mnuView.DropDownItems.Add(mnuPrograms)
    End Sub

    ' The view list is read each time the menu opens, and when a view closes or gets its name.
    Private Sub FillProgramMenu() Handles mnuView.DropDownOpening
        mnuPrograms.Enabled = msDBType <> ""
        mnuPrograms.DropDownItems.Clear()
        If msDBType = "" Then Exit Sub
        For Each kv As KeyValuePair(Of Integer, String) In ProgramViews()
            mnuPrograms.DropDownItems.Add(kv.Value, Nothing, AddressOf mnuProgramOpen_Click).Tag = kv.Key
        Next
        mnuPrograms.DropDownItems.Add("&New Program View", Nothing, AddressOf mnuProgramNew_Click)
    End Sub

    Private Sub mnuProgramOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(OpenProgramView(CType(sender, ToolStripItem).Tag))
    End Sub

    Private Sub mnuProgramNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(NewProgramView())
    End Sub

    ' A user loop block changed the loops, so a running batch's logger is rebuilt with them. A
    ' closing view has saved its view row.
    Private Sub Program_ParentNotify(ByVal Sender As Object, ByVal e As ProgramView.ChildFormEventArgs)
        If e.Text = "Loops Table Changed" Then
            LoopsChanged(e.BatchName)
        ElseIf e.Text = "Program Closing" Then
            FillProgramMenu()
        End If
    End Sub

    Private Sub Program_FormRenamed(ByVal Sender As Object, ByVal e As ProgramView.ChildFormEventArgs)
        FillProgramMenu()
    End Sub

#End Region

End Class
