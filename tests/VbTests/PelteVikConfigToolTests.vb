Imports System.Reflection
Imports System.Windows.Forms
Imports PelteVik

''' <summary>
''' 017's configuration tool as its user drives it: frmMain's buttons, and its wizard frmSearch worked
''' by a timer while it is open, against the simulated controllers (stubs/start). Its four server
''' files go to a folder of each test's own.
''' </summary>
<Collection("Simulated controllers")>
Public Class PelteVikConfigToolTests
    Implements IDisposable

    Private Const RunDir As String = "/tmp/bioreactor-controllers/"
    Private ReadOnly msDir As String = Path.Combine(Path.GetTempPath(), "PelteVikTests" & Guid.NewGuid.ToString("N"))
    Private ReadOnly moMain As frmMain

    Public Sub New()
        Directory.CreateDirectory(msDir)
        QUAVOVEXCfg.AFSCFGFILE = Path.Combine(msDir, "AfsOPC.xml")
        QUAVOVEXCfg.MODCFGFILE = Path.Combine(msDir, "ModOPC.xml")
        QUAVOVEXCfg.BIOFLOPROABFILE = Path.Combine(msDir, "BioFloProAB.xml")
        QUAVOVEXCfg.TCPMODFILE = Path.Combine(msDir, "TCPModbusOPC.xml")
        moMain = New frmMain
        moMain.SetStartForm(New Form)
        moMain.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moMain.Dispose() ' not Close: closing ends the program
        Directory.Delete(msDir, True)
    End Sub

    Private Shared Function Ctl(Of T As Control)(ByVal frm As Form, ByVal Name As String) As T
        Return CType(frm.Controls.Find(Name, True)(0), T)
    End Function

    Private Shared Function WizardTimer(ByVal f As Form) As Timer
        Return CType(f.GetType().GetField("_Timer1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Timer)
    End Function

    ' Clicks Button of the main window while a timer answers each message box with Answer and hands
    ' the wizard, once it has loaded (and filled its port lists), to OnWizard. Returns the message boxes' texts.
    Private Function Click(ByVal Button As String, ByVal Answer As String, Optional ByVal OnWizard As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim failure As Exception = Nothing
        Dim timer As New Timer With {.Interval = 200}
        Dim watch = Stopwatch.StartNew()
        AddHandler timer.Tick, Sub()
                                   If watch.Elapsed.TotalSeconds > 90 And failure Is Nothing Then
                                       failure = New TimeoutException("a window stayed open")
                                       Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot moMain).ToList().ForEach(Sub(f) f.Close())
                                   End If
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible OrElse handled.Contains(f) Then Continue For
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           handled.Add(f)
                                           messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = Answer).PerformClick()
                                       ElseIf TypeOf f Is frmSearch AndAlso Not WizardTimer(f).Enabled Then
                                           handled.Add(f)
                                           f.BeginInvoke(Sub()
                                                             Try
                                                                 OnWizard(f)
                                                             Catch ex As Exception
                                                                 failure = ex
                                                                 f.Close()
                                                             End Try
                                                         End Sub)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Ctl(Of Button)(moMain, Button).PerformClick()
        Finally
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("wizard", failure)
        Return messages
    End Function

    ' Search: one protocol on one port over an ID range; every controller found is taken. Returns the found list.
    Private Function Search(ByVal ProtocolOption As String, ByVal Port As String, ByVal LowID As Integer, ByVal HighID As Integer, Optional ByRef Messages As List(Of String) = Nothing) As List(Of String)
        Dim found As New List(Of String)
        Messages = Click("cmdSearch", "OK", Sub(f)
                                                 Ctl(Of RadioButton)(f, ProtocolOption).Checked = True
                                                 Ctl(Of ComboBox)(f, "cmbPorts").Text = Port
                                                 Ctl(Of TextBox)(f, "txtRngLow").Text = CStr(LowID)
                                                 Ctl(Of TextBox)(f, "txtRngHigh").Text = CStr(HighID)
                                                 Ctl(Of Button)(f, "btnSearch").PerformClick()
                                                 Dim lst = Ctl(Of ListBox)(f, "lstFound")
                                                 found.AddRange(lst.Items.Cast(Of String))
                                                 For i As Integer = 0 To lst.Items.Count - 1
                                                     lst.SetSelected(i, True)
                                                 Next
                                                 Ctl(Of Button)(f, "btnClose").PerformClick()
                                             End Sub)
        Return found
    End Function

    ' Add: a TCP Modbus controller at the controller stand-in's address.
    Private Sub AddTcp(ByVal Name As String)
        Click("cmdAdd", "OK", Sub(f)
                                  Ctl(Of RadioButton)(f, "optTCP_Add").Checked = True
                                  Ctl(Of Button)(f, "btnSearch").PerformClick()
                                  Ctl(Of TextBox)(f, "txtIP").Text = "127.0.0.1:5020"
                                  Ctl(Of Button)(f, "btnSearch").PerformClick()
                                  Ctl(Of TextBox)(f, "txtControllerName").Text = Name
                                  Ctl(Of Button)(f, "btnSearch").PerformClick()
                              End Sub)
    End Sub

    Private Function Rows() As List(Of String)
        Return Ctl(Of ListBox)(moMain, "lstDevices").Items.Cast(Of String).Skip(1).ToList()
    End Function

    <Theory>
    <InlineData("optAFS", "afs0", "AFS", "Controller 1A")>
    <InlineData("optModbus", "rtu0", "MOD", "Controller 1M")>
    <InlineData("optBioFloProAB", "rtu1", "MODBUSAB", "Controller 1AB")>
    Public Sub SearchListsTheControllersFoundOnAPortWithTheirLoops(ByVal ProtocolOption As String, ByVal Port As String, ByVal Protocol As String, ByVal FirstName As String)
        Dim found = Search(ProtocolOption, RunDir & Port, 1, 2)
        Assert.Equal(2, found.Count)
        Assert.EndsWith("1", found(0))
        Assert.Equal(2, Rows.Count)
        Assert.Equal(FirstName & vbTab & RunDir & Port & vbTab & Protocol & vbTab & "1" & vbTab & "Active" & vbTab, Rows(0))
        Assert.Contains("pH", Ctl(Of ComboBox)(moMain, "cmbDev1Loops").Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub SearchOfAnIdRangeWithoutControllersFindsNone()
        Dim messages As List(Of String) = Nothing
        Assert.Empty(Search("optAFS", RunDir & "afs0", 5, 5, messages))
        Assert.Equal({"No active controllers were found in the specified search."}, messages)
        Assert.Empty(Rows)
    End Sub

    <Fact>
    Public Sub AddedTcpControllerIsListedWithItsLoops()
        AddTcp("TcpPelteVik")
        Assert.Equal("TcpPelteVik" & vbTab & "127.0.0.1:5020" & vbTab & "TCPMOD" & vbTab & "1" & vbTab & "Active" & vbTab, Assert.Single(Rows))
        Assert.Contains("Temp", Ctl(Of ComboBox)(moMain, "cmbDev1Loops").Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub EditRenamesTheSelectedController()
        Search("optAFS", RunDir & "afs0", 1, 2)
        Ctl(Of ListBox)(moMain, "lstDevices").SelectedIndex = 2
        Click("cmdEdit", "OK", Sub(f)
                                   Ctl(Of TextBox)(f, "txtCtrlName").Text = "RenamedPelteVik"
                                   Ctl(Of Button)(f, "btnClose").PerformClick()
                               End Sub)
        Assert.StartsWith("RenamedPelteVik" & vbTab, Rows(1))
        Assert.Equal(2, GetControllerByName("RenamedPelteVik").ID)
        Assert.Null(GetControllerByName("Controller 2A"))
    End Sub

    <Fact>
    Public Sub RemoveTakesTheSelectedControllerOut()
        Search("optAFS", RunDir & "afs0", 1, 2)
        Ctl(Of ListBox)(moMain, "lstDevices").SelectedIndex = 1
        Dim messages = Click("cmdRmv", "Yes")
        Assert.Equal({"Are you sure you want to remove controller Controller 1A from the server configuration?"}, messages)
        Assert.StartsWith("Controller 2A" & vbTab, Assert.Single(Rows))
    End Sub

    <Fact>
    Public Sub SaveWritesTheServerFilesThatTheServerAndTheTcpReaderRead()
        AddTcp("TcpPelteVik")
        Search("optAFS", RunDir & "afs0", 1, 2)
        Ctl(Of Button)(moMain, "cmdSave").PerformClick()

        ' The AFS server's reads (014 AfsClass through 016's INIReader).
        Dim ini As New INIXMLReader.INIReader()
        Assert.Equal("Dev2", ini.GetXMLSection("DEVICELIST", "1", AFSCFGFILE))
        Assert.Equal("none", ini.GetXMLSection("DEVICELIST", "3", AFSCFGFILE))
        Assert.Equal(RunDir & "afs0", ini.GetXMLSection("Dev3", "port", AFSCFGFILE))
        Assert.Equal("2", ini.GetXMLSection("Dev3", "id", AFSCFGFILE))
        Assert.Equal("10", ini.GetXMLSection("Dev3", "loopsperdevice", AFSCFGFILE))
        Assert.Equal("Temp,1", ini.GetXMLSection("Dev3Loops", "1", AFSCFGFILE))
        Assert.Equal("2", ini.GetXMLSection("Dev3RefreshRate", "PV", AFSCFGFILE))
        Assert.Equal("none", ini.GetXMLSection("DEVICELIST", "1", MODCFGFILE))

        ' 012's reader takes TCPModbusOPC.xml from beside the program.
        Dim beside = Path.Combine(My.Application.Info.DirectoryPath, "TCPModbusOPC.xml")
        File.Copy(TCPMODFILE, beside, True)
        Try
            Dim rdr As New TCPModbus.clsCfgRdr("ignored.xml")
            rdr.ReadCfgFile()
            Dim ctrl = rdr.GetTCPController(1)
            Assert.Equal("TcpPelteVik", ctrl.ControllerName)
            Assert.Equal("127.0.0.1:5020", ctrl.IPAddress)
            Assert.Equal(0, ctrl.GetLoopByName("Temp").LoopNum)
        Finally
            File.Delete(beside)
        End Try
    End Sub

    ' Add on a serial port: the wizard checks the port and the ID against controllers in every slot
    ' (slot 17 on the same port, slot 2 on COM17), refuses a non-numeric ID and takes the name it suggests.
    <Fact>
    Public Sub AddedSerialControllerIsCheckedAgainstEverySlotAndSavedUnderItsSuggestedName()
        Dim port As String = RunDir & "rtu0"
        Devices(16) = New clsCtrlConfig("Dev17", "MOD") With {.Port = port, .ID = 1, .Name = "Slot17"}
        Devices(1) = New clsCtrlConfig("Dev2", "AFS") With {.Port = "COM17", .ID = 1, .Name = "Slot2"}
        Dim messages = Click("cmdAdd", "OK", Sub(f)
                                                 Dim cmb = Ctl(Of ComboBox)(f, "cmbPort")
                                                 cmb.SelectedIndex = cmb.Items.Add(port)
                                                 Ctl(Of RadioButton)(f, "optAfs_Add").Checked = True
                                                 Ctl(Of Button)(f, "btnSearch").PerformClick()
                                                 Ctl(Of RadioButton)(f, "optModbus_Add").Checked = True
                                                 Ctl(Of Button)(f, "btnSearch").PerformClick()
                                                 For Each id In {"x", "1", "2"}
                                                     Ctl(Of TextBox)(f, "txtID").Text = id
                                                     Ctl(Of Button)(f, "btnSearch").PerformClick()
                                                 Next
                                                 Ctl(Of Button)(f, "btnSearch").PerformClick()
                                             End Sub)
        Assert.Equal({"This port is already in use in Modbus protocol.", "Valid ID numbers for Modbus protocol are 0 to 31.",
                      "Duplicate ID numbers on a COM port are not allowed."}, messages.Take(3))
        Assert.Equal("Controller 2M" & vbTab & port & vbTab & "MOD" & vbTab & "2" & vbTab & "Active" & vbTab, Rows(0))
    End Sub

    <Fact>
    Public Sub RefreshAndSaveKeepTheConfiguredIdOfATcpController()
        AddTcp("TcpPelteVik")
        Ctl(Of Button)(moMain, "cmdSave").PerformClick()
        File.WriteAllText(TCPMODFILE, File.ReadAllText(TCPMODFILE).Replace("key=""DeviceID"" value=""1""", "key=""DeviceID"" value=""7"""))

        ' The tool started again reads the file and refreshes the controller's status.
        Using again As New frmMain
            again.SetStartForm(New Form)
            again.Show()
            Assert.Equal("TcpPelteVik" & vbTab & "127.0.0.1:5020" & vbTab & "TCPMOD" & vbTab & "7" & vbTab & "Active" & vbTab, Assert.Single(Ctl(Of ListBox)(again, "lstDevices").Items.Cast(Of String).Skip(1)))
            Ctl(Of Button)(again, "cmdSave").PerformClick()
        End Using
        Assert.Equal("7", New INIXMLReader.INIReader().GetXMLSection("TCP_DEVICE", "DeviceID", TCPMODFILE))
    End Sub

    <Fact>
    Public Sub CloseAsksToSaveUnsavedChanges()
        Click("cmdRmvAll", "Yes")
        Dim messages = Click("cmdClose", "Cancel")
        Assert.Equal({"Changes have been made to the configuration - do you wish to save them?"}, messages)
        Assert.True(moMain.Visible)
        Assert.False(File.Exists(AFSCFGFILE))
    End Sub

End Class
