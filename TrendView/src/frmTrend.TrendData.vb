Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

Private Sub BuildTrendDataTable2(ByRef dtTrend As DataTable)
    'Builds a data table by using data from the SQLDB
    'Output will be on the form: Datetime, PV1, SP1, OU1, PV2, SP2, OU2...
    'This will be a bit slow, since we will be reading and merging up to 24 data tables
    If msDBType <> "Batch" Then Exit Sub
    If moDB Is Nothing Then Exit Sub

    Dim dcPK() As DataColumn
    Dim dtDistinctTimeStamps As DataTable        'A table containing a single column of all distinc datetimes
    Dim dtAllData As DataTable                   'A table containing all the data in the DataLog table
    Dim sColName As String
    Dim sParam As String
    Dim sFieldList As String
    Dim sel As IEnumerable(Of DataRow)

    'Make sure we start with a new table
    dtTrend = Nothing

    Try
        Dim r As Integer
        Dim iSelList As Integer
        Dim sWhereClause As String
        Dim sinfo As DbSetup.SqlInformation

        'Initiallize the temporary data tables
        dtDistinctTimeStamps = New DataTable
        dtAllData = New DataTable
        ReDim dcPK(0)

        'Prepare the SQL statement
        Dim dStartTime As Date          'Start time of the batch
        Dim dEndTime As Date            'Stop time of the batch
        ' View start and end are second offsets from batch start.
        dEndTime = DateAdd(DateInterval.Second, miViewEnd, mdBatchStartTime)
        dStartTime = DateAdd(DateInterval.Second, miViewStart, mdBatchStartTime)

        'If the batch is still running, this will pull in some data before the first calc.
        'if we do not create a datatable a merge into dtTrend results in an "object not set to instance of object"
        sFieldList = "Select DataLog.LoopID,DataLog.Datetime,DataLog.Setpoint,DataLog.PV,DataLog.Output"
        ' Appending to an unassigned String treats it as empty, so the clause starts with " from".
        sWhereClause = sWhereClause & " from DataLog where DataLog.Datetime >= '" & dStartTime & "'"
        sWhereClause = sWhereClause & " and DataLog.Datetime <= '" & dEndTime & "'"
        'Add the loop ID's to the where clause
        sWhereClause = sWhereClause & " and LoopID  in ("
        iSelList = 0
        For r = 0 To 7
            ' Only slots with both a name and a positive ID are queried. The loop below uses the
            ' same test, so queried loops and built columns match.
            If msLpNames(r) <> "" And miLoopID(r) > 0 Then
                If iSelList <> 0 Then sWhereClause = sWhereClause & ","
                sWhereClause = sWhereClause & "'" & miLoopID(r) & "'"
                iSelList += 1
            End If
        Next
        If iSelList = 0 Then Exit Sub 'No loops selected for trending
        sWhereClause = sWhereClause & ")"
        sinfo = moDB.GetDb(sFieldList & sWhereClause, dtAllData, msDBName)
        ' Leaves dtTrend as Nothing, so callers must check for Nothing before plotting.
        If dtAllData.Rows.Count <= 0 Then Exit Sub 'No data in the selected time range

        'Creating a table containing all the dinstinct time stamps
        dtDistinctTimeStamps = SelectDistinct("TimeStamp", dtAllData)

        'Copy to output data table
        dtTrend = dtDistinctTimeStamps.Copy
        dcPK(0) = New DataColumn
        dcPK(0) = dtTrend.Columns("Datetime")
        ' Keying both tables on Datetime makes Merge match rows by timestamp and add value
        ' columns, rather than append new rows. Timestamps with no sample for a loop get DBNull in
        ' that loop's columns.
        dtTrend.PrimaryKey = dcPK

        'Step through all loops
        For i As Integer = 0 To 7
            If msLpNames(i) <> "" And miLoopID(i) > 0 Then
                ' The join keeps only this loop's rows at the thinned timestamps. The query runs
                ' again each time sel is read.
                sel = From r2 In dtAllData Join r3 In dtDistinctTimeStamps On r2.Item("Datetime") Equals r3.Item("Datetime") Where r2.Item("LoopID") = miLoopID(i) _
                        Select r2
                'Build output column name for current loop
                For j As Integer = 0 To 2
                    If j = 1 Then
                        sParam = "Setpoint"
                        sColName = msLpNames(i) & "_SP"
                    ElseIf j = 2 Then
                        sParam = "Output"
                        sColName = msLpNames(i) & "_OU"
                    Else
                        sParam = "PV"
                        sColName = msLpNames(i) & "_PV"
                    End If
                    ' A failure on one loop and parameter is logged, and the remaining columns are
                    ' still built.
                    Try
                        If dtDistinctTimeStamps.Rows.Count > 0 Then
                            If sel.Any Then
                                Dim dtTemp As New DataTable
                                dtTemp = sel.CopyToDataTable
                                'Remove unwanted columns
                                dtTemp.Columns.Remove("LoopID")
                                If sParam = "PV" Then
                                    dtTemp.Columns.Remove("Setpoint")
                                    dtTemp.Columns.Remove("Output")
                                ElseIf sParam = "Setpoint" Then
                                    dtTemp.Columns.Remove("PV")
                                    dtTemp.Columns.Remove("Output")
                                ElseIf sParam = "Output" Then
                                    dtTemp.Columns.Remove("PV")
                                    dtTemp.Columns.Remove("Setpoint")
                                End If
                                dcPK(0) = dtTemp.Columns(0)
                                ' If one loop has two rows with the same Datetime, setting the key
                                ' throws. That parameter is then skipped and logged by the inner
                                ' handler.
                                dtTemp.PrimaryKey = dcPK
                                ' After the removals only Datetime and the chosen value remain, so
                                ' column 1 is the value. Renaming it to "<loop>_PV", "_SP" or
                                ' "_OU" keeps merges from different loops and parameters in
                                ' separate columns instead of overwriting one another.
                                dtTemp.Columns(1).ColumnName = sColName
                                'Merge temp table into output table
                                dtTrend.Merge(dtTemp, False, MissingSchemaAction.Add)
                            End If
                        End If
                    Catch ex As Exception
                        If moErrLog IsNot Nothing Then
                            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.BuildTrendTable2 - " & ex.ToString)
                        End If
                    End Try
                Next
            End If
        Next
    Catch ex As Exception
        MsgBox(ex.ToString & " Stack Trace: " & ex.StackTrace)
    End Try
End Sub 'BuildTrendDataTable2()
Private Function ColumnEqual(ByVal A As Object, ByVal B As Object) As Object
    ' Compares two values to see if they are equal.

    ' If both are Nothing, then they are equal
    If A = Nothing And B = Nothing Then
        Return True
    End If
    ' If only one is Nothing, then they are not equal.
    If A = Nothing Or B = Nothing Then
        Return False
    End If
    ' Two Nothing values count as equal; otherwise A.Equals(B) decides. The result is a Boolean
    ' returned as Object.
    Return A.Equals(B)
End Function
Private Function SelectDistinct(ByVal TableName As String, ByVal SourceTable As DataTable) As DataTable
    'Filters out only like datetimes, to hopefully increase plotting speed
    Dim dt As DataTable
    Dim nLastSecond As Single
    Dim dt_last As Date
    Dim row As DataRow
    Dim row2 As DataRow
    Dim i As Integer
    Dim nDT As Integer
    Dim nDTsec As Integer

    nDT = miViewEnd - miViewStart   'Time range to plot in seconds
    ' Integer division. An 8 hour view (28800 s) gives 28, so kept rows are at least 29 s apart,
    ' or about 1000 points. Views shorter than 1000 s give 0, which still drops rows within the
    ' same second.
    nDTsec = nDT \ 1000             '(we would like ~1000 points, due to limited resolution)

    dt = New DataTable(TableName)
    dt.Columns.Add(SourceTable.Columns.Item("Datetime").ColumnName, SourceTable.Columns.Item("Datetime").DataType)

    ' Being earlier than any logged time, this makes sure the first row is always kept.
    dt_last = "1/1/2000"    'A date that has been passed a long time ago
    ' Spacing is measured against the previously kept row in the order rows arrive, so the ~1000
    ' point limit holds only for rows in ascending time.
    For i = 0 To SourceTable.Rows.Count - 1
        row = SourceTable.Rows(i)
        nLastSecond = DateDiff(DateInterval.Second, dt_last, CDate(row("Datetime")))
        If nLastSecond > nDTsec Then
            dt_last = CDate(row("Datetime"))
            row2 = dt.NewRow
            row2("Datetime") = dt_last
            dt.Rows.Add(row2)
        End If
    Next

    Return dt

End Function 'SelectDistinct()
Private Sub BuildTrendDataTable(ByVal Index As Integer)
    'Builds a data table by using data from the SQLDB
    'Deprecated by sub builtTrendDataTable2
    If msDBType <> "Batch" Then Exit Sub
    ' Only the eight trend slots, 0 to 7, exist.
    If Index < 0 Or Index > 7 Then Exit Sub
    If moDB Is Nothing Then Exit Sub
    Try
        Dim dtBatchRec As DataTable
        Dim sWhereClause As String
        Dim loopID As Integer
        Dim sinfo As DbSetup.SqlInformation

        'Determine time range for this batch
        Dim dStartTime As Date
        Dim dEndTime As Date
        dStartTime = DateAdd(DateInterval.Second, miViewStart, mdBatchStartTime)
        dEndTime = DateAdd(DateInterval.Second, miViewEnd, mdBatchStartTime)

        'Prepare SQL query 
        loopID = miLoopID(Index)
        If loopID <= 0 Then Exit Sub        'Invalid loop ID. Forget about it
        sWhereClause = "LoopID = '" & loopID & "'"
        sWhereClause = sWhereClause & " And Datetime >= '" & dStartTime & "'"
        sWhereClause = sWhereClause & " And Datetime <= '" & dEndTime & "'"

        dtBatchRec = New DataTable
        ' Loads the whole DataLog table, then filters it in memory for this loop and time window.
        sinfo = moDB.GetDb(dtBatchRec, msDBName, "DataLog")
        Select Case Index
            Case 0
                moDataRows0 = Nothing
                moDataRows0 = dtBatchRec.Select(sWhereClause)
            Case 1
                moDataRows1 = Nothing
                moDataRows1 = dtBatchRec.Select(sWhereClause)
            Case 2
                moDataRows2 = Nothing
                moDataRows2 = dtBatchRec.Select(sWhereClause)
            Case 3
                moDataRows3 = Nothing
                moDataRows3 = dtBatchRec.Select(sWhereClause)
            Case 4
                moDataRows4 = Nothing
                moDataRows4 = dtBatchRec.Select(sWhereClause)
            Case 5
                moDataRows5 = Nothing
                moDataRows5 = dtBatchRec.Select(sWhereClause)
            Case 6
                moDataRows6 = Nothing
                moDataRows6 = dtBatchRec.Select(sWhereClause)
            Case 7
                moDataRows7 = Nothing
                moDataRows7 = dtBatchRec.Select(sWhereClause)
            Case Else
        End Select

    Catch ex As Exception
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.BuildTrendTable - " & ex.ToString)
        End If
    End Try
End Sub 'BuildTrendDataTable()
Private Sub PlotTrendData(ByVal Index As Integer, ByVal G As Graphics, ByVal R As Rectangle)
    Dim dr As DataRow
    Dim DataRows() As DataRow
    Dim dTmp As Single
    Dim HiScale As Single
    Dim LoScale As Single
    Dim fhgt As Single
    Dim DispLine As Pen
    Dim dDT As Single       'Delta Time in seconds
    Dim dTemp As Date
    Dim fwid As Single
    Dim x As Integer
    Dim y As Integer
    Dim lastX As Integer = -1
    'a0.2 start---
    Dim lastY As Integer = -1
    'a0.2 end

    Try
        Select Case Index
            Case 0
                DataRows = moDataRows0
            Case 1
                DataRows = moDataRows1
            Case 2
                DataRows = moDataRows2
            Case 3
                DataRows = moDataRows3
            Case 4
                DataRows = moDataRows4
            Case 5
                DataRows = moDataRows5
            Case 6
                DataRows = moDataRows6
            Case 7
                DataRows = moDataRows7
        End Select

        If DataRows Is Nothing Then Exit Sub
        If DataRows.Length = 0 Then Exit Sub

        DispLine = New Pen(miDispColor(Index))

        ' View top and bottom are in 1/100000 of the display span, both measured down from the
        ' top. With high 100, low 0, top 10000 and bottom 90000, the scale runs 90 down to 10.
        HiScale = mfDispHigh(Index) - (mfDispHigh(Index) - mfDispLow(Index)) * miViewTop / 100000
        LoScale = mfDispLow(Index) + (mfDispHigh(Index) - mfDispLow(Index)) * (1 - (miViewBot / 100000))

        fhgt = picGraph.ClientSize.Height - 1    'Height of the picture box
        fwid = picGraph.ClientSize.Width - 1     'width of picture box
        dDT = miViewEnd - miViewStart            'Time range in sec
        'for every point in datarows()
        For i As Integer = 0 To DataRows.Length - 1
            dr = DataRows(i)
            dTemp = CDate(dr.Item("Datetime"))
            'Get data value
            If msParam(Index) = "SP" Then
                dTmp = CSng(dr.Item("Setpoint"))
            ElseIf msParam(Index) = "OU" Then
                dTmp = CSng(dr.Item("Output"))
            Else
                dTmp = CSng(dr.Item("PV"))
            End If
            ' Out-of-range points clear lastY, so the next in-range point starts a new segment
            ' instead of joining across the gap.
            If dTmp > HiScale Then
                lastY = -1
                Continue For
            End If

            If dTmp < LoScale Then

                lastY = -1

                Continue For
            End If

            'Transform time and data value to pixel coordinates
            x = (DateDiff(DateInterval.Second, mdBatchStartTime, dTemp) - miViewStart) / dDT * fwid
            y = (HiScale - dTmp) / (HiScale - LoScale) * fhgt
            ' A new segment starts when time goes backwards or the gap exceeds both 1/60 of the
            ' width and 100 seconds' worth of pixels. At 600 px over 3600 s, that is more than
            ' 16.7 px, or about 100 s.
            If lastX < 0 Or x < lastX Or (x - lastX > fwid / 60 And x - lastX > 100 * fwid / dDT) Then 'a0.2
                G.DrawLine(DispLine, x, y, x, y)
                lastX = x
                lastY = y
            Else
                If lastY < 0 Then
                    G.DrawLine(DispLine, x, y, x, y)
                    lastX = x
                    lastY = y
                ElseIf (x > lastX) Then
                    G.DrawLine(DispLine, lastX, lastY, x, y)
                    lastX = x
                    lastY = y
                End If

            End If

        Next
        ' These hold the last in-range pixel, so AppendGraph continues the line from it. If no
        ' point was in range, both stay 0.
        miLastX(Index) = x       'a0.2 Make sure the we plot to last data point in append graph
        milastY(Index) = y       'a0.2

        DispLine.Dispose()

    Catch ex As Exception
        If DispLine IsNot Nothing Then
            DispLine.Dispose()
        End If

        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.PlotTrendData - " & ex.ToString)
        End If
    End Try
End Sub 'PlotTrendData()
Private Sub PlotTrendData2(ByVal Index As Integer, ByVal Param As String, ByVal TT As DataTable, ByVal G As Graphics, ByVal R As Rectangle)
    Dim dr As DataRow
    Dim DataRows() As DataRow
    Dim dTmp As Single
    Dim HiScale As Single
    Dim LoScale As Single
    Dim fhgt As Single
    Dim DispLine As Pen
    Dim nInc As Single
    Dim nnMax As Integer
    Dim DT As Single       'Delta Time in seconds
    Dim dTemp As Date
    Dim fwid As Single
    Dim x As Integer
    Dim y As Integer
    Dim lastX As Integer = -1
    Dim lastY As Integer = -1

    Try
        DataRows = TT.Select


        If DataRows Is Nothing Then Exit Sub
        If DataRows.Length = 0 Then Exit Sub

        DispLine = New Pen(miDispColor(Index))

        HiScale = mfDispHigh(Index) - (mfDispHigh(Index) - mfDispLow(Index)) * miViewTop / 100000
        LoScale = mfDispLow(Index) + (mfDispHigh(Index) - mfDispLow(Index)) * (1 - (miViewBot / 100000))

        fhgt = picGraph.ClientSize.Height - 1    'Height of the picture box
        fwid = picGraph.ClientSize.Width - 1     'width of picture box
        DT = miViewEnd - miViewStart            'Time range in sec

        'a0.2-- start
        If DataRows.Length > 1600 Then
            nnMax = 1600
            nInc = (DataRows.Length / 1600)
        Else
            nnMax = DataRows.Length
            nInc = 1
        End If
        'a0.2 end

        'for every point in datarows()
        For i As Integer = 0 To nnMax - 1
            dr = DataRows(i * nInc)
            dTemp = CDate(dr.Item("Datetime"))
            'Get data value
            If IsNumeric(dr.Item(Param)) Then

                dTmp = CSng(dr.Item(Param))


                If dTmp > HiScale Then
                    lastY = -1
                    Continue For
                End If

                If dTmp < LoScale Then
                    lastY = -1
                    Continue For
                End If

                'Transform time and data value to pixel coordinates
                x = (DateDiff(DateInterval.Second, mdBatchStartTime, dTemp) - miViewStart) / DT * fwid
                y = (HiScale - dTmp) / (HiScale - LoScale) * fhgt

                ' Here a gap only breaks the line when it exceeds a tenth of the width.
                If lastX < 0 Or x < lastX Or (x - lastX) > fwid / 10 Then
                    G.DrawLine(DispLine, x, y, x, y)
                    lastX = x
                    lastY = y

                ElseIf lastY < 0 Then
                    G.DrawLine(DispLine, x, y, x, y)
                    lastX = x
                    lastY = y
                ElseIf (x > lastX) Then
                    G.DrawLine(DispLine, lastX, lastY, x, y)
                    lastX = x
                    lastY = y
                End If
            End If
        Next
        miLastX(Index) = x       'Make sure the we plot to last data point in append graph
        milastY(Index) = y       'Make sure the we plot to last data point in append graph

        DispLine.Dispose()


    Catch ex As Exception
        If DispLine IsNot Nothing Then
            DispLine.Dispose()
        End If
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.PlotTrendData2 - " & ex.ToString)
        End If
    End Try


End Sub 'PlotTrendData2()
Private Sub AppendGraph()
    'Adds last dots in trenddisplay
    Dim dTmp As Single
    Dim HiScale As Single
    Dim LoScale As Single
    Dim DispLine As Pen
    Dim G As Graphics
    Dim DT As Single       'Delta Time in seconds
    Dim dTemp As Date
    Dim fwid As Single
    Dim fwid2 As Single
    Dim x As Integer
    Dim y As Integer

    Try
        ' Live points are placed at the wall clock time, not at a logged timestamp.
        dTemp = Date.Now
        ' In this method fwid holds the height and fwid2 the width.
        fwid = picGraph.ClientSize.Height - 1    'Height of the picture box
        fwid2 = picGraph.ClientSize.Width - 1    'width of picture box
        DT = miViewEnd - miViewStart            'Time range in sec

        ' A zero view span makes this conversion to Integer fail; the error is logged and drawing
        ' still runs.
        x = (DateDiff(DateInterval.Second, mdBatchStartTime, dTemp) - miViewStart) / DT * fwid2
        If x > fwid2 Then
            'Should we autoscroll?
            If mbAutoScroll = True Then
                'Yes, add new time range to the view
                miViewEnd = miViewStart + CInt(DT * 4 / 3)
                'Round to 1 hour
                miViewEnd = ((miViewEnd + 3599) \ 3600) * 3600
                SaveGraphSettingsToDB()
                LabelTimeAxis()
                picGraph.Refresh()
                Exit Sub
            End If
        Else
            ' Auto-scroll is switched back on whenever the current time is inside the view.
            mbAutoScroll = True
        End If
    Catch ex As Exception
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.AppendGraph - AutoScroll - " & ex.ToString)
        End If
    End Try

    Try
        'Set up/create graphics object
        G = picGraph.CreateGraphics

        For Index As Integer = 0 To 7
            If miLoopID(Index) > 0 Then
                DispLine = New Pen(miDispColor(Index))
                HiScale = mfDispHigh(Index) - (mfDispHigh(Index) - mfDispLow(Index)) * miViewTop / 100000
                LoScale = mfDispLow(Index) + (mfDispHigh(Index) - mfDispLow(Index)) * (1 - (miViewBot / 100000))

                If msParam(Index) = "SP" Then
                    dTmp = mfSP(Index)
                ElseIf msParam(Index) = "OU" Then
                    dTmp = mfOU(Index)
                Else
                    dTmp = mfCurVal(Index)
                End If
                If dTmp > HiScale Then
                    milastY(Index) = -1
                ElseIf dTmp < LoScale Then
                    milastY(Index) = -1
                Else
                    'Transform data value to pixel coordinates
                    y = (HiScale - dTmp) / (HiScale - LoScale) * fwid

                    ' This uses the same segment-break rule as PlotTrendData, so live and historic
                    ' lines join the same way.
                    If miLastX(Index) < 0 Or x < miLastX(Index) Or (x - miLastX(Index) > fwid2 / 60 And x - miLastX(Index) > 100 * fwid2 / DT) Then              'a0.2
                        G.DrawLine(DispLine, x, y, x, y)
                    ElseIf milastY(Index) < 0 Then
                        G.DrawLine(DispLine, x, y, x, y)
                    Else
                        G.DrawLine(DispLine, miLastX(Index), milastY(Index), x, y)
                    End If
                    ' The position is stored even when only a dot is drawn, so the next call
                    ' connects from here.
                    miLastX(Index) = x
                    milastY(Index) = y
                End If
                DispLine.Dispose()


            End If
        Next
        G.Dispose()


    Catch ex As Exception
        If DispLine IsNot Nothing Then
            DispLine.Dispose()
        End If
        If G IsNot Nothing Then
            G.Dispose()
        End If

        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.AppendGraph - Draw Lines" & ex.ToString)
        End If

    End Try

End Sub 'AppendGraph()
Private Sub UpdateStatus()
    'This will get the most resent PV, setpoint and output for the selected loops
    'and update the respective textboxes
    Dim LoopID As Integer
    Dim dr As DataRow

    Try
        'Clean up PV, SP, OU textbox, if loopID is not defined
        For i As Integer = 0 To 7
            ' Only negative IDs are cleared here; slots with ID 0 keep their last values.
            If miLoopID(i) < 0 Then
                'Clean up variables
                mfCurVal(i) = 0
                mfSP(i) = 0
                mfOU(i) = 0

                'Clean up displays
                moPVTxt(i).Text = ""
                moSPTxt(i).Text = ""
                moOUTxt(i).Text = ""
            End If
        Next

        'If Report Mode clear header display and Exit
        If mbReportMode = True Then
            For j As Integer = 0 To 7
                moPVTxt(j).Text = ""
                moSPTxt(j).Text = ""
                moOUTxt(j).Text = ""
            Next
            Exit Sub
        End If

        If moStatus Is Nothing Then Exit Sub

        'For each row in Status table
        For Each dr In moStatus.Rows
            LoopID = dr.Item("LoopID")
            For j As Integer = 0 To 7
                ' Every slot configured with this loop ID is updated, not only the first.
                If miLoopID(j) = LoopID Then
                    'Update status table for current loop and update textboxes
                    mfCurVal(j) = dr.Item("PV")
                    mfSP(j) = dr.Item("SP")
                    mfOU(j) = dr.Item("Output")
                    ' With a format suffix of ".00", a value of 3.456 shows as "3.46" and 0.5 as
                    ' ".50". Output always shows one decimal with a leading zero.
                    moPVTxt(j).Text = Format(mfCurVal(j), "###" & msFormat(j))
                    moSPTxt(j).Text = Format(mfSP(j), "###" & msFormat(j))
                    moOUTxt(j).Text = Format(mfOU(j), "##0.0")
                End If
            Next
        Next

    Catch ex As Exception
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.UpdateStatus - " & ex.ToString)
        End If
    End Try
End Sub 'UpdateStatus()
Private Sub AddEventDataLog(ByVal TimeStamp As Date)
    'a0.1 Saves the values in PV,SP and OU into the DataLog table if the data logging
    ' function is enabled.

    If msDBType <> "Batch" Then Exit Sub
    If moStatus Is Nothing Then Exit Sub

    Dim dl As DbSetup.DataLog
    Dim dr As DataRow

    'For each row in Status table
    For Each dr In moStatus.Rows
        ' Each row has its own handler, so one failed insert does not stop the rest.
        Try
            ' A row is stored only with a numeric LoopID, a numeric PV and a date in "Time Stamp".
            ' The stored Datetime is the TimeStamp argument, not the row's time.
            If IsNumeric(dr.Item("LoopID")) And IsNumeric(dr.Item("PV")) And IsDate(dr.Item("Time Stamp")) Then
                dl = New DbSetup.DataLog
                dl.LoopID = CDec(dr.Item("LoopID"))
                dl.Datetime = TimeStamp
                dl.PV = dr.Item("PV")
                If IsNumeric(dr.Item("SP")) Then
                    dl.SP = dr.Item("SP")
                End If
                If IsNumeric(dr.Item("Output")) Then
                    dl.Output = dr.Item("Output")
                End If
                If dr.Item("Mode") IsNot Nothing Then
                    dl.Mode = dr.Item("Mode")
                End If
                If dr.Item("Units") IsNot Nothing Then
                    dl.Units = dr.Item("Units")
                End If
                moDB.AddDb(dl, msDBName, "DataLog")

            End If
        Catch ex As Exception
            ' The message box is shown only when a logger is set.
            If moErrLog IsNot Nothing Then
                MsgBox("Error in Datalog - " & ex.ToString)
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.LogError, JalbeLia.JalbeLia.LogTargets.Logfile, "Error in frmTrend.AddEventDataLog - " & ex.ToString)
            End If
        End Try
    Next

End Sub 'AddEventDataLog()
End Class
