'''<summary>
''' OPC browser screen.  Used to select and add loops to the database.
''' Creates as many loops as possible from the hardware.  Loops must meet
''' the following criteria:
'''    -- must be on an NBS controller
'''    -- must have PV, SP, Mode, Units, and OU.Mode defined for 3rd Party
'''    -- must be from 1 OPC server only
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Holds one OPC connection at a time in moOPC. msDBType picks the store: the named batch database,
''' or "RecipeDatabase" filtered by miRecipeID.
''' </summary>
Public Class frmSelLoops
    Inherits System.Windows.Forms.Form

#Region "Definitions"
    'OPC definitions
    Private moOPC As OPCDA.NET.OpcServer            'the connection to an OPC server
    Private moItemTree As OPCDA.NET.BrowseTree      'the representation of the node structure

    'This boolean used to control browser process
    Private mbBrowseFlag As Boolean = False

    'This bool used to control generation of LoopsGrid on first pass.
    Private mbRefLpsFlag As Boolean = False
    ''' <summary>
    ''' True while RefreshloopsGrid rebinds; CellValueChanged ignores changes during that time.
    ''' </summary>
    Private mbRefLpsBusy As Boolean = False
    ''' <summary>
    ''' Set by ItemDrag for branch nodes that may only name a loop; the item boxes and the grid
    ''' refuse drags while it is True.
    ''' </summary>
    Private mbLpNameFlag As Boolean = False

    ''' <summary>
    ''' Set on every mouse press in the tree; Nothing for root, machine and server nodes.
    ''' </summary>
    Private moDragNode As TreeNode                  'holds a selected node to be added to loops database

    Private msDBName As String                    'The summary value (e.g. Batch, Recipe)  
    Private msDBType As String                      'the database table, same as summary
    Private moDB As DbSetup.DatabaseSetup                  'database that stores loop data
    ''' <summary>
    ''' 0 for batches, so loops and equipment written for a batch carry RecipeID 0.
    ''' </summary>
    Private miRecipeID As Integer = 0               'Stores id number of recipe, if used in batch.

    Private moErrLog As JalbeLia.JalbeLia   'Event logger to write error messages.

    'These strings store data for screen text
    Private msBrowsing As String
    Private msOPCServers As String
    Private msNoItems As String
    Private msCantDrop As String
    Private msConfirmRmv As String
    Private msWarnRmvLoop As String
    Private msMinReq As String
    Private msSameSvr As String

    Private mbReadOnly As Boolean = False
    Private mbRecipeInUse As Boolean = False

#End Region

#Region "Properties"
    Public Property ReadOnlyMode As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            'if the value is changing, then update the readonly both here and thru the app
            If Value <> mbReadOnly Then
                ' Turning read-only on always takes effect. Turning it off is ignored while the
                ' recipe is in use or the batch has ended, so mbReadOnly stays True.
                If Value = True Then                    'Change to readonly
                    'update status
                    mbReadOnly = Value
                    btnAddItems.Enabled = False
                    btnAddNBS.Enabled = False
                    btnRemove.Enabled = False
                    btnRmvAll.Enabled = False
                    btnAsEq.Enabled = False
                    dgvLoops.ReadOnly = True
                Else                                    'Change to read-write
                    If (mbRecipeInUse = False) And (mbBatchEnded = False) Then
                        mbReadOnly = Value
                        btnAddItems.Enabled = True
                        btnAddNBS.Enabled = True
                        btnRemove.Enabled = True
                        btnRmvAll.Enabled = True
                        btnAsEq.Enabled = True
                        dgvLoops.ReadOnly = False
                    End If
                End If
            End If
            ' The title is refreshed even when the value did not change.
            SetFormTitle()
        End Set
    End Property

    Public ReadOnly Property Revision As String
        Get
            Return VersionTracking.RevisionString
        End Get
    End Property

    Public Property DisplayDecimalEFT As Boolean
        Get
            Return mbDecHrs
        End Get
        Set(ByVal Value As Boolean)
            mbDecHrs = Value
        End Set
    End Property
#End Region

    'set title bar with form name, recipe name
    Private Sub SetFormTitle()
        Dim sMessage As String

        ' Example: "Recipe: R1 - Loops (ReadOnly)".
        sMessage = msDBType & ": " & msDBName
        sMessage &= " - Loops"
        If mbReadOnly = True Then
            sMessage &= " (ReadOnly)"
        End If
        Me.Text = sMessage
    End Sub

    Private Sub frmSelLoops_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'start the timer
        Timer1.Enabled = True

    End Sub

    Private Sub frmSelLoops_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The parent is told before the OPC connection is dropped. Disconnect errors are ignored
        ' so a failing server does not block closing.
        Dim ChildEventArgs As New ChildFormEventArgs("Loops Closing")

        ChildEventArgs.BatchName = msDBName                 'Add the name of the recipe.
        RaiseEvent ParentNotify(Me, ChildEventArgs)
        If moOPC IsNot Nothing Then
            Try
                moOPC.Disconnect()
            Catch oEx As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' LocalizeForm must run first, because the tree and the group box labels use msNoItems,
    ''' msOPCServers and msBrowsing.
    ''' </summary>
    Private Sub frmSelLoops_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LocalizeForm()

        ' The browse and the grid fill are left to the first Timer1 tick, which starts on
        ' Activated.
        mbBrowseFlag = True                         'set for server browse
        mbRefLpsFlag = True                         'set for refresh loops grid

        'set the label text
        GroupBox1.Text = msBrowsing
        GroupBox2.Visible = False

        'create the database network server object
        moDB = New DbSetup.DatabaseSetup(moErrLog)
        If moDB Is Nothing Then
            MsgBox("Create DBsetup failed")
        End If
        ' Recipes are read from "RecipeDatabase" by miRecipeID. A recipe already used in a batch
        ' opens read-only, and ReadOnlyMode cannot switch it back.
        If msDBType = "Recipe" Then
            miRecipeID = GetRecipeID()                   'Get the recipe ID
            If GetRecipeInUse() Then                        'Get its in-use status
                mbRecipeInUse = True
                mbReadOnly = True
                btnAddItems.Enabled = False
                btnAddNBS.Enabled = False
                btnRemove.Enabled = False
                btnRmvAll.Enabled = False
                dgvLoops.ReadOnly = True
                btnAsEq.Enabled = False
            End If
            mdBatchStartTime = Date.Now                     'For EFT
        Else
            ' Equipment reassignment and Remove All are recipe actions, so both start disabled for
            ' batches.
            btnAsEq.Enabled = False
            btnRmvAll.Enabled = False
            miRecipeID = 0
            mdBatchStartTime = GetLastEFTReset()
            'Get last EFT record
            Try
                Dim oDt As New DataTable
                Dim oRow As DataRow
                Dim ioSql As DbSetup.SqlInformation

                ioSql = moDB.GetDb(False, oDt, msDBName, "EFT")
                ' The last EFT row decides the state. An EndTime after 1/1/1800 marks the batch
                ' ended; DBNull or an earlier date leaves it running. With no EFT rows, Rows(-1)
                ' throws, the catch reports it, and the form stays writable.
                oRow = oDt.Rows(oDt.Rows.Count - 1)
                If IsDate(oRow.Item("EndTime")) AndAlso (oRow.Item("EndTime") > CDate("1/1/1800")) Then
                    'end time is valid, so batch has ended
                    mbBatchEnded = True
                    mbReadOnly = True
                    btnAddItems.Enabled = False
                    btnAddNBS.Enabled = False
                    btnRemove.Enabled = False
                    btnRmvAll.Enabled = False
                    dgvLoops.ReadOnly = True
                End If
            Catch oex As Exception
                MsgBox("Error in RefreshloopsGrid - GetStartEFT - " & oex.ToString)
            End Try
        End If
        SetFormTitle()
        Refresh()
    End Sub

    Private mbEFTErrShown As Boolean = False

    'read from EFT table to find last EFT Reset
    Private Function GetLastEFTReset() As Date
        ' Falls back to Date.Now when moDB is missing, when the last row has no valid StartTime,
        ' or when the read fails, which includes an empty table. Elapsed time then shows close to
        ' zero.
        Dim oDt As DataTable
        Dim oRow As DataRow

        Dim ioSql As DbSetup.SqlInformation
        If moDB Is Nothing Then         'make sure DB is created
            Return Date.Now
        End If
        Try
            oDt = New DataTable
            ioSql = moDB.GetDb(False, oDt, msDBName, "EFT")
            oRow = oDt.Rows(oDt.Rows.Count - 1)
            If IsDate(oRow.Item("StartTime")) Then
                Return CDate(oRow.Item("StartTime"))
            Else
                Return Date.Now
            End If
        Catch oex As Exception
            ' The timer calls this every second, so the message is shown once per window.
            If Not mbEFTErrShown Then
                mbEFTErrShown = True
                MsgBox("Error in ReadLastEFTTReset")
            End If
            Return Date.Now
        End Try
    End Function

    'Browses the server to find a list of available OPC servers.  
    'It does NOT populate these into the primary treeview.
    Private Sub BrowseServers()
        Dim sServers() As String = Nothing
        Dim oBrowser As New OPC.OpcServerBrowser
        Dim oNode, oRoot As TreeNode
        Dim i As Integer
        Dim sComputers() As String

        Cursor = Windows.Forms.Cursors.WaitCursor           'set the cursor to hourglass
        'get list of servers and set treeview properties
        Try
            oBrowser.GetServerList(sServers)
            System.Threading.Thread.Sleep(400)      'allow browser to get fresh data from registry
            oBrowser.GetServerList(sServers)        'o reads list a second time to clear anomaly of first pass
            ' If GetServerList leaves sServers as Nothing, Sort throws, the catch logs it, and no
            ' nodes are added.
            Array.Sort(sServers)

            ' Local Servers must be Nodes(0), because the Expand call below and the path checks
            ' rely on its name and position.
            tvOPC.Nodes.Add("Local Servers")        'this causes tree expansion by adding 1 child
            For i = 0 To UBound(sServers)
                oNode = tvOPC.Nodes(0).Nodes.Add(sServers(i))    'add the servers as child nodes
                oNode.ImageIndex = 11
                oNode.SelectedImageIndex = 11
                ' msNoItems is a placeholder child. Expanding raises AfterExpand, where the browse
                ' clears it and adds the real items.
                oNode.Nodes.Add(msNoItems)              'This adds a child node to each server so expand button will
                'appear when items are browsed.
            Next i
            moOPC = New OPCDA.NET.OpcServer()           'creates a connection to an OPC server
            If sServers.Length > 0 Then moOPC.Connect(sServers(0)) 'save a default connection for deleting nodes
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            tvOPC.ImageList = moItemTree.ImageList
            oRoot = tvOPC.Nodes.Add("Network Servers")
            ' Each machine gets a placeholder, so its servers are listed only when it is expanded.
            sComputers = OPC.Common.ComApi.EnumComputers()
            For i = 0 To UBound(sComputers)
                oNode = oRoot.Nodes.Add(sComputers(i))
                oNode.ImageIndex = 16
                oNode.SelectedImageIndex = 16
                oNode.Nodes.Add(msNoItems)  ' add dummy node to show expand box
            Next
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseServers - " & ex.ToString)
            End If
        End Try
        Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor
        tvOPC.Nodes(0).Expand()
        'set the label text
        GroupBox1.Text = msOPCServers

    End Sub

    'Start the OPC browser by connecting to the OPC Server and creating a tree of its contents
    Private Sub BrowseOPCServer(ByVal Server As String, ByVal Node As TreeNode)
        Dim lResult As Integer           ' the return value of various OPC functions
        Dim pStatus As OPCDA.SERVERSTATUS = Nothing     ' the status

        Cursor = Windows.Forms.Cursors.WaitCursor       'set the cursor to hourglass
        'Try to disconect from the currently connected server if any
        Try
            ' Only one server connection is held at a time, so expanding another server drops the
            ' connection the earlier tree came from.
            If moOPC IsNot Nothing Then             ' not the first connect
                moOPC.Disconnect()                  ' so disconnect
                moOPC = Nothing                     ' and release the object
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseOPCServer disconnecting - " & ex.ToString)
            End If
            'ignore any errors
        End Try

        'connect to the server
        Try
            moOPC = New OPCDA.NET.OpcServer
            lResult = moOPC.Connect(Server)         ' connect to OPC Server on local machine.
            If OPC.HRESULTS.Failed(lResult) Then    'if connect failed, error message and exit
                Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor
                MsgBox("Error " & lResult.ToString & " at connection to server.", , "NBS OPC Browser")
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.BrowseOPCServer - " & lResult.ToString)
                End If
                moOPC = Nothing                         'release the connection
                Exit Sub
            End If
        Catch ex As Exception
            Cursor = Windows.Forms.Cursors.Arrow       'restore the cursor
            MsgBox(ex.Message, , "NBS OPC Browser")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseOPCServer connecting - " & ex.ToString)
            End If
            moOPC = Nothing                         'release the connection
            Exit Sub
        End Try
        'get the status of the connection to the server
        lResult = moOPC.GetStatus(pStatus)
        If OPC.HRESULTS.Failed(lResult) Then
            'if server status error, message and exit
            Cursor = System.Windows.Forms.Cursors.Arrow ' restore the cursor
            MsgBox("Error " & lResult.ToString & " at GetStatus.", , "NBS OPC Browser")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseOPCServer get status - " & lResult.ToString)
            End If
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try
            moOPC = Nothing                         'release the connection
            Exit Sub                                'exit the procedure
        End If

        'if we got this far, we are connected to the OPC Server and are ready to browse
        'items on that server.
        'create a tree out of the server and populate the treeview control
        Try
            ' Clearing removes the placeholder child, so expanding the node again reconnects and
            ' rebuilds it. If CreateTree then fails, the node is left with no children and moOPC
            ' stays connected.
            Node.Nodes.Clear()          'In case refreshing, remove existing child nodes
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)

            ' the following two lines of code work around a bug in Fast DataNet COM wrapper when running
            ' on the Windows 2000 operating system
            System.Threading.Thread.Sleep(500)
            moItemTree = Nothing
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            ' end of workaround
            'create the tree
            lResult = moItemTree.CreateTree()
            If OPC.HRESULTS.Failed(lResult) Then    'if error message and exit
                Cursor = System.Windows.Forms.Cursors.Arrow ' restore the cursor
                MsgBox("Error " & lResult.ToString & " at browsing the server.", , "NBS OPC Browser")
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.BrowseOPCServer refresh tree - " & lResult.ToString)
                End If
                Exit Sub                               'exit procedure
            End If

            'attach the root nodes of the tree to it's image list
            If moItemTree.Root IsNot Nothing Then
                ' The browse tree's root nodes become children of the expanded server node. Their
                ' FullPath therefore starts with the server path that GetServerFromFullPath and
                ' GetItemFromFullPath parse.
                Node.Nodes.AddRange(moItemTree.Root())
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseOPCServer refresh tree - " & ex.ToString)
            End If
            'ignore any errors
        End Try
        Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor

    End Sub

    ''' <summary>
    ''' Same steps as BrowseOPCServer, but connects to Server on Machine. NBS servers on other
    ''' machines also come here and get the generic tree, not the loop tree.
    ''' </summary>
    Private Sub BrowseNetServer(ByVal Machine As String, ByVal Server As String, ByVal Node As TreeNode)
        Dim lResult As Integer           ' the return value of various OPC functions
        Dim pStatus As OPCDA.SERVERSTATUS = Nothing     ' the status

        Cursor = Windows.Forms.Cursors.WaitCursor       'set the cursor to hourglass
        'Try to disconect from the currently connected server if any
        Try
            If moOPC IsNot Nothing Then             ' not the first connect
                moOPC.Disconnect()                  ' so disconnect
                moOPC = Nothing                     ' and release the object
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNetServer disconnecting - " & ex.ToString)
            End If
            'ignore any errors
        End Try

        'connect to the server
        Try
            moOPC = New OPCDA.NET.OpcServer
            lResult = moOPC.Connect(Machine, Server)         ' connect to OPC Server on remote machine.
            If OPC.HRESULTS.Failed(lResult) Then    'if connect failed, error message and exit
                Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor
                MsgBox("Error " & lResult.ToString & " at connection to server.", , "NBS net OPC Browser")
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.BrowseNetServer - " & lResult.ToString)
                End If
                moOPC = Nothing                         'release the connection
                Exit Sub
            End If
        Catch ex As Exception
            Cursor = Windows.Forms.Cursors.Arrow       'restore the cursor
            MsgBox(ex.Message, , "NBS net OPC Browser")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNetServer connecting - " & ex.ToString)
            End If
            moOPC = Nothing                         'release the connection
            Exit Sub
        End Try
        'get the status of the connection to the server
        lResult = moOPC.GetStatus(pStatus)
        If OPC.HRESULTS.Failed(lResult) Then
            'if server status error, message and exit
            Cursor = System.Windows.Forms.Cursors.Arrow ' restore the cursor
            MsgBox("Error " & lResult.ToString & " at GetStatus.", , "NBS net OPC Browser")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNetServer get status - " & lResult.ToString)
            End If
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try
            moOPC = Nothing                         'release the connection
            Exit Sub                                'exit the procedure
        End If

        'if we got this far, we are connected to the OPC Server and are ready to browse
        'items on that server.
        'create a tree out of the server and populate the treeview control
        Try
            Node.Nodes.Clear()          'In case refreshing, remove existing child nodes
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)

            ' the following two lines of code work around a bug in Fast DataNet COM wrapper when running
            ' on the Windows 2000 operating system
            System.Threading.Thread.Sleep(500)
            moItemTree = Nothing
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            ' end of workaround
            'create the tree
            lResult = moItemTree.CreateTree()
            If OPC.HRESULTS.Failed(lResult) Then    'if error message and exit
                Cursor = System.Windows.Forms.Cursors.Arrow ' restore the cursor
                MsgBox("Error " & lResult.ToString & " at browsing the server.", , "NBS net OPC Browser")
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.BrowseNetServer refresh tree - " & lResult.ToString)
                End If
                Exit Sub                               'exit procedure
            End If

            'attach the root nodes of the tree to it's image list
            If moItemTree.Root IsNot Nothing Then
                Node.Nodes.AddRange(moItemTree.Root())
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNetServer refresh tree - " & ex.ToString)
            End If
            'ignore any errors
        End Try
        Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor

    End Sub

    ''' <summary>
    ''' Same connection steps as BrowseOPCServer; only the tree building differs.
    ''' </summary>
    Private Sub BrowseNBSServer(ByVal Server As String, ByVal Node As TreeNode)
        Dim lResult As Integer           ' the return value of various OPC functions
        Dim pStatus As OPCDA.SERVERSTATUS = Nothing     ' the status

        Cursor = Windows.Forms.Cursors.WaitCursor       'set the cursor to hourglass
        'Try to disconect from the currently connected server if any
        Try
            If moOPC IsNot Nothing Then             ' not the first connect
                moOPC.Disconnect()                  ' so disconnect
                moOPC = Nothing                     ' and release the object
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNBSServer disconnecting - " & ex.ToString)
            End If
            'ignore any errors
        End Try

        'connect to the server
        Try
            moOPC = New OPCDA.NET.OpcServer
            lResult = moOPC.Connect(Server)         ' connect to OPC Server on default machine.
            If OPC.HRESULTS.Failed(lResult) Then    'if connect failed, error message and exit
                Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor
                MsgBox("Error " & lResult.ToString & " at connection to server.", , "NBS OPC Browser")
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.BrowseNBSServer connecting - " & lResult.ToString)
                End If
                moOPC = Nothing                         'release the connection
                Exit Sub
            End If
        Catch ex As Exception
            Cursor = Windows.Forms.Cursors.Arrow       'restore the cursor
            MsgBox(ex.Message, , "NBS OPC Browser")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNBSServer connecting - " & ex.ToString)
            End If
            moOPC = Nothing                         'release the connection
            Exit Sub
        End Try
        'get the status of the connection to the server
        lResult = moOPC.GetStatus(pStatus)
        If OPC.HRESULTS.Failed(lResult) Then
            'if server status error, message and exit
            Cursor = System.Windows.Forms.Cursors.Arrow ' restore the cursor
            MsgBox("Error " & lResult.ToString & " at GetStatus.", , "NBS OPC Browser")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNBSServer get status - " & lResult.ToString)
            End If
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try
            moOPC = Nothing                         'release the connection
            Exit Sub                                'exit the procedure
        End If

        'if we got this far, we are connected to the OPC Server and are ready to browse
        'items on that server.
        'create a tree out of the server and populate the treeview control
        Try
            Node.Nodes.Clear()          'In case refreshing, remove existing child nodes
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)

            ' the following two lines of code work around a bug in Fast DataNet COM wrapper when running
            ' on the Windows 2000 operating system
            System.Threading.Thread.Sleep(500)
            moItemTree = Nothing
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            ' end of workaround
            'create the tree
            lResult = moItemTree.CreateTree()
            If OPC.HRESULTS.Failed(lResult) Then    'if error message and exit
                Cursor = System.Windows.Forms.Cursors.Arrow ' restore the cursor
                MsgBox("Error " & lResult.ToString & " at browsing the server.", , "NBS OPC Browser")
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.BrowseNBSServer refresh tree - " & lResult.ToString)
                End If
                Exit Sub                               'exit procedure
            End If

            'attach the root nodes of the tree to it's image list
            If moItemTree.Root IsNot Nothing Then
                ' Rather than attaching the browse tree, this copies two levels. Each root becomes
                ' a controller node, and each of its children that has children becomes a loop
                ' node. Items below a loop are not copied, so a loop node has no children and its
                ' FullPath ends in Controller\Loop, the shape AddNBSLoop parses.
                Dim rootNode As TreeNode
                Dim firstLevNode As TreeNode
                Dim secLevNode As TreeNode
                Dim insertedNode As TreeNode = Nothing
                Dim shutDn As TreeNode

                For Each rootNode In moItemTree.Root
                    firstLevNode = Node.Nodes.Add(rootNode.Text)

                    For Each secLevNode In rootNode.Nodes
                        If secLevNode.Nodes.Count > 0 Then
                            insertedNode = firstLevNode.Nodes.Add(secLevNode.Text)
                            ' These indices and those used in BrowseServers point into the
                            ' ImageList that BrowseServers gave to tvOPC.
                            insertedNode.ImageIndex = 24
                            insertedNode.SelectedImageIndex = 28
                            ' AddNBSLoop reads this Tag back and passes it to AddNBSLpToTable.
                            ' "ShutDnOK", set when a child is named exactly "Shutdown", is the
                            ' only value that makes the loop shutdownable.
                            insertedNode.Tag = "NoShutDn"
                            For Each shutDn In secLevNode.Nodes
                                If shutDn.Text = "Shutdown" Then
                                    insertedNode.Tag = "ShutDnOK"
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                Next

            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.BrowseNBSServer refresh tree - " & ex.ToString)
            End If
            'ignore any errors
        End Try
        Cursor = Windows.Forms.Cursors.Arrow               'restore the cursor

    End Sub

    'Manage the initial browse process via a timer event fired early in startup
    Private mdBatchStartTime As Date
    Private mbBatchEnded As Boolean = False
    Private mbDecHrs As Boolean = False
    Private miTimerCount As Integer = 0
    ''' <summary>
    ''' Set by the add and remove helpers so that one "Loops Table Changed" notice is raised per
    ''' action; cleared when the notice is raised.
    ''' </summary>
    Private mbLoopChanged As Boolean = False
    ''' <summary>
    ''' Timer1 runs every 500 ms from the first Activated event and is never stopped. The first tick
    ''' does the server browse and the grid fill, so both run after the form is on screen. Later
    ''' ticks redo the grid only when mbRefLpsFlag is set again.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        'this timer is used to control the initial browse
        If mbBrowseFlag Then
            ' Each flag is cleared before its work, so the work runs once even if another tick
            ' arrives while a message box is open.
            mbBrowseFlag = False
            BrowseServers()                 'when flag set, browse OPC server
        End If
        If mbRefLpsFlag Then
            mbRefLpsFlag = False            'set flag false
            RefreshloopsGrid()              'and fill the grid
        End If
        'If a batch and not ended, use this timer to update EFT count.
        miTimerCount += 1
        ' Two ticks of 500 ms give an EFT update once a second.
        If miTimerCount >= 2 Then
            miTimerCount = 0
            ' Recipes show no elapsed time, and the label keeps its designer text "EFT:".
            If msDBType = "Batch" Then
                ' mbBatchEnded is set only in Load, so a batch that ends while this form is open
                ' keeps counting until the form is reopened.
                If mbBatchEnded Then
                    lblEFT.Text = "EFT:  Batch Ended"
                Else
                    ' This reads the EFT table once a second.
                    mdBatchStartTime = GetLastEFTReset()            'In case EFT was reset, reload the reset date/time
                    Dim lHours, lMins, lSeconds As Long
                    Dim lDecHrs As Single

                    If Not mbDecHrs Then
                        lSeconds = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now)

                        ' Example: 3725 seconds gives 62 minutes and 5 seconds, then 1 hour and 2
                        ' minutes, shown as "EFT:  1:02:05". Hours do not wrap at 24.
                        lMins = lSeconds \ 60
                        lSeconds = lSeconds Mod 60

                        lHours = lMins \ 60
                        lMins = lMins Mod 60

                        lblEFT.Text = "EFT:  " & Format(lHours, "###0") & ":" & Format(lMins, "00") & ":" & Format(lSeconds, "00")
                    Else
                        ' Example: 3725 / 3600 = 1.0347 hours, shown as "1.035".
                        lDecHrs = CSng(DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now) / 3600)
                        lblEFT.Text = "EFT:  " & Format(lDecHrs, "###0.000")
                    End If
                End If
            End If
        End If

    End Sub

    'Refreshes Loops datagridview
    Private mbHasNewColumns As Boolean = False
    Private Sub RefreshloopsGrid()
        If moDB Is Nothing Then
            mbRefLpsBusy = False
            Exit Sub
        End If
        'need to put guard in here to prevent multiple hits from
        '   reading the database
        mbRefLpsBusy = True
        Dim oDt As DataTable
        Dim oEqDt As DataTable                      'Datatable to store equipment
        Dim oRows() As DataRow                      'DataRow to hold results of equipment search
        Dim iID As Integer                          'to hold the ID for the equipment search
        Dim iCtr As Integer                         'counter
        Dim oRow As DataGridViewRow
        Dim ioSql As DbSetup.SqlInformation
        With dgvLoops
            Try
                'set DBGrid datasource
                .DataSource = Nothing   'clear current datasource
                ' Columns.Clear drops the unbound OPC Server and Equipment columns from the last
                ' refresh, so they are not added twice.
                .Columns.Clear()    'remove extra columns
                oDt = New DataTable
                If msDBType = "Batch" Then
                    ioSql = moDB.GetDb(False, oDt, msDBName, "Loops")
                Else
                    ioSql = moDB.GetDb(CDec(miRecipeID), oDt, "RecipeDatabase", "Loops")
                End If
                ' More than 16 columns means the table has the newer PID, limit and spare columns
                ' hidden below. The flag is never reset.
                If oDt.Columns.Count > 16 Then mbHasNewColumns = True
                ' Rows whose EquipmentID is null or not above 0 are hidden. If the filter fails it
                ' returns Nothing and the grid is left unbound.
                oDt = ShowOnlyHdwLoops(oDt)
                .DataSource = oDt
            Catch ex As Exception
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.RefreshloopsGrid set datasource - " & ex.ToString)
                End If
            End Try

            'adjust the visible columns
            Try
                ' Every column starts read-only; only AliasName and InitialSetpoint are reopened
                ' for editing.
                For iCtr = 0 To .Columns.Count - 1
                    .Columns(iCtr).Width = 86
                    .Columns(iCtr).ReadOnly = True
                Next
                ' A missing column name throws and skips the rest of the column setup, including
                ' the unbound columns, after the message box.
                .Columns.Item("LoopID").Visible = False         'Set visibility of unused fields
                .Columns.Item("UserName").Visible = False
                .Columns.Item("EquipmentID").Visible = False
                .Columns.Item("OPCServerTagIDPV").Visible = False
                .Columns.Item("OPCServerTagIDSP").Visible = False
                .Columns.Item("OPCServerTagIDOUT").Visible = False
                .Columns.Item("OPCServerTagIDUNITS").Visible = False
                .Columns.Item("OPCServerTagIDMODE").Visible = False
                .Columns.Item("InActive").Visible = False
                .Columns.Item("AliasName").ReadOnly = False

                .Columns("InitialSetpoint").ReadOnly = False

                .Columns.Item("LoopShutdown").Visible = False
                .Columns.Item("LoopShutdownable").Visible = False
                If mbHasNewColumns Then
                    .Columns.Item("OPCServerTagIDP").Visible = False
                    .Columns.Item("OPCServerTagIDI").Visible = False
                    .Columns.Item("OPCServerTagIDD").Visible = False
                    .Columns.Item("OPCServerTagIDDB").Visible = False
                    .Columns.Item("OPCServerTagIDCM").Visible = False
                    .Columns.Item("OPCServerTagIDTotal").Visible = False
                    .Columns.Item("OPCServerTagIDSPL").Visible = False
                    .Columns.Item("OPCServerTagIDSPH").Visible = False
                    .Columns.Item("Unused1").Visible = False
                    .Columns.Item("Unused2").Visible = False
                    .Columns.Item("Unused3").Visible = False
                    .Columns.Item("Unused4").Visible = False
                    .Columns.Item("Unused5").Visible = False
                End If

                If msDBType = "Recipe" Then
                    .Columns.Item("RecipeID").Visible = False
                    If mbReadOnly Then
                        .Columns.Item("AliasName").ReadOnly = True
                        .Columns.Item("InitialSetpoint").ReadOnly = True
                    End If
                End If

                ' These columns are not in the DataTable, so their values are lost on every rebind
                ' and refilled below.
                .Columns.Add("OPCServer", "OPC Server")   'add a column that will not be bound to database
                .Columns.Item("OPCServer").Width = 86
                .Columns.Item("OPCServer").ReadOnly = True
                .Columns.Add("Equipment", "Equipment")    'add a column that will not be bound to database
                .Columns.Item("Equipment").Width = 86
                .Columns.Item("Equipment").ReadOnly = True
            Catch ex As Exception
                MsgBox(ex.ToString)
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.RefreshloopsGrid set columns - " & ex.ToString)
                End If
            End Try
            'Now load the equipment name and OPC server into these cells
            Try
                oEqDt = New DataTable
                If msDBType = "Batch" Then
                    ioSql = moDB.GetDb(oEqDt, msDBName, "Equipment")
                Else
                    ioSql = moDB.GetDb(CDec(miRecipeID), oEqDt, "RecipeDatabase", "Equipment")
                End If
                For Each oRow In .Rows
                    iID = oRow.Cells("EquipmentID").Value
                    ' Each loop takes the first Equipment row with its EquipmentID; with no match
                    ' the two cells stay empty.
                    oRows = oEqDt.Select("EquipmentID = '" & iID & "'")
                    If oRows.Length <> 0 Then
                        oRow.Cells("Equipment").Value = oRows(0).Item("EquipmentName")
                        oRow.Cells("OPCServer").Value = oRows(0).Item("OPCServer")
                    End If
                Next
            Catch ex As Exception
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                      JalbeLia.JalbeLia.LogTargets.EventLog, _
                                      "Error in frmSelLoop.RefreshloopsGrid fill fields - " & ex.ToString)
                End If
            End Try
        End With
        mbRefLpsBusy = False
    End Sub

    'Adds OPC tag item path values as a record in the loops table.
    Private Sub AddNBSLoop(ByVal Node As TreeNode)
        Dim vChildNode As TreeNode
        Dim iCtr As Integer
        Dim sEquipment As String = ""      'Holds equipment portion of path
        Dim sControl As String = ""        'Holds controller portion of path
        Dim sPath As String                'Holds the path we will tear apart
        Dim sItem As String                'Item part of path
        Dim sServer As String              'Server part of path
        Dim iEquipID As Integer            'Equipment ID

        Try
            sPath = Node.FullPath
            sItem = GetItemFromFullPath(sPath)  'sItem holds Equip\Loop\,otherstuff
            sServer = GetServerFromFullPath(sPath)
            'See if item is in the correct format.  It should be Equipment\Controller
            iCtr = InStr(sItem, "\")
            ' A loop node gives sItem as Controller\Loop: "Local Servers\Srv\Ctl_2\Temp" gives
            ' controller "Ctl_2" and loop "Temp". A controller node gives just "Ctl_2" with no
            ' backslash, so the else branch adds each of its children as a loop.
            If iCtr > 1 Then        'does not start with the first char
                'Add tag for a single loop
                sControl = Strings.Left(sItem, iCtr - 1)
                ' sEquipment holds the part after the backslash and is passed as the loop name;
                ' sControl is passed as the equipment name.
                sEquipment = Strings.Right(sItem, Len(sItem) - iCtr)
                'Now add equipment to table and get its ID
                iEquipID = AddEquipToTable(sControl, sServer)   'Add equipment to, or find it in the equipment table, get its ID
                ' -1 means the equipment could not be found or added, so no loop is written.
                If iEquipID >= 0 Then
                    AddNBSLpToTable(sEquipment, sControl, iEquipID, Node.Tag)
                End If
            Else
                'Add tags for all loops in selected controller
                iEquipID = AddEquipToTable(sItem, sServer)      'Add equipment to, or find it in the equipment table, get its ID
                If iEquipID >= 0 Then
                    For Each vChildNode In Node.Nodes
                        AddNBSLpToTable(vChildNode.Text, sItem, iEquipID, vChildNode.Tag)
                    Next
                End If
            End If
            ' One change notice is raised for the whole add, after every child loop has been
            ' written.
            If mbLoopChanged Then
                mbLoopChanged = False
                Dim ChildEventArgs As New ChildFormEventArgs("Loops Table Changed")

                ChildEventArgs.BatchName = msDBName                 'Add the name of the recipe.
                RaiseEvent ParentNotify(Me, ChildEventArgs)
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.AddNBSLoop - " & ex.ToString)
            End If
        End Try

    End Sub

    Private Sub AddNBSLpToTable(ByVal LpName As String, ByVal EqName As String, ByVal EqID As Integer, ByVal ShtDn As String)
        Dim oLoopRows() As DataRow          'Loops table rows satisfying selection
        Dim oLoopTable As DataTable         'Loop Table
        Dim oL As DbSetup.Loops      'Loops record
        Dim iID As Integer
        Dim ioSql As DbSetup.SqlInformation

        Try
            oLoopTable = New DataTable
            If msDBType = "Batch" Then
                ioSql = moDB.GetDb(True, oLoopTable, msDBName, "Loops")
            Else
                ioSql = moDB.GetDb(CDec(miRecipeID), oLoopTable, "RecipeDatabase", "Loops")
            End If

            ' An existing loop is matched on both name and equipment, so the same loop name under
            ' two controllers gives two rows. A single quote in the loop name makes the filter
            ' invalid; the outer catch logs it and nothing is written.
            oLoopRows = oLoopTable.Select("LoopName = '" & LpName & "' And EquipmentID = '" & EqID & "'")
            'Following code creates record with tag names
            oL = New DbSetup.Loops
            oL.LoopName = LpName
            ' Tag ids are built as Controller.Loop.Suffix. Controller "Ctl_2" with loop "Temp"
            ' gives "Ctl_2.Temp.PV". Every NBS loop gets all thirteen suffixes whether or not the
            ' server has each item.
            oL.OPCServerTagPV = EqName & "." & LpName & ".PV"
            oL.OPCServerTagSP = EqName & "." & LpName & ".SP"
            oL.OPCServerTagOUT = EqName & "." & LpName & ".OU"
            oL.OPCServerTagMODE = EqName & "." & LpName & ".Mode"
            oL.OPCServerTagUNITS = EqName & "." & LpName & ".Units"
            oL.OPCServerTagProp = EqName & "." & LpName & ".PGain"
            oL.OPCServerTagIntegral = EqName & "." & LpName & ".IGain"
            oL.OpcServerTagDerivative = EqName & "." & LpName & ".DGain"
            oL.OPCServerTagDeadBand = EqName & "." & LpName & ".DeadBand"
            oL.OPCServerTagTotalizer = EqName & "." & LpName & ".Total"
            oL.OPCServerTagControlMode = EqName & "." & LpName & ".CtrlMode"
            oL.OPCServerTagSPL = EqName & "." & LpName & ".SPLowLim"
            oL.OPCServerTagSPH = EqName & "." & LpName & ".SPHighLim"
            oL.EquipmentID = EqID
            oL.RecipeID = miRecipeID
            oL.LoopShutdown = False
            If ShtDn = "ShutDnOK" Then
                oL.LoopShutdownable = True          'Tag indicates there is a shutdown pushbutton
            Else
                oL.LoopShutdownable = False
            End If
            oL.InActive = False
            Try
                If oLoopRows.Length = 0 Then        'No row is present
                    ' New loops get the loop name plus the controller suffix as alias, e.g.
                    ' "Temp_2" for controller "Ctl_2".
                    oL.AliasName = LpName & "_" & GetControllerSuffix(EqName)
                    If msDBType = "Batch" Then
                        moDB.AddDb(oL, msDBName, "Loops")
                    Else
                        moDB.AddDb(oL, "RecipeDatabase", "Loops")
                    End If
                    'Here we know tag value is changing, so raise event
                    mbLoopChanged = True
                Else                                        'Row is present
                    ' Only batches update an existing row. LoopID, UserName and AliasName are
                    ' kept, the tags are rewritten and InActive is cleared, which brings back a
                    ' removed loop. For a recipe an existing row is left alone and no change is
                    ' signalled.
                    If msDBType = "Batch" Then                                     'Add or Update these tags to the loop
                        oL.LoopID = oLoopRows(0).Item("LoopID")
                        oL.UserName = oLoopRows(0).Item("Username")
                        oL.AliasName = oLoopRows(0).Item("AliasName")
                        moDB.UpdateDb(oL, msDBName, "Loops")
                        'Here we know tag value is changing, so raise event
                        mbLoopChanged = True
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , "MellaVia")
            End Try
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.AddNBSLpToTable - " & ex.ToString)
            End If
        End Try

    End Sub

    'Returns the controller suffix
    Private Function GetControllerSuffix(ByVal Controller As String) As String
        ' Returns the text after the first underscore, else after the first space, else the whole
        ' name. "Ctl_2" gives "2", "Bio Flo 3" gives "Flo 3", "A_B_C" gives "B_C", and "Ctl_"
        ' gives an empty suffix.
        Dim iCtr As Integer

        'Try underline
        iCtr = InStr(Controller, "_")
        If iCtr > 0 Then
            Return Strings.Right(Controller, Len(Controller) - iCtr)
        Else
            'Try space
            iCtr = InStr(Controller, " ")
            If iCtr > 0 Then
                Return Strings.Right(Controller, Len(Controller) - iCtr)
            Else
                Return Controller
            End If
        End If
    End Function

    'Using equipment and server names, find the ID fromo the database or add it if not in table.
    Private Function AddEquipToTable(ByVal Equipment As String, ByVal Server As String) As Integer
        Dim oEQtbl As DbSetup.Equipment
        Dim oEQRows() As DataRow
        Dim oEQDT As DataTable
        Dim ioSql As DbSetup.SqlInformation

        Try
            oEQDT = New DataTable
            If msDBType = "Batch" Then
                ioSql = moDB.GetDb(oEQDT, msDBName, "Equipment")
            Else
                ioSql = moDB.GetDb(CDec(miRecipeID), oEQDT, "RecipeDatabase", "Equipment")
            End If
            ' Equipment is keyed on name plus OPC server, so the same controller name on two
            ' servers gives two rows. Remote servers arrive as "machine\server".
            oEQRows = oEQDT.Select("EquipmentName = '" & Equipment & "' And OPCServer = '" & Server & "'")
            If oEQRows.Length = 0 Then      'No record in table, so add
                oEQtbl = New DbSetup.Equipment()
                oEQtbl.EquipmentName = Equipment
                oEQtbl.OPCServerName = Server
                ' The description is fixed, also when btnAddItems_Click adds third-party
                ' equipment.
                oEQtbl.Description = "NBS Controller"
                oEQtbl.RecipeID = miRecipeID
                oEQDT = New DataTable
                If msDBType = "Batch" Then
                    moDB.AddDb(oEQtbl, msDBName, "Equipment")
                    ioSql = moDB.GetDb(oEQDT, msDBName, "Equipment")
                Else
                    moDB.AddDb(oEQtbl, "RecipeDatabase", "Equipment")
                    ioSql = moDB.GetDb(CDec(miRecipeID), oEQDT, "RecipeDatabase", "Equipment")
                End If

                ' The table is read again after the insert because the new EquipmentID comes from
                ' the database. If the row is still not found, -1 is returned.
                oEQRows = oEQDT.Select("EquipmentName = '" & Equipment & "' And OPCServer = '" & Server & "'")
            End If
            If oEQRows.Length <> 0 Then
                AddEquipToTable = oEQRows(0).Item("EquipmentID")
            Else
                AddEquipToTable = -1        'denotes problem
            End If
        Catch Ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.AddEquipToTable - " & Ex.ToString)
            End If
            AddEquipToTable = -1  'report problem
        End Try

    End Function

    ''' <summary>
    ''' Without a logger, moErrLog stays Nothing, and every log call checks for that.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal DBType As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Save the recipe name
        msDBName = DBName
        msDBType = DBType
        moErrLog = Nothing
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal ErrLog As JalbeLia.JalbeLia)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Save the recipe name
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog

    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            'disallow form close, app supports close menu selection
            Dim cp As CreateParams = MyBase.CreateParams
            Const CS_DBLCLKS As Integer = &H8
            Const CS_NOCLOSE As Integer = &H200
            ' CS_NOCLOSE disables the close box and the Close menu item, so the form closes
            ' through btnCls or the application's menu. The style is assigned, not ORed, so other
            ' class styles from the base are dropped; CS_DBLCLKS keeps double-clicks arriving.
            cp.ClassStyle = CS_DBLCLKS Or CS_NOCLOSE
            Return cp
        End Get
    End Property


    'Browse the called node
    Private Sub tvOPC_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvOPC.AfterExpand
        Dim sServer As String

        If e.Node Is Nothing Then Exit Sub
        sServer = e.Node.Text

        'See if the server has been browsed.
        'Does it have a child with matching text?
        If e.Node.FullPath = "Local Servers\" & sServer Then
            If IsNBSServer(sServer) Then
                BrowseNBSServer(sServer, e.Node)
            Else
                BrowseOPCServer(sServer, e.Node)
            End If
        ElseIf e.Node.FullPath = "Network Servers\" & sServer Then
            'save the node and go to next process lines
            Try
                Dim NewNode As TreeNode
                ' Failures while listing a machine's servers are ignored, and the node keeps its
                ' placeholder.
                Dim oBrowser As New OPC.OpcServerBrowser(sServer)
                Dim sServers() As String
                Dim i As Integer

                sServers = Nothing
                oBrowser.GetServerList(sServers)
                Array.Sort(sServers)

                ' Clear runs only after the list has been read, so a failed read keeps the
                ' placeholder.
                e.Node.Nodes.Clear()
                For i = 0 To UBound(sServers)
                    NewNode = e.Node.Nodes.Add(sServers(i))    'add the servers as child nodes
                    NewNode.ImageIndex = 11
                    NewNode.SelectedImageIndex = 11
                    NewNode.Nodes.Add(msNoItems)              'This adds a child node to each server so expand button will
                    'appear when items are browsed.
                Next i

            Catch ex As Exception
            End Try
        ElseIf Strings.Left(e.Node.FullPath, 16) = "Network Servers\" Then
            ' 16 is the length of "Network Servers\".
            Dim srv As TreeNode = e.Node.Parent
            If srv IsNot Nothing Then
                ' True only when the parent is a machine node; nodes deeper under a remote server
                ' fail this check.
                If srv.FullPath = "Network Servers\" & srv.Text Then
                    BrowseNetServer(srv.Text, sServer, e.Node)
                End If
            End If
        End If
    End Sub

    'Allows you to double click a valid item in the OPC Server to open it in the dataGridview
    Private Sub tvOPC_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvOPC.DoubleClick
        ' Double-click adds a loop only for NBS servers, where the Loop Items box is hidden.
        If Not GroupBox2.Visible Then
            If moDragNode IsNot Nothing And mbReadOnly = False Then
                AddNBSLoop(moDragNode)          'Add the tags from the OPC Server to the DataGridView
                RefreshloopsGrid()              'Refresh the screen
            End If
        End If
    End Sub
    'Allows you to drag and drop items from the OPC Server to the datagridview
    Private Sub tvOPC_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvOPC.ItemDrag

        'drag only if a node is selected
        If moDragNode IsNot Nothing Then
            'If selected node is a third party server (no sub-items), set to allow adding of loops.
            If moDragNode.GetNodeCount(False) = 0 Then
                ' Leaf nodes are third-party items and NBS loop nodes. The flag stays False so the
                ' item boxes and the grid accept the drop.
                mbLpNameFlag = False
                Me.DoDragDrop(moDragNode.FullPath, DragDropEffects.Copy)
            Else
                'Decide if dataGridView or the enterPV textbox is active.
                'If its a NBS machine, use the dataGridView
                If (IsNBSServer(moDragNode.Parent.Text)) Then
                    ' NBS controller nodes may be dropped on the grid to add all their loops.
                    mbLpNameFlag = False
                    Me.DoDragDrop(moDragNode.FullPath, DragDropEffects.Copy)
                Else
                    ' Other branch nodes can only name a loop. The item boxes and the grid refuse
                    ' the drag while this flag is set, but txtLpName does not check it.
                    mbLpNameFlag = True
                    Me.DoDragDrop(moDragNode.FullPath, DragDropEffects.Copy)
                End If
            End If
        End If
    End Sub

    'Captures the mouse position in the tvOPC object and uses that as source to set selection in treeview
    Private Sub tvOPC_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvOPC.MouseDown
        Dim oPoint As Point             'Holds the mouse point
        Dim sPath As String             'holds the path
        Dim iLen As Integer
        Dim sOPCServer As String        'holds the OPC server name

        'find the node under the point and set as selected node
        Try
            oPoint.X = e.X
            oPoint.Y = e.Y
            ' moDragNode is the only source for later double-click, drag and add actions, and it
            ' is replaced on every press. A press on empty space gives Nothing, the next line
            ' throws, and the catch leaves sOPCServer empty, which shows the Loop Items box.
            moDragNode = tvOPC.GetNodeAt(oPoint)
            tvOPC.SelectedNode = moDragNode
            sPath = moDragNode.FullPath
            sOPCServer = GetServerFromFullPath(sPath)
            iLen = Len(sOPCServer)
            ' A node whose path ends with its server name counts as the server node and cannot be
            ' dragged. Root and machine nodes give an empty server name, and every path ends with
            ' an empty string, so they are cleared too.
            If Strings.Right(sPath, iLen) = sOPCServer Then  'Selected node is the server node
                moDragNode = Nothing
            End If
            If moItemTree.isItem(moDragNode) Then
                sPath = moItemTree.ItemName(moDragNode)
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.tvOPCMouseDown - " & ex.ToString)
            End If
            sOPCServer = ""
        End Try

        'Hide / Show Multi-Loop add button
        If IsNBSServer(sOPCServer) Then
            ' NBS servers add whole loops or controllers. Any other server, including remote ones
            ' named "machine\server", uses the Loop Items box to pick each item.
            GroupBox2.Visible = False
            If mbReadOnly = False Then
                btnAddNBS.Enabled = True
            End If
        Else
            GroupBox2.Visible = True
            btnAddNBS.Enabled = False
        End If
        Refresh()
    End Sub

    Private Sub txtPV_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtPV.DragDrop
        Dim Path As String
        'Abort if readonly

        If mbReadOnly Then Exit Sub
        Try
            ' The PV drop fixes the server for the whole loop. GroupBox2.Tag holds it, and the SP,
            ' OU, Mode and Units drops must match it.
            Path = e.Data.GetData(DataFormats.Text).ToString
            'store the Servername in the tag property
            GroupBox2.Tag = GetServerFromFullPath(Path)

            If Not moItemTree Is Nothing And Not moDragNode Is Nothing Then
                ' The stored text is the OPC item id from the browse tree, not the tree path
                ' carried by the drag.
                Path = moItemTree.ItemName(moDragNode)
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.txtPVDrop - " & ex.ToString)
            End If
            Path = ""

        End Try
        txtPV.Text = Path
        'Put same value into loop name box if its still empty
        If txtLpName.Text = "" Then txtLpName.Text = Path

    End Sub


    Private Sub txtPV_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtPV.DragEnter
        If (Not mbLpNameFlag) And (Not mbReadOnly) Then
            DragEnterHandler(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Only text drops are accepted; otherwise Effect stays None and the drop is refused. Callers
    ''' check read-only and mbLpNameFlag first.
    ''' </summary>
    Private Sub DragEnterHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Try
            'Check for text
            If (e.Data.GetDataPresent(DataFormats.Text)) Then
                e.Effect = DragDropEffects.Copy
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.DragEnterHandler - " & ex.ToString)
            End If
        End Try

    End Sub

    'Pass in a full path to a item and it will return the server name at the beginning of the path.
    Private Function GetServerFromFullPath(ByVal Path As String) As String
        ' Examples: "Local Servers\Srv\A\B" and "Local Servers\Srv" give "Srv". "Network
        ' Servers\M1\Srv\A" gives "M1\Srv". "Network Servers\M1", "Local Servers" and any other
        ' start give "". The numbers 14 and 16 are the lengths of the two prefixes.
        Dim sSvr As String = ""
        Dim sNSvr As String = ""
        Dim sTemp As String = Path
        Dim iPos As Integer

        Try
            If Not (InStr(sTemp, "Local Servers\") = 1) Then  'Check for Loc server in string
                If Not (InStr(sTemp, "Network Servers\") = 1) Then
                    Return ""      'Not a valid path
                Else
                    sTemp = Strings.Right(sTemp, Len(sTemp) - 16)    'Item is in form machine\server\item, so
                    'strip off "Network Servers\machine\" at start
                    iPos = InStr(sTemp, "\")     'close off variable    machine\server
                    If iPos > 1 Then
                        sNSvr = Strings.Left(sTemp, iPos - 1)
                        sTemp = Strings.Right(sTemp, Len(sTemp) - iPos)
                        iPos = InStr(sTemp, "\")     'close off variable server\item
                        If iPos > 1 Then
                            sSvr = Strings.Left(sTemp, iPos - 1)
                            sSvr = sNSvr & "\" & sSvr
                        Else
                            sSvr = sNSvr & "\" & sTemp  'If no \, only machine\server
                        End If
                    Else
                        sSvr = ""
                    End If

                End If
            Else
                'Strip off parent of the branch
                sTemp = Strings.Right(sTemp, Len(sTemp) - 14)    'Item is in form machine\server\item, so
                iPos = InStr(sTemp, "\")     'close off variable if first char is \ of "\server\item"
                If iPos > 1 Then
                    sSvr = Strings.Left(sTemp, iPos - 1)
                Else
                    sSvr = sTemp          ' there is no item, just a path to the controller
                End If
            End If

            Return sSvr
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.GetServerFromFullPath - " & ex.ToString)
            End If
            Return ""
        End Try

    End Function

    'Pass in a full path to a item and it will return the item name.
    Private Function GetItemFromFullPath(ByVal Path As String) As String
        ' Examples: "Local Servers\Srv\A\B" and "Network Servers\M1\Srv\A\B" both give "A\B". A
        ' server node with no item below it, or a path ending in a backslash, gives "".
        Dim sItem As String = ""
        Dim sTemp As String = Path
        Dim iPos As Integer

        Try
            'Check for a local server
            If (InStr(sTemp, "Local Servers\") = 1) Then
                'Strip off parent of the branch
                sTemp = Strings.Right(sTemp, Len(sTemp) - 14)    'Item is in form machine\server\item, so
                iPos = InStr(sTemp, "\")     'close off variable if first char is \ of "\server\item"
                If iPos > 1 And iPos < Len(sTemp) Then
                    sItem = Strings.Right(sTemp, Len(sTemp) - iPos)
                End If
            ElseIf (InStr(sTemp, "Network Servers\") = 1) Then
                'Strip off parent of the branch
                sTemp = Strings.Right(sTemp, Len(sTemp) - 16)    'Item is in form machine\server\item, so
                iPos = InStr(sTemp, "\")     'close off variable if first char is \ of "\server\item"
                If iPos > 1 And iPos < Len(sTemp) Then
                    sTemp = Strings.Right(sTemp, Len(sTemp) - iPos)
                End If
                iPos = InStr(sTemp, "\")     'remove server name which is now first string up to "\"
                If iPos > 1 And iPos < Len(sTemp) Then
                    sItem = Strings.Right(sTemp, Len(sTemp) - iPos)
                End If
            Else
                Return ""   'Return empty, name begins with something else
            End If

            Return sItem
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.GetItemFromFullPath - " & ex.ToString)
            End If
            Return ""
        End Try

    End Function

    Private Sub txtSP_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtSP.DragDrop
        Dim Path As String

        If mbReadOnly Then Exit Sub
        Try
            Path = e.Data.GetData(DataFormats.Text).ToString
            ' GroupBox2.Tag is set only by a PV drop. Before that it is Nothing, which compares as
            ' an empty string, so items from a named server are refused until PV is set.
            If GroupBox2.Tag <> GetServerFromFullPath(Path) Then
                MsgBox(msSameSvr)
                Exit Sub
            End If

            If Not moItemTree Is Nothing And Not moDragNode Is Nothing Then
                Path = moItemTree.ItemName(moDragNode)
            End If
            txtSP.Text = Path
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.txtSPDrop - " & ex.ToString)
            End If
        End Try

    End Sub

    Private Sub txtSP_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtSP.DragEnter
        If (Not mbLpNameFlag) And (Not mbReadOnly) Then
            DragEnterHandler(sender, e)
        End If

    End Sub

    Private Sub txtOU_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtOU.DragDrop
        Dim Path As String

        If mbReadOnly Then Exit Sub
        Try
            Path = e.Data.GetData(DataFormats.Text).ToString
            If GroupBox2.Tag <> GetServerFromFullPath(Path) Then
                MsgBox(msSameSvr)
                Exit Sub
            End If

            If Not moItemTree Is Nothing And Not moDragNode Is Nothing Then
                Path = moItemTree.ItemName(moDragNode)
            End If
            txtOU.Text = Path
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.txtOUDrop - " & ex.ToString)
            End If
        End Try

    End Sub

    Private Sub txtOU_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtOU.DragEnter
        If (Not mbLpNameFlag) And (Not mbReadOnly) Then
            DragEnterHandler(sender, e)
        End If

    End Sub

    Private Sub txtMD_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtMD.DragDrop
        Dim Path As String

        If mbReadOnly Then Exit Sub
        Try
            Path = e.Data.GetData(DataFormats.Text).ToString
            If GroupBox2.Tag <> GetServerFromFullPath(Path) Then
                MsgBox(msSameSvr)
                Exit Sub
            End If

            If Not moItemTree Is Nothing And Not moDragNode Is Nothing Then
                Path = moItemTree.ItemName(moDragNode)
            End If
            txtMD.Text = Path
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.txtMDDrop - " & ex.ToString)
            End If
        End Try

    End Sub

    Private Sub txtMD_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtMD.DragEnter
        If (Not mbLpNameFlag) And (Not mbReadOnly) Then
            DragEnterHandler(sender, e)
        End If


    End Sub

    Private Sub txtUN_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtUN.DragDrop
        Dim Path As String

        If mbReadOnly Then Exit Sub
        Try
            Path = e.Data.GetData(DataFormats.Text).ToString
            If GroupBox2.Tag <> GetServerFromFullPath(Path) Then
                MsgBox(msSameSvr)
                Exit Sub
            End If

            If Not moItemTree Is Nothing And Not moDragNode Is Nothing Then
                Path = moItemTree.ItemName(moDragNode)
            End If
            txtUN.Text = Path
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.txtUNDrop - " & ex.ToString)
            End If
        End Try

    End Sub

    Private Sub txtUN_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtUN.DragEnter
        If (Not mbLpNameFlag) And (Not mbReadOnly) Then
            DragEnterHandler(sender, e)
        End If

    End Sub

    'Indicate if a field is numeric, using the current regional setup
    Private Function IsThisNumeric(ByVal Value As Object) As Boolean
        ' Any comma rejects the value, so "1,234" and "1,5" both fail whatever the regional
        ' setting.
        If InStr(Value, ",") Then Return False       'In europe, 1, 234 is a vlid numeric and converted to 1.234.  So reject comma
        'IsNumberic thinks blank is numeric so user can clear number
        Return IsNumeric(Value)
    End Function

    'Allows event test to reject entries into grid.
    Private cellEditCancelled As Boolean = False
    'Old value will be used to restore value after and inadvertent entry is rejected
    Private prevCellValue As Object
    Private Sub dgvLoops_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvLoops.CellBeginEdit
        cellEditCancelled = False
        prevCellValue = dgvLoops.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
    End Sub

    Private Sub dgvLoops_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLoops.CellEndEdit
        cellEditCancelled = False
    End Sub

    Private Sub dgvLoops_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgvLoops.CellFormatting
        Dim iCol As Integer

        iCol = e.ColumnIndex
        If dgvLoops.Columns(iCol).Name = "InitialSetpoint" Then
            If IsNumeric(e.Value) Then
                ' Example: 12.5 shows "12.5", 3 shows "3.0" and 0.123456 shows "0.1235". Only the
                ' display changes, not the stored value.
                e.Value = Format(e.Value, "#####0.0###")
            End If
        End If
    End Sub

    Private Sub dgvLoops_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles dgvLoops.CellParsing
        Dim oValue As Object

        oValue = dgvLoops.Rows(e.RowIndex).Cells(e.ColumnIndex).EditedFormattedValue
        If (dgvLoops.Columns(e.ColumnIndex).Name = "InitialSetpoint") Then
            'initialsetpoint field
            If (Not IsDBNull(oValue)) AndAlso (oValue <> "") Then
                'value entered in field
                If Not IsThisNumeric(oValue) Then
                    'Value is not valid numeric, but if it can be converted to a
                    'string, its an error.
                    MsgBox("Only numeric characters and decimal separators are valid in this field.", , "MellaVia Loop Setup")
                    ' Put bad data in, gets rid of red error icon on first bad data attempt
                    If IsDBNull(prevCellValue) Then
                        ' Restores the value saved in CellBeginEdit, or 0 when that was DBNull, so
                        ' the cell never keeps the rejected text.
                        e.Value = CDbl(0)
                    Else
                        e.Value = prevCellValue
                    End If
                    ' ParsingApplied stops the grid from parsing the rejected text itself.
                    ' cellEditCancelled then keeps CellValueChanged from writing the restored
                    ' value to the database, and CellEndEdit, which comes after, clears it.
                    e.ParsingApplied = True                     'Avoid entering bad data
                    cellEditCancelled = True
                End If
            End If
        End If
    End Sub

    Private Sub dgvLoops_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvLoops.CellValidating
        'Leave validation to cell parsing and data error
    End Sub

    Private Sub dgvLoops_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvLoops.CellValueChanged
        'execute only if initial populate is done.
        If Not mbRefLpsBusy And Not cellEditCancelled Then
            UpdateEditsRow(e.RowIndex)         ' update a database loop row with any edits made on the screen
        End If
    End Sub

    Private Sub dgvLoops_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvLoops.DataError
        Dim iCol As Integer

        iCol = e.ColumnIndex

        If dgvLoops.Columns(iCol).Name = "InitialSetpoint" Then
            MsgBox("Initial Setpoint values must be numeric.", , "MellaVia Loop Setup")
            ' Cancel keeps the cell in edit so the user can correct the value.
            e.Cancel = True
        End If

    End Sub

    Private Sub dgvLoops_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvLoops.DragDrop

        If GroupBox2.Visible Then   'Show warning if appropriate
            MsgBox(msCantDrop)
        End If
        'If the drag node exists and the view is not readonly, add the loop.
        If (moDragNode IsNot Nothing) And (mbReadOnly = False) Then
            ' The dropped text is not used; the loop comes from moDragNode.
            AddNBSLoop(moDragNode)          'Add the loop to to the DB
            RefreshloopsGrid()              'update what the user sees
        End If
    End Sub

    Private Sub dgvLoops_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvLoops.DragEnter
        'Can only drop into grid if loop items screen is not present
        If GroupBox2.Visible Or mbReadOnly Then Exit Sub

        If Not mbLpNameFlag Then
            DragEnterHandler(sender, e)
        End If
    End Sub

    Private Sub btnAddNBS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNBS.Click

        If moDragNode IsNot Nothing Then
            Cursor = Cursors.WaitCursor
            AddNBSLoop(moDragNode)
            RefreshloopsGrid()                  'Update list of loops
            Cursor = Cursors.Arrow
        End If

    End Sub
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Dim oValue As Long
        oValue = MsgBox(msWarnRmvLoop, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "MellaVia")
        If oValue = MsgBoxResult.No Then
            Exit Sub
        End If

        RemoveSelectedLoops()
        RefreshloopsGrid()
    End Sub
    Private Sub btnRmvAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRmvAll.Click
        Dim oValue As Long
        Dim oLoopToDelete As DbSetup.Loops
        Dim oRow As DataGridViewRow
        ' Defaults to No. Load disables this button for batches, but ReadOnlyMode can enable it
        ' again, so the batch branch below marks rows InActive.
        oValue = MsgBox(msWarnRmvLoop, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "MellaVia")
        If oValue = MsgBoxResult.No Then
            Exit Sub
        End If
        Try
            ' Rows are read from the grid, so only loops that ShowOnlyHdwLoops lets through are
            ' removed.
            For Each oRow In dgvLoops.Rows
                oLoopToDelete = New DbSetup.Loops
                oLoopToDelete.LoopID = oRow.Cells("LoopID").Value
                If msDBType = "Recipe" Then
                    oLoopToDelete.RecipeID = oRow.Cells("RecipeID").Value
                End If
                oLoopToDelete.EquipmentID = oRow.Cells("EquipmentID").Value
                oLoopToDelete.AliasName = oRow.Cells("AliasName").Value
                If IsNumeric(oRow.Cells("InitialSetpoint").Value) Then
                    oLoopToDelete.InitialSetpoint = CSng(oRow.Cells("InitialSetpoint").Value)
                End If
                oLoopToDelete.LoopName = oRow.Cells("LoopName").Value
                oLoopToDelete.UserName = oRow.Cells("UserName").Value
                oLoopToDelete.OPCServerTagMODE = oRow.Cells("OPCServerTagIDMODE").Value
                oLoopToDelete.OPCServerTagOUT = oRow.Cells("OPCServerTagIDOUT").Value
                oLoopToDelete.OPCServerTagPV = oRow.Cells("OPCServerTagIDPV").Value
                oLoopToDelete.OPCServerTagSP = oRow.Cells("OPCServerTagIDSP").Value
                oLoopToDelete.OPCServerTagUNITS = oRow.Cells("OPCServerTagIDUNITS").Value
                oLoopToDelete.OPCServerTagProp = oRow.Cells("OPCServerTagIDP").Value
                oLoopToDelete.OPCServerTagIntegral = oRow.Cells("OPCServerTagIDI").Value
                oLoopToDelete.OpcServerTagDerivative = oRow.Cells("OPCServerTagIDD").Value
                oLoopToDelete.OPCServerTagDeadBand = oRow.Cells("OPCServerTagIDDB").Value
                oLoopToDelete.OPCServerTagControlMode = oRow.Cells("OPCServerTagIDCM").Value
                oLoopToDelete.OPCServerTagTotalizer = oRow.Cells("OPCServerTagIDTotal").Value
                oLoopToDelete.OPCServerTagSPL = oRow.Cells("OPCServerTagIDSPL").Value
                oLoopToDelete.OPCServerTagSPH = oRow.Cells("OPCServerTagIDSPH").Value
                oLoopToDelete.InActive = True
                If msDBType = "Batch" Then
                    moDB.UpdateDb(oLoopToDelete, msDBName, "Loops")
                Else
                    Try
                        Dim ioDbSql As DbSetup.SqlInformation
                        ioDbSql = moDB.DeleteDb(oLoopToDelete, "RecipeDatabase", "Loops")
                        If Not ioDbSql.ExceptionMessage Is Nothing Then
                            MsgBox("Unable to delete loop " & oLoopToDelete.LoopName & _
                                       ".  The loop may still be used in one or more views.  " & _
                                       "Please check each view, remove any references to loop " _
                                       & oLoopToDelete.LoopName & ", and then try removing " & _
                                       "the loop again.")
                        End If
                    Catch ex As Exception
                    End Try
                End If

                'Here we know tag value is changing, so raise event
                mbLoopChanged = True
            Next
            If mbLoopChanged Then
                mbLoopChanged = False
                Dim ChildEventArgs As New ChildFormEventArgs("Loops Table Changed")

                ChildEventArgs.BatchName = msDBName                 'Add the name of the recipe.
                RaiseEvent ParentNotify(Me, ChildEventArgs)
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.btnRmvAll - " & ex.ToString)
            End If
        End Try
        RefreshloopsGrid()                  'Update list of loops
    End Sub
    'This uses the datagridview to pass updates back to the database table
    Private Sub UpdateEditsRow(ByVal Index As Integer)
        Dim oLoop As DbSetup.Loops
        Try
            oLoop = New DbSetup.Loops
            ' The whole record is rebuilt from the row, hidden columns included, and sent in one
            ' update with InActive forced to False.
            oLoop.LoopID = dgvLoops.Item("LoopID", Index).Value
            If msDBType = "Recipe" Then
                oLoop.RecipeID = dgvLoops.Item("RecipeID", Index).Value
            End If
            oLoop.EquipmentID = dgvLoops.Item("EquipmentID", Index).Value
            oLoop.AliasName = dgvLoops.Item("AliasName", Index).Value
            If IsNumeric(dgvLoops.Item("InitialSetpoint", Index).Value) Then
                oLoop.InitialSetpoint = CSng(dgvLoops.Item("InitialSetpoint", Index).Value)
            End If
            oLoop.LoopName = dgvLoops.Item("LoopName", Index).Value
            oLoop.UserName = dgvLoops.Item("UserName", Index).Value
            oLoop.OPCServerTagMODE = dgvLoops.Item("OPCServerTagIDMODE", Index).Value
            oLoop.OPCServerTagOUT = dgvLoops.Item("OPCServerTagIDOUT", Index).Value
            oLoop.OPCServerTagPV = dgvLoops.Item("OPCServerTagIDPV", Index).Value
            oLoop.OPCServerTagSP = dgvLoops.Item("OPCServerTagIDSP", Index).Value
            oLoop.OPCServerTagUNITS = dgvLoops.Item("OPCServerTagIDUNITS", Index).Value
            If mbHasNewColumns Then
                oLoop.OPCServerTagProp = dgvLoops.Item("OPCServerTagIDP", Index).Value
                oLoop.OPCServerTagIntegral = dgvLoops.Item("OPCServerTagIDI", Index).Value
                oLoop.OpcServerTagDerivative = dgvLoops.Item("OPCServerTagIDD", Index).Value
                oLoop.OPCServerTagDeadBand = dgvLoops.Item("OPCServerTagIDDB", Index).Value
                oLoop.OPCServerTagControlMode = dgvLoops.Item("OPCServerTagIDCM", Index).Value
                oLoop.OPCServerTagTotalizer = dgvLoops.Item("OPCServerTagIDTotal", Index).Value
                oLoop.OPCServerTagSPL = dgvLoops.Item("OPCServerTagIDSPL", Index).Value
                oLoop.OPCServerTagSPH = dgvLoops.Item("OPCServerTagIDSPH", Index).Value
            End If
            oLoop.LoopShutdownable = dgvLoops.Item("LoopShutdownable", Index).Value
            oLoop.LoopShutdown = dgvLoops.Item("LoopShutdown", Index).Value


            oLoop.InActive = False
            Try
                If msDBType = "Batch" Then
                    moDB.UpdateDb(oLoop, msDBName, "Loops")
                Else
                    moDB.UpdateDb(oLoop, "RecipeDatabase", "Loops")
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , "MellaVia")
            End Try

            Dim ChildEventArgs As New ChildFormEventArgs("Loops Table Edit")

            ChildEventArgs.BatchName = msDBName                 'Add the name of the batch.
            RaiseEvent ParentNotify(Me, ChildEventArgs)
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.UpdateEditRow - " & ex.ToString)
            End If
        End Try
        ' Rebinding resets the grid; mbRefLpsBusy keeps the rebind from calling back into this
        ' method. It runs once the grid has finished with the key that ended the edit; Enter in the
        ' last row has by then begun a new row in the old table (Mono), which is dropped first.
        BeginInvoke(New MethodInvoker(Sub()
                                          If dgvLoops.DataSource IsNot Nothing Then BindingContext(dgvLoops.DataSource).CancelCurrentEdit()
                                          RefreshloopsGrid()
                                      End Sub))

    End Sub

    Private Sub txtLpName_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtLpName.DragDrop
        'If the drag node exists and the view is not readonly, add the loop.
        If (moDragNode IsNot Nothing) And (mbReadOnly = False) Then
            ' Takes the node's own text, not its item id.
            txtLpName.Text = moDragNode.Text
        End If
    End Sub

    Private Sub txtLpName_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtLpName.DragEnter
        If mbReadOnly = False Then
            DragEnterHandler(sender, e)
        End If

    End Sub
    Private Sub btnAddItems_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddItems.Click

        ' GroupBox2.Tag is Nothing until a PV drop, and Nothing equals "" here, so a PV item is
        ' required before adding.
        If txtLpName.Text = "" Or txtPV.Text = "" Or GroupBox2.Tag = "" Then
            'Required Fields
            MsgBox(msMinReq)
            Exit Sub
        End If
        Cursor = Cursors.WaitCursor
        Dim iEquipID As Integer
        Dim sEquipment As String
        Dim sLoop As String
        Dim sServer As String
        Dim ioCtr As Integer
        Try
            sLoop = txtLpName.Text
            sServer = GroupBox2.Tag

            'Following code creates record with tag names
            'gets path and name of controller
            ioCtr = InStr(txtPV.Text, ".")   'Position of first period
            If ioCtr > 1 Then
                sEquipment = Strings.Left(txtPV.Text, ioCtr - 1)
            Else
                sEquipment = txtPV.Text
            End If
            iEquipID = AddEquipToTable(sEquipment, sServer)    'add equipment to, or find it in the equipment table, get its ID
            ' Requires an ID above 0; -1 from AddEquipToTable stops the add.
            If iEquipID > 0 Then
                Add3rdPLpToTable(sEquipment, iEquipID)
                If mbLoopChanged Then
                    mbLoopChanged = False
                    Dim ChildEventArgs As New ChildFormEventArgs("Loops Table Changed")

                    ChildEventArgs.BatchName = msDBName                 'Add the name of the recipe.
                    RaiseEvent ParentNotify(Me, ChildEventArgs)
                End If
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.btnAddItems - " & ex.ToString)
            End If
        End Try
        ' The fields are cleared whatever the outcome, including a refused duplicate name.
        RefreshloopsGrid()
        txtLpName.Text = ""
        GroupBox2.Tag = ""
        txtPV.Text = ""
        txtSP.Text = ""
        txtOU.Text = ""
        txtMD.Text = ""
        txtUN.Text = ""
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Add3rdPLpToTable(ByVal Equipment As String, ByVal EqID As Integer)
        Dim sLoop As String = txtLpName.Text            'Local loop variable for speed
        Try
            Dim oL As New DbSetup.Loops

            oL.LoopName = sLoop
            oL.OPCServerTagPV = txtPV.Text
            oL.OPCServerTagSP = txtSP.Text
            oL.OPCServerTagOUT = txtOU.Text
            oL.OPCServerTagMODE = txtMD.Text
            oL.OPCServerTagUNITS = txtUN.Text
            oL.EquipmentID = EqID
            oL.RecipeID = miRecipeID
            oL.InActive = False
            oL.LoopShutdown = False
            oL.LoopShutdownable = False

            Dim oLoopRows() As DataRow          'Loops table rows satisfying selection
            Dim oLoopTable As DataTable         'Loop Table
            Dim ioSql As DbSetup.SqlInformation

            oLoopTable = New DataTable
            If msDBType = "Batch" Then
                ioSql = moDB.GetDb(True, oLoopTable, msDBName, "Loops")
            Else
                ioSql = moDB.GetDb(CDec(miRecipeID), oLoopTable, "RecipeDatabase", "Loops")
            End If

            ' Duplicate names are checked across all equipment, unlike NBS loops, which match on
            ' name and equipment.
            oLoopRows = oLoopTable.Select("LoopName = '" & sLoop.Replace("'", "''") & "'")

            Try
                If oLoopRows.Length = 0 Then        'No row is present
                    ' Third-party loops use the loop name itself as alias.
                    oL.AliasName = sLoop
                    If msDBType = "Batch" Then
                        ioSql = moDB.AddDb(oL, msDBName, "Loops")
                    Else
                        ioSql = moDB.AddDb(oL, "RecipeDatabase", "Loops")
                    End If
                    'Here we know tag value is changing, so raise event
                    mbLoopChanged = True
                Else                                        'Row is present in the DB
                    'If row is active, advise user.
                    If Not oLoopRows(0).Item("InActive") Then
                        MsgBox("An active loop with this name already exists.  Choose a different loop name or remove the existing loop.", , "MellaVia Add Loop")
                        GoTo Exit_Add3rdPLpToTable
                    End If
                    ' An inactive row with the same name is reused for batches and recipes alike.
                    ' LoopID, UserName and AliasName are kept and the new tags replace the old
                    ' ones.
                    oL.LoopID = oLoopRows(0).Item("LoopID")
                    oL.UserName = oLoopRows(0).Item("Username")
                    oL.AliasName = oLoopRows(0).Item("AliasName")
                    If msDBType = "Batch" Then
                        ioSql = moDB.UpdateDb(oL, msDBName, "Loops")
                    Else
                        ioSql = moDB.UpdateDb(oL, "RecipeDatabase", "Loops")
                    End If
                    'Here we know tag value is changing, so raise event
                    mbLoopChanged = True
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , "MellaVia")
            End Try

Exit_Add3rdPLpToTable:

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.Add3rdPLpToTable - " & ex.ToString)
            End If
        End Try
    End Sub

    Private Sub LocalizeForm()
        Dim rm As System.Resources.ResourceManager
        ' Strings come from SelLoops.LangStrings in this assembly. If that resource set is
        ' missing, the first GetString throws and every later string stays Nothing. A single
        ' missing key returns Nothing.
        rm = New System.Resources.ResourceManager("SelLoops.LangStrings", GetType(frmSelLoops).Assembly)

        Try
            msOPCServers = rm.GetString("strServerGrpBx")
            msBrowsing = rm.GetString("strBrowsing")
            GroupBox2.Text = rm.GetString("strLoopItems")
            GroupBox3.Text = rm.GetString("strLoopsGrpBx")
            Label7.Text = rm.GetString("strMainLabel")

            'Button labels
            btnAddNBS.Text = rm.GetString("strAdd")
            btnAddItems.Text = rm.GetString("strAdd")
            btnClose.Text = rm.GetString("strClose")
            btnRemove.Text = rm.GetString("strRmv")
            btnRmvAll.Text = rm.GetString("strRmvAll")
            Label1.Text = rm.GetString("strName")
            Label2.Text = rm.GetString("strPVItem")
            Label3.Text = rm.GetString("strSPItem")
            Label4.Text = rm.GetString("strMDItem")
            Label5.Text = rm.GetString("strUNItem")
            Label6.Text = rm.GetString("strOUItem")

            msNoItems = rm.GetString("strNoItems")
            msCantDrop = rm.GetString("strCantDrop")
            msConfirmRmv = rm.GetString("strCfmRmv")
            msMinReq = rm.GetString("strMinReq")
            msSameSvr = rm.GetString("strSameServer")
            msWarnRmvLoop = rm.GetString("strWarnRmvLp")
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.LocalizeForm - " & ex.ToString)
            End If
        End Try

    End Sub

    'Given the name of a recipe and the database connect object, the
    'recipe ID will be returned to the caller
    Private Function GetRecipeID() As Integer
        Dim ioRecipes As ArrayList
        Dim ioRecipe As DbSetup.Recipe
        Dim iCtr As Integer
        Dim ioSql As DbSetup.SqlInformation

        Try
            ioRecipes = New ArrayList
            ioSql = moDB.GetDb(ioRecipes, "RecipeDatabase", "Recipe")
            ' The first recipe with a matching name wins. 0 is returned when none matches or the
            ' read fails, and later recipe reads then use ID 0.
            For iCtr = 0 To ioRecipes.Count - 1
                ioRecipe = CType(ioRecipes.Item(iCtr), DbSetup.Recipe)
                If ioRecipe.RecipeName = msDBName Then
                    GetRecipeID = Convert.ToInt32(ioRecipe.RecipeID)
                    Exit Function
                End If
            Next
            'if not found, error set 0 and log and return
            MsgBox("Could Not find the specified recipe")
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Could not find specied recipe")
            End If
            GetRecipeID = 0
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.GetRecipeID - " & ex.ToString)
            End If
            GetRecipeID = 0
        End Try

    End Function

    Private Function GetRecipeInUse() As Boolean
        Dim ioRecipes As ArrayList
        Dim ioRecipe As DbSetup.Recipe
        Dim iCtr As Integer
        Dim ioSql As DbSetup.SqlInformation

        Try
            ioRecipes = New ArrayList
            ioSql = moDB.GetDb(ioRecipes, "RecipeDatabase", "Recipe")
            ' A recipe that is not found, or a failed read, gives False, so the form opens
            ' writable.
            For iCtr = 0 To ioRecipes.Count - 1
                ioRecipe = CType(ioRecipes.Item(iCtr), DbSetup.Recipe)
                If ioRecipe.RecipeName = msDBName Then
                    GetRecipeInUse = ioRecipe.UsedInBatch
                    Exit Function
                End If
            Next
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.GetRecipeInUse - " & ex.ToString)
            End If
            GetRecipeInUse = False
        End Try

    End Function


    'Pass in a datatable of the NBSLoops table and an output table containing only hardware loops will be returned
    Private Function ShowOnlyHdwLoops(ByVal InTbl As DataTable) As DataTable
        Dim ioNewTbl As DataTable       'Table to copy rows that pass filter
        Dim ooTblRows As DataRow()      'Row array of rows that pass filter
        Dim iCtr As Integer

        Try
            ' Copy followed by Clear keeps the schema without any rows; ImportRow then copies each
            ' passing row with its values.
            ioNewTbl = InTbl.Copy()
            ioNewTbl.Clear()
            ooTblRows = InTbl.Select("EquipmentID IS NOT NULL And EquipmentID > '0'")
            If ooTblRows.Length > 0 Then
                For iCtr = 0 To ooTblRows.Length - 1
                    ioNewTbl.ImportRow(ooTblRows(iCtr))
                Next
            End If
            Return ioNewTbl
        Catch Ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.ShowOnlyhdwLoops - " & Ex.ToString)
            End If
            Return Nothing
        End Try

    End Function

#Region "IChildForm implementation"
    'Menu behavior for Loops form.   This is a blank procedure.  
    Public Sub MenuSelect(ByVal strMenu As String)

    End Sub

    ' MoveChildFormSelection managed at the SelectBatch level

    'The following procedures are used to move the forms position to the "last layout" position at start
    'These can be used to save the position of the folder on close also, and restore.
    Public Sub RestoreFromString(ByVal strRestore As String)

    End Sub
    ''' <summary>
    ''' Nothing is saved, so RestoreFromString has nothing to restore.
    ''' </summary>
    Public Function SaveToString() As String
        Return ("")
    End Function
    ''' <summary>
    ''' Raised with BatchName set to msDBName and the texts "Loops Closing", "Loops Table Changed",
    ''' "Loops Table Edit" and "Deactivate Loop"; the last one carries the LoopID in X.
    ''' </summary>
    Public Event ParentNotify(ByVal Sender As Object, ByVal e As ChildFormEventArgs)

#End Region

    'Test to see if a name exists in the OPCServerList
    Private Function IsNBSServer(ByVal Servername As String) As Boolean
        Dim sSLFile As String
        Dim oFile As IO.StreamReader
        Dim sServers As String

        Try
            If Servername = "" Then Return False                'Dont process empty strings
            ' Remote servers appear as "machine\server", so they are never treated as NBS servers.
            If (InStr(Servername, "\") > 0) Then Return False   'If it has a \, its a server\machine or something like it.
            sSLFile = Application.StartupPath()                 'Get startup path to use to find serverlist
            ' NBSServerList.txt must sit in the startup folder. If it cannot be read, every server
            ' is treated as third-party.
            oFile = New IO.StreamReader(sSLFile & "\" & "NBSServerList.txt")
            sServers = UCase(oFile.ReadToEnd)                     'Avioid forcing laters of code to read file multiple times by loading it once.
            oFile.Close()
            ' This is a case-insensitive substring test on the whole file, so a name that is part
            ' of any text in the file also matches. The file is read on every call, including each
            ' mouse press in the tree.
            If InStr(sServers, UCase(Servername)) > 0 Then        'if it appears in the file
                Return True                                         'Return true
            Else
                Return False
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.IsNBSServer - " & ex.ToString)
            End If
            Return False
        End Try
    End Function

    Private Sub frmSelLoops_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        pnlStatus.Left = 0
        pnlStatus.Width = ClientRectangle.Width
        ' Buttons are placed right to left from btnCls. Me.Width is the outer width, borders
        ' included. Example: a Width of 800 puts btnCls at 650, btnPrt at 559, btnCpy at 471 and
        ' btnAsEq at 292.
        btnCls.Left = Me.Width - 150
        btnPrt.Left = btnCls.Left - btnPrt.Width - 20
        btnCpy.Left = btnPrt.Left - btnCpy.Width - 20
        btnAsEq.Left = btnCpy.Left - btnAsEq.Width - 60
        pnlStatus.BringToFront()

    End Sub

    Private Sub dgvLoops_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgvLoops.KeyDown
        ' 46 is the Delete key. Unlike btnRemove, no confirmation is asked.
        If e.KeyValue = 46 Then             ' Delete
            If Not mbReadOnly Then
                RemoveSelectedLoops()
            End If
            ' Handled is set even when read-only, so the key goes no further.
            e.Handled = True
            RefreshloopsGrid()
        End If
    End Sub

    'Removes loops from datagridview.
    Private Sub RemoveSelectedLoops()
        Dim oLoopToDelete As DbSetup.Loops
        Dim oRow As DataGridViewRow
        Dim ChildEventArgs As ChildFormEventArgs
        Dim ioSql As DbSetup.SqlInformation
        Dim ioDbSql As DbSetup.SqlInformation
        ' Batches keep removed loops as InActive rows and pass each LoopID to the parent through
        ' "Deactivate Loop". Recipes delete the row, and a delete refused because views still use
        ' the loop is reported through ExceptionMessage. The change notice is raised even when
        ' every delete was refused.
        Try
            ' With no rows selected the loop does nothing and no change notice is raised.
            If Not (dgvLoops.SelectedRows Is Nothing) Then
                For Each oRow In dgvLoops.SelectedRows
                    oLoopToDelete = New DbSetup.Loops
                    ' All hidden tag columns are copied so the update keeps them. Cells from
                    ' OPCServerTagIDP onward exist only when the table has the newer columns.
                    oLoopToDelete.LoopID = oRow.Cells("LoopID").Value
                    If msDBType = "Recipe" Then
                        oLoopToDelete.RecipeID = oRow.Cells("RecipeID").Value
                    End If
                    oLoopToDelete.EquipmentID = oRow.Cells("EquipmentID").Value
                    oLoopToDelete.AliasName = oRow.Cells("AliasName").Value
                    If IsNumeric(oRow.Cells("InitialSetpoint").Value) Then
                        oLoopToDelete.InitialSetpoint = CSng(oRow.Cells("InitialSetpoint").Value)
                    End If
                    oLoopToDelete.LoopName = oRow.Cells("LoopName").Value
                    oLoopToDelete.UserName = oRow.Cells("UserName").Value
                    oLoopToDelete.OPCServerTagMODE = oRow.Cells("OPCServerTagIDMODE").Value
                    oLoopToDelete.OPCServerTagOUT = oRow.Cells("OPCServerTagIDOUT").Value
                    oLoopToDelete.OPCServerTagPV = oRow.Cells("OPCServerTagIDPV").Value
                    oLoopToDelete.OPCServerTagSP = oRow.Cells("OPCServerTagIDSP").Value
                    oLoopToDelete.OPCServerTagUNITS = oRow.Cells("OPCServerTagIDUNITS").Value
                    If mbHasNewColumns Then
                        oLoopToDelete.OPCServerTagProp = oRow.Cells("OPCServerTagIDP").Value
                        oLoopToDelete.OPCServerTagIntegral = oRow.Cells("OPCServerTagIDI").Value
                        oLoopToDelete.OpcServerTagDerivative = oRow.Cells("OPCServerTagIDD").Value
                        oLoopToDelete.OPCServerTagDeadBand = oRow.Cells("OPCServerTagIDDB").Value
                        oLoopToDelete.OPCServerTagControlMode = oRow.Cells("OPCServerTagIDCM").Value
                        oLoopToDelete.OPCServerTagTotalizer = oRow.Cells("OPCServerTagIDTotal").Value
                        oLoopToDelete.OPCServerTagSPL = oRow.Cells("OPCServerTagIDSPL").Value
                        oLoopToDelete.OPCServerTagSPH = oRow.Cells("OPCServerTagIDSPH").Value
                    End If
                    oLoopToDelete.InActive = True
                    If msDBType = "Batch" Then
                        moDB.UpdateDb(oLoopToDelete, msDBName, "Loops")
                        ChildEventArgs = New ChildFormEventArgs("Deactivate Loop")
                        ChildEventArgs.BatchName = msDBName
                        ChildEventArgs.X = oLoopToDelete.LoopID
                        RaiseEvent ParentNotify(Me, ChildEventArgs)
                        ChildEventArgs = Nothing
                    Else
                        Try
                            ioDbSql = moDB.DeleteDb(oLoopToDelete, "RecipeDatabase", "Loops")
                            If Not ioDbSql.ExceptionMessage Is Nothing Then
                                MsgBox("Unable to delete loop " & oLoopToDelete.LoopName & _
                                       ".  The loop may still be used in one or more views.  " & _
                                       "Please check each view, remove any references to loop " _
                                       & oLoopToDelete.LoopName & ", and then try removing " & _
                                       "the loop again.")

                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    'Here we know tag value is changing, so raise event
                    mbLoopChanged = True
                Next
                If mbLoopChanged Then
                    mbLoopChanged = False
                    ChildEventArgs = New ChildFormEventArgs("Loops Table Changed")

                    ChildEventArgs.BatchName = msDBName                 'Add the name of the recipe.
                    RaiseEvent ParentNotify(Me, ChildEventArgs)
                End If
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, _
                                  JalbeLia.JalbeLia.LogTargets.EventLog, _
                                  "Error in frmSelLoop.btnRemove - " & ex.ToString)
            End If
        End Try
    End Sub

#Region "Printing"
    Private memImage As Bitmap
    Private PPD As PrintDialog
    Private WithEvents PD As Printing.PrintDocument
    Private Sub PD_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PD.PrintPage
        Dim br As Brush = New SolidBrush(Color.Black)
        Dim f As Font = New Font("Arial", 8, FontStyle.Bold)
        ' Positions are in the default print units of hundredths of an inch: the title 0.75 in
        ' from the corner and the image 0.25 in below it. Only one page is printed, since
        ' HasMorePages is never set.
        e.Graphics.DrawString(Me.Text, f, br, 75, 75)
        e.Graphics.DrawImage(memImage, 75, 100)
        f.Dispose()
        br.Dispose()
    End Sub
#End Region
    Private Sub btnCpy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCpy.Click
        Dim tempGraph As Graphics
        Dim destGraph As Graphics
        Dim tempLoc As Point
        Dim tempSize As Size
        tempLoc = New Point(0, 0)
        tempLoc = Me.PointToScreen(tempLoc)
        destGraph = Me.CreateGraphics()
        ' The bitmap covers the client area minus the status strip height, so 788 x 473 gives 788
        ' x 451. CopyFromScreen takes screen pixels, so any window over the form is captured too.
        tempSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height - Me.StatusStrip1.Height)
        If memImage IsNot Nothing Then memImage.Dispose()
        memImage = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height - Me.StatusStrip1.Height, destGraph)
        tempGraph = Graphics.FromImage(memImage)
        tempGraph.CopyFromScreen(tempLoc.X, tempLoc.Y, 0, 0, tempSize)
        tempGraph.Dispose()
        destGraph.Dispose()
        My.Computer.Clipboard.SetImage(memImage)

    End Sub

    Private Sub btnPrt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrt.Click
        Dim tempGraph As Graphics
        Dim destGraph As Graphics
        Dim tempLoc As Point
        Dim tempSize As Size
        tempLoc = New Point(0, 0)
        tempLoc = Me.PointToScreen(tempLoc)
        destGraph = Me.CreateGraphics
        tempSize = New Size(Me.ClientSize.Width, Me.ClientSize.Height - StatusStrip1.Height)
        memImage = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height - StatusStrip1.Height, destGraph)
        tempGraph = Graphics.FromImage(memImage)
        ' The capture is taken before the print dialog opens, so the dialog is not in the image.
        ' PD_PrintPage draws this memImage.
        tempGraph.CopyFromScreen(tempLoc.X, tempLoc.Y, 0, 0, tempSize)
        tempGraph.Dispose()
        destGraph.Dispose()
        PD = New Printing.PrintDocument()
        PPD = New PrintDialog
        PPD.Document = PD
        PPD.UseEXDialog = True
        If PPD.ShowDialog = Windows.Forms.DialogResult.OK Then
            PD.Print()
        End If
        PD.Dispose()
        PPD.Dispose()
        ' Only the printed image is released: the copy button's image may still be on the clipboard.
        memImage.Dispose()
        memImage = Nothing
    End Sub

    Private Sub btnCls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCls.Click
        Me.Close()
    End Sub

    Private Sub btnAsEq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAsEq.Click
        ' Reassignment is for recipes only and needs write access.
        If (msDBType <> "Recipe") Or mbReadOnly = True Then
            MsgBox("Equipment may only be reassigned on Recipes.")
            Exit Sub
        End If
        Dim oAsgnEq As New frmAsgnEq(msDBName, "Recipe", moErrLog)
        oAsgnEq.ShowDialog()
        ' The grid reloads on the next Timer1 tick after the dialog closes.
        mbRefLpsFlag = True
    End Sub


End Class
