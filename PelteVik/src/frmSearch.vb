' A multi-page wizard that finds controllers on a serial port and adds or renames controller
' entries in the shared device configuration. A TabControl with hidden headers serves as the page
' switcher. cmdSearch_Click picks its step from btnSearch's caption together with the current
' page, while btnClose and btnBack finish or step back. Load picks the mode from the page already
' selected and starts a one-shot timer that fills the port lists. On Finish, search hits in
' lstFound become configuration entries through AddFoundController, while the add and edit pages
' write into the controller object given by SetCtrlrRef.
Imports NbsAfsModbus
Imports System.Text.RegularExpressions

Public Class frmSearch
    ''' <summary>
    ''' Page indices of TabControl; each is compared with SelectedIndex to choose the wizard step,
    ''' and TSEARCH is the page shown while a scan runs.
    ''' </summary>
    Private Const TSTATUS = 0
    Private Const TSEARCH = 1
    Private Const TEDIT = 2
    Private Const TADD = 3
    Private Const TID = 4
    Private Const TNAME = 5
    Private Const TIP = 6
    ''' <summary>
    ''' True whenever no scan is running; cmdSearch_Click clears it before SearchPort, and
    ''' SearchPort checks it after each DoEvents, so the Abort click (which reaches the final Else
    ''' branch) stops the scan at the next ID.
    ''' </summary>
    Private bAbort As Boolean = True
    Private InTimer As Boolean = False
    ''' <summary>
    ''' Port of the current operation: the search page fills it from cmbPorts and the add page from
    ''' cmbPort; it is passed to AddFoundController and saved into mCtrlr.Port.
    ''' </summary>
    Private Port As String
    ''' <summary>
    ''' Set by SearchPort when any ID answers; cmdSearch_Click reads it to decide whether to report
    ''' that nothing was found.
    ''' </summary>
    Private bFound As Boolean = False
    ''' <summary>
    ''' Cursor saved in Load and put back by Timer1_Tick once the port lists are filled.
    ''' </summary>
    Private tmpCursor As System.Windows.Forms.Cursor
    ''' <summary>
    ''' Controller object from the caller; the edit and add pages write their results straight into
    ''' it.
    ''' </summary>
    Private mCtrlr As clsCtrlConfig
    ''' <summary>
    ''' Protocol code. The search branch sets "AFS", "Mod" or "ModbusAB", and UCase$ in
    ''' cmdClose_Click turns these into "AFS", "MOD" and "MODBUSAB", the codes the add-page handlers
    ''' set. An empty value on the add page means no option was chosen.
    ''' </summary>
    Private Protocol As String = Nothing
    ''' <summary>
    ''' Stored as LpMax for each found controller: 31 for AFS and Modbus searches, 61 for the third
    ''' search protocol.
    ''' </summary>
    Private iMaxLoops As Integer = 31
    ''' <summary>
    ''' Stays True unless the edit OK path or the add Finish path stores values into mCtrlr.
    ''' </summary>
    Private mCancel As Boolean = True

    Private Sub frmSearch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set the button widths and heights
        If btnClose.Width < 75 And btnSearch.Width < 75 And btnBack.Width < 75 Then
            btnClose.Width = 75
            btnSearch.Width = 75
            btnBack.Width = 75
        End If
        If btnClose.Width > btnSearch.Width Or btnBack.Width > btnBack.Width Then
            btnSearch.Width = btnClose.Width
            btnBack.Width = btnClose.Width
        ElseIf btnSearch.Width > btnClose.Width Or btnSearch.Width > btnBack.Width Then
            btnClose.Width = btnSearch.Width
            btnBack.Width = btnSearch.Width
        ElseIf btnBack.Width > btnClose.Width Or btnBack.Width > btnSearch.Width Then
            btnClose.Width = btnBack.Width
            btnSearch.Width = btnBack.Width
        End If
        ' Heights follow the same rule as widths, with 23 as the minimum.
        If btnClose.Height < 23 And btnSearch.Height < 23 And btnBack.Height < 23 Then
            btnClose.Height = 23
            btnSearch.Height = 23
            btnBack.Height = 23
        End If
        If btnClose.Height > btnSearch.Height Or btnBack.Height > btnBack.Height Then
            btnSearch.Height = btnClose.Height
            btnBack.Height = btnClose.Height
        ElseIf btnSearch.Height > btnClose.Height Or btnSearch.Height > btnBack.Height Then
            btnClose.Height = btnSearch.Height
            btnBack.Height = btnSearch.Height
        ElseIf btnBack.Height > btnClose.Height Or btnBack.Height > btnSearch.Height Then
            btnClose.Height = btnBack.Height
            btnSearch.Height = btnBack.Height
        End If
        ' Buttons sit 61 px above the form bottom, right aligned with a 16 px margin and 6 px
        ' gaps; with width 400 and 75 px buttons, Close.Left is 309, Search 228 and Back 147.
        btnClose.Top = Me.Height - 61
        btnSearch.Top = btnClose.Top
        btnBack.Top = btnClose.Top
        btnClose.Left = Me.Width - btnClose.Width - 16
        btnSearch.Left = btnClose.Left - btnSearch.Width - 6
        btnBack.Left = btnSearch.Left - btnBack.Width - 6

        'Set the tab control heights and width
        TabControl.Height = btnClose.Top - 10

        Try
            tmpCursor = Me.Cursor
            Me.Top = 160
            Me.Left = 180
            'Setup tab and make invisible
            TabControl.Appearance = TabAppearance.FlatButtons
            TabControl.Multiline = False
            TabControl.SizeMode = TabSizeMode.Fixed
            TabControl.ItemSize = New System.Drawing.Size(0, 1)
            ' The page selected when the form loads decides the mode: TSTATUS searches, TEDIT
            ' renames mCtrlr, and TADD adds a controller by hand.
            Select Case TabControl.SelectedIndex
                Case TSTATUS
                    Me.Cursor = Cursors.WaitCursor
                    Label6.Text = "Please wait..."
                    cmbPorts.Items.Clear()
                    ' SearchProtocol holds the remembered search option: 1 AFS, 3 the AB option,
                    ' and any other value falls back to Modbus.
                    If SearchProtocol = 3 Then
                        optBioFloProAB.Checked = True
                    ElseIf SearchProtocol = 1 Then
                        optAFS.Checked = True
                    Else
                        optModbus.Checked = True
                    End If
                    txtRngLow.Text = SearchLowID
                    txtRngHigh.Text = SearchHighID
                    ' Port enumeration is left to the first Timer1 tick, which disables the timer
                    ' again.
                    Timer1.Enabled = True
                    Port = mCtrlr.Port
                    txtID.Text = mCtrlr.ID

                Case TEDIT
                    txtCtrlName.Text = mCtrlr.Name
                    ' In edit mode only the name can change; Search acts as Cancel and Close as
                    ' OK.
                    btnSearch.Text = "Cancel"
                    btnClose.Text = "OK"
                    btnSearch.Focus()
                Case TADD
                    Me.Cursor = Cursors.WaitCursor
                    cmbPorts.Items.Clear()
                    If SearchProtocol = 3 Then
                        optBioFloProAB.Checked = True
                    ElseIf SearchProtocol = 1 Then
                        optAFS.Checked = True
                    Else
                        optModbus.Checked = True
                    End If
                    btnSearch.Text = "Next"
                    btnClose.Text = "Cancel"
                    btnClose.Focus()
                    ' An empty Protocol makes Next refuse to go on until one of the add-page
                    ' options sets it.
                    Protocol = ""
                    Timer1.Enabled = True
                    Port = mCtrlr.Port
                    txtID.Text = mCtrlr.ID
            End Select

        Catch ex As Exception
            'Catch will occur if there are no com ports to find. 
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dim ctrl As clsCtrlConfig
        Dim data As String
        Dim index As String
        Dim CtrlExists As Boolean = False
        Dim item As Object
        Dim ctrlName As String

        'check to make sure ready to save only if we are editing a controller
        If TabControl.SelectedIndex = TEDIT Then
            ctrlName = txtCtrlName.Text
            'test for a unique name
            ctrl = GetControllerByName(ctrlName)
            If ctrlName = mCtrlr.Name Or ctrl Is Nothing Then
                mCtrlr.Name = txtCtrlName.Text
                mCancel = False
                Me.Close()
            End If
            Return
        End If

        ' With no search results there is nothing to add, so the form closes without asking.
        If lstFound.Items.Count = 0 Then
            Me.Close()
            Return
        End If
        'Create a new controller here and save it to the config

        If lstFound.SelectedItems.Count > 0 Then
            ' Every selected line uses the Port and Protocol of the last search, and its ID comes
            ' from the last two characters, e.g. "...ID = 7" gives " 7" and "...ID = 12" gives
            ' "12". The string is converted to Integer for the ID parameter, which covers the 0 to
            ' 99 range the range boxes allow.
            For Each item In lstFound.SelectedItems
                data = item
                index = Strings.Right(data, 2)
                AddFoundController(Port, UCase$(Protocol), index)
            Next
            Me.Close()
            Return
        End If

        Dim Msg As String = "Are you sure you want to exit with no devices selected?"
        ' Results exist but none is selected, so the user confirms; the default button is No.
        If MsgBox(Msg, vbYesNo Or vbQuestion Or vbDefaultButton2, "No Devises Selected") = vbYes Then
            Me.Close()
        End If

    End Sub

    'Return in the form closed with new controller information where appropriate
    'value to calling form.
    Public ReadOnly Property Cancel() As Boolean
        Get
            ' False only after mCtrlr has been updated by OK in edit mode or Finish in add mode.
            Return mCancel
        End Get
    End Property

    ''' <summary>
    ''' Must be called before the form loads, because Load and the button handlers read mCtrlr.
    ''' </summary>
    Public Sub SetCtrlrRef(ByVal Ref As clsCtrlConfig)
        mCtrlr = Ref
    End Sub


    Private Sub cmbPorts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPorts.SelectedIndexChanged
        'This code just stores the port index for the next time
        SearchCommIndex = cmbPorts.SelectedIndex
    End Sub

    ''' <summary>
    ''' The values 1, 2 and 3 written by these option handlers are what Load reads back to restore
    ''' the choice.
    ''' </summary>
    Private Sub optAFS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAFS.CheckedChanged
        If optAFS.Checked Then
            SearchProtocol = 1
        End If
    End Sub

    Private Sub optModbus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optModbus.CheckedChanged
        If optModbus.Checked Then
            SearchProtocol = 2
        End If
    End Sub

    Private Sub txtRngHigh_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRngHigh.LostFocus
        ' Clamps the typed ID to 0 to 99; text that is not numeric is replaced by the last valid
        ' value, e.g. "150" becomes 99 and "abc" shows the previous number.
        If IsNumeric(txtRngHigh.Text) Then
            SearchHighID = CInt(txtRngHigh.Text)
            If SearchHighID < 0 Then SearchHighID = 0
            If SearchHighID > 99 Then SearchHighID = 99
        End If
        txtRngHigh.Text = SearchHighID
    End Sub

    Private Sub txtRngLow_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRngLow.LostFocus
        ' Same clamping as the high bound, applied to the low bound.
        If IsNumeric(txtRngLow.Text) Then
            SearchLowID = CInt(txtRngLow.Text)
            If SearchLowID < 0 Then SearchLowID = 0
            If SearchLowID > 99 Then SearchLowID = 99
        End If
        txtRngLow.Text = SearchLowID
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim Index As Integer
        Dim AfsModbus As Object = Nothing
        Dim tmpFont As System.Drawing.Font
        Dim DevName As String
        ' Flags indexed by COM port number (0 to 256), marking ports other configured devices
        ' already use.
        Dim COMREQ(256) As Boolean
        Dim ToPort As Integer
        Dim CommPort As Integer
        Dim CommList As String
        Dim NewName As String
        Dim ctrlName As String

        If btnSearch.Text = "Search" Then
            bFound = False
            Port = cmbPorts.Text
            If optAFS.Checked Then
                DevName = "AFS"
                Protocol = "AFS"
                iMaxLoops = 31
            ElseIf optModbus.Checked Then
                DevName = "Modbus"
                Protocol = "Mod"
                iMaxLoops = 31
            Else
                DevName = "BioFloProAB"
                Protocol = "ModbusAB"
                iMaxLoops = 61
            End If
            ' The AB option uses a different port class set up through portname and setupport;
            ' AfsModbus is a late-bound Object so both classes share the Open and Close calls.
            If DevName = "BioFloProAB" Then
                AfsModbus = New ABModbusComSP()
                AfsModbus.portname = Port
                AfsModbus.setupport()
            Else
                AfsModbus = New NbsAfsModbus.AfsModbus(Port, DevName)
            End If
            ' A trial open and close checks the port is free before the pages change; SearchPort
            ' opens it again for the scan.
            If AfsModbus.Open Then
                AfsModbus.Close()
            Else
                MsgBox("Unable to open " & Port & ".  It may be in use by another application.", , "QUAVOVEX OPC Server Setup")
                Exit Sub
            End If

            bAbort = False
            ' While the caption is "Abort", another click falls through to the final Else branch,
            ' which sets bAbort.
            btnSearch.Text = "Abort"
            btnClose.Enabled = False
            TabControl.SelectedIndex = 1
            btnSearch.Focus()
            lstFound.Items.Clear()
            Cursor.Current = Cursors.WaitCursor

            If optBioFloProAB.Checked Then
                Index = 2
            Else
                Index = 1
            End If

            ' Progress maximum is the number of IDs in the range times the factor; low 5 and high
            ' 1 give 5, or 10 for the AB option. Math.Abs matches SearchPort, which swaps a
            ' reversed range.
            Index = Index * (Math.Abs(CInt(txtRngHigh.Text) - CInt(txtRngLow.Text)) + 1)

            ProgressBar1.Visible = True
            ProgressBar1.Maximum = Index
            ProgressBar1.Value = 0
            ProgressBar1.Refresh()
            Refresh()

            ' Runs synchronously, pumping messages through DoEvents, so button clicks during the
            ' scan re-enter cmdSearch_Click.
            SearchPort(Port)

            ' An aborted scan shows neither message; bAbort is reset below only when the scan
            ' finished normally.
            If Not bFound And Not bAbort Then MsgBox("No active controllers were found in the specified search.", , "QUAVOVEX Server Setup")
            If Not bAbort Then
                ProgressBar1.Visible = False
                tmpFont = New System.Drawing.Font("MS Sans Serif", 8, FontStyle.Bold)
                Label6.Font = tmpFont
                Label6.Text = "Search Complete -"
                lblStatus.Font = tmpFont
                If lstFound.Items.Count > 0 Then
                    lblStatus.Text = "Select desired controllers and click Finish."
                Else
                    lblStatus.Text = "No active controllers were found in the specified search."
                End If
                ' The "Back" caption matches none of the named branches, so the next click goes to
                ' the final Else and returns to the first page.
                btnSearch.Text = "Back"
                btnClose.Text = "Finish"
                btnClose.Enabled = True
                bAbort = True
                ' tmpFont is not disposed: Label6 and lblStatus still draw with it (Mono fails to paint with a disposed font).
            End If

        ElseIf btnSearch.Text = "Cancel" And TabControl.SelectedIndex = TEDIT Then
            'When search canceled just close the dialogue and restor original info
            Me.Close()

        ElseIf btnSearch.Text = "Next" And TabControl.SelectedIndex = TADD Then
            'Confirm the protocol was selected.
            If Protocol = "" Then
                ' Protocol is set only by the add-page option handlers, so an empty value means
                ' none is checked.
                MsgBox("You must select one of the avaliable protocols.")
                Exit Sub
            ElseIf Protocol = "TCPMOD" Then
                'go straight to the TCP/modbus setup.
                TabControl.SelectedIndex = TIP
                btnBack.Visible = True
                Exit Sub
            Else
                ' Clears the COM flags, then scans all 32 configuration slots, skipping empty ones
                ' ("none") and mCtrlr itself.
                For I As Integer = 0 To 256
                    COMREQ(I) = False
                Next
                CommPort = 0
                CommList = ""
                For I As Integer = 0 To 31
                    If QUAVOVEXCfg.Devices(I).DevID <> "none" And QUAVOVEXCfg.Devices(I).DevID <> mCtrlr.DevID Then
                        ' Devices on the chosen port are counted and their protocol noted, and the
                        ' last match wins. Devices on other COM ports mark their number, e.g.
                        ' "COM12" has length 5, so Right keeps 2 characters and COMREQ(12) is set.
                        If QUAVOVEXCfg.Devices(I).Port = cmbPort.SelectedItem Then
                            CommPort += 1
                            If QUAVOVEXCfg.Devices(I).Protocol = "AFS" Then
                                CommList = "AFS"
                            ElseIf QUAVOVEXCfg.Devices(I).Protocol = "MOD" Then
                                CommList = "Modbus"
                            ElseIf QUAVOVEXCfg.Devices(I).Protocol = "MODBUSAB" Then
                                CommList = "MODBUSAB"
                            End If
                        ElseIf Strings.Left(QUAVOVEXCfg.Devices(I).Port, 3) = "COM" Then
                            'determine max number of com ports selected here.
                            ToPort = CInt(Strings.Right(QUAVOVEXCfg.Devices(I).Port, Len(QUAVOVEXCfg.Devices(I).Port) - 3))
                            COMREQ(ToPort) = True
                        End If
                    End If
                Next
                'if ports def > 0
                If CommPort >= 8 Then
                    MsgBox(CStr(8) & " controllers are already assigned to this port.")
                    Exit Sub
                ElseIf CommPort > 0 Then
                    ' Rejects a protocol different from the one the port already uses.
                    If (CommList = "AFS" And optModbus_Add.Checked) Or (CommList = "AFS" And optBioFloProAB_Add.Checked) Or (CommList = "Modbus" And optAfs_Add.Checked) Or (CommList = "Modbus" And optBioFloProAB_Add.Checked) Or (CommList = "MODBUSAB" And optAfs_Add.Checked) Or (CommList = "MODBUSAB" And optModbus_Add.Checked) Then
                        MsgBox("This port is already in use in " & CommList & " protocol.")
                        Exit Sub
                    End If
                Else
                    'check for maximum number of com ports (3 only).
                    CommPort = 0
                    For I As Integer = 1 To 256
                        If COMREQ(I) Then CommPort += 1
                    Next
                    If CommPort >= 3 Then
                        MsgBox("A maximum of " & CStr(3) & " COM ports are allowed.")
                        Exit Sub
                    End If
                End If
                Port = cmbPort.SelectedItem
                TabControl.SelectedIndex = TID
                btnBack.Visible = True
                btnClose.Focus()
            End If

        ElseIf btnSearch.Text = "Next" And TabControl.SelectedIndex = TIP Then
            ' The TCP path skips the ID page; the protocol is fixed here and the current name is
            ' offered for editing.
            mCtrlr.Protocol = "TCPMOD"
            txtControllerName.Text = mCtrlr.Name
            TabControl.SelectedIndex = TNAME
            btnSearch.Text = "Finish"


        ElseIf btnSearch.Text = "Next" And TabControl.SelectedIndex = TID Then
            'Check to see if the controller ID is a valid value for the selected protocol
            If optAfs_Add.Checked Then
                ' OrElse keeps CInt from running on text that is not numeric; each protocol has
                ' its own ID range.
                If Not IsNumeric(txtID.Text) OrElse (CInt(txtID.Text) < 0 Or CInt(txtID.Text) > 99) Then
                    MsgBox("Valid ID numbers for AFS protocol are 0 to 99.")
                    Exit Sub
                End If

            ElseIf optModbus_Add.Checked Then
                If Not IsNumeric(txtID.Text) OrElse (CInt(txtID.Text) < 0 Or CInt(txtID.Text) > 31) Then
                    MsgBox("Valid ID numbers for Modbus protocol are 0 to 31.")
                    Exit Sub
                End If

            ElseIf optBioFloProAB_Add.Checked Then
                If Not IsNumeric(txtID.Text) OrElse (CInt(txtID.Text) < 0 Or CInt(txtID.Text) > 255) Then
                    MsgBox("Valid ID numbers for BioFloProAB protocol are 0 to 255.")
                    Exit Sub
                End If
            End If

            'Check to see if the Controller ID already exists.
            For I As Integer = 0 To 31
                ' An ID may repeat across ports but not on the same port; mCtrlr's own slot is
                ' excluded so editing keeps its ID.
                If QUAVOVEXCfg.Devices(I).DevID <> "none" And QUAVOVEXCfg.Devices(I).DevID <> mCtrlr.DevID Then
                    If QUAVOVEXCfg.Devices(I).ID = CInt(txtID.Text) And Port = QUAVOVEXCfg.Devices(I).Port Then
                        MsgBox("Duplicate ID numbers on a COM port are not allowed.")
                        Exit Sub
                    End If
                End If
            Next

            'Generate Controller name and check for unique.
            If mCtrlr.ID = -1 Then
                Me.Name = "Controller " & txtID.Text
                If optAfs_Add.Checked = True Then
                    Name = Name & "A"
                ElseIf optModbus_Add.Checked Then
                    Name = Name & "M"
                ElseIf optBioFloProAB_Add.Checked Then
                    Name = Name & "AB"
                End If
                Index = 1
                NewName = Name
                Do While Not GetControllerByName(NewName) Is Nothing
                    NewName = Name & CStr(Index)
                    Index = Index + 1
                Loop
                Name = NewName
            Else
                ' An existing controller keeps its current name as the suggestion.
                Name = mCtrlr.Name
            End If

            txtControllerName.Text = Name
            TabControl.SelectedIndex = TNAME
            btnSearch.Text = "Finish"

        ElseIf btnSearch.Text = "Finish" And TabControl.SelectedIndex = TNAME Then
            ctrlName = txtControllerName.Text
            'Test to ensure the Name only contains alphanumeric characters and spaces, as the suggested "Controller 5A" does.
            If Regex.Match(txtControllerName.Text, "^[a-zA-Z0-9 ]*$").Success Then
                'test for a unique name unless it is the same as the current
                'OK to save name now
                If ctrlName = mCtrlr.Name Or GetControllerByName(ctrlName) Is Nothing Then
                    ' Nothing is written to mCtrlr until the name passes both checks, so a refused
                    ' Finish leaves the object unchanged.
                    mCtrlr.ID = txtID.Text
                    mCtrlr.Name = txtControllerName.Text
                    mCtrlr.Port = Port
                    If optAfs_Add.Checked Then
                        mCtrlr.Protocol = "AFS"
                    ElseIf optModbus_Add.Checked Then
                        mCtrlr.Protocol = "MOD"
                    ElseIf optBioFloProAB_Add.Checked Then
                        mCtrlr.Protocol = "MODBUSAB"
                    ElseIf optTCP_Add.Checked Then
                        mCtrlr.Protocol = "TCPMOD"
                        mCtrlr.Port = txtIP.Text
                    End If
                    mCancel = False
                    'Close the dialogue
                    Me.Close() ' Close, as the other pages do: under Mono a hidden dialog leaves the main window disabled
                Else
                    'Name is not identical and already in use.
                    MsgBox("The controller name already exists.  Please enter a unique name.")
                End If
            Else
                MsgBox("The controller name should only contain alphanumeric characters.  Please enter alphanumeric name.")
            End If

        Else
            ' Reached by Abort during a scan and by Back after one: setting bAbort stops a running
            ' SearchPort at its next check, and the controls return to their first-page state.
            bAbort = True
            lstFound.Items.Clear()
            Label6.Text = "Please wait..."
            tmpFont = New System.Drawing.Font("MS Sans Serif", 8, FontStyle.Regular)
            Label6.Font = tmpFont
            lblStatus.Font = tmpFont
            Label6.Text = "Please wait..."
            btnSearch.Text = "Search"
            btnClose.Text = "Close"
            btnClose.Enabled = True
            TabControl.SelectedIndex = 0
            ' tmpFont stays alive, as above.
        End If

    End Sub

    Private Sub SearchPort(ByVal Port As String)
        Dim iLowID As Integer
        Dim iHighID As Integer
        Dim AfsModbus As Object
        Dim Index As Integer = 0
        Dim TestID As String

        AfsModbus = Nothing
        Try
            ' A reversed range is swapped, e.g. low 20 and high 10 scan 10 to 20.
            If CInt(txtRngHigh.Text) >= CInt(txtRngLow.Text) Then
                iHighID = CInt(txtRngHigh.Text)
                iLowID = CInt(txtRngLow.Text)
            Else
                iHighID = CInt(txtRngLow.Text)
                iLowID = CInt(txtRngHigh.Text)
            End If


            ' Only one search option is checked, so only one of the three blocks runs.
            If optAFS.Checked Then
                'Loop through the addresses
                AfsModbus = New NbsAfsModbus.AfsModbus(Port, "AFS")
                If AfsModbus.Open Then
                    For Index = iLowID To iHighID
                        lblStatus.Text = "Searching " & Port & " for ID " & Index.ToString
                        My.Application.DoEvents()

                        If bAbort Then
                            AfsModbus.Close()
                            Exit Sub
                        End If

                        ' A False result from GetLoopnames counts as a device present; AFS also
                        ' needs ReadMsgList(1) to return something other than "none", and an
                        ' exception there is taken as no device.
                        If Not AfsModbus.GetLoopnames(Index) Then
                            Try
                                'Try to read a command here
                                TestID = AfsModbus.ReadMsgList(1)
                                If TestID <> "none" Then
                                    bFound = True
                                    lstFound.Items.Add("AFS Controller on " & Port & " with ID= " & Index)
                                End If
                            Catch err As System.Exception
                                'No controller here
                            End Try
                        End If
                        ProgressBar1.PerformStep()
                        ProgressBar1.Refresh()
                    Next
                    AfsModbus.Close()
                End If
            End If

            If optModbus.Checked Then
                'Loop through the addresses
                AfsModbus = New NbsAfsModbus.AfsModbus(Port, "MOD")
                If AfsModbus.Open Then
                    For Index = iLowID To iHighID
                        lblStatus.Text = "Searching " & Port & " for ID " & Index.ToString
                        My.Application.DoEvents()
                        If bAbort Then
                            AfsModbus.Close()
                            Exit Sub
                        End If
                        ' For Modbus a False GetLoopnames result alone counts as a device found.
                        If Not AfsModbus.GetLoopnames(Index) Then
                            bFound = True
                            lstFound.Items.Add("Modbus Controller on " & Port & " with ID = " & Index)
                        End If
                        ProgressBar1.PerformStep()
                        ProgressBar1.Refresh()
                    Next
                    AfsModbus.Close()
                End If
            End If

            If optBioFloProAB.Checked Then
                'Loop through the addresses
                AfsModbus = New ABModbusComSP(Port)
                AfsModbus.setupport()
                If AfsModbus.Open Then
                    For Index = iLowID To iHighID
                        lblStatus.Text = "Searching " & Port & " for ID " & Index.ToString
                        My.Application.DoEvents()
                        If bAbort Then
                            AfsModbus.Close()
                            Exit Sub
                        End If
                        If Not AfsModbus.GetLoopnames(Index) Then
                            bFound = True
                            lstFound.Items.Add("BioFloProAB Controller on " & Port & " with ID = " & Index)
                        End If
                        ProgressBar1.PerformStep()
                        ProgressBar1.Refresh()
                    Next
                    AfsModbus.Close()
                End If
            End If

        Catch err As System.Exception
            ' Any exception, such as a range box that is not numeric, closes the open port and
            ' ends the scan quietly; bFound keeps its value.
            If Not AfsModbus Is Nothing Then AfsModbus.Close()
        End Try

    End Sub
    Private Sub AddFoundController(ByVal Port As String, ByVal Protocol As String, ByVal ID As Integer)
        Dim c As Integer = 0
        Dim Msg As String
        Dim pIndex As Integer
        Dim k As Integer
        Dim NewName As String
        Dim CtrlrName As String
        Dim ctrlParts() As String

        ' First pass over the 32 slots in order: an identical entry (port, protocol and ID) is
        ' skipped silently, and a device on the port with another protocol blocks the add with a
        ' message. The first slot that meets either test decides.
        Do While c <= 31
            If QUAVOVEXCfg.Devices(c).DevID <> "none" And QUAVOVEXCfg.Devices(c).Port = Port And QUAVOVEXCfg.Devices(c).Protocol = Protocol And QUAVOVEXCfg.Devices(c).ID = ID Then
                Exit Sub
            ElseIf QUAVOVEXCfg.Devices(c).DevID <> "none" And QUAVOVEXCfg.Devices(c).Port = Port And QUAVOVEXCfg.Devices(c).Protocol <> Protocol Then
                ReDim ctrlParts(4)
                ctrlParts(0) = "Controller "
                ctrlParts(1) = ID
                ctrlParts(2) = " cannot be added on "
                ctrlParts(3) = Port
                ctrlParts(4) = "."
                Msg = String.Concat(ctrlParts)
                Msg = Msg & "  " & Port & " is currently in use by a different protocol."
                MsgBox(Msg)
                Exit Sub
            End If
            c = c + 1
        Loop

        ' Second pass counts devices on the port; once 8 are found the add is refused, e.g. 8
        ' entries already on COM3.
        c = 0
        pIndex = 0
        Do While c <= 31
            If QUAVOVEXCfg.Devices(c).DevID <> "none" And QUAVOVEXCfg.Devices(c).Port = Port Then pIndex += 1
            If pIndex >= 8 Then
                ReDim ctrlParts(4)
                ctrlParts(0) = "Controller "
                ctrlParts(1) = ID
                ctrlParts(2) = " cannot be added on "
                ctrlParts(3) = Port
                ctrlParts(4) = "."
                Msg = String.Concat(ctrlParts)
                Msg = Msg & "  " & "There are already " & CStr(8) & " devices currently in use."
                MsgBox(Msg)
                Exit Sub
            End If
            c = c + 1
        Loop

        'Add the controller in the first available place in the config array
        k = 0
        ' The first empty slot k gets DevID "Dev" & (k + 1), e.g. slot 4 becomes "Dev5". bDirty
        ' marks the configuration as changed. If all 32 slots are used, nothing is added and no
        ' message appears.
        Do While k <= 31
            If QUAVOVEXCfg.Devices(k).DevID = "none" Then
                QUAVOVEXCfg.bDirty = True
                QUAVOVEXCfg.Devices(k).DevID = "Dev" & CStr(k + 1)
                QUAVOVEXCfg.Devices(k).Port = Port
                QUAVOVEXCfg.Devices(k).Protocol = Protocol
                QUAVOVEXCfg.Devices(k).LpMax = iMaxLoops
                QUAVOVEXCfg.Devices(k).ID = ID
                CtrlrName = "Controller " & ID
                If Protocol = "AFS" Then
                    CtrlrName = CtrlrName & "A"
                ElseIf Protocol = "MOD" Then
                    CtrlrName = CtrlrName & "M"
                ElseIf Protocol = "MODBUSAB" Then
                    CtrlrName = CtrlrName & "AB"
                End If
                ' The name follows the same pattern as the manual wizard: "Controller " plus the
                ' ID and a suffix, numbered 1, 2 and so on until GetControllerByName finds no
                ' match.
                pIndex = 1
                NewName = CtrlrName
                Do While Not GetControllerByName(NewName) Is Nothing
                    NewName = CtrlrName & CStr(pIndex)
                    pIndex = pIndex + 1
                Loop
                QUAVOVEXCfg.Devices(k).Name = NewName
                Exit Sub
            End If
            k = k + 1
        Loop

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim sPorts As String

        ' Both combo boxes get every serial port name, and only the add-page combo also gets
        ' "Network" as its last item.
        For Each sPorts In My.Computer.Ports.SerialPortNames
            cmbPorts.Items.Add(sPorts)
            cmbPort.Items.Add(sPorts)
        Next

        cmbPort.Items.Add("Network")

        ' The saved index is restored only if it fits. E.g. with saved index 2 and two ports,
        ' cmbPorts gets -1 and the index resets to 0, so cmbPort then selects its first item.
        If cmbPorts.Items.Count > QUAVOVEXCfg.SearchCommIndex Then
            cmbPorts.SelectedIndex = QUAVOVEXCfg.SearchCommIndex
        Else
            cmbPorts.SelectedIndex = -1
            QUAVOVEXCfg.SearchCommIndex = 0
        End If

        If cmbPort.Items.Count > QUAVOVEXCfg.SearchCommIndex Then
            cmbPort.SelectedIndex = QUAVOVEXCfg.SearchCommIndex
        Else
            cmbPort.SelectedIndex = 0
            QUAVOVEXCfg.SearchCommIndex = 0
        End If
        Timer1.Enabled = False
        txtWait.Visible = False

        ' Puts back the cursor Load saved, ending the wait cursor set for the search and add
        ' pages.
        Me.Cursor = tmpCursor

    End Sub

    Private Sub optBioFloProAB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBioFloProAB.CheckedChanged
        If optBioFloProAB.Checked Then
            SearchProtocol = 3
        End If
    End Sub

    Private Sub optAfs_Add_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optAfs_Add.CheckedChanged
        If optAfs_Add.Checked Then
            Protocol = "AFS"
            ' Leaving the TCP option re-enables the port list and moves it off "Network" to the
            ' first entry.
            If cmbPort.SelectedItem = "Network" Then
                cmbPort.SelectedIndex = 0
                cmbPort.Enabled = True
            End If
        End If
    End Sub

    Private Sub optModbus_Add_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optModbus_Add.CheckedChanged
        If optModbus_Add.Checked Then
            Protocol = "MOD"
            If cmbPort.SelectedItem = "Network" Then
                cmbPort.SelectedIndex = 0
                cmbPort.Enabled = True
            End If
        End If
    End Sub

    Private Sub optBioFloProAB_Add_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBioFloProAB_Add.CheckedChanged
        If optBioFloProAB_Add.Checked Then
            Protocol = "MODBUSAB"
            If cmbPort.SelectedItem = "Network" Then
                cmbPort.SelectedIndex = 0
                cmbPort.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' From the ID page Back returns to protocol choice; from the name page it returns to the
        ' IP page for "Network" and to the ID page otherwise.
        If TabControl.SelectedIndex = TID Then
            btnSearch.Text = "Next"
            TabControl.SelectedIndex = TADD
        ElseIf TabControl.SelectedIndex = TNAME Then
            If cmbPort.SelectedItem = "Network" Then
                TabControl.SelectedIndex = TIP
            Else
                TabControl.SelectedIndex = TID
            End If
            btnSearch.Text = "Next"
        End If
    End Sub

    Private Sub cmbPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPort.SelectedIndexChanged
        ' "Network" and the TCP option keep each other in step: picking Network checks TCP.
        If cmbPort.SelectedItem = "Network" Then
            optTCP_Add.Checked = True
        End If
    End Sub

    Private Sub optTCP_Add_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTCP_Add.CheckedChanged
        If optTCP_Add.Checked Then
            ' Selecting "Network" raises cmbPort_SelectedIndexChanged again, which sets Checked to
            ' True once more; the option is already checked, so no further event follows.
            cmbPort.SelectedItem = "Network"
            cmbPort.Enabled = False
            Protocol = "TCPMOD"
        End If
    End Sub

End Class
