Imports DbSetup

''' <summary>
''' The main window: it checks the recipe database, keeps the recipes and batches, gives each
''' running batch its current-status table and opens the child screens of the open batch.
''' Each job returns "" when it is done, otherwise the text to show the user.
''' </summary>
Public Class frmMain

    Private Const RecipeDB As String = "RecipeDatabase"
    ' The recipe's tables that a new batch gets a copy of.
    Private ReadOnly RecipeTables() As String = {"Loops", "Email", "Equipment", "Trend", "Alarm", "Synoptic", "Program", "Security", "BatchView"}

    Private moErrLog As JalbeLia.JalbeLia
    Private moDB As DatabaseSetup
    Private msDBName As String = ""
    Private msDBType As String = ""
    Private moBatch As Batch
    Private WithEvents moDataLog As DataLog.DataLogFrm
    ' The current-status table of each running batch, by batch name.
    Private moCurrStat As New Dictionary(Of String, DataTable)

    Public Sub New()
        InitializeComponent()
        moErrLog = New JalbeLia.JalbeLia(Application.StartupPath & "\errorLogReports.txt", "Error", True)
        moDB = New DatabaseSetup(moErrLog)
    End Sub

#Region " Jobs "

    ''' <summary>Checks (or creates) the recipe database and takes up the running batches.</summary>
    Public Function StartUp() As String
        Dim oSql As SqlInformation = moDB.TroubleshootDb(RecipeDB, "Recipe")
        If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return "The recipe database can not be opened. " & oSql.ExceptionMessage

        Dim arl As New ArrayList
        moDB.GetDb(arl, RecipeDB, "RunningBatches")
        For Each oRun As RunningBatches In arl
            If oRun.Running Then StartBatch(oRun.BatchName)
        Next
        Return ""
    End Function

    Public Function NewRecipe(ByVal RecipeName As String) As String
        If FindRecipe(RecipeName) IsNot Nothing Then Return "A recipe named '" & RecipeName & "' exists already."

        Dim oRecipe As New Recipe
        oRecipe.RecipeName = RecipeName
        oRecipe.Description = ""
        oRecipe.UsedInBatch = False
        oRecipe.Owner = Environment.UserName
        oRecipe.DateTime = Now
        Dim oSql As SqlInformation = moDB.AddDb(oRecipe, RecipeDB, "Recipe")
        If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage
        Return OpenRecipe(RecipeName)
    End Function

    Public Function OpenRecipe(ByVal RecipeName As String) As String
        If FindRecipe(RecipeName) Is Nothing Then Return "There is no recipe '" & RecipeName & "'."
        CloseChildren()
        moBatch = Nothing
        msDBName = RecipeName
        msDBType = "Recipe"
        ShowTitle()
        Return ""
    End Function

    ''' <summary>Deletes the recipe and its rows in every recipe table.</summary>
    Public Function DeleteRecipe(ByVal RecipeName As String) As String
        Dim oRecipe As Recipe = FindRecipe(RecipeName)
        If oRecipe Is Nothing Then Return "There is no recipe '" & RecipeName & "'."

        Dim oSql As SqlInformation
        For Each sTable As String In RecipeTables
            oSql = moDB.DeleteDb(oRecipe.RecipeID, RecipeDB, sTable)
            If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage
        Next
        oSql = DeleteRecipeRow(oRecipe)
        If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage

        If msDBType = "Recipe" And msDBName = RecipeName Then
            CloseChildren()
            msDBName = ""
            msDBType = ""
            ShowTitle()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Makes the batch database from the recipe, enters the batch in the recipe database as
    ''' running, starts its EFT and opens it.
    ''' </summary>
    Public Function NewBatch(ByVal BatchName As String, ByVal RecipeName As String) As String
        Dim oRecipe As Recipe = FindRecipe(RecipeName)
        If oRecipe Is Nothing Then Return "There is no recipe '" & RecipeName & "'."
        If FindBatch(BatchName) IsNot Nothing Then Return "A batch named '" & BatchName & "' exists already."

        Dim oSql As SqlInformation = moDB.CreateDb(BatchName, "Batch")
        If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage

        Dim arl As ArrayList
        For Each sTable As String In RecipeTables
            arl = New ArrayList
            moDB.GetDb(arl, oRecipe.RecipeID, RecipeDB, sTable)
            oSql = moDB.AddRecipeToBatchDb(arl, BatchName, sTable)
            If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage
        Next

        Dim oBatch As New Batch
        oBatch.BatchName = BatchName
        oBatch.Description = ""
        oBatch.RecipeID = oRecipe.RecipeID
        oBatch.Owner = Environment.UserName
        oBatch.DateTime = Now
        oSql = moDB.AddDb(oBatch, RecipeDB, "Batch")
        If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage
        oBatch = FindBatch(BatchName)
        moDB.AddRecipeToBatchDb(New ArrayList(New Object() {oBatch}), BatchName, "Batch")

        Dim oRun As New RunningBatches
        oRun.BatchID = oBatch.BatchID
        oRun.BatchName = BatchName
        oRun.Running = True
        moDB.AddDb(oRun, RecipeDB, "RunningBatches")

        Dim oEFT As New EFT
        oEFT.StartTime = Now
        oEFT.EndTime = #1/1/1753#
        moDB.AddDb(oEFT, BatchName, "EFT")

        oRecipe.UsedInBatch = True
        moDB.UpdateDb(oRecipe, RecipeDB, "Recipe")

        StartBatch(BatchName, True)
        Return OpenBatch(BatchName)
    End Function

    Public Function OpenBatch(ByVal BatchName As String) As String
        Dim oBatch As Batch = FindBatch(BatchName)
        If oBatch Is Nothing Then Return "There is no batch '" & BatchName & "'."
        CloseChildren()
        moDB.TroubleshootDb(BatchName, "Batch")
        moBatch = oBatch
        msDBName = BatchName
        msDBType = "Batch"
        ShowTitle()
        Return ""
    End Function

    ''' <summary>Ends the open batch: its EFT gets its end time and it is no longer running.</summary>
    Public Function StopBatch() As String
        If msDBType <> "Batch" OrElse Not moCurrStat.ContainsKey(msDBName) Then Return "No running batch is open."

        Dim arl As New ArrayList
        moDB.GetDb(arl, msDBName, "EFT")
        If arl.Count = 0 Then Return "The batch has no EFT."
        Dim oEFT As EFT = arl.Item(arl.Count - 1)
        oEFT.EndTime = Now
        Dim oSql As SqlInformation = moDB.UpdateDb(oEFT, msDBName, "EFT")
        If oSql.SqlError <> SqlInformation.SqlExceptionType.Success Then Return oSql.ExceptionMessage

        arl = New ArrayList
        moDB.GetDb(arl, RecipeDB, "RunningBatches")
        For Each oRun As RunningBatches In arl
            If oRun.BatchName = msDBName Then
                oRun.Running = False
                moDB.UpdateDb(oRun, RecipeDB, "RunningBatches")
            End If
        Next

        StopLogger(msDBName)
        moCurrStat.Remove(msDBName)
        If moDataLog IsNot Nothing Then moDataLog.BatchRunning = False
        ShowTitle()
        Return ""
    End Function

    ''' <summary>Opens the DataLog of the open batch as a child window.</summary>
    Public Sub ShowDataLog()
        If msDBType <> "Batch" Then Exit Sub
        If moDataLog Is Nothing Then
            moDataLog = New DataLog.DataLogFrm(msDBName, moCurrStat.ContainsKey(msDBName), moBatch.DisplayDecimalHours, _
                "Batch", moErrLog, System.Globalization.CultureInfo.CurrentCulture)
            moDataLog.MdiParent = Me
        End If
        moDataLog.Show()
        moDataLog.Activate()
    End Sub

    ' A running batch gets its current-status table and its logger; only a new batch's logger
    ' sends the initial setpoints (those of a batch taken up again may have been changed since).
    Private Sub StartBatch(ByVal BatchName As String, Optional ByVal IsNew As Boolean = False)
        If moCurrStat.ContainsKey(BatchName) Then Exit Sub
        Dim dtStat As New DataTable
        moDB.CreateCurrentStatusDT(dtStat)
        moCurrStat.Add(BatchName, dtStat)
        StartLogger(BatchName, IsNew)
    End Sub

    Public Function FindRecipe(ByVal RecipeName As String) As Recipe
        Dim arl As ArrayList = LiveRecipes()
        For Each oRecipe As Recipe In arl
            If oRecipe.RecipeName = RecipeName Then Return oRecipe
        Next
        Return Nothing
    End Function

    Public Function FindBatch(ByVal BatchName As String) As Batch
        Dim arl As New ArrayList
        moDB.GetDb(arl, RecipeDB, "Batch")
        For Each oBatch As Batch In arl
            If oBatch.BatchName = BatchName Then Return oBatch
        Next
        Return Nothing
    End Function

    Private Sub CloseChildren()
        For Each frm As Form In Me.MdiChildren
            frm.Close()
        Next
    End Sub

    Private Sub ShowTitle()
        Dim sTitle As String = "Bioreactor"
        If msDBType <> "" Then sTitle &= " - " & msDBType & ": " & msDBName
        If msDBType = "Batch" And Not moCurrStat.ContainsKey(msDBName) Then sTitle &= " (ended)"
        Me.Text = sTitle
    End Sub

#End Region

#Region " Menus "

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Report(StartUp())
    End Sub

    Private Sub Report(ByVal Msg As String)
        If Msg <> "" Then MsgBox(Msg, MsgBoxStyle.Exclamation)
    End Sub

    ' The recipe and batch lists are read each time the menu opens.
    Private Sub mnuLists_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecipe.DropDownOpening, mnuBatch.DropDownOpening
        Dim arl As ArrayList = LiveRecipes()
        FillMenu(mnuRecipeOpen, arl, "RecipeName", AddressOf mnuRecipeOpen_Click)
        FillMenu(mnuRecipeDelete, arl, "RecipeName", AddressOf mnuRecipeDelete_Click)
        FillMenu(mnuBatchNew, arl, "RecipeName", AddressOf mnuBatchNew_Click)
        arl = New ArrayList
        moDB.GetDb(arl, RecipeDB, "Batch")
        FillMenu(mnuBatchOpen, arl, "BatchName", AddressOf mnuBatchOpen_Click)
        mnuBatchStop.Enabled = msDBType = "Batch" AndAlso moCurrStat.ContainsKey(msDBName)
    End Sub

    Private Sub FillMenu(ByVal mnu As ToolStripMenuItem, ByVal arl As ArrayList, ByVal sName As String, ByVal Click As EventHandler)
        mnu.DropDownItems.Clear()
        For Each obj As Object In arl
            mnu.DropDownItems.Add(CallByName(obj, sName, CallType.Get), Nothing, Click)
        Next
        mnu.Enabled = arl.Count > 0
    End Sub

    Private Sub mnuRecipeNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecipeNew.Click
        Dim sName As String = InputBox("Name of the new recipe:", "New Recipe").Trim
        If sName <> "" Then Report(NewRecipe(sName))
    End Sub

    Private Sub mnuRecipeOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(OpenRecipe(CType(sender, ToolStripItem).Text))
    End Sub

    Private Sub mnuRecipeDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sName As String = CType(sender, ToolStripItem).Text
        If MsgBox("Delete the recipe '" & sName & "'?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then Report(DeleteRecipe(sName))
    End Sub

    Private Sub mnuBatchNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sRecipe As String = CType(sender, ToolStripItem).Text
        Dim sName As String = InputBox("Name of the new batch:", "New Batch from " & sRecipe).Trim
        If sName <> "" Then Report(NewBatch(sName, sRecipe))
    End Sub

    Private Sub mnuBatchOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Report(OpenBatch(CType(sender, ToolStripItem).Text))
    End Sub

    Private Sub mnuBatchStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBatchStop.Click
        If MsgBox("Stop the batch '" & msDBName & "'?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then Report(StopBatch())
    End Sub

    Private Sub mnuView_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView.DropDownOpening
        mnuDataLog.Enabled = msDBType = "Batch"
        mnuSynoptic.Enabled = msDBType <> ""
    End Sub

    Private Sub mnuDataLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDataLog.Click
        ShowDataLog()
    End Sub

#End Region

#Region " Child screens "

    Private Sub moDataLog_ParentNotify(ByVal Sender As Object, ByVal e As DataLog.ChildFormEventArgs) Handles moDataLog.ParentNotify
        If e.Text = "DataLogFrm Closing" Then moDataLog = Nothing
    End Sub

#End Region

End Class
