Imports JalbeLia
Imports System.Runtime.InteropServices
Imports GlobalsVariables
Imports DbSetup
Imports System.IO

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region " Public Properties "

    Public Property ReadOnlyMode() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal bMode As Boolean)
            If bMode = True Then
                mbReadOnly = True
                txtViewEnd.Enabled = False
                txtViewStart.Enabled = False
                HScrollBar1.Enabled = False
                cmbTmMode.Enabled = False
                btnEvent.Enabled = False
            Else
                btnEvent.Enabled = True
                ' Read-only cannot be turned off while the recipe is in use, unless in report
                ' mode. In that case mbReadOnly stays True and the time controls stay disabled,
                ' but btnEvent is still re-enabled.
                If Not mbRecipeInUse Then
                    mbReadOnly = False
                    txtViewEnd.Enabled = True
                    txtViewStart.Enabled = True
                    HScrollBar1.Enabled = True
                    cmbTmMode.Enabled = True
                Else
                    If mbReportMode Then
                        mbReadOnly = False
                        txtViewEnd.Enabled = True
                        txtViewStart.Enabled = True
                        HScrollBar1.Enabled = True
                        cmbTmMode.Enabled = True
                    End If
                End If
            End If
            SetFormTitle()
        End Set
    End Property

    Public Property DisplayDecimalEFT() As Boolean
        Get
            ' Any nonzero miTimeMode reads as True.
            If miTimeMode = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                miTimeMode = 1
            Else
                miTimeMode = 0
            End If
            ' The change is written at once, but SaveGraphSettingsToDB does nothing in report mode
            ' or before the loop table is loaded.
            SaveGraphSettingsToDB()
        End Set
    End Property

    Public Property TrendID() As Integer
        Get
            Return miTrendID
        End Get
        Set(ByVal iTrendID As Integer)
            ' Setting the same ID again leaves mbReadCfg as it was.
            If miTrendID <> iTrendID Then
                miTrendID = iTrendID
                mbReadCfg = True
            End If
        End Set
    End Property

    Public WriteOnly Property CurrentStatus() As System.Data.DataTable
        Set(ByVal Value As System.Data.DataTable)
            moStatus = Value
        End Set
    End Property

#End Region

#Region " Constructor and Trend Setup Routines "

    ''' <summary>
    ''' The loop control arrays have eight entries, one per trend position, while moTmLbl has five.
    ''' </summary>
    Private Sub FillControlArrays()
        '
        ' FillControlArrays. 
        ' Sets control array members to point to the 
        ' created controls so that the arrays can be
        ' used in the rest of the program.
        '
        moLpBtn(0) = btnLp0
        moLpBtn(1) = btnLp1
        moLpBtn(2) = btnLp2
        moLpBtn(3) = btnLp3
        moLpBtn(4) = btnLp4
        moLpBtn(5) = btnLp5
        moLpBtn(6) = btnLp6
        moLpBtn(7) = btnLp7
        moPVTxt(0) = txtPV0
        moPVTxt(1) = txtPV1
        moPVTxt(2) = txtPV2
        moPVTxt(3) = txtPV3
        moPVTxt(4) = txtPV4
        moPVTxt(5) = txtPV5
        moPVTxt(6) = txtPV6
        moPVTxt(7) = txtPV7
        moSPTxt(0) = txtSP0
        moSPTxt(1) = txtSP1
        moSPTxt(2) = txtSP2
        moSPTxt(3) = txtSP3
        moSPTxt(4) = txtSP4
        moSPTxt(5) = txtSP5
        moSPTxt(6) = txtSP6
        moSPTxt(7) = txtSP7
        moOUTxt(0) = txtOU0
        moOUTxt(1) = txtOU1
        moOUTxt(2) = txtOU2
        moOUTxt(3) = txtOU3
        moOUTxt(4) = txtOU4
        moOUTxt(5) = txtOU5
        moOUTxt(6) = txtOU6
        moOUTxt(7) = txtOU7
        moTmLbl(0) = lblTm0
        moTmLbl(1) = lblTm1
        moTmLbl(2) = lblTm2
        moTmLbl(3) = lblTm3
        moTmLbl(4) = lblTm4
    End Sub

    Private Sub SetDefaultColors()
        '
        ' Set Default colors for use when setting up a new 
        ' Trend.
        '
        miDispColor(0) = Color.Red
        miDispColor(1) = Color.MediumBlue
        miDispColor(2) = Color.Fuchsia
        miDispColor(3) = Color.Green
        miDispColor(4) = Color.DarkRed
        miDispColor(5) = Color.MidnightBlue
        miDispColor(6) = Color.DarkMagenta
        miDispColor(7) = Color.DarkCyan
    End Sub

    Private Sub RefreshLoopButtons()
        Dim iCtr As Integer
        For iCtr = 0 To 7
            moLpBtn(iCtr).BackColor = miDispColor(iCtr)
            moPVTxt(iCtr).ForeColor = miDispColor(iCtr)
            moSPTxt(iCtr).ForeColor = miDispColor(iCtr)
            moOUTxt(iCtr).ForeColor = miDispColor(iCtr)
            moLpBtn(iCtr).FlatAppearance.MouseDownBackColor = miDispColor(iCtr)
            moLpBtn(iCtr).FlatAppearance.MouseOverBackColor = miDispColor(iCtr)
            moLpBtn(iCtr).FlatAppearance.BorderColor = Color.LightGray
            moLpBtn(iCtr).Text = msLpNames(iCtr)

            ' The suffix shows which value a position plots; "PV" gets none.
            If msParam(iCtr) = "SP" Then
                moLpBtn(iCtr).Text = moLpBtn(iCtr).Text + ".S"
            ElseIf msParam(iCtr) = "OU" Then
                moLpBtn(iCtr).Text = moLpBtn(iCtr).Text + ".O"
            End If
        Next
    End Sub


    Private Sub InitializeLoopSettings()
        Dim iCtr As Integer

        If msDBType = "Recipe" Then
            btnEvent.Visible = False
        End If

        mbNewTrendView = True

        For iCtr = 0 To 7
            msLpNames(iCtr) = ""
            msFormat(iCtr) = "0.0"
            mfDispHigh(iCtr) = 100
            mfDispLow(iCtr) = 0
            msParam(iCtr) = "PV"
            miRecordID(iCtr) = -1
            miLastX(iCtr) = -1
            milastY(iCtr) = -1
        Next
        ' miRecordID has nine entries: 0 to 7 for the loops and 8 for the graph-settings row. -1
        ' means no stored row yet, and a save updates only when the ID is above 0, otherwise it
        ' adds.
        miRecordID(8) = -1
    End Sub

    Private Sub frmTrend_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim foRenam As ChildFormEventArgs
        ' Only a new form is offered a rename on close. If the name changes, every assigned loop
        ' and the graph settings are saved under the new name and FormRenamed is raised. Otherwise
        ' only the graph settings are saved.
        If mbNewForm Then
            ' Need to rename form here
            If RenameView() Then
                SaveAllLoopsToDB()
                SaveGraphSettingsToDB()
                foRenam = New ChildFormEventArgs(msViewName)
                foRenam.BatchName = msDBName
                RaiseEvent FormRenamed(Me, foRenam)
            Else
                SaveGraphSettingsToDB()
            End If
        End If
        ' ParentNotify is raised on every close, whether the view was renamed or not.
        Dim foArgs As New ChildFormEventArgs("Trend Closing")
        foArgs.BatchName = msDBName
        RaiseEvent ParentNotify(Me, foArgs)

    End Sub

    Private Function RenameView() As Boolean
        Dim rm As New System.Resources.ResourceManager("TrendView.LangStrings", GetType(frmTrend).Assembly)
        Dim sName As String
        ' The dialog repeats until the name is not used by any other trend view in this batch or
        ' recipe.
        Do
            Using oRenFrm As New frmRenameView
            With oRenFrm
                .Viewname = msViewName
                .ShowDialog()
                sName = .Viewname
            End With
            End Using
            If Me.IsViewnameUsed(sName) = True Then
                MsgBox(sName & " is already used as a trend view name in this " & msDBType & ".  Please enter a unique name.", , "MellaVia Trend View")
            Else
                Exit Do
            End If
        Loop
        ' A blank or unchanged name returns False, so the caller does not treat it as a rename.
        If sName = "" Then
            Return False
        Else
            If sName <> msViewName Then
                msViewName = sName
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Private Sub frmTrend_Load(ByVal sender As System.Object, _
                             ByVal e As System.EventArgs) _
    Handles MyBase.Load
        '
        ' Main Form Initialization Routine
        '
        Dim iCtr As Integer

        Me.Cursor = Cursors.Arrow
        picGraph.Cursor = Cursors.Arrow


        ' Set up the loop buttons
        For iCtr = 0 To 7

            moLpBtn(iCtr).FlatStyle = FlatStyle.Flat
            moLpBtn(iCtr).Text = ""
            ' Make pv, sp and output text boxes read only
            moPVTxt(iCtr).ReadOnly = True
            moSPTxt(iCtr).ReadOnly = True
            moOUTxt(iCtr).ReadOnly = True


        Next

        ' Size the form
        Me.Width = 620
        Me.Height = 410
        cmbSpan.SelectedIndex = 2
        cmbTmMode.SelectedIndex = 0
        If mbReportMode = True Then
            btnEvent.Visible = False
            btnClose.Width = 70
            btnClose.Text = "Close"
            btnClose.Image = picClose.Image
        End If
        RefreshLoopButtons()
        Me.Refresh()
        Me.Timer1.Interval = 100
        Me.Timer1.Enabled = True
    End Sub

    Private Function GetLastEFTReset() As Date
        ' Return the date that the batch started.
        ' Also set the start time for reporting purposes
        ' this is the logstart time or the starttime of the first "START" in the eft.
        Dim oRow As DataRow
        Dim oTbl As DataTable
        Dim oStart As Date

        ' Without a database object the current time is returned and mdLogStartTime is not set.
        If moDB Is Nothing Then
            Return Date.Now
        End If
        ' the table is ordered by starttime so read the last record.

        Try
            oTbl = New DataTable
            Dim Tr As SqlInformation = moDB.GetDb(False, oTbl, msDBName, "EFT")

            ' get the first record. (index 0)
            ' this is the batch start time
            oRow = oTbl.Rows(0)
            If IsDate(oRow.Item("StartTime")) Then
                mdLogStartTime = oRow.Item("StartTime")
            Else
                mdLogStartTime = Date.Now
            End If
            ' get the reset time from the last record
            oRow = oTbl.Rows(oTbl.Rows.Count - 1)
            If IsDate(oRow.Item("StartTime")) Then
                oStart = oRow.Item("StartTime")
            Else
                oStart = Date.Now
            End If
        Catch ex As Exception
            MsgBox("Error in ReadLastEFTTReset")
            oStart = Date.Now
        End Try
        Return oStart
    End Function

    Private Sub ReadTrendConfig()
        '
        ' Read TrendConfig info
        '

        ' get start and end time from database
        ' these can be edited using btnEvent
        Dim moldcurplace As Object
        Dim miTmp As Integer = 0
        Dim iLoopNum As Integer
        Dim iLoopID As Integer
        Dim oRow() As DataRow
        Me.Cursor = Cursors.WaitCursor
        moldcurplace = picGraph.Cursor

        If moDB Is Nothing Then
            moDB = New DatabaseSetup(moErrLog)
        End If
        If moDB Is Nothing Then
            Return
        End If
        If msDBType = "Batch" Then

            ' read eft for batchstart time
            Try
                ' read the deepest level of resets.
                ' time that the first reset began.
                mdBatchStartTime = GetLastEFTReset()
                Dim oTbl As New DataTable
                Dim Tr As SqlInformation = moDB.GetDb(False, oTbl, msDBName, "EFT")
                Dim oRow1 As DataRow
                oRow1 = oTbl.Rows(oTbl.Rows.Count - 1)
                If IsDate(oRow1.Item("EndTime")) Then
                    ' An EndTime on or before 1/1/1800 counts as not ended. A later EndTime marks
                    ' the batch ended and hides btnEvent.
                    If oRow1.Item("EndTime") > CDate("1/1/1800") Then
                        mbBatchEnded = True
                        btnEvent.Visible = False
                    End If
                End If
            Catch ex As Exception
                If (moErrLog IsNot Nothing) Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in ReadTrendConfig - GetEFTStart - " & ex.ToString)
                End If
            End Try
        Else
            mdBatchStartTime = Date.Now
        End If
        ' mbRecipeInUse is set here, and ReadOnlyMode depends on it when read-only is switched
        ' off.
        If msDBType = "Recipe" Then
            miRecipeID = GetRecipeID()
            mbRecipeInUse = GetRecipeInUse()
            If mbRecipeInUse = True Then
                mbReadOnly = True
                txtViewEnd.Enabled = False
                txtViewStart.Enabled = False
                HScrollBar1.Enabled = False
                cmbTmMode.Enabled = False
            Else
                txtViewEnd.Enabled = True
                txtViewStart.Enabled = True
                HScrollBar1.Enabled = True
                cmbTmMode.Enabled = True
            End If
        Else
            miRecipeID = 0
        End If
        moLpTbl = New DataTable
        If msDBType = "Batch" Then
            If mbReportMode Then
                Dim Tr As SqlInformation = moDB.GetDb(True, moLpTbl, msDBName, "Loops")
            Else
                Dim Tr As SqlInformation = moDB.GetDb(False, moLpTbl, msDBName, "Loops")
            End If

        Else
            Dim Tr As SqlInformation = moDB.GetDb(miRecipeID, moLpTbl, "RecipeDatabase", "Loops")
        End If


        moTrTbl = New DataTable
        If msDBType = "Batch" Then
            Dim Tr As SqlInformation = moDB.GetDb(False, moTrTbl, msDBName, "Trend")
        Else
            Dim Tr As SqlInformation = moDB.GetDb(miRecipeID, moTrTbl, "RecipeDatabase", "Trend")

        End If
        'Table name is "trend" in recipe database


        Try

            oRow = moTrTbl.Select("TrendID = '" & miTrendID & "'")

            ' look for each trendid
            If oRow.Length > 0 And (mbReportMode = False Or mbNewTrendView = False) Then
                For iLoopNum = 0 To oRow.Length - 1
                    miTmp = oRow(iLoopNum).Item("TrendPos")
                    ' get all
                    If miTmp >= 0 And miTmp < 8 Then
                        ' Store the default loops and colors from this DB

                        ' Store the loop name and use this to set loop numbers and default colors in this set of 8 loops.
                        iLoopID = oRow(iLoopNum).Item("LoopID")

                        Dim oLpRow() As DataRow = moLpTbl.Select("LoopID = '" & iLoopID & "'")
                        ' A trend row whose LoopID is no longer in the loop table leaves the
                        ' position blank.
                        If oLpRow.Length > 0 Then
                            ' set temp array with the loop indexes and the loop name.
                            miLoopID(miTmp) = iLoopID
                            msLpNames(miTmp) = oLpRow(0).Item("AliasName")
                            miRecordID(miTmp) = oRow(iLoopNum).Item("RecordID")

                            ' Get the Param, Format strings and display range values
                            msParam(miTmp) = oRow(iLoopNum).Item("Param")
                            msFormat(miTmp) = oRow(iLoopNum).Item("Format")
                            mfDispHigh(miTmp) = oRow(iLoopNum).Item("DisplayHigh")
                            mfDispLow(miTmp) = oRow(iLoopNum).Item("DisplayLow")
                            miDispColor(miTmp) = Color.FromName(oRow(iLoopNum).Item("Color"))
                        Else
                            msLpNames(miTmp) = ""
                        End If

                    ElseIf miTmp = 8 Then

                        ' Get the original time range into miViewStart and miViewEnd variables
                        ' These variables will be offset when the trend is offset
                        ' miTimeStart and  miTimeSpan store the current time range

                        If Not mbNewForm Then
                            If Not IsDBNull(oRow(iLoopNum).Item("TrendViewName")) Then
                                msViewName = oRow(iLoopNum).Item("TrendViewName")
                            Else
                                msViewName = "Trend View " & miTrendID
                            End If
                        End If

                        miRecordID(8) = oRow(iLoopNum).Item("RecordID")
                        miViewStart = oRow(iLoopNum).Item("StartTime")
                        miViewEnd = oRow(iLoopNum).Item("EndTime")
                        LabelTimeAxis()

                        ' set the combo box readout
                        Dim sTemp As String
                        Try
                            ' Integer division by 3600 turns the stored range into whole hours for
                            ' the span box. For example, 0 to 28800 gives "8", and any remainder
                            ' is dropped.
                            sTemp = (miViewEnd - miViewStart) \ 3600
                            cmbSpan.SelectedItem = sTemp
                        Catch ex As Exception

                            If (moErrLog IsNot Nothing) Then
                                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in ReadTrendConfig - SetSpan - " & ex.ToString)
                            End If
                        End Try
                        ' Set the show SP, OU switch for the whole trend.
                        If oRow(iLoopNum).Item("Param") = "False" Then
                            mbShowSPOU = False
                        Else
                            mbShowSPOU = True
                        End If
                        miAxisMode = oRow(iLoopNum).Item("DisplayHigh")
                        miTimeMode = oRow(iLoopNum).Item("DisplayLow")

                    End If
                Next

            End If

            SetFormTitle()
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in ReadTrendConfig - " & ex.ToString)
            End If
        End Try

        Me.Cursor = Cursors.Arrow
        picGraph.Cursor = moldcurplace
    End Sub

    Private Function IsViewnameUsed(ByVal Name As String) As Boolean

        Dim odata As New ArrayList

        If msDBType = "Batch" Then
            Dim Tr As SqlInformation = moDB.GetDb(odata, msDBName, "Trend")
        Else
            Dim Tr As SqlInformation = moDB.GetDb(odata, miRecipeID, "RecipeDatabase", "Trend")
        End If

        For i As Integer = 0 To odata.Count - 1
            Dim otmp As DbSetup.Trend = odata(i)

            ' The view's own TrendID is skipped, so keeping the current name is not reported as a
            ' clash.
            If otmp.TrendID <> miTrendID And otmp.TrendViewName = Name Then
                Return True
            End If

        Next
        Return False

    End Function


    Private Sub LpBtnClick(ByVal Index As Integer)
        '
        ' Public routine to call from other objects
        '
        Dim oDbInfo As DbSetup.SqlInformation

        Try
            '  set up the selections form
            Using frmSU As New frmSetup(moErrLog)
            ' populate it with the list of loops
            ' quick exit check for read only mode
            If mbReadOnly Then
                Exit Sub
            End If
            frmSU.Color = miDispColor(Index)
            frmSU.Format = msFormat(Index)
            frmSU.Max = mfDispHigh(Index)
            frmSU.Min = mfDispLow(Index)
            frmSU.Param = msParam(Index)

            ' The loop table is reloaded on every click, so the dialog lists the loops currently
            ' in the database.
            If Not moLpTbl Is Nothing Then
                moLpTbl.Clear()
            End If
            If msDBType = "Batch" Then
                If mbReportMode Then
                    oDbInfo = moDB.GetDb(True, moLpTbl, msDBName, "Loops")
                Else
                    oDbInfo = moDB.GetDb(False, moLpTbl, msDBName, "Loops")
                End If

            Else
                oDbInfo = moDB.GetDb(miRecipeID, moLpTbl, "RecipeDatabase", "Loops")
            End If

            If Not moLpTbl Is Nothing Then
                Dim rowLp As DataRow
                For Each rowLp In moLpTbl.Rows

                    frmSU.AddLoopsItem(rowLp.Item("AliasName"))

                Next
                ' add list of loops from Table, or local Listbox from the configfile.
            End If
            ' and current selection
            If msLpNames(Index) <> "" Then
                frmSU.LoopName = msLpNames(Index)
            Else
                frmSU.LoopName = "none"
            End If
            frmSU.ShowDialog()
            ' load the selections into the array
            ' calls subs passing index
            If frmSU.Cancel Then
                Exit Sub
            End If
            mbLoopChanged = True
            miDispColor(Index) = frmSU.Color
            msParam(Index) = frmSU.Param
            mfDispHigh(Index) = frmSU.Max
            mfDispLow(Index) = frmSU.Min
            msFormat(Index) = frmSU.Format

            ' get loop info.
            If frmSU.LoopName = "none" Or frmSU.LoopName = "" Then
                msLpNames(Index) = ""
                miLoopID(Index) = -1
                msParam(Index) = "PV"
                msFormat(Index) = "0.0"
                mfDispLow(Index) = 0
                mfDispHigh(Index) = 100
            Else
                msLpNames(Index) = frmSU.LoopName
                ' Outside report mode the LoopID is resolved by alias name in SaveLoopSettingsToDB
                ' and then re-read with the config. Report mode skips both, so the ID is looked up
                ' here from the loop table.
                If mbReportMode Then
                    If Not moLpTbl Is Nothing Then
                        Dim rowLp As DataRow
                        For Each rowLp In moLpTbl.Rows
                            If rowLp.Item("AliasName") = msLpNames(Index) Then
                                miLoopID(Index) = rowLp.Item("LoopID")
                                Exit For
                            End If
                        Next
                    End If
                End If  ' End of reportmode loop ID assignments.
            End If  ' else not none
            ' save changes
            SaveLoopSettingsToDB(Index)
            ' clean up graph settings need to remove bad trend record
            ' only remove if, there are no loops left.
            Dim bres As Boolean = False
            For i As Integer = 0 To 7
                If msLpNames(i) <> "" Then
                    bres = True
                    Exit For
                End If
            Next
            If bres = False Then RemoveGraphSettingsRecord()
            ' Re-reading the config picks up the RecordID of a newly added loop row, so the next
            ' save of this position updates it instead of adding another. In report mode nothing
            ' was saved, so the settings in memory are kept.
            If mbReportMode = False Then
                ' reload trend config 
                ReadTrendConfig()
            End If
            RefreshLoopButtons()
            Me.Refresh()
            picGraph.Focus()
            End Using

        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.LpBtnClick - " & ex.ToString)
            End If
        End Try
    End Sub

    Private Sub SaveLoopSettingsToDB(ByVal LpPos As Integer)
        ' grabs info from the form and stores in the db
        Dim oData As New DbSetup.Trend
        Dim oDbInfo As SqlInformation
        Dim oRow() As DataRow
        Dim oTbl As DataTable
        ' Report mode never writes loop settings, so report views leave the stored configuration
        ' unchanged.
        If mbReportMode = True Then
            ' still trying to read the loop settings
            ' but the Loop pos is getting corrupted and
            ' don't know why so I'm skipping the save.

            ' this attempt to save also sets the  settings back to the default
            ' which obviously hoses the config
            Exit Sub
        End If
        ' Only loop positions 0 to 7 are saved here; position 8 is written by
        ' SaveGraphSettingsToDB.
        If LpPos < 0 Or LpPos > 7 Then Exit Sub

        oData.TrendID = miTrendID
        oData.TrendPOS = LpPos
        ' Store the loop ID so that it appears in the trend graph
        ' If testing or report then we will be switching back to the recipe config here.
        oData.RecipeID = miRecipeID
        oData.Color = miDispColor(LpPos).Name
        oData.DisplayHigh = mfDispHigh(LpPos)
        oData.DisplayLow = mfDispLow(LpPos)
        oData.Param = msParam(LpPos)
        oData.Format = msFormat(LpPos)
        oData.TrendViewName = msViewName

        ' get loopID from the openaion database based on the text in the button
        If msLpNames(LpPos) = "" Then
            ' check in case no configuration was done at that position

            ' delete record corrosponding to this position.
            Try
                If miRecordID(LpPos) > 0 Then
                    oData.RecordID = miRecordID(LpPos)
                    If msDBType = "Batch" Then
                        moDB.DeleteDb(oData, msDBName, "Trend")
                    Else
                        moDB.DeleteDb(oData, "RecipeDatabase", "Trend")
                    End If
                    miRecordID(LpPos) = -1
                End If
            Catch ex As Exception
                If (moErrLog IsNot Nothing) Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in SaveLoop - Delete record - " & ex.ToString)
                End If
            End Try
        Else

            ' the loop ID should have gotten stored in mpiLoop before this.
            'find the loop that matches this loop name in the table and get the ID
            If (moLpTbl Is Nothing) Then
                If (moErrLog IsNot Nothing) Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "No loop table object in SaveLoopSettings ")
                End If
                Exit Sub
            End If
            ' Single quotes are doubled so that an alias containing one does not break the Select
            ' filter. The first row with a matching alias supplies the LoopID.
            oRow = moLpTbl.Select("AliasName = '" & msLpNames(LpPos).Replace("'", "''") & "'")
            If oRow.Length > 0 Then
                oData.LoopID = oRow(0).Item("LoopID")
            Else
                If (moErrLog IsNot Nothing) Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Selected loop not in table in SaveLoopSettings ")
                End If
                Exit Sub
            End If

            ' loopid has been stored in the data object
            Try
                If msDBType = "Batch" Then
                    If miRecordID(LpPos) > 0 Then
                        oData.RecordID = miRecordID(LpPos)
                        oDbInfo = moDB.UpdateDb(oData, msDBName, "Trend")
                    Else
                        oDbInfo = moDB.AddDb(oData, msDBName, "Trend")
                    End If
                Else
                    If miRecordID(LpPos) > 0 Then
                        oData.RecordID = miRecordID(LpPos)
                        oDbInfo = moDB.UpdateDb(oData, "RecipeDatabase", "Trend")
                    Else
                        oDbInfo = moDB.AddDb(oData, "RecipeDatabase", "Trend")
                    End If
                End If
            Catch ex As Exception
                If (moErrLog IsNot Nothing) Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in SaveLoopSettingsToDB - Save - " & ex.ToString)
                End If
            End Try
        End If


    End Sub

    Private Sub SaveAllLoopsToDB()
        Dim iCtr As Integer

        ' Save the loop settings of each configured loop
        For iCtr = 0 To 7
            If msLpNames(iCtr) <> "" Then
                SaveLoopSettingsToDB(iCtr)
            End If
        Next
    End Sub
    Private Sub SaveGraphSettingsToDB()
        ' grabs info for the graph from the form and stores in the db
        Dim oData As New DbSetup.Trend
        Dim oDbInfo As SqlInformation
        Dim oRow As DataRow
        If mbReportMode = True Then
            ' do nothing, no change to stored configuration when in report mode
            Exit Sub
        End If
        If moLpTbl Is Nothing Then
            Exit Sub
        End If
        oData.TrendID = miTrendID
        oData.RecipeID = miRecipeID
        oData.DisplayLow = miTimeMode
        oData.DisplayHigh = miAxisMode
        If mbShowSPOU = True Then
            oData.Param = "True"
        Else
            oData.Param = "False"
        End If

        oData.StartTime = miViewStart
        oData.EndTime = miViewEnd
        ' Position 8 is the graph-settings row, not a loop. Its fields are reused: DisplayLow
        ' holds miTimeMode, DisplayHigh holds miAxisMode, Param holds "True" or "False" for the
        ' SP/OU switch, and StartTime/EndTime hold the view range. ReadTrendConfig reads them back
        ' the same way.
        oData.TrendPOS = 8
        oData.Format = ""
        oData.Color = ""
        oData.TrendViewName = msViewName
        ' mark which loop is present.
        ' get loopID from the openaion database based on the text in the button
        Try
            oRow = moLpTbl.Rows(0)
            oData.LoopID = oRow.Item("LoopID")
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in SaveGraphSettings get LoopID - " & ex.ToString)
            End If
            Exit Sub
        End Try
        Try
            If msDBType = "Batch" Then
                If miRecordID(8) > 0 Then
                    oData.RecordID = miRecordID(8)
                    oDbInfo = moDB.UpdateDb(oData, msDBName, "Trend")
                Else
                    oDbInfo = moDB.AddDb(oData, msDBName, "Trend")
                End If
            Else
                If miRecordID(8) > 0 Then
                    oData.RecordID = miRecordID(8)
                    oDbInfo = moDB.UpdateDb(oData, "RecipeDatabase", "Trend")
                Else
                    oDbInfo = moDB.AddDb(oData, "RecipeDatabase", "Trend")
                End If
            End If

        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in SaveGraphSettingsToDB - Save - " & ex.ToString)
            End If
        End Try
        ' AddDb does not write the new RecordID back into miRecordID(8). The config is read again
        ' to pick it up, otherwise the next save would add a second settings row instead of
        ' updating this one.
        ReadTrendConfig()

    End Sub

    Private Sub RemoveGraphSettingsRecord()
        ' If the user deletes all the loops then this record can stay
        ' and this routine can go away.
        ' markes time axis settings as deleted in the trend database
        Dim oData As New DbSetup.Trend
        If mbReportMode = True Then
            ' do nothing, no change to stored configuration when in report mode
            Exit Sub
        End If
        ' In report mode the stored row is kept. Otherwise it is deleted only if a RecordID above
        ' 0 is known.
        If msDBType = "Batch" Then
            If miRecordID(8) > 0 Then
                oData.RecordID = miRecordID(8)
                moDB.DeleteDb(oData, msDBName, "Trend")
            End If
        Else
            If miRecordID(8) > 0 Then
                oData.RecordID = miRecordID(8)
                moDB.DeleteDb(oData, "RecipeDatabase", "Trend")
            End If
        End If
        miRecordID(8) = -1

    End Sub
#End Region

End Class
