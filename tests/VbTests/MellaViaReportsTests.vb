Imports System.Windows.Forms
Imports DbSetup
Imports MellaViaReports

' 010's report tool under Xvfb: a batch made through the main window with logged rows, picked in
' FrmReport's list; Display Report fills the viewer of the Crystal Reports stand-in.
Public Class MellaViaReportsTests
    Implements IDisposable
    Private ReadOnly msTag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly msBatch As String = "MellaViaReportsB" & msTag
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "MellaViaReportsTests.log", "Test log "))
    Private mdStart As Date
    Private moMain As QuavovexMdiParent.frmMain

    ' The test's batch ends with it, so no later main window starts a logger for it.
    Public Sub Dispose() Implements IDisposable.Dispose
        moMain.StopBatch()
        moMain.Dispose()
    End Sub

    ' A running batch of a recipe with 9 loops, started two hours ago, each loop logged at
    ' minutes 1 to 3, with one alarm, one event and one user-defined event.
    Private Function MakeBatch() As QuavovexMdiParent.frmMain
        Dim frm As New QuavovexMdiParent.frmMain
        moMain = frm
        Assert.Equal("", frm.StartUp())
        Assert.Equal("", frm.NewRecipe("MellaViaReportsR" & msTag))
        Dim oRecipe As Recipe = frm.FindRecipe("MellaViaReportsR" & msTag)
        For i As Integer = 1 To 9
            moDB.AddDb(New Loops With {.LoopName = "Loop" & i, .AliasName = "L" & i, .RecipeID = oRecipe.RecipeID}, "RecipeDatabase", "Loops")
        Next
        Assert.Equal("", frm.NewBatch(msBatch, oRecipe.RecipeName))
        Dim oBatch As Batch = frm.FindBatch(msBatch)
        oBatch.Description = "Report test batch"
        moDB.UpdateDb(oBatch, "RecipeDatabase", "Batch")

        Dim arl As New ArrayList
        moDB.GetDb(arl, msBatch, "EFT")
        Dim oEFT As EFT = arl(0)
        mdStart = Now.Date.AddHours(Now.Hour).AddMinutes(Now.Minute).AddHours(-2)
        oEFT.StartTime = mdStart
        moDB.UpdateDb(oEFT, msBatch, "EFT")
        arl = New ArrayList
        moDB.GetDb(arl, msBatch, "Loops")
        For iMinute As Integer = 1 To 3
            For i As Integer = 0 To arl.Count - 1
                moDB.AddDb(New DbSetup.DataLog With {.LoopID = arl(i).LoopID, .Datetime = mdStart.AddMinutes(iMinute), .SP = 5, .PV = 10 * iMinute + i + 1, .Output = 50, .Mode = "Auto", .Units = "U", .Proportional = 1, .Integral = 2, .Derivative = 3, .Deadband = 4, .Totalizer = 0}, msBatch, "DataLog")
            Next
        Next
        moDB.AddDb(New AlarmLog With {.LoopID = arl(0).LoopID, .Type = "High", .Activity = "Set", .Datetime = mdStart.AddMinutes(2), .Value = 99, .AcknowledgeBy = "operator"}, msBatch, "AlarmLog")
        moDB.AddDb(New DbSetup.EventLog With {.TimeStamp = mdStart.AddMinutes(1), .Description = "Feed started", .Value = 7, .UserName = "operator", .Comments = "feed"}, msBatch, "EventLog")
        moDB.AddDb(New UserDefinedEventLog With {.TimeStamp = mdStart.AddMinutes(2), .UserName = "operator", .Comments = "sample taken"}, msBatch, "UserDefinedEventLog")
        Return frm
    End Function

    Private Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal sName As String) As T
        Return CType(frm.Controls.Find(sName, True)(0), T)
    End Function

    ' Picks the batch and clicks Display Report; the settings dialog gets the start typed (if any)
    ' in its h:mm:ss format, then OK. Returns the report as the viewer shows it, by section.
    Private Function DisplayReport(ByVal frm As FrmReport, ByVal sStart As String) As Dictionary(Of String, String())
        Dim cmb As ComboBox = Find(Of ComboBox)(frm, "ComboBoxBatchName")
        cmb.SelectedValue = msBatch
        Assert.Equal(msBatch, cmb.Text)
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 Dim settings As DataLog.SettingsFrm = Application.OpenForms.OfType(Of DataLog.SettingsFrm).FirstOrDefault
                                 If settings Is Nothing Then Exit Sub
                                 tmr.Stop()
                                 If sStart <> "" Then
                                     Find(Of RadioButton)(settings, "RadioButtonHHMMSS").Checked = True
                                     Dim txt As TextBox = Find(Of TextBox)(settings, "textBoxStartTime")
                                     txt.Text = sStart
                                     GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(txt, New Object() {EventArgs.Empty})
                                 End If
                                 Find(Of Button)(settings, "buttonOK").PerformClick()
                             End Sub
        tmr.Start()
        Find(Of Button)(frm, "ButtonDisplayReport").PerformClick()
        tmr.Dispose()

        Dim viewer As Control = Find(Of Control)(frm, "CrystalReportViewer1")
        Dim sections As New Dictionary(Of String, String())
        Dim sName As String = ""
        Dim lines As New List(Of String)
        For Each sLine As String In viewer.Controls.OfType(Of TextBox).First.Lines.Concat({"[end]"})
            If sLine.StartsWith("[") Then
                sections(sName) = lines.ToArray
                sName = sLine.Trim("["c, "]"c)
                lines.Clear()
            ElseIf sLine <> "" Then
                lines.Add(sLine)
            End If
        Next
        Return sections
    End Function

    ' The time of a logged minute as the report shows it (calendar time).
    Private Function T(ByVal iMinute As Integer) As String
        Return mdStart.AddMinutes(iMinute).ToString
    End Function

    Private Function OpenReportTool() As FrmReport
        Dim frm As New FrmReport
        frm.Show()
        Application.DoEvents()
        Return frm
    End Function

    <Fact>
    Public Sub DisplayReportOfARunningBatchFromTheListShowsItsHeaderAndEveryLog()
        MakeBatch()
        Dim frm As FrmReport = OpenReportTool()
        Assert.Contains(msBatch, Find(Of ComboBox)(frm, "ComboBoxBatchName").Items.Cast(Of DataRowView).Select(Function(r) CStr(r("BatchName"))))
        Dim report As Dictionary(Of String, String()) = DisplayReport(frm, "")

        Assert.Equal({"BatchName: " & msBatch, "Description: Report test batch", "StartTime: " & mdStart.ToString, "EndTime: Batch Running",
                      "RecipeName: MellaViaReportsR" & msTag, "Text1: " & msBatch & ": Report", "CountOfLoops = 10"}, report(""))
        Dim all() As String = report("DataLog SP, PV, Output, Mode and Units")
        Assert.Equal("Text1: " & msBatch & ": DataLog SP, PV, Output, Mode and Units", all(0))
        Assert.Equal("AliasName | Setpoint | PV | Output | Mode | Units | DateTime", all(1))
        Assert.Equal(2 + 27, all.Length)
        Assert.Contains("L2 | 5 | 12 | 50 | Auto | U | " & T(1), all)
        Assert.Contains("L9 | 1 | 2 | 3 | 4 | 0 | " & T(3), report("DataLog PI, DeadBand and Totalizer"))
        Assert.Equal(3, report("Batch Alarm Log").Length)
        Assert.Contains("Feed started", report("Batch Event Log")(2))
        Assert.Contains("sample taken", report("User Defined Event Log")(2))

        ' Loops 1 to 8: time and 8 PV columns; loops 9 to 16: time and loop 9, its other labels blank.
        Dim pv1() As String = report("DataLog Process Values( Loops 1 to 8)")
        Assert.Equal({"Text1: " & msBatch & ": Data Log Only PV Items Report", "col1: L1", "col2: L2"}, pv1.Take(3))
        Assert.Equal(T(1) & " | 11 | 12 | 13 | 14 | 15 | 16 | 17 | 18", pv1(10))
        Dim pv2() As String = report("DataLog Process Values( Loops 9 to 16)")
        Assert.Equal({"col1: L9", "col2: "}, pv2.Skip(1).Take(2))
        Assert.Equal({"Loop0 | Loop1", T(1) & " | 19", T(2) & " | 29", T(3) & " | 39"}, pv2.Skip(9))
        frm.Close()
    End Sub

    <Fact>
    Public Sub ReportOfAStoppedBatchWhoseRecipeWasDeletedShowsItsEndAndRecipeDeleted()
        Dim frmMain As QuavovexMdiParent.frmMain = MakeBatch()
        Assert.Equal("", frmMain.StopBatch())
        Assert.Equal("", frmMain.DeleteRecipe("MellaViaReportsR" & msTag))
        Assert.Null(frmMain.FindRecipe("MellaViaReportsR" & msTag))
        Dim arl As New ArrayList
        moDB.GetDb(arl, msBatch, "EFT")
        Dim dEnd As Date = CType(arl(0), EFT).EndTime

        Dim frm As FrmReport = OpenReportTool()
        Dim report As Dictionary(Of String, String()) = DisplayReport(frm, "")
        frm.Close()
        Assert.Contains("EndTime: " & dEnd.ToString, report(""))
        Assert.Contains("RecipeName: Recipe Deleted", report(""))
    End Sub

    <Fact>
    Public Sub SettingsStartTimeNarrowsTheLoggedRows()
        MakeBatch()
        Dim frm As FrmReport = OpenReportTool()
        Dim report As Dictionary(Of String, String()) = DisplayReport(frm, "0:01:30")
        frm.Close()
        Assert.Equal(2 + 18, report("DataLog SP, PV, Output, Mode and Units").Length)
        Assert.Equal(1 + 8 + 1 + 2, report("DataLog Process Values( Loops 1 to 8)").Length)
        Assert.Equal(3, report("Batch Alarm Log").Length)
    End Sub

    <Fact>
    Public Sub DisplayTrendOpensTheBatchsTrendInReportMode()
        MakeBatch()
        Dim frm As FrmReport = OpenReportTool()
        Find(Of ComboBox)(frm, "ComboBoxBatchName").SelectedValue = msBatch
        Dim sTitle As String = Nothing, bEventButton As Boolean = True
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 Dim trend As TrendView.frmTrend = Application.OpenForms.OfType(Of TrendView.frmTrend).FirstOrDefault(Function(f) f.Visible)
                                 If trend Is Nothing Then Exit Sub
                                 tmr.Stop()
                                 sTitle = trend.Text
                                 bEventButton = Find(Of Button)(trend, "btnEvent").Visible
                                 trend.Close()
                             End Sub
        tmr.Start()
        Find(Of Button)(frm, "ButtonDisplayTrend").PerformClick()
        tmr.Dispose()
        Assert.StartsWith("Batch: " & msBatch, sTitle)
        Assert.False(bEventButton)
        frm.Close()
    End Sub
End Class
