' Runs the configuration screen for the OPC server's controllers. It loads serial and TCP
' controller definitions from four XML files into the shared Devices slot array. It then polls
' each configured controller through a driver object to refresh its status and loop names, shows
' the result in an owner-drawn list with one loop combo box per listed device, and writes the
' array back out split by protocol. Load fills every slot with a "none" placeholder before any
' file is read, so later code can test DevID without null checks. Add, Edit and Search change
' slots and then call UpdateStatus, which ends by rebuilding the list. Unsaved edits are tracked
' in bDirty, and the window only exits through CloseForm, which may save first.
Imports System.XML
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text
Imports NbsAfsModbus
Imports TCPModbus
Public Class frmMain

    Private ConfigFile As String
    ''' <summary>
    ''' Name table and namespace manager rebuilt on each ReadXMLFile call; the non-MOD pair is also
    ''' used when the MODBUSAB file is read.
    ''' </summary>
    Private AFSnt As NameTable
    Private AFSnsmgr As XmlNamespaceManager
    Private MODnt As NameTable
    Private MODnsmgr As XmlNamespaceManager
    Private PreviousListItem As Integer = -1
    Private RefFlag As Boolean = False
    Private StartForm As Form
    Private bUnitInfo As Boolean = False
    ''' <summary>
    ''' Built from the running assembly's version and appended to the window title in the
    ''' constructor.
    ''' </summary>
    Private Revison As String = "Rev. " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version().ToString
    ''' <summary>
    ''' Section and DevID are state shared by ReadTCPXMLFile and ProcessXmlAttr: the current TCP
    ''' element group, and the slot of the TCP device being filled, which stays -1 until a
    ''' DeviceName item allocates one.
    ''' </summary>
    Private Section As String = ""
    Private DevID As Integer = -1


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        'Single instance only
        Dim procArray() As Process
        ' GetProcessesByName includes this process, so UBound greater than 0 means at least one
        ' other copy of the configuration program is running, and End then stops this copy at once
        ' without a message.
        procArray = System.Diagnostics.Process.GetProcessesByName("NBSOPCSvrCfg")
        If Not (procArray Is Nothing) AndAlso UBound(procArray) > 0 Then
            'A previous instance of the server configuration exists, terminate this one
            End
        End If

        procArray = System.Diagnostics.Process.GetProcessesByName("NBSAFS")
        ' For the server processes, UBound of 0 or more means at least one is running; each of the
        ' three checks shows a message and ends the program, so configuration cannot start while
        ' any of them is up.
        If Not (procArray Is Nothing) AndAlso UBound(procArray) >= 0 Then
            'The server must be shut down before the configuration program is started.
            MsgBox("The QUAVOVEX OPCServer must be shut down before it can be configured. ")
            End
        End If
        procArray = System.Diagnostics.Process.GetProcessesByName("NBSMODBUS")
        If Not (procArray Is Nothing) AndAlso UBound(procArray) >= 0 Then
            'The server must be shut down before the configuration program is started.
            MsgBox("The QUAVOVEX OPCServer must be shut down before it can be configured. ")
            End
        End If
        procArray = System.Diagnostics.Process.GetProcessesByName("BIOFLOPROAB")
        If Not (procArray Is Nothing) AndAlso UBound(procArray) >= 0 Then
            'The server must be shut down before the configuration program is started.
            MsgBox("The BioFloProAB OPCServer must be shut down before it can be configured. ")
            End
        End If

        Me.Text = Me.Text & "  " & Revison
        ' The form starts with no unsaved changes; this flag is what CloseForm checks before
        ' offering to save.
        bDirty = False
    End Sub

    ''' <summary>
    ''' Loads one serial-protocol file written by WriteXMLFile into Devices. It walks the nodes
    ''' once: an element without attributes names the current section, and an item element is
    ''' applied according to that section. The item's key and value attributes are read by position
    ''' as reader(0) and reader(1). The local Section hides the class field, so reading here leaves
    ''' the TCP reader's state alone. A missing file leaves Devices untouched.
    ''' </summary>
    Private Sub ReadXMLFile(ByVal FileName As String, ByVal Mode As String)
        Dim i As Integer
        Dim k As String
        Dim Section As String = ""
        Dim Date1 As String = ""
        Dim reader As XmlTextReader = Nothing
        If Not IO.File.Exists(FileName) Then Exit Sub
        Try
            If Mode = "MOD" Then
                'Create and load the document.
                MODnt = New NameTable()
                MODnsmgr = New XmlNamespaceManager(MODnt)
                MODnsmgr.AddNamespace(String.Empty, "MODSetup")
                reader = New XmlTextReader(FileName, MODnt)
            Else
                'Create and load the document.
                AFSnt = New NameTable()
                AFSnsmgr = New XmlNamespaceManager(AFSnt)
                AFSnsmgr.AddNamespace(String.Empty, "AFSSetup")
                reader = New XmlTextReader(FileName, AFSnt)
            End If
            ' With XmlResolver set to Nothing, the reader does not fetch any external resource the
            ' file refers to.
            reader.XmlResolver = Nothing

            'Parse the file and process each of the nodes.
            While reader.Read
                Select Case reader.NodeType

                    Case XmlNodeType.Element
                        ' DEVICE_TABLE, SYSCONFIG, DEVICELIST and each DevN section have no
                        ' attributes, so they set Section; their item children carry two
                        ' attributes and fall to the Else branch.
                        If reader.HasAttributes = False Then
                            Section = reader.Name
                        Else

                            If Section = "SYSCONFIG" Then
                                If reader(0) = "date" Then
                                    Date1 = reader(1)
                                ElseIf reader(0) = "version" Then
                                    ' WriteSysCfg writes date before version, so Date1 already
                                    ' holds the date here and the label reads version, two spaces,
                                    ' date.
                                    Date1 = reader(1) & "  " & Date1
                                    ' Only Mode "AFS" writes to lblFileInfo; the MOD and MODBUSAB
                                    ' files both write to lblModFileInfo, and the one read later
                                    ' wins.
                                    If Mode = "AFS" Then
                                        lblFileInfo.Text = Date1
                                    Else
                                        lblModFileInfo.Text = Date1
                                    End If
                                End If

                            ElseIf Section = "DEVICELIST" Then
                                'Device Number = Value
                                If IsNumeric(reader(0)) Then
                                    ' DEVICELIST keys 1 to 16 are numeric, so comtimeout and
                                    ' maxdevices are skipped; the value names the device's
                                    ' section, and a "none" value fails the Dev prefix test.
                                    k = reader(1)
                                    If Microsoft.VisualBasic.Left(k, 3) = "Dev" Then
                                        ' The slot comes from the Dev number, not the key: value
                                        ' Dev12 gives Right("Dev12", 2) = "12" and slot 11. A
                                        ' fresh clsCtrlConfig replaces whatever the slot held, so
                                        ' a later file naming the same DevN replaces the earlier
                                        ' entry.
                                        i = CInt(Microsoft.VisualBasic.Right(k, Len(k) - 3)) - 1
                                        If i >= 0 And i < 32 Then 'we only support max of 32 devices right now
                                            Devices(i) = Nothing
                                            Devices(i) = New clsCtrlConfig(reader(1), Mode)
                                        End If
                                    End If
                                End If

                            ElseIf Microsoft.VisualBasic.Left(Section, 3) = "Dev" Then
                                ' Recovers the slot from section names such as Dev12,
                                ' Dev12RefreshRate or Dev12Loops. For Dev12Loops, k is "12Loops"
                                ' and its second character is a digit, so two digits are taken and
                                ' i = 11. For Dev3RefreshRate, the second character is "R", so one
                                ' digit gives i = 2.
                                k = Microsoft.VisualBasic.Right(Section, Len(Section) - 3)
                                If IsNumeric(Mid(k, 2, 1)) Then
                                    i = CInt(Microsoft.VisualBasic.Left(k, 2)) - 1
                                Else
                                    i = CInt(Microsoft.VisualBasic.Left(k, 1)) - 1
                                End If

                                ' Only sections for Dev1 to Dev16 are applied, and the values go
                                ' to whatever object the slot holds, which the DEVICELIST items
                                ' earlier in the same file have just replaced.
                                If (i >= 0 And i < 16) Then

                                    ' Keys not listed here, such as baud, Unit info or
                                    ' readrefresh, are read and ignored, as are all keys of the
                                    ' RefreshRate section.
                                    Select Case reader(0)

                                        Case "name"
                                            Devices(i).Name = reader(1)
                                        Case "id"
                                            Devices(i).ID = CInt(reader(1))
                                        Case "port"
                                            Devices(i).Port = reader(1)
                                        Case "loopsperdevice"
                                            Devices(i).LpMax = CInt(reader(1))
                                    End Select

                                    ' In a Loops section, each item has key = running number and
                                    ' value = "name,index", or "name,units,index" for MODBUSAB,
                                    ' with a 1-based index.
                                    If Microsoft.VisualBasic.Right(Section, 5) = "Loops" Then
                                        If IsNumeric(reader(0)) Then
                                            k = reader(1)
                                            Dim Colon As Integer = InStr(k, ",")
                                            ' Colon holds the position of the first comma; a value
                                            ' above 1 means there is a name before it.
                                            If Colon > 1 Then
                                                ' A malformed entry, such as a non-numeric index, is
                                                ' dropped by the empty Catch, and the rest of the
                                                ' file is still read.
                                                Try
                                                    Dim strArray() As String
                                                    strArray = k.Split(",")

                                                    ' MODBUSAB files keep the original loop position in
                                                    ' the third field, so "A,u,3" goes to loop 2 and
                                                    ' gaps survive a reload; other protocols carry the
                                                    ' compact number WriteDevConfig gave, so their loops
                                                    ' land packed from slot 0.
                                                    If Devices(i).protocol = "MODBUSAB" Then
                                                        Dim j As Integer = CInt(CDbl(strArray(2)) - 1)

                                                        Devices(i)(j) = strArray(0)
                                                    Else
                                                        Dim j As Integer = CInt(CDbl(strArray(1)) - 1)

                                                        Devices(i)(j) = strArray(0)
                                                    End If

                                                Catch ex As Exception
                                                End Try
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ' These cases show the content of any text, CDATA, processing-instruction,
                    ' doctype or entity node in a message box and reading continues; comment
                    ' nodes, which WriteXMLFile does write, fall through silently.
                    Case XmlNodeType.Text
                        MsgBox("Text: " & reader.Value)

                    Case XmlNodeType.CDATA
                        MsgBox("CDATA: " & reader.Value)

                    Case XmlNodeType.ProcessingInstruction
                        MsgBox("Inst: " & reader.Name & ", " & reader.Value)

                    Case XmlNodeType.DocumentType
                        MsgBox("Document Type: " & reader.Name & ", " & reader.Value)

                    Case XmlNodeType.EntityReference
                        MsgBox("EntityRef: " & reader.Name)

                End Select
            End While

            'Close the reader.
            reader.Close()
        Catch ex As Exception
            ' On any parse error the reader is closed, and whatever was loaded before the error
            ' stays in Devices.
            If Not reader Is Nothing Then reader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Loads TCP devices from the file WriteTCPDevConfig writes: one TCP_DEVICE element with a
    ''' nested LOOPS element per device. Each start element updates the shared Section field, and
    ''' each item's key and value attributes go to ProcessXmlAttr, which relies on DevID set by the
    ''' enclosing TCP_DEVICE. Any exception while reading ends the loop and keeps what was loaded so
    ''' far.
    ''' </summary>
    Private Sub ReadTCPXMLFile(ByVal CfgFile As String, ByVal Mode As String)
        Dim strName As String ' Local variable for xml node
        Dim strValue As String 'local variable for xml attribute value
        Dim StrTemp As String 'Temp variable to store return value
        Dim strSection As String
        Dim strSection2 As String
        Dim strKey As String
        Dim strVal As String
        Dim blnMoreData As Boolean

        strSection = ""
        strSection2 = ""
        strKey = ""
        strVal = ""

        If CfgFile = "" Then Exit Sub

        If Not IO.File.Exists(CfgFile) Then Exit Sub
        Dim myStreamReader As StreamReader = New System.IO.StreamReader(CfgFile)
        ' The XML reader reads through the StreamReader's underlying stream, so closing the
        ' StreamReader at the end releases the file.
        Dim xmlTextReader As XmlTextReader = New XmlTextReader(myStreamReader.BaseStream)
        xmlTextReader.XmlResolver = Nothing

        Do
            Try
                blnMoreData = xmlTextReader.Read
                If (blnMoreData) Then
                    Try
                        'Is this an Xml start element node?
                        If (xmlTextReader.IsStartElement) Then
                            ' Any element other than TCP_DEVICE, LOOPS or item clears Section, so
                            ' items under SYSCONFIG, such as logoption, are ignored.
                            strSection = xmlTextReader.LocalName

                            If (strSection = "TCP_DEVICE") Then
                                Section = "TCP_DEVICE"
                                ' Each new device starts with DevID -1; ProcessXmlAttr allocates a
                                ' slot when it meets the DeviceName item.
                                DevID = -1
                            ElseIf (strSection = "LOOPS") Then
                                Section = "LOOPS"
                            ElseIf (strSection = "item") Then
                                'Does this element have any attributes?
                                If (xmlTextReader.HasAttributes) Then
                                    'Yes, read all of the attributes
                                    For j As Integer = 0 To (xmlTextReader.AttributeCount - 1)
                                        'goto the next attribute,
                                        xmlTextReader.MoveToAttribute(j)
                                        'Store the name and value of the attribute
                                        strTemp = xmlTextReader.Name
                                        strValue = xmlTextReader.Value
                                        ' Attributes are matched by name here, so their order does
                                        ' not matter, unlike in ReadXMLFile.
                                        If (strTemp = "key") Then
                                            strKey = strValue
                                        ElseIf (strTemp = "value") Then
                                            strVal = strValue
                                        End If
                                        'Loop to the next one and do the same thing
                                    Next
                                    ' An item met while Section is empty is skipped.
                                    If Section = "TCP_DEVICE" Or Section = "LOOPS" Then
                                        ProcessXmlAttr(Section, strKey, strVal)
                                    End If
                                End If
                            Else
                                Section = ""
                            End If
                        End If
                    Catch
                        ' An exception inside element handling, for example from ProcessXmlAttr,
                        ' ends the read just as a parse error does.
                        blnMoreData = False
                    End Try
                End If
            Catch
                blnMoreData = False
            End Try

        Loop Until (blnMoreData = False)

        myStreamReader.Close()
        myStreamReader.Dispose()
    End Sub

    ''' <summary>
    ''' Applies one TCP item to Devices. A DeviceName item claims the first slot in 0 to 31 whose
    ''' DevID is "none", records it in the DevID field and marks the slot TCPMOD. The other keys
    ''' then fill that slot, so DeviceName must come first, as WriteTCPDevConfig writes it. If no
    ''' slot is free, DevID stays -1 and the items guarded by DevID checks are skipped.
    ''' </summary>
    Private Sub ProcessXmlAttr(ByVal Grp As String, ByVal Key As String, ByVal Val As String)
        Dim Loop1 As clsQUAVOVEXLoop = Nothing
        Dim Item1 As clsNBSOPCItem = Nothing

        If (Grp = "TCP_DEVICE") Then
            If Key = "DeviceName" Then
                For i As Integer = 0 To 31
                    If Devices(i).DevID = "none" Then
                        ' The slot's DevID becomes its index instead of "none", which marks the
                        ' slot as used for every later free-slot scan.
                        Devices(i).DevID = i
                        DevID = i
                        Devices(DevID).Name = Val
                        Devices(DevID).Protocol = "TCPMOD"
                        Exit For
                    End If
                Next
            End If
            If Key = "DeviceID" Then
                If IsNumeric(Val) Then
                    Devices(DevID).ID = CInt(Val)
                End If
            End If
            If Key = "HostName" And DevID >= 0 Then
                Try
                    ' HostName is kept in Port, which UpdateStatus hands to the TCP driver as the
                    ' address to connect to.
                    Devices(DevID).Port = Val
                Catch ex As Exception

                End Try
            End If
            If Key = "TCPPort" And DevID >= 0 Then
                Try
                    ' Option1 holds the TCP port number as text; UpdateStatus overwrites it with
                    ' the driver's TCPPort when the device connects.
                    Devices(DevID).Option1 = Val
                Catch ex As Exception

                End Try
            End If
        ElseIf (Grp = "LOOPS") And DevID >= 0 Then
            Try
                ' LOOPS keys are the 0-based loop positions WriteTCPDevConfig wrote, so key 4
                ' fills loop 4; a non-numeric or out-of-range key is dropped by the Catch.
                Devices(DevID)(CInt(Key)) = Val
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Every close request is cancelled; CloseForm either ends the process with End or returns on
    ''' Cancel, so the window never closes through the normal path.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CloseForm()
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Fills all 32 slots with placeholders, reads the four configuration files, polls the devices
    ''' and shows the result, with a wait dialog on screen throughout. SetStartForm must have been
    ''' called first, because StartForm is hidden at the end.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim str1 As String
        Dim objCursor As Cursor
        Dim Di As Dialog1


        Me.Top = 40
        Me.Left = 60

        'Initialize modbus devices
        lblFileName.Text = AFSCFGFILE
        lblModFileName.Text = MODCFGFILE
        str1 = "The MellaVia OPC server controller configuration is summarized below.  " & vbCrLf
        str1 = str1 & " > Use ""Search"" to automatically scan for connected controllers.  " & vbCrLf
        str1 = str1 & " > Use ""Refresh"" to update the status of existing connections." & vbCrLf
        str1 = str1 & " > Use ""Add"" or ""Edit"" to manually configure a connection."
        lblHeader.Text = str1

        Me.Cursor = Cursors.Arrow
        lblRefresh.Visible = True
        Me.Refresh()

        Di = New Dialog1
        Di.Message = "One moment please, reading device status."
        objCursor = Di.Cursor
        Di.Cursor = Cursors.WaitCursor
        Di.Show()
        Di.Update()

        ' Every slot gets a "none" placeholder before any file is read, so code that tests
        ' Devices(i).DevID never meets Nothing.
        For i As Integer = 0 To 31
            Devices(i) = New clsCtrlConfig("none", "AFS")
        Next

        'Read in available controller configurations
        ReadXMLFile(AFSCFGFILE, "AFS")
        ' Order matters: serial files place devices by their DevN numbers, with later files
        ' replacing the same slot, and TCP devices then take the first slots still free.
        ReadXMLFile(MODCFGFILE, "MOD")
        ' The MODBUSAB file goes through the non-MOD branch of ReadXMLFile, so it reuses the AFS
        ' name table fields.
        ReadXMLFile(BIOFLOPROABFILE, "MODBUSAB")
        ReadTCPXMLFile(TCPMODFILE, "TCPMOD")

        lblRefresh.Visible = True
        Me.Refresh()
        ' UpdateStatus contacts each configured controller and ends by rebuilding the list.
        UpdateStatus()
        StartForm.Hide()
        Di.Dispose()
    End Sub

    ''' <summary>
    ''' Rebuilds lstDevices from Devices. Row 0 is a placeholder drawn as the column header, and
    ''' each used slot adds one tab-separated row of name, port, protocol, ID and status. The k-th
    ''' listed device gets the k-th loop combo box whatever its slot index, so devices past the
    ''' sixteenth get no loop box.
    ''' </summary>
    Private Sub UpdateListBox()
        Dim DevString As String
        Dim ctrlbox As ComboBox
        Dim LoopBoxNumber As Integer = 0

        lstDevices.BeginUpdate()
        lstDevices.Items.Clear()
        lstDevices.Items.Add("Header")

        ' All 16 loop boxes are cleared first, so boxes left over from removed devices come up
        ' empty.
        For i As Integer = 0 To 15
            ctrlbox = GetLoopBox(i)
            If Not (ctrlbox Is Nothing) Then ctrlbox.Items.Clear()
        Next

        For i As Integer = 0 To 31
            If Not (Devices(i) Is Nothing) AndAlso Devices(i).DevID <> "none" Then
                DevString = Devices(i).Name & vbTab 'DevName
                DevString = DevString & Devices(i).Port & vbTab 'Port
                DevString = DevString & Devices(i).Protocol & vbTab 'Protocol
                DevString = DevString & Devices(i).ID & vbTab 'Id
                ' The trailing tab after Status lets lstDevices_DrawItem cut the Status field with
                ' the same tab search it uses for the others.
                DevString = DevString & Devices(i).Status & vbTab 'Status
                ctrlbox = GetLoopBox(LoopBoxNumber)
                ' Loops run from 0 to LpMax inclusive; empty and "none" names are left out of the
                ' box.
                For j As Integer = 0 To Devices(i).LpMax
                    If Devices(i)(j) <> "" And Devices(i)(j) <> "none" Then
                        If Not (ctrlbox Is Nothing) Then
                            ctrlbox.Items.Add(Devices(i)(j))
                        End If
                    End If
                Next
                If Not (ctrlbox Is Nothing) Then
                    ' The first loop is preselected so the box shows a name without being opened.
                    If ctrlbox.Items.Count > 0 Then ctrlbox.SelectedIndex = 0
                End If

                lstDevices.Items.Add(DevString)
                LoopBoxNumber += 1
            End If
        Next
        lstDevices.EndUpdate()
        lstDevices.Refresh()
    End Sub

    ''' <summary>
    ''' Maps list positions 0 to 15 to the sixteen loop combo boxes; any other index gives Nothing,
    ''' which callers check before use.
    ''' </summary>
    Private Function GetLoopBox(ByVal Index As Integer) As ComboBox
        Select Case Index
            Case 0
                GetLoopBox = cmbDev1Loops
            Case 1
                GetLoopBox = cmbDev2Loops
            Case 2
                GetLoopBox = cmbDev3Loops
            Case 3
                GetLoopBox = cmbDev4Loops
            Case 4
                GetLoopBox = cmbDev5Loops
            Case 5
                GetLoopBox = cmbDev6Loops
            Case 6
                GetLoopBox = cmbDev7Loops
            Case 7
                GetLoopBox = cmbDev8Loops
            Case 8
                GetLoopBox = cmbDev9Loops
            Case 9
                GetLoopBox = cmbDev10Loops
            Case 10
                GetLoopBox = cmbDev11Loops
            Case 11
                GetLoopBox = cmbDev12Loops
            Case 12
                GetLoopBox = cmbDev13Loops
            Case 13
                GetLoopBox = cmbDev14Loops
            Case 14
                GetLoopBox = cmbDev15Loops
            Case 15
                GetLoopBox = cmbDev16Loops
            Case Else
                GetLoopBox = Nothing
        End Select

    End Function

    Private Sub lstDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDevices.SelectedIndexChanged
        ' Forces a repaint so DrawItem redraws both the old and the new selection highlight.
        lstDevices.Refresh()
    End Sub

    ''' <summary>
    ''' Owner-draws one row of lstDevices. Row 0 is the bold header; every other row is split at its
    ''' tabs into five columns and drawn at fixed x offsets that match the header, blue with white
    ''' text when selected. Loop names are not drawn here, since they live in the combo boxes.
    ''' </summary>
    Private Sub lstDevices_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstDevices.DrawItem
        Dim Name As String = ""
        Dim Port As String = ""
        Dim Protocol As String = ""
        Dim ID As String = ""
        Dim Status As String = ""
        Dim font As System.Drawing.Font
        Dim Brush2 As Brush
        Dim Brush1 As Brush
        Dim Semi As Integer
        Dim rectangle As Rectangle
        ' sender is typed Object, so Items, GetItemRectangle and SelectedIndex are resolved by
        ' late binding on the list box raising the event.
        If e.Index < 0 Or e.Index >= sender.Items.Count Then Exit Sub
        rectangle = sender.GetItemRectangle(e.Index)

        If e.Index = 0 Then
            font = New Drawing.Font("Microsoft SansSerif", 8, Drawing.FontStyle.Bold)
            Brush1 = New System.Drawing.SolidBrush(Drawing.Color.White)
            Brush2 = New System.Drawing.SolidBrush(Drawing.Color.Black)
            e.Graphics.FillRectangle(Brush1, rectangle)
            e.Graphics.DrawString("Controller", font, Brush2, rectangle.Left + 2, rectangle.Top + 2)
            e.Graphics.DrawString("Comm Port", font, Brush2, rectangle.Left + 102, rectangle.Top + 2)
            e.Graphics.DrawString("Protocol", font, Brush2, rectangle.Left + 202, rectangle.Top + 2)
            e.Graphics.DrawString("  ID  ", font, Brush2, rectangle.Left + 302, rectangle.Top + 2)
            e.Graphics.DrawString("Status", font, Brush2, rectangle.Left + 382, rectangle.Top + 2)
            e.Graphics.DrawString("Loops", font, Brush2, rectangle.Left + 490, rectangle.Top + 2)
            e.Graphics.DrawLine(Pens.Black, rectangle.Left, rectangle.Bottom, rectangle.Right, rectangle.Bottom)
        Else
            Dim s As String = sender.Items(e.Index)
            ' Each block peels off one field. For "Pump" tab "COM1" tab "MOD" tab "3" tab "Active"
            ' tab, the first InStr gives 5, Name becomes "Pump" and s keeps the rest from "COM1";
            ' repeating gives Port, Protocol, ID and finally Status, which the trailing tab
            ' closes.
            Semi = InStr(s, vbTab)
            If Semi > 1 Then
                Name = Microsoft.VisualBasic.Left(s, Semi - 1)
                s = Microsoft.VisualBasic.Right(s, Len(s) - Semi)
            End If
            Semi = InStr(s, vbTab)
            If Semi > 1 Then
                Port = Microsoft.VisualBasic.Left(s, Semi - 1)
                s = Microsoft.VisualBasic.Right(s, Len(s) - Semi)
            End If
            Semi = InStr(s, vbTab)
            If Semi > 1 Then
                Protocol = Microsoft.VisualBasic.Left(s, Semi - 1)
                s = Microsoft.VisualBasic.Right(s, Len(s) - Semi)
            End If
            Semi = InStr(s, vbTab)
            If Semi > 1 Then
                ID = Microsoft.VisualBasic.Left(s, Semi - 1)
                s = Microsoft.VisualBasic.Right(s, Len(s) - Semi)
            End If
            Semi = InStr(s, vbTab)
            If Semi > 1 Then
                Status = Microsoft.VisualBasic.Left(s, Semi - 1)
                s = Microsoft.VisualBasic.Right(s, Len(s) - Semi)
            End If

            If e.Index = sender.SelectedIndex Then
                'Selected
                font = New Drawing.Font("Microsoft SansSerif", 8)
                Brush1 = New System.Drawing.SolidBrush(Drawing.Color.Blue)
                Brush2 = New System.Drawing.SolidBrush(Drawing.Color.White)
                e.Graphics.FillRectangle(Brush1, rectangle.Left, rectangle.Top + 1, rectangle.Right - rectangle.Left, rectangle.Bottom - rectangle.Top - 1)
                e.Graphics.DrawString(Name, font, Brush2, rectangle.Left + 2, rectangle.Top + 6)
                e.Graphics.DrawString(Port, font, Brush2, rectangle.Left + 102, rectangle.Top + 6)
                e.Graphics.DrawString(Protocol, font, Brush2, rectangle.Left + 202, rectangle.Top + 6)
                e.Graphics.DrawString(ID, font, Brush2, rectangle.Left + 302, rectangle.Top + 6)
                e.Graphics.DrawString(Status, font, Brush2, rectangle.Left + 382, rectangle.Top + 6)
            Else
                'not selected
                font = New Drawing.Font("Microsoft SansSerif", 8)
                Brush1 = New System.Drawing.SolidBrush(Drawing.Color.White)
                Brush2 = New System.Drawing.SolidBrush(Drawing.Color.Black)
                e.Graphics.FillRectangle(Brush1, rectangle.Left, rectangle.Top + 1, rectangle.Right - rectangle.Left, rectangle.Bottom - rectangle.Top - 1)
                e.Graphics.DrawString(Name, font, Brush2, rectangle.Left + 2, rectangle.Top + 6)
                e.Graphics.DrawString(Port, font, Brush2, rectangle.Left + 102, rectangle.Top + 6)
                e.Graphics.DrawString(Protocol, font, Brush2, rectangle.Left + 202, rectangle.Top + 6)
                e.Graphics.DrawString(ID, font, Brush2, rectangle.Left + 302, rectangle.Top + 6)
                e.Graphics.DrawString(Status, font, Brush2, rectangle.Left + 382, rectangle.Top + 6)
            End If
        End If

        ' Every branch above creates both brushes and the font, so all three exist here and are
        ' released after each row is drawn.
        Brush1.Dispose()
        Brush2.Dispose()
        font.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the selected controller by marking its slot free (DevID "none") and clearing its
    ''' name and ID. The slot's loop names stay but are no longer listed or written. The change
    ''' lives only in memory until Save or the close prompt writes it.
    ''' </summary>
    Private Sub cmdRmv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRmv.Click
        Dim CtrlName As String
        Dim Mesg As String
        Dim Yes_No As MsgBoxResult
        Dim Controller As clsCtrlConfig

        CtrlName = GetSelectedControllerName()

        If CtrlName = "" Then
            MsgBox("Select an item before clicking Remove")
            Exit Sub
        End If

        Mesg = "Are you sure you want to remove controller " & CtrlName & " from the server configuration?"
        ' DefaultButton2 makes No the default answer.
        Yes_No = MsgBox(Mesg, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Remove Controller")
        If Yes_No = MsgBoxResult.Yes Then
            bDirty = True
            cmdSave.Enabled = True

            Controller = GetControllerByName(CtrlName)

            If Not Controller Is Nothing Then
                Controller.DevID = "none"
                Controller.Name = ""
                Controller.ID = -1
            End If

            UpdateListBox()
        End If
    End Sub

    ''' <summary>
    ''' Returns the controller name from the selected row, which is the text before the first tab.
    ''' The header row, no selection (-1) and a row with an empty name (tab at position 1) all give
    ''' an empty string, which callers treat as nothing selected.
    ''' </summary>
    Private Function GetSelectedControllerName() As String
        Dim IntPoint As Integer
        Dim ctrlstring As String

        If lstDevices.SelectedIndex < 1 Or lstDevices.SelectedIndex >= lstDevices.Items.Count Then
            GetSelectedControllerName = ""
            Exit Function
        End If
        ctrlstring = lstDevices.Items.Item(lstDevices.SelectedIndex)
        IntPoint = InStr(ctrlstring, vbTab)
        If IntPoint < 2 Then
            GetSelectedControllerName = ""
            Exit Function
        End If
        GetSelectedControllerName = Microsoft.VisualBasic.Left(ctrlstring, IntPoint - 1)
    End Function

    ''' <summary>
    ''' Opens the search form on its third tab (index 2), bound to the selected controller object so
    ''' the dialog edits it in place. On OK, every loop name is reset and UpdateStatus reads the
    ''' names fresh from the device.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim CtrlName As String
        Dim Ctrler As clsCtrlConfig
        Dim SearchForm As frmSearch
        Dim i As Integer
        Dim prevcursor As Cursor

        CtrlName = GetSelectedControllerName()

        If CtrlName = "" Then
            MsgBox("Select an item before clicking Edit")
            Exit Sub
        End If

        Ctrler = GetControllerByName(CtrlName)

        If Not Ctrler Is Nothing Then

            SearchForm = New frmSearch
            SearchForm.TabControl.SelectedIndex = 2
            SearchForm.SetCtrlrRef(Ctrler)
            SearchForm.ShowDialog()

            'If search form was cancelled then exit
            If SearchForm.Cancel Then
                Exit Sub
            End If

            lblRefresh.Visible = True
            Me.Refresh()

            ' 0 to 61 covers the largest LpMax that UpdateStatus sets (61, for MODBUSAB), so no
            ' stale name survives whatever protocol the edit chose.
            For i = 0 To 61
                Ctrler(i) = "none"
            Next

            bDirty = True
            cmdSave.Enabled = True

            prevcursor = Me.Cursor
            ' UpdateStatus blocks the UI thread while it talks to devices, so the wait cursor is
            ' shown and the previous one restored afterwards.
            Me.Cursor = Cursors.WaitCursor
            UpdateStatus()
            Me.Cursor = prevcursor
        End If
    End Sub

    ''' <summary>
    ''' Adds a controller in the first free slot among 0 to 15, the range UpdateStatus polls. The
    ''' slot gets a new clsCtrlConfig named Dev plus its 1-based number (Dev3 for slot 2), the form
    ''' the serial files use for section names, and the search form's fourth tab (index 3) fills it
    ''' in.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim Idx As Integer = -1
        Dim i As Integer
        Dim SearchForm As frmSearch

        For i = 0 To 15
            If Devices(i).DevID = "none" Then
                Idx = i
                Exit For
            End If
        Next

        ' Idx stays -1 when all 16 slots are in use.
        If Idx < 0 Or Idx >= 16 Then
            MsgBox("Cannot add a new controller.  Maximun number of controllers has been reached.")
            Exit Sub
        End If

        Devices(Idx) = Nothing
        Devices(Idx) = New clsCtrlConfig("Dev" & CStr(Idx + 1), "AFS")


        SearchForm = New frmSearch
        SearchForm.TabControl.SelectedIndex = 3
        SearchForm.SetCtrlrRef(Devices(Idx))
        SearchForm.ShowDialog()

        ' Cancelling puts the slot back to "none", so the unfinished object is ignored everywhere
        ' and the slot is reused by the next Add.
        If SearchForm.Cancel Then
            'Set config to none
            Devices(Idx).DevID = "none"
            Exit Sub
        End If

        lblRefresh.Visible = True
        Me.Refresh()
        bDirty = True
        cmdSave.Enabled = True

        ' Loop names 0 to LpMax are reset before UpdateStatus reads the real ones.
        For i = 0 To Devices(Idx).LpMax
            Devices(Idx)(i) = "none"
        Next

        UpdateStatus()

    End Sub

    ''' <summary>
    ''' Writes one configuration file for one protocol, or for every protocol with "ALL". The
    ''' DEVICE_TABLE root holds SYSCONFIG, DEVICELIST and then, for each used slot of that protocol,
    ''' either the serial device sections or a TCP_DEVICE element. The file is created or
    ''' overwritten on each call, so each save rewrites every device of the mode.
    ''' </summary>
    Private Sub WriteXMLFile(ByVal FileName As String, ByVal Mode As String)
        Dim i As Integer
        Dim Path As String
        Dim Slash As Integer
        Dim StartSlash As Object
        Dim writer As XmlTextWriter

        If Not IO.File.Exists(FileName) Then
            'Make sure the directory exists
            Path = ""
            ' Finds the last backslash so the parent folder can be created: for cfg\sub\a.xml the
            ' backslashes sit at 4 and 8, StartSlash ends at 8, and Path is cfg\sub\.
            Slash = InStr(FileName, "\")
            StartSlash = 1
            Do While Slash > 0
                StartSlash = Slash
                Slash = InStr(StartSlash + 1, FileName, "\")
            Loop
            Path = Microsoft.VisualBasic.Left(FileName, StartSlash)
            ' CreateDirectory also creates missing parent folders and does nothing when the folder
            ' already exists.
            System.IO.Directory.CreateDirectory(Path)
        End If

        Try
            ' An error opening the file, such as a locked file or no write access, is shown and
            ' this file is skipped; the other saves still run.
            writer = New XmlTextWriter(FileName, System.Text.Encoding.UTF8)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Exit Sub
        End Try

        writer.Formatting = Formatting.Indented

        'Write out a start document.
        writer.WriteStartDocument()

        'Write the start element.
        writer.WriteStartElement("DEVICE_TABLE")

        WriteSysCfg(writer, Mode)
        WriteDevList(writer, Mode)

        For i = 0 To 31
            ' Protocol must equal the mode, so each device lands in the file for its own protocol.
            If Devices(i).DevID <> "none" And (Devices(i).protocol = Mode Or Mode = "ALL") Then
                If Mode = "TCPMOD" Then
                    WriteTCPDevConfig(writer, Devices(i))
                Else
                    WriteDevConfig(writer, Devices(i))
                End If
            End If
        Next
        writer.WriteEndElement()
        writer.WriteEndDocument()
        writer.Close()
    End Sub

    ''' <summary>
    ''' Writes one item element with a key attribute followed by a value attribute; ReadXMLFile
    ''' reads them by position, so that order must stay.
    ''' </summary>
    Private Sub AddXMLItem(ByVal writer As XmlTextWriter, ByVal key As String, ByVal value As String)
        writer.WriteStartElement("item")
        writer.WriteAttributeString("key", key)
        writer.WriteAttributeString("value", value)
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes the SYSCONFIG section: a date and version pair that ReadXMLFile shows as file info,
    ''' the serial framing for the protocol, and logoption. Date must stay before version, because
    ''' the reader appends the date it already holds when it reaches version.
    ''' </summary>
    Private Sub WriteSysCfg(ByVal writer As XmlTextWriter, ByVal mode As String)
        writer.WriteStartElement("SYSCONFIG")
        writer.WriteComment("Wizard generated configuration file.")
        AddXMLItem(writer, "date", CStr(Now))
        AddXMLItem(writer, "version", System.Reflection.Assembly.GetExecutingAssembly().GetName().Version().ToString)
        If mode = "AFS" Then
            AddXMLItem(writer, "data_bits", "8")
            AddXMLItem(writer, "stop_bits", "2")
            AddXMLItem(writer, "parity", "even")
        ElseIf mode = "MOD" Then
            AddXMLItem(writer, "data_bits", "8")
            AddXMLItem(writer, "stop_bits", "1")
            AddXMLItem(writer, "parity", "none")
        ElseIf mode = "MODBUSAB" Then
            AddXMLItem(writer, "data_bits", "8")
            AddXMLItem(writer, "stop_bits", "1")
            AddXMLItem(writer, "parity", "none")
            AddXMLItem(writer, "Port1", "1")
        ElseIf mode = "TCPMOD" Then
            'No global parameters
        End If

        writer.WriteComment("debug logger option settings")
        writer.WriteComment("NONE=0,CRITICAL=1,ERR=2,WARNING=4,INFO=8,DEBUG=16,OTHER=32,ALL=255")
        ' Value 2 matches ERR in the legend written just above.
        AddXMLItem(writer, "logoption", "2")

        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes DEVICELIST, mapping a running key to each matching device's DevID. Keys are
    ''' renumbered consecutively: devices in slots 0, 4 and 9 get keys 1, 2 and 3. ReadXMLFile
    ''' places devices by the Dev number in the value, not by the key. No list is written for
    ''' TCPMOD.
    ''' </summary>
    Private Sub WriteDevList(ByVal writer As XmlTextWriter, ByVal Mode As String)
        Dim firstavailablepos As Integer = 0
        Dim maxdevices As Integer
        If Mode = "TCPMOD" Then
            Exit Sub 'No Seperate Device List for TCP devices
        ElseIf Mode = "ALL" Then
            maxdevices = 32 'Legacy mode
        Else
            maxdevices = 16
        End If

        writer.WriteStartElement("DEVICELIST")
        writer.WriteComment("Contains current defined devices")
        writer.WriteComment("Assign name of device configuration data, none if not defined")

        For i As Integer = 0 To 31
            If Devices(i).DevID <> "none" And (Devices(i).protocol = Mode Or Mode = "ALL") Then
                firstavailablepos += 1
                AddXMLItem(writer, CStr(firstavailablepos), Devices(i).DevID)
            End If
        Next
        ' Padding always stops at key 16 because the inner loop ends at 15; maxdevices only
        ' decides whether padding is written at all. With three devices, keys 4 to 16 get none.
        If firstavailablepos < maxdevices Then
            For i As Integer = firstavailablepos To 15
                AddXMLItem(writer, CStr(i + 1), "none")
            Next
        End If
        writer.WriteComment("Serial communicaion receive timeout")
        AddXMLItem(writer, "comtimeout", "1000")
        writer.WriteComment("Maximum number of devices")
        AddXMLItem(writer, "maxdevices", CStr(16))
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes the three sections of one serial device, each named after its DevID: the definition,
    ''' DevIDRefreshRate with per-value read intervals in seconds, and DevIDLoops with the loop
    ''' names. The readrefresh item links the definition to the second section by name.
    ''' </summary>
    Private Sub WriteDevConfig(ByVal writer As XmlTextWriter, ByVal Device As clsCtrlConfig)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        writer.WriteStartElement(Device.DevID)
        writer.WriteComment("Device definition")
        AddXMLItem(writer, "name", Device.Name)
        AddXMLItem(writer, "id", CStr(Device.ID))
        AddXMLItem(writer, "port", Device.Port)
        ' Convert.ToInt16 turns the Boolean into 1 for True and 0 for False, so the file holds
        ' digits rather than True or False.
        AddXMLItem(writer, "Unit info", CInt(Convert.ToInt16(Device.UnitTypeInfo)))
        AddXMLItem(writer, "Loop shutdown", CInt(Convert.ToInt16(Device.LoopShutdown)))
        If Device.protocol = "AFS" Then
            AddXMLItem(writer, "baud", "9600")
            ' AFS always writes 10 loops per device; MOD and MODBUSAB write LpMax + 1, the number
            ' of loop slots from 0 to LpMax.
            AddXMLItem(writer, "loopsperdevice", "10")
        ElseIf Device.protocol = "MOD" Then
            AddXMLItem(writer, "baud", "19200")
            AddXMLItem(writer, "loopsperdevice", (Device.LpMax + 1).ToString)
        ElseIf Device.protocol = "MODBUSAB" Then
            AddXMLItem(writer, "baud", "19200")
            AddXMLItem(writer, "Port1", "1")
            AddXMLItem(writer, "loopsperdevice", (Device.LpMax + 1).ToString)
        End If
        AddXMLItem(writer, "loops", Device.LoopCount)
        AddXMLItem(writer, "readrefresh", Device.DevID & "RefreshRate")
        writer.WriteEndElement()
        writer.WriteStartElement(Device.DevID & "RefreshRate")
        writer.WriteComment("Loop read refresh rate in seconds")
        If Device.protocol = "MODBUSAB" Then
            AddXMLItem(writer, "PV", "5")
            AddXMLItem(writer, "SP", "8")
            AddXMLItem(writer, "OU", "12")
            AddXMLItem(writer, "MODE", "20")
            AddXMLItem(writer, "LOCK", "30")
        Else
            AddXMLItem(writer, "PV", "2")
            AddXMLItem(writer, "SP", "4")
            AddXMLItem(writer, "OU", "10")
            AddXMLItem(writer, "UNITS", "300")
            AddXMLItem(writer, "MODE", "10")
            ' LOCK is written only when the controller answered the unit-info query in
            ' UpdateStatus.
            If Device.UnitTypeInfo Then
                AddXMLItem(writer, "LOCK", "30")
            End If
        End If
        writer.WriteEndElement()
        writer.WriteStartElement(Device.DevID & "Loops")
        writer.WriteComment("Names of available loops")
        ' MODBUSAB entries keep units and the original 1-based position: loops A at 0 and C at 2
        ' give keys 1 and 2 with values "A,u,1" and "C,u,3", where u is each loop's units. Other
        ' protocols renumber, so the same loops become "A,1" and "C,2" and reload packed into
        ' slots 0 and 1.
        If Device.protocol = "MODBUSAB" Then
            j = 1
            For i = 0 To Device.LpMax
                If Device(i) <> "none" Then
                    AddXMLItem(writer, CStr(j), Device(i) & "," & Device.LPunits(i) & "," & CStr(i + 1))
                    j = j + 1
                End If
            Next
        Else
            k = 1
            For i = 0 To Device.LpMax
                If Device(i) <> "none" Then
                    AddXMLItem(writer, CStr(k), Device(i) & "," & CStr(k))
                    k = k + 1
                End If
            Next
        End If
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes one TCP_DEVICE element. DeviceName comes first so ProcessXmlAttr allocates the slot
    ''' before the other keys arrive; HostName (from Port), TCPPort (from Option1) and a nested
    ''' LOOPS element follow.
    ''' </summary>
    Private Sub WriteTCPDevConfig(ByVal writer As XmlTextWriter, ByVal Device As clsCtrlConfig)
        Dim i As Integer

        writer.WriteStartElement("TCP_DEVICE")
        writer.WriteComment("Device Name and ID")
        AddXMLItem(writer, "DeviceName", Device.Name)
        AddXMLItem(writer, "DeviceID", CStr(Device.ID))
        writer.WriteComment("Device addressing")
        AddXMLItem(writer, "HostName", Device.Port)
        AddXMLItem(writer, "TCPPort", Device.Option1)

        writer.WriteStartElement("LOOPS")
        writer.WriteComment("Names of available loops")

        For i = 0 To Device.LpMax
            If Device(i) <> "none" And Device(i) <> "" Then
                ' Keys are the 0-based loop positions, not renumbered, so gaps between loops
                ' survive a reload.
                AddXMLItem(writer, CStr(i), Device(i))
            End If
        Next
        writer.WriteEndElement()
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes all four files, each holding only its own protocol's devices, then clears the
    ''' unsaved-changes state.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        WriteXMLFile(AFSCFGFILE, "AFS")
        WriteXMLFile(MODCFGFILE, "MOD")
        WriteXMLFile(BIOFLOPROABFILE, "MODBUSAB")
        WriteXMLFile(TCPMODFILE, "TCPMOD")
        bDirty = False
        cmdSave.Enabled = False
    End Sub

    ''' <summary>
    ''' Polls each configured controller in slots 0 to 15 that has a port, and refreshes its status,
    ''' its loop names and, depending on protocol, its unit info, loop-shutdown setting or loop
    ''' units. Each device gets a fresh driver object. TCP devices are queried through the TCP
    ''' driver and skip the serial path; serial devices are opened, asked for loop names, then
    ''' closed. It ends by hiding the refresh label and rebuilding the list, so callers show that
    ''' label first.
    ''' </summary>
    Private Sub UpdateStatus()
        Dim ReadString As String
        Dim i As Integer
        Dim AFSdev As Object = Nothing
        ' Holds ports that already failed to open during this pass, keyed by port name, so the
        ' warning shows once per port even when several controllers share it.
        Dim NextOpenErrors As Collection = New Collection

        For j As Integer = 0 To 15
            If Devices(j).DevID <> "none" And Devices(j).Port <> "" Then
                If Devices(j).protocol = "MODBUSAB" Then
                    AFSdev = New ABModbusComSP(Devices(j).Port)
                    AFSdev.setupport()
                    ' Before querying, LpMax is set to the highest loop index for the protocol: 61
                    ' for MODBUSAB, 32 for MOD and 31 for TCP and the rest.
                    Devices(j).LpMax = 61
                ElseIf Devices(j).protocol = "MOD" Then
                    AFSdev = New AfsModbus(Devices(j).Port, Devices(j).protocol)
                    Devices(j).LpMax = 32
                ElseIf Devices(j).protocol = "TCPMOD" Then
                    AFSdev = New clsTCPModbusSkt(Devices(j).Name, j + 1, Devices(j).Port) ' the temporary ID below, unique as the constructor needs
                    Devices(j).LpMax = 31
                    ' Waits two seconds after the TCP driver is created, before its Connected
                    ' state is read.
                    Threading.Thread.Sleep(2000)
                Else
                    AFSdev = New AfsModbus(Devices(j).Port, Devices(j).protocol)
                    Devices(j).LpMax = 31
                End If

                If Devices(j).protocol = "TCPMOD" Then
                    'To add to the QUAVOVEXCfg dictionary the ID passed to the constructor needs to be unique,
                    'otherwise duplicate key exceptions get thrown. So assign a temp ID for now
                    Dim KeyName As String
                    Dim Controller As TCPModbus.clsTCPModbusSkt = CType(AFSdev, TCPModbus.clsTCPModbusSkt)
                    ' A configured ID is kept in SavedID and put back after the query. A new
                    ' controller has ID -1 (none) and keeps slot + 1, which is saved as DeviceID.
                    Dim SavedID As Integer = Devices(j).ID
                    Devices(j).ID = j + 1

                    ' All loop names are reset, so a failed connection leaves none listed.
                    For i = 0 To Devices(j).LpMax
                        Devices(j)(i) = "none"
                    Next
                    If Not Controller.Connected Then
                        Devices(j).Status = "InActive"
                    Else
                        Devices(j).Status = "Active"
                        Devices(j).Option1 = CType(AFSdev, TCPModbus.clsTCPModbusSkt).TCPPort
                        ' Each loop the driver reports is stored at its own LoopNum, so names keep
                        ' their device positions instead of being packed.
                        For Each KeyName In Controller.Controller.Loops.Keys
                            Dim buf As TCPModbus.clsQUAVOVEXLoop = Controller.Controller.Loops(KeyName)
                            Devices(j)(buf.LoopNum) = KeyName
                        Next
                    End If
                    Controller.Dispose()
                    If SavedID > 0 Then Devices(j).ID = SavedID
                    Controller = Nothing
                    AFSdev = Nothing
                    Threading.Thread.Sleep(2000)
                    ' Continue For skips the serial open and query code, which TCP devices do not
                    ' use.
                    Continue For
                End If

                ' AFSdev is typed Object, so Open, GetLoopnames and the calls below are late-bound
                ' on whichever driver was created.
                If Not AFSdev.Open Then
                    'Did not open, check previous errors
                    Dim msg As String
                    Try
                        ' Collection.Item throws when the key is absent, so the Catch runs on the
                        ' first failure for a port: it warns and records the port. A later device
                        ' failing on the same port finds the key and stays silent.
                        msg = CStr(NextOpenErrors.Item(Devices(j).Port))
                    Catch e As Exception
                        MsgBox("Unable to open " + Devices(j).Port + ".  It may be in use by another application.", , "QUAVOVEX OPC Server Setup")
                        NextOpenErrors.Add(Devices(j).Port, Devices(j).Port)
                    End Try

                    Devices(j).Status = "InActive"
                    For i = 0 To Devices(j).LpMax
                        Devices(j)(i) = "none"
                    Next
                Else

                    ' A False return from GetLoopnames is treated as a good reply, and the names
                    ' are then taken from readmsglist.
                    If Not AFSdev.GetLoopnames(Devices(j).ID) Then
                        'Check response
                        Devices(j).Status = "Active"
                        ' LpMax becomes the list's Count, so the loop below runs to index Count
                        ' for MOD and AFS, while MODBUSAB is reduced by one.
                        Devices(j).LpMax = AFSdev.readmsglist.Count
                        If Devices(j).protocol = "MODBUSAB" Then
                            Devices(j).LpMax -= 1 'I believe you are reading a non-existant loop, ie. the 32nd loop
                        End If
                        For i = 0 To Devices(j).LpMax
                            Try
                                ReadString = CStr(AFSdev.ReadMsgList(i))
                                ReadString = Trim(ReadString)
                                If i > 0 Then
                                    Dim k As Integer
                                    For k = 0 To i - 1
                                        ' Names are compared by prefix: an earlier name that
                                        ' starts with the new one counts as a clash, and both get
                                        ' numbered suffixes built on a 5-character stem.
                                        If InStr(Devices(j)(k), ReadString) = 1 Then
                                            'we have a problem, same name already exists
                                            'mark duplicated name with '1' after length
                                            'and increment the outgoing name
                                            Dim lastchar As String
                                            ' Trace for three loops all named TC. The second read
                                            ' pads to "TC   " (5 characters), renames loop 0 to
                                            ' "TC   1" and becomes "TC   2". The third read does
                                            ' the same against loop 0, then matches "TC   2" at
                                            ' loop 1, whose sixth character 2 is numeric, so it
                                            ' becomes "TC   3".
                                            If Len(ReadString) < 5 Then
                                                ReadString = ReadString & Space(5 - Len(ReadString))
                                                Devices(j)(k) = ReadString & "1"
                                                ReadString = ReadString & "2"
                                            ElseIf Len(ReadString) = 5 Then
                                                Devices(j)(k) = ReadString & "1"
                                                ReadString = ReadString & "2"
                                            Else
                                                ' For names longer than 5 characters, the sixth
                                                ' character decides: a digit is incremented;
                                                ' otherwise the earlier name is cut to 5 characters
                                                ' plus 1 and this one to 5 plus 2, so two loops
                                                ' named HEATER become HEATE1 and HEATE2.
                                                lastchar = Mid(ReadString, 6, 1)
                                                If IsNumeric(lastchar) Then
                                                    lastchar = CStr(CInt(lastchar) + 1)
                                                Else
                                                    Devices(j)(k) = Microsoft.VisualBasic.Left(ReadString, 5) & "1"
                                                    lastchar = "2"
                                                End If
                                                ReadString = Microsoft.VisualBasic.Left(ReadString, 5) & lastchar
                                            End If

                                        End If
                                    Next
                                End If
                            Catch e As Exception
                                ReadString = "none"
                                ' A failure on the second entry (index 1) marks the whole
                                ' controller inactive, clears its loops and stops reading; a
                                ' failure at any other index only stores none for that loop.
                                If i = 1 Then
                                    'Check to see if it is a MODBUSAB - may not get responses if not ignitor board
                                    Devices(j).Status = "InActive"
                                    Devices(j).unittypeinfo = False
                                    For Idx As Integer = 0 To Devices(j).LpMax
                                        Devices(j)(Idx) = "none"
                                    Next
                                    Exit For
                                End If
                            End Try
                            ' Replies starting with NoLp and the reply NA both become none, the
                            ' marker that the list, Add and the writers treat as no loop.
                            If Microsoft.VisualBasic.Left(ReadString, 4) = "NoLp" Then
                                ReadString = "none"
                            ElseIf ReadString = "NA" Then
                                ReadString = "none"
                            End If
                            Devices(j)(i) = ReadString
                        Next

                        If Devices(j).protocol <> "MODBUSAB" Then

                            Devices(j).UnitTypeInfo = False
                            Devices(j).LoopShutdown = False

                            ' The driver is opened again before the unit-info query; as with loop
                            ' names, a False return counts as an answer.
                            AFSdev.open()
                            If Not AFSdev.getunitinfo(Devices(j).ID) Then
                                ' Check response
                                Devices(j).UnitTypeInfo = True
                                Try
                                    ' LoopShutdown starts True once unit info answers and is only
                                    ' cleared by the B310CTRL check below; any exception while
                                    ' parsing leaves it True.
                                    Devices(j).LoopShutdown = True
                                    ReadString = AFSdev.ReadMsg
                                    If ReadString <> "" Then
                                        'Check last commands for B310CTRL=K3 The K refers to the external control
                                        'conditions like high flow rate and the 3 refers to the response
                                        'default config B310CTRL=K0
                                        Dim words As String()

                                        ' The reply is split at spaces and searched from the last
                                        ' word back to index 1, and the word just before B310CTRL
                                        ' is its setting. A letter before K clears LoopShutdown,
                                        ' and so does K alone or K followed by a number below 3;
                                        ' K3 or higher, or a letter after K, keeps it True. For
                                        ' example, K0 clears it and K3 keeps it.
                                        words = ReadString.Split(" ")
                                        If words.Length > 1 Then
                                            Dim i1 As Integer = words.Length - 1
                                            'reads from the end of the array
                                            Dim k As String
                                            Dim strUnits As String
                                            Dim intVal As Integer
                                            Do
                                                k = words(i1)
                                                If (k = "B310CTRL") Then
                                                    strUnits = words(i1 - 1)
                                                    intVal = strUnits.Length()
                                                    Dim UnitLetter As Char = strUnits.Substring(0, 1).ToUpper()
                                                    If UnitLetter < "K" Then
                                                        'False (for K condition)
                                                        Devices(j).LoopShutdown = False
                                                    ElseIf UnitLetter = "K" Then
                                                        'Check if B3-10CTRL mode is not set to 3
                                                        If (strUnits.Length() > 1) Then
                                                            ' A non-numeric tail, such as KX, makes
                                                            ' Convert.ToInt16 throw; the outer Catch absorbs it
                                                            ' with LoopShutdown still True.
                                                            Dim num As Integer = Convert.ToInt16(strUnits.Substring(1, strUnits.Length() - 1))
                                                            If num < 3 Then
                                                                Devices(j).LoopShutdown = False
                                                            End If
                                                        Else
                                                            Devices(j).LoopShutdown = False
                                                        End If
                                                    End If
                                                    Exit Do
                                                End If

                                                i1 -= 1
                                            Loop Until i1 <= 0
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try

                            End If
                        End If

                        If Devices(j).protocol = "MODBUSAB" Then
                            AFSdev.open()
                            ' For MODBUSAB, units are read per loop, with NA stored as empty, and
                            ' WriteDevConfig puts them into the Loops entries; an exception stops
                            ' the copy and keeps the units already read.
                            If Not AFSdev.GetUnits(Devices(j).ID) Then
                                Try
                                    For idx As Integer = 0 To Devices(j).LpMax
                                        Devices(j).LPunits(idx) = AFSdev.ReadMsgList(idx)
                                        If Devices(j).LPunits(idx) = "NA" Then Devices(j).LPunits(idx) = ""
                                    Next
                                Catch ex As Exception

                                End Try

                                AFSdev.close()
                            End If
                        End If

                    Else
                        ' A True return from GetLoopnames marks the controller inactive and leaves
                        ' its loop names as they were.
                        Devices(j).Status = "InActive"
                    End If
                    AFSdev.Close()
                End If
                AFSdev = Nothing
            End If
        Next
        lblRefresh.Visible = False
        UpdateListBox()
    End Sub

    ''' <summary>
    ''' The refresh label is shown and the form repainted first, because UpdateStatus holds the UI
    ''' thread until every device has been polled.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        lblRefresh.Visible = True
        Me.Refresh()
        UpdateStatus()
    End Sub


    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        CloseForm()
    End Sub

    ''' <summary>
    ''' Ends the program, asking first when bDirty is set: No ends without saving, Cancel returns
    ''' and keeps the form open, and Yes writes all four files and then ends. End stops the process
    ''' at once, which is why FormClosing can always cancel the normal close.
    ''' </summary>
    Private Sub CloseForm()
        Dim Yes_no As MsgBoxResult

        If Not bDirty Then
            cmdClose.Enabled = False
            Me.Text = Me.Text & "  -- Closing"
            End
        End If

        Yes_no = MsgBox("Changes have been made to the configuration - do you wish to save them?", MsgBoxStyle.YesNoCancel, "Close Server Setup")
        If Yes_no = vbNo Then

            cmdClose.Enabled = False
            Me.Text = Me.Text & "  -- Closing"
            End
        End If
        If Yes_no = vbCancel Then
            Exit Sub
        End If

        WriteXMLFile(AFSCFGFILE, "AFS")
        WriteXMLFile(MODCFGFILE, "MOD")
        WriteXMLFile(BIOFLOPROABFILE, "MODBUSAB")
        WriteXMLFile(TCPMODFILE, "TCPMOD")
        cmdClose.Enabled = False
        Me.Text = Me.Text & "  -- Closing"
        End
    End Sub

    ''' <summary>
    ''' Marks every slot free and clears names and IDs; loop names stay but are neither listed nor
    ''' written for a "none" slot, and the slots are reused by Add and by the TCP reader.
    ''' </summary>
    Private Sub cmdRmvAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRmvAll.Click
        Dim i As Integer
        Dim Mesg As String
        Dim Yes_No As MsgBoxResult

        Mesg = "Are you sure you want to remove all controllers from the server configuration?"
        Yes_No = MsgBox(Mesg, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Remove All Controllers")
        If Yes_No = MsgBoxResult.No Then
            Exit Sub
        End If

        bDirty = True
        cmdSave.Enabled = True

        ' Runs over the whole Devices array, not just the 16 slots that Add and UpdateStatus use,
        ' so slots 16 to 31 filled from the TCP file are cleared too.
        For i = 0 To UBound(Devices)
            Devices(i).Name = ""
            Devices(i).ID = -1
            Devices(i).DevID = "none"
        Next

        UpdateListBox()
    End Sub

    ''' <summary>
    ''' Opens the search form on its first tab with no controller bound; whatever it changes in
    ''' Devices is then polled by UpdateStatus, and Save is enabled.
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        Dim SearchForm As frmSearch

        SearchForm = New frmSearch
        SearchForm.TabControl.SelectedIndex = 0
        SearchForm.ShowDialog()

        SearchForm = Nothing

        lblRefresh.Visible = True
        Me.Refresh()
        UpdateStatus()
        cmdSave.Enabled = True
    End Sub

    ''' <summary>
    ''' Must be called before the form loads, since frmMain_Load hides this form once the devices
    ''' are shown.
    ''' </summary>
    Public Sub SetStartForm(ByVal frm As Form)
        StartForm = frm
    End Sub

    ''' <summary>
    ''' The help file is looked up in the program's startup folder.
    ''' </summary>
    Private Sub cmdhelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdhelp.Click
        'Init the help
        Help.ShowHelp(Me, Application.StartupPath & "\nbsopcsvrcfgA.chm")

    End Sub
End Class
