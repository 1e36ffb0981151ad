' Builds a multi-section Crystal report for one batch picked from a combo box. On load, the combo
' is filled from the Batch table of the recipe database, and a first main report is created. The
' Display button and the viewer's Refresh both run ReportPreparation. It throws away the main
' report and builds a new one, fills the header from the batch, EFT and recipe tables, and opens a
' DataLog form plus its settings dialog to get the time window and time format. It then fills each
' subreport in a fixed order and hands the result to the viewer. The Display methods share
' currentBatch.BatchName, dataLogForm and MainReport, and each one logs its own exceptions to the
' log file instead of rethrowing them.
Imports DbSetup
Imports JalbeLia
Imports GlobalVariables

Public Class FrmReport
    ''' <summary>
    ''' Created in Form1_Load after the logger, because its constructor takes the logger; every
    ''' table and query read on this form goes through it.
    ''' </summary>
    Private db As DatabaseSetup
    Private errorLogger As JalbeLia
    ''' <summary>
    ''' Only BatchName is used. ReportPreparation and the Display methods copy the combo's selected
    ''' value into it, and the event-log methods read it without reading the combo again.
    ''' </summary>
    Private currentBatch As New Batch
    ''' <summary>
    ''' Created once in Form1_Load so that the first ReportPreparation has an instance to dispose;
    ''' after that it is rebuilt on every preparation.
    ''' </summary>
    Public MainReport As CrystalReportMain
    ''' <summary>
    ''' Holds the Batch rows bound to the combo. ReportPreparation also searches it by name to get
    ''' column 2 (description) and column 3 (recipe id).
    ''' </summary>
    Public dtBatch As New DataTable
    ''' <summary>
    ''' Handed to each new DataLogFrm. The parameterless constructor sets it to en-US, and the other
    ''' constructor takes it from the caller.
    ''' </summary>
    Private culture As Globalization.CultureInfo
    ''' <summary>
    ''' Recreated on every ReportPreparation. Its time window (UserStartTime/UserEndTime), timeFrmt
    ''' and DatalogDisplayEFT are what the data-log sections use to filter and format times.
    ''' </summary>
    Private dataLogForm As DataLog.DataLogFrm
    Private gbls As GlobalVar

#Region "SETUP"
    ''' <summary>
    ''' Loads the batch list and creates the first main report. If any step throws, the remaining
    ''' steps are skipped and the exception is logged.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            errorLogger = New JalbeLia(Application.StartupPath & "\errorLogReports.txt", "Error", True) ' THE REPORT PROGRAM IS SHARING THE SAME ERROR LOG FILE WITH THE MELLAVIA PROGRAM
            db = New DatabaseSetup(errorLogger)
            db.GetDb(dtBatch, "RecipeDatabase", "Batch")
            ComboBoxBatchName.DataSource = dtBatch
            ComboBoxBatchName.DisplayMember = "BatchName"
            ComboBoxBatchName.ValueMember = "BatchName"

            ' Must exist before the first ReportPreparation, which disposes the current MainReport
            ' before creating a new one.
            MainReport = New CrystalReportMain

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReport.Form1_Load -  " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Used when the form runs on its own. It forces en-US as the thread culture, so date strings
    ''' such as the "1/1/1753 12:00:00 AM" comparisons below format in that pattern, and it marks
    ''' the globals as the Report type.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        Dim MyculInfo As New Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentCulture = MyculInfo
        culture = MyculInfo
        gbls = New GlobalVar
        gbls.MellaViaType = GlobalVariables.GlobalVar.Type.Report
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Used when the caller supplies the culture and globals. The thread culture is left untouched
    ''' here, so date-to-string results follow whatever culture the caller's thread already has.
    ''' </summary>
    Public Sub New(ByVal cultur As System.Globalization.CultureInfo, ByVal gbl As GlobalVariables.GlobalVar)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        culture = cultur  'ok if we use the thread we will create a new thread
        gbls = gbl
    End Sub
#End Region

#Region "PV DATA LOG PREPARATION"
    ''' <summary>
    ''' Fills the PV subreports. Each one shows the DateTime column plus up to eight data columns,
    ''' and the columns are spread across as many subreports as needed in table order.
    ''' </summary>
    Private Sub DisplayPVMain()
        Try
            Dim dt As DataTable
            Dim dtNew As New DataTable
            dataLogForm.DisplayPV(currentBatch.BatchName, dtNew)

            ' The type of the new time column follows the chosen display format, because it
            ' receives whatever DatalogDisplayEFT returns for that format. No column is added for
            ' any other timeFrmt value.
            If dataLogForm.timeFrmt = 2 Then ' in case of d:h:m:s add  of a datetime column
                dtNew.Columns.Add("DateTimeNew", GetType(Date))
            ElseIf dataLogForm.timeFrmt = 1 Then 'in case of hh:mm:ss add  of a string column
                dtNew.Columns.Add("DateTimeNew", GetType(String))
            ElseIf dataLogForm.timeFrmt = 0 Then ' in case of Minutes add a float column
                dtNew.Columns.Add("DateTimeNew", GetType(Single))
            End If

            ' Converts each raw DateTime into the display value before the raw column is dropped.
            For Each row As DataRow In dtNew.Rows
                row.Item("DateTimeNew") = dataLogForm.DatalogDisplayEFT(row.Item("DateTime"))
            Next
            ' A column that is part of the primary key cannot be removed, so the key is cleared
            ' before the raw DateTime column is swapped out.
            dtNew.PrimaryKey = Nothing 'avoid having a duplicate key column in the data grid
            dtNew.Columns.Remove("DateTime") 'remove the old datetime column
            dtNew.Columns("DateTimeNew").ColumnName = "DateTime" ' rename the new datetime column to datetime
            ' The binding loop below treats column 0 as the time axis (Loop0), so DateTime must
            ' sit first.
            dtNew.Columns("DateTime").SetOrdinal(0) ' place the datetime column in the first position

            dt = New DataTable
            Dim loopNumber As Integer = 0       'Variable  to calculate  the number of loops
            dt = dtNew
            If dt IsNot Nothing Then

                'set  data source
                MainReport.Database.Tables(0).SetDataSource(dt)

                ' Formula texts below are built as {tableName.ColumnName} against this table,
                ' which is the one that just received dt.
                Dim tableName As String = MainReport.Database.Tables(0).Name

                Dim formulaFieldsCount As Integer = MainReport.DataDefinition.FormulaFields.Count
                Dim CountOfColumnsInData As Integer = dt.Columns.Count
                Dim count As Integer = Math.Min(formulaFieldsCount, CountOfColumnsInData)
                ' Walks table columns by index and maps each range to a subreport: columns 0–8 go
                ' to the first, then every 8 columns to the next. loopNumber counts the position
                ' inside the current subreport (0 = DateTime, 1–8 = data slots) and wraps from 9
                ' back to 0.
                For col As Integer = 0 To 104

                    Dim subReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
                    Select Case col

                        ' The first range has nine columns because column 0 is the DateTime column
                        ' itself. Later ranges have eight, and their Loop0 is bound to DateTime
                        ' explicitly.
                        Case 0 To 8 ' SUBREPORT FOR  loop 1 to 8

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 1 to 8)")
                            Exit Select
                        Case 9 To 16 ' SUBREPORT FOR  loop 9 to 16
                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 9 to 16)")
                            Exit Select
                        Case 17 To 24 ' SUBREPORT FOR  loop 17 to 24

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 17 to 24)")
                            Exit Select
                        Case 25 To 32 ' SUBREPORT FOR  loop 25 to 32
                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 25 to 32)")
                            Exit Select
                        Case 33 To 40 ' SUBREPORT FOR  loop 33 to 40

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 33 to 40)")
                            Exit Select
                        Case 41 To 48 ' SUBREPORT FOR  loop 41 to 48

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 41 to 48)")
                            Exit Select
                        Case 49 To 56 ' SUBREPORT FOR  loop 49 to 56 

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 49 to 56)")
                            Exit Select
                        Case 57 To 64 ' SUBREPORT FOR  loop 57 to 64
                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 57 to 64)")
                            Exit Select
                        Case 65 To 72 ' SUBREPORT FOR  loop 65 to 72
                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 65 to 72)")
                            Exit Select
                        Case 73 To 80 ' SUBREPORT FOR  loop 73 to 80

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 73 to 80)")
                            Exit Select
                        Case 81 To 88 ' SUBREPORT FOR  loop 81 to 88

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 81 to 88)")
                            Exit Select
                        Case 89 To 96 ' SUBREPORT FOR  loop 89 to 96

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 89 to 96)")
                            Exit Select
                        Case 97 To 104 ' SUBREPORT FOR  loop 97 to 104

                            'open subreport 
                            subReport = MainReport.OpenSubreport("DataLog Process Values( Loops 97 to 104)")
                            Exit Select
                        Case Else
                            subReport = Nothing
                            Exit For

                    End Select

                    ' Columns that exist are bound. Past the table's end, only header labels are
                    ' blanked.
                    If col < dt.Columns.Count Then

                        Dim BindedColumnTags As Boolean = False ' check if it needs to bind the loop tag with the loop alias , if so need to remote the tag column

                        Dim bindUnusedTagColumn As String = dt.Columns(col).ColumnName
                        Dim bindunusedtaglocation As Integer = col
                        Dim dt_type As Type = Nothing


                        ' The data-type check only sets a flag that nothing later reads.
                        If loopNumber > 0 Then
                            dt_type = dt.Columns(bindunusedtaglocation).DataType ' check data type of column
                            If dt_type.Equals(GetType(Integer)) OrElse dt_type.Equals(GetType(Decimal)) OrElse dt_type.Equals(GetType(Single)) Then
                                BindedColumnTags = True ' need to remove tag from properties
                            End If 'if 
                        ElseIf loopNumber = 0 And col <> 0 Then

                            ' This is the first column of a later range (for example col 9, with
                            ' loopNumber back at 0). Loop0 of this subreport is bound to DateTime,
                            ' then loopNumber moves to 1 so the current column fills Loop1 instead
                            ' of being lost.
                            bindUnusedTagColumn = "DateTime"
                            ' bind with the first loop the datetime column of the table
                            Dim loopName As String = "Loop" & loopNumber
                            Dim formulaFieldDefinition As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                            formulaFieldDefinition = subReport.DataDefinition.FormulaFields(loopName)
                            If formulaFieldDefinition IsNot Nothing Then
                                formulaFieldDefinition.Text = "{" & tableName & "." & bindUnusedTagColumn & "}"
                            End If
                            loopNumber += 1
                            bindUnusedTagColumn = dt.Columns(col).ColumnName
                        End If 'if 


                        'Bind Loop and TagName
                        Dim columnName As String = "Loop" & loopNumber
                        ' Binds formula LoopN of the current subreport to the current column.
                        ' Example: col 10 is in the 9–16 range with loopNumber 2, so Loop2 =
                        ' {table.<name of column 10>}.
                        Dim fformulaFieldDefinition As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                        fformulaFieldDefinition = subReport.DataDefinition.FormulaFields(columnName)
                        If fformulaFieldDefinition IsNot Nothing Then
                            fformulaFieldDefinition.Text = "{" & tableName & "." & bindUnusedTagColumn & "}"
                        End If

                        ' Slot 0 is the time column and has no header label. Data slots get their
                        ' header text object colN set to the column's name.
                        If loopNumber > 0 Then
                            '_________________________________________________________________________________________
                            'RENAME COLs

                            Dim tagName As String = dt.Columns(col).ColumnName
                            Dim TextName As String = "col" & loopNumber
                            Dim textObject1 As CrystalDecisions.CrystalReports.Engine.TextObject
                            textObject1 = TryCast(subReport.ReportDefinition.ReportObjects(TextName), CrystalDecisions.CrystalReports.Engine.TextObject)
                            If textObject1 IsNot Nothing Then
                                textObject1.Text = tagName
                            End If
                        End If

                        'Report Title
                        Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject

                        ' The title is written on every bound column, so each subreport that
                        ' receives at least one column gets it.
                        reportTitle = TryCast(subReport.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
                        If reportTitle IsNot Nothing Then
                            reportTitle.Text = currentBatch.BatchName & ": Data Log Only PV Items Report"
                        End If


                    ElseIf loopNumber <> 0 Then

                        ' Past the last table column, the remaining colN headers of the current
                        ' subreport are cleared so they show no stale design-time text. Slot 0 is
                        ' skipped.
                        Dim LoopNumberToEmpty As Integer = loopNumber
                        Dim loopLabel As String = "col" & loopNumber
                        Dim LabeltoSetNull As CrystalDecisions.CrystalReports.Engine.TextObject

                        LabeltoSetNull = TryCast(subReport.ReportDefinition.ReportObjects(loopLabel), CrystalDecisions.CrystalReports.Engine.TextObject)
                        If LabeltoSetNull IsNot Nothing Then
                            LabeltoSetNull.Text = ""
                        End If
                        'Workaround to empty subreports with empty columns at the end of the table
                        If loopNumber = 8 Then col -= 1

                    End If

                    'increase loop 
                    loopNumber += 1
                    ' When the blanking reaches slot 8, col is also stepped back by one. The next
                    ' pass then repeats the same column with loopNumber 0, which does nothing, and
                    ' the following range starts again at col1. Example with 5 columns: cols 5–8
                    ' blank col5–col8, col 8 repeats, then cols 9–16 blank col1–col8 of the second
                    ' subreport.
                    If loopNumber = 9 Then loopNumber = 0 ' for the next subreport

                Next


            End If

            Dim FormulaSub As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
            ' Tells the main report how many columns the PV table has, DateTime included.
            FormulaSub = MainReport.DataDefinition.FormulaFields("CountOfLoops")
            FormulaSub.Text = (dt.Columns.Count).ToString

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReport.DFGeneralSetDataSource -  " & ex.ToString)
        End Try

    End Sub
#End Region

#Region "Display Trend"

    Private Sub ButtonDisplayTrend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDisplayTrend.Click
        Try
            ' Opens the trend viewer modally for the selected batch name. It does not depend on a
            ' report having been prepared.
            Dim TrendFrm As New TrendView.frmTrend(ComboBoxBatchName.SelectedValue, "Report", errorLogger)
            TrendFrm.ReadOnlyMode = False
            TrendFrm.ShowDialog()

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReport.ButtonDisplayTrend_Click -  " & ex.ToString)
        End Try

    End Sub

#End Region

#Region "Display Reports"
    Private Sub DisplayAlarmLog()
        Try
            Dim dt As New DataTable
            Dim query As String
            ' Each section re-reads the combo so that it works on the batch currently selected.
            currentBatch.BatchName = ComboBoxBatchName.SelectedValue
            ' Joins on LoopID to show loop alias names. Unlike the data-log sections, no time
            ' window is applied.
            query = " Select [DateTime],AliasName,[Activity],[Type],[Value],[Acknowledgedby] From AlarmLog, Loops Where AlarmLog.LoopID = Loops.LoopID"

            db.GetDb(query, dt, currentBatch.BatchName) ' Get alarm log 

            Dim onChildReportCtrl As CrystalDecisions.CrystalReports.Engine.ReportDocument
            ' The subreport name must match the one in the report design exactly; OpenSubreport
            ' looks it up by that string.
            onChildReportCtrl = MainReport.OpenSubreport("Batch Alarm Log")
            onChildReportCtrl.SetDataSource(dt)

            Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
            reportTitle = TryCast(onChildReportCtrl.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If reportTitle IsNot Nothing Then
                reportTitle.Text = currentBatch.BatchName & ": Alarm Log Report"
            End If

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.ButtonDisplayAll_Click -  " & ex.ToString)
        End Try
    End Sub

    Private Sub DisplayAllLoopParameter()
        Try
            Dim query As String
            Dim dt As New DataTable
            currentBatch.BatchName = ComboBoxBatchName.SelectedValue

            ' An end time equal to this value is treated as "no end set" (ReportPreparation shows
            ' the same value as "Batch Running"), so only the lower bound is applied. The string
            ' comparison only matches when the current culture formats dates in this en-US
            ' pattern.
            If dataLogForm.UserEndTime.ToString = "1/1/1753 12:00:00 AM" Then
                query = " Select [Datetime],AliasName,[Proportional],[Integral],[Derivative],[DeadBand],[Totalizer] From DataLog, Loops Where DataLog.LoopID = Loops.LoopID and DataLog.Datetime > '" & dataLogForm.UserStartTime.ToString & "'"
            Else
                ' Both bounds are exclusive. The times are inserted as quoted strings using the
                ' current culture's ToString format.
                query = " Select [Datetime],AliasName,[Proportional],[Integral],[Derivative],[DeadBand],[Totalizer] From DataLog, Loops Where DataLog.LoopID = Loops.LoopID and DataLog.Datetime < '" & dataLogForm.UserEndTime.ToString & "' and DataLog.Datetime > '" & dataLogForm.UserStartTime.ToString & "'"
            End If

            db.GetDb(query, dt, currentBatch.BatchName)

            ' Here the display time column is always a string, whatever timeFrmt is, unlike the PV
            ' section.
            dt.Columns.Add("DateTimeNew", Type.GetType("System.String"))
            For Each row As DataRow In dt.Rows
                row.Item("DateTimeNew") = dataLogForm.DatalogDisplayEFT(row.Item("DateTime"))
            Next
            dt.Columns.Remove("DateTime") 'remove the old datetime column
            dt.Columns("DateTimeNew").ColumnName = "DateTime" ' rename the new datetime column to datetime
            Dim loopDisplay As CrystalDecisions.CrystalReports.Engine.ReportDocument
            loopDisplay = MainReport.OpenSubreport("DataLog PI, DeadBand and Totalizer")
            loopDisplay.SetDataSource(dt)

            Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
            reportTitle = TryCast(loopDisplay.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If reportTitle IsNot Nothing Then
                reportTitle.Text = currentBatch.BatchName & ": DataLog PI, DeadBand and Totalizer"
            End If

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.ButtonDisplayLoopParameters_Click -  " & ex.ToString)
        End Try
    End Sub

    Private Sub DisplayAllItems()
        Try
            Dim query As String
            Dim dt As New DataTable
            currentBatch.BatchName = ComboBoxBatchName.SelectedValue

            ' Same time-window rule as DisplayAllLoopParameter, applied to setpoint, PV, output,
            ' mode and units.
            If dataLogForm.UserEndTime.ToString = "1/1/1753 12:00:00 AM" Then
                query = " Select [Datetime],AliasName,[Setpoint],[PV],[Output],[Mode],[Units] From DataLog, Loops Where DataLog.LoopID = Loops.LoopID and DataLog.Datetime > '" & dataLogForm.UserStartTime.ToString & "'"
            Else
                query = " Select [Datetime],AliasName,[Setpoint],[PV],[Output],[Mode],[Units] From DataLog, Loops Where DataLog.LoopID = Loops.LoopID and DataLog.Datetime < '" & dataLogForm.UserEndTime.ToString & "' and DataLog.Datetime > '" & dataLogForm.UserStartTime.ToString & "'"
            End If

            db.GetDb(query, dt, currentBatch.BatchName)

            dt.Columns.Add("DateTimeNew", Type.GetType("System.String"))
            For Each row As DataRow In dt.Rows
                row.Item("DateTimeNew") = dataLogForm.DatalogDisplayEFT(row.Item("DateTime"))
            Next
            dt.Columns.Remove("DateTime") 'remove the old datetime column
            dt.Columns("DateTimeNew").ColumnName = "DateTime" ' rename the new datetime column to datetime
            Dim allDataTAble As CrystalDecisions.CrystalReports.Engine.ReportDocument
            allDataTAble = MainReport.OpenSubreport("DataLog SP, PV, Output, Mode and Units")
            allDataTAble.SetDataSource(dt)

            Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
            reportTitle = TryCast(allDataTAble.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If reportTitle IsNot Nothing Then
                reportTitle.Text = currentBatch.BatchName & ": DataLog SP, PV, Output, Mode and Units"
            End If

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.ButtonDisplayAll_Click -  " & ex.ToString)
        End Try
    End Sub

    Private Sub DisplayEventLog()
        Try
            Dim eventLogTable As New DataTable
            ' Uses currentBatch.BatchName as set earlier in ReportPreparation rather than reading
            ' the combo, so it depends on being called after that assignment.
            db.GetDb(eventLogTable, currentBatch.BatchName, DbSetup.DatabaseSetup.DatabaseTables.EventLog.ToString)

            Dim eventLogDataTAble As CrystalDecisions.CrystalReports.Engine.ReportDocument
            eventLogDataTAble = MainReport.OpenSubreport("Batch Event Log")
            eventLogDataTAble.SetDataSource(eventLogTable)

            Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
            reportTitle = TryCast(eventLogDataTAble.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If reportTitle IsNot Nothing Then
                reportTitle.Text = currentBatch.BatchName & ": Event Log Report"
            End If


        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.ButtonDisplayAll_Click -  " & ex.ToString)
        End Try
    End Sub

    Private Sub DisplayUserDefinedEventLog()
        Try
            Dim eventLogTable As New DataTable
            ' Same pattern as DisplayEventLog, reading the user-defined event table of the batch.
            db.GetDb(eventLogTable, currentBatch.BatchName, DbSetup.DatabaseSetup.DatabaseTables.UserDefinedEventLog.ToString)

            Dim eventLogDataTAble As CrystalDecisions.CrystalReports.Engine.ReportDocument
            eventLogDataTAble = MainReport.OpenSubreport("User Defined Event Log")
            eventLogDataTAble.SetDataSource(eventLogTable)

            Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
            reportTitle = TryCast(eventLogDataTAble.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If reportTitle IsNot Nothing Then
                reportTitle.Text = currentBatch.BatchName & ": User Defined Event Log Report"
            End If

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.DisplayUserDefinedEventLog -  " & ex.ToString)
        End Try
    End Sub

    Private Sub ButtonDisplayReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDisplayReport.Click
        Try
            ' The message form is shown and repainted before the long, synchronous preparation on
            ' the UI thread; without Update it could stay unpainted until the work finished.
            Dim msgWait As New message("Please wait MellaVia is preparing your report...", 0, errorLogger)

            msgWait.Show()
            msgWait.Update()
            ReportPreparation()
            msgWait.Close()

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.ButtonDisplayReports_Click -  " & ex.ToString)
        End Try
    End Sub

    Private Sub ReportPreparation()
        Try
            ' The old report is disposed and a new one is created, so that bindings and text set
            ' during the previous run, such as blanked headers and formula texts, do not carry
            ' over.
            MainReport.Dispose()
            MainReport = New CrystalReportMain
            currentBatch.BatchName = ComboBoxBatchName.SelectedValue
            ' Single quotes are doubled so that a batch name containing an apostrophe still forms
            ' a valid filter. The code expects exactly one matching row at dr(0).
            Dim dr() As DataRow = dtBatch.Select("BatchName = '" & Replace(currentBatch.BatchName, "'", "''") & "'")
            Dim dt As New DataTable
            Dim recipeDr() As DataRow

            'Display Batch Name
            Dim BatchDisplay As CrystalDecisions.CrystalReports.Engine.TextObject
            BatchDisplay = TryCast(MainReport.ReportDefinition.ReportObjects("BatchName"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If BatchDisplay IsNot Nothing Then
                BatchDisplay.Text = currentBatch.BatchName
            End If

            'Display Batch Description
            Dim BatchDescription As CrystalDecisions.CrystalReports.Engine.TextObject

            BatchDescription = TryCast(MainReport.ReportDefinition.ReportObjects("Description"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If BatchDescription IsNot Nothing Then
                ' Column 2 of the Batch row is the description.
                BatchDescription.Text = dr(0).Item(2)
            End If

            'get Batch start and end  time 
            db.GetDb(dt, currentBatch.BatchName, DbSetup.DatabaseSetup.DatabaseTables.EFT.ToString)

            'Display Batch start time
            Dim BatchStartTime As CrystalDecisions.CrystalReports.Engine.TextObject
            BatchStartTime = TryCast(MainReport.ReportDefinition.ReportObjects("StartTime"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If BatchStartTime IsNot Nothing Then
                ' The EFT table of the batch supplies the start time in column 1 and the end time
                ' in column 2 of its first row.
                BatchStartTime.Text = dt.Rows(0).Item(1)
            End If


            'Display Batch End time
            Dim BatchEndTime As CrystalDecisions.CrystalReports.Engine.TextObject
            BatchEndTime = TryCast(MainReport.ReportDefinition.ReportObjects("EndTime"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If BatchEndTime IsNot Nothing Then
                ' An end time equal to this value means the batch has not finished yet.
                If dt.Rows(0).Item(2) = "1/1/1753 12:00:00 AM" Then
                    BatchEndTime.Text = "Batch Running"
                Else
                    BatchEndTime.Text = dt.Rows(0).Item(2)
                End If
            End If

            Dim dtRecipe As New DataTable
            db.GetDb(dtRecipe, "RecipeDatabase", DbSetup.DatabaseSetup.DatabaseTables.Recipe.ToString)

            'Check is the user deleted the recipe after batch has been ended  
            recipeDr = dtRecipe.Select("RecipeID = " & dr(0).Item(3))

            Dim Recipe As CrystalDecisions.CrystalReports.Engine.TextObject
            Recipe = TryCast(MainReport.ReportDefinition.ReportObjects("RecipeName"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If Recipe IsNot Nothing Then
                ' Recipes are looked up by the batch's recipe id (Batch column 3). A recipe marked
                ' "Recipe Deleted" in column 2 shows that marker instead of its name in column 1.
                If recipeDr(0).Item(2) = "Recipe Deleted" Then
                    Recipe.Text = "Recipe Deleted"
                Else
                    Recipe.Text = recipeDr(0).Item(1)
                End If
            End If

            Dim reportTitle As CrystalDecisions.CrystalReports.Engine.TextObject
            reportTitle = TryCast(MainReport.ReportDefinition.ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject)
            If reportTitle IsNot Nothing Then
                reportTitle.Text = currentBatch.BatchName & ": Report"
            End If

            If dataLogForm IsNot Nothing Then dataLogForm.Dispose()
            ' A new DataLog form is created for this batch and culture and then initialized. Every
            ' data-log section below reads its time window and format.
            dataLogForm = New DataLog.DataLogFrm(currentBatch.BatchName, False, False, "Batch", errorLogger, culture)
            dataLogForm.DataLogInitialize()
            Dim settings As New DataLog.SettingsFrm(currentBatch.BatchName, dataLogForm, errorLogger) ' get values from the time settings
            ' The modal settings dialog sets the time values on dataLogForm, so it must close
            ' before any section is filled.
            settings.ShowDialog()
            settings.Dispose()
            'get All items and display them
            DisplayAllItems()
            DisplayAllLoopParameter()
            DisplayAlarmLog()
            DisplayEventLog()
            DisplayUserDefinedEventLog()
            ' Runs last, after the other sections have set currentBatch.BatchName from the combo.
            ' The viewer gets MainReport only after all sections are filled.
            DisplayPVMain()
            'Display Report
            CrystalReportViewer1.ReportSource = MainReport

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "FrmReports.ReportPreparation -  " & ex.ToString)
        End Try
    End Sub

    Private Sub CrystalReportViewer1_ReportRefresh(ByVal source As System.Object, ByVal e As CrystalDecisions.Windows.Forms.ViewerEventArgs) Handles CrystalReportViewer1.ReportRefresh
        Try
            ' Refresh rebuilds the whole report, which includes showing the time settings dialog
            ' again.
            Dim msgWait As New message("Please wait while is report is refreshing...", 0, errorLogger)
            msgWait.Show()
            msgWait.Update()
            ReportPreparation()
            msgWait.Close()

        Catch ex As Exception
            errorLogger.LogEvent(JalbeLia.LogType.Exception, JalbeLia.LogTargets.Log_file, "CrystalReportViewer1_ReportRefresh -  " & ex.ToString)
        End Try
    End Sub

#End Region


End Class
