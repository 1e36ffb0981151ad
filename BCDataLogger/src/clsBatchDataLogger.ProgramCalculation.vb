Imports DbSetup

Partial Public Class clsBatchDataLogger

    ' Seconds between two runs of the batch's programs.
    Private Const CalcInterval As Integer = 5
    ' The loop output blocks, the roots of evaluation.
    Private ReadOnly Outputs() As String = {"SetPt", "PGain", "IGain", "Mode", "UserLp"}

    ''' <summary>
    ''' Runs the batch's programs every CalcInterval seconds: loads the Program rows, the globals
    ''' and the statics, snapshots the current status, evaluates each active loop output block
    ''' (SetPt, PGain, IGain, Mode, UserLp) and sends its value to its loop. Each block's Value
    ''' and ErrorText are saved for the program editor.
    ''' </summary>
    Private Sub ProgramCalculationThread()
        Dim arl As ArrayList
        Dim dr As DataRow
        Dim LpID As Integer
        Dim ProgObj As Program

        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Do While mbRunProgCalc
            If DateDiff(DateInterval.Second, mdLastCalcTime, Date.Now) < CalcInterval Then
                System.Threading.Thread.Sleep(200)
                Continue Do
            End If
            mdLastCalcTime = Date.Now
            Try
                moProgArr = New ArrayList
                moDB.GetDb(moProgArr, msDBName, "Program")
                If Not moProgArr.Cast(Of Program).Any(Function(p) p.Active And Array.IndexOf(Outputs, p.Element) >= 0) Then Continue Do
                arrGlobals = New ArrayList
                moDB.GetDb(arrGlobals, msDBName, "GlobalVariables")
                arrStatics = New ArrayList
                moDB.GetDb(arrStatics, msDBName, "StaticVariables")
                arl = New ArrayList
                moDB.GetDb(arl, msDBName, "EFT")
                If arl.Count > 0 Then mdBatchStartTime = CType(arl(arl.Count - 1), EFT).StartTime
                mfSnapEFT = (Date.Now - mdBatchStartTime).TotalHours

                moCSMutex.WaitOne()
                Try
                    moSnapPV.Clear() : moSnapSP.Clear() : moSnapOU.Clear() : moSnapPGain.Clear()
                    moSnapIGain.Clear() : moSnapMode.Clear() : moSnapNames.Clear()
                    For Each dr In moCurrStat.Rows
                        LpID = dr("LoopID")
                        moSnapNames(LpID) = dr("Loop Name").ToString
                        If dr("Quality") <> "Good" Then Continue For
                        moSnapPV(LpID) = dr("PV")
                        moSnapSP(LpID) = dr("SP")
                        moSnapOU(LpID) = dr("Output")
                        If IsNumeric(dr("Proportional")) Then moSnapPGain(LpID) = dr("Proportional")
                        If IsNumeric(dr("Integral")) Then moSnapIGain(LpID) = dr("Integral")
                        If IsNumeric(dr("ControlMode")) Then moSnapMode(LpID) = dr("ControlMode")
                    Next
                Finally
                    moCSMutex.ReleaseMutex()
                End Try

                For Each ProgObj In moProgArr
                    If Not mbRunProgCalc Then Exit For
                    If Not ProgObj.Active Or ProgObj.LoopID1 Is Nothing Or Array.IndexOf(Outputs, ProgObj.Element) < 0 Then Continue For
                    Try
                        EvalProgElement(ProgObj)
                    Catch ex As Exception
                        ProgObj.Value = Nothing
                        ProgObj.ErrorText = ex.Message
                    End Try
                    If ProgObj.Value IsNot Nothing Then
                        Select Case ProgObj.Element
                            Case "SetPt" : ChangeSetpoint(ProgObj.LoopID1, ProgObj.Value)
                            Case "PGain" : ChangePGain(ProgObj.LoopID1, ProgObj.Value)
                            Case "IGain" : ChangeIGain(ProgObj.LoopID1, ProgObj.Value)
                            Case "Mode" : ChangeCntrlMode(ProgObj.LoopID1, ProgObj.Value)
                            Case "UserLp" : SetUserLoop(ProgObj.LoopID1, ProgObj.Value)
                        End Select
                    End If
                    moDB.UpdateDb(ProgObj, msDBName, "Program")
                Next
            Catch ex As Exception
                If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ProgramCalculationThread - " & ex.ToString)
            End Try
        Loop
    End Sub

    ' A user loop has no controller: its value is its PV in the current status table.
    Private Sub SetUserLoop(ByVal LoopID As Integer, ByVal Value As Single)
        moCSMutex.WaitOne()
        Try
            For Each dr As DataRow In moCurrStat.Select("LoopID = '" & LoopID & "'")
                dr("PV") = Value
                dr("Time Stamp") = Date.Now
                dr("Quality") = "Good"
            Next
        Finally
            moCSMutex.ReleaseMutex()
        End Try
    End Sub

End Class
