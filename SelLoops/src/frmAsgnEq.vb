Imports System.IO
Imports JalbeLia.JalbeLia
Imports DbSetup
Imports DbSetup.DatabaseSetup
Imports DbSetup.Loops
Imports DbSetup.Equipment
Imports System.Runtime.InteropServices
Imports OPCDA.NET
Imports OPC.HRESULTS
Imports OPCDA.OPCDATASOURCE
Imports System.Data

Public Class frmAsgnEq
    Public Event ParentNotify(ByVal Sender As Object, ByVal e As ChildFormEventArgs)
    Dim msDBName As String
    Dim msDBType As String
    Dim moDB As DbSetup.DatabaseSetup
    Dim moErrLog As JalbeLia.JalbeLia = Nothing
    Dim moOPC As OpcServer
    Dim moItemTree As BrowseTree
    Dim moDragNode As TreeNode
    Dim msOPCServers As String
    Dim msNoItems As String
    Dim msBrowsing As String
    Dim miRecipeID As Integer
    Dim mbNBSServer As Boolean = False
    Dim mbHasNewColumns As Boolean = False

    Public Sub New(ByVal DBName As String, _
                  ByVal DBType As String, _
                  ByVal ErrLog As JalbeLia.JalbeLia)

        'Call the base class constructor (this is called code)
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()

        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog

        If msDBType <> "Recipe" Then
            MsgBox("Assign equipment services are only available for recipes")
            Close()
            Exit Sub
        End If


        'Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmAsgnEq_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Save Loop assignments
        SaveLoopAssignments()


        'Notify parent of change in Asgn Equip state
        'Tell them loops form is closing
        Dim rdr As New ChildFormEventArgs("Loops Closing")
        rdr.BatchName = msDBName
        RaiseEvent ParentNotify(Me, rdr)

        'Disconnect from the previous OPC DA Server
        If Not (moOPC Is Nothing) Then
            ' Disconnect errors are swallowed so that closing is never blocked.
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try

        End If

    End Sub

    Private Sub frmAsgnEq_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Set the display labels
        LocalizeForm()
        GroupBox1.Text = msBrowsing

        'Get database object
        moDB = New DatabaseSetup(moErrLog)
        If moDB Is Nothing Then
            MsgBox("Create DBsetup failed")
        End If

        If msDBType = "Recipe" Then
            'get the Recipe specific info we will need
            miRecipeID = GetRecipeID()
            ' The form closes if the recipe is used in a batch. A lookup error or a missing recipe
            ' returns False and allows editing.
            If GetRecipeInUse() Then
                MsgBox("Equipment cannot be re-assigned for a recipe that is in use.")
                Close()
            End If
        End If

        'retrieve existing loops database and fill grid
        FillLoopsGrid()

        'Browse for Servers
        BrowseServers()

        Refresh()

    End Sub

    Private Sub frmAsgnEq_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'place OK button
        btnClose.Left = Me.Width - 150
        btnClose.Top = Me.Height - 55

    End Sub
    Private Sub LocalizeForm()

        Dim rm As System.Resources.ResourceManager
        rm = New System.Resources.ResourceManager("SelLoops.LangStrings", GetType(frmSelLoops).Assembly)


        'Load local language labels
        'with Try Catch block, in case translation fails!
        Try
            msOPCServers = rm.GetString("strServerGrpBx")
            msBrowsing = rm.GetString("strBrowsing")
            msNoItems = rm.GetString("strNoItems")
        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.LocalizeForm - " & ex.ToString)
        End Try

    End Sub

    Private Function GetRecipeID() As Integer

        Dim yResult As Integer

        Try

            'get list of available recipes
            Dim PartList As New ArrayList
            Dim Sql As SqlInformation = moDB.GetDb(PartList, "RecipeDatabase", _
                                                    "Recipe")

            Dim i As Integer
            Dim yRecipe As DbSetup.Recipe

            'find the recipe selected by user
            For i = 0 To PartList.Count - 1

                yRecipe = CType(PartList(i), DbSetup.Recipe)

                ' The first recipe with an exact name match wins. 0 is returned when none matches
                ' or the query fails.
                If yRecipe.RecipeName = msDBName Then yResult = yRecipe.RecipeID : Return yResult

            Next
            MsgBox("Could Not find the specified recipe")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Could not find specied recipe")
            Return 0

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.GetRecipeID - " & ex.ToString)
            Return 0
        End Try

    End Function

    Private Function GetRecipeInUse() As Boolean

        Try

            'get list of available recipes
            Dim PartList As New ArrayList
            Dim Sql As SqlInformation = moDB.GetDb(PartList, "RecipeDatabase", _
                                                    "Recipe")

            Dim i As Integer
            Dim yRecipe As DbSetup.Recipe

            'find the recipe selected by user
            For i = 0 To PartList.Count - 1

                yRecipe = CType(PartList(i), DbSetup.Recipe)

                ' If no name matches, the loop ends without a Return and the function gives False.
                If yRecipe.RecipeName = msDBName Then Return yRecipe.UsedInBatch

            Next

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.GetRecipeInUse - " & ex.ToString)
            Return False
        End Try

    End Function
    Private Sub FillLoopsGrid()

        If msDBType <> "Recipe" Then Exit Sub
        If moDB Is Nothing Then Exit Sub

        Dim i As Integer
        Dim yRow As DataGridViewRow

        With dgvLoops
            Try
                ' The columns are cleared before rebinding so that a refill does not add OPCServer
                ' and Equipment a second time.
                .DataSource = Nothing
                .Columns.Clear()

                'get the current equipment data an place in the table
                Dim yDt As New DataTable
                Dim YSql As SqlInformation = moDB.GetDb( _
                    CType(miRecipeID, Decimal), _
                    yDt, "RecipeDatabase", "Loops")

                'This is to fix the new table structure, check for the new columns
                If yDt.Columns.Count > 16 Then
                    mbHasNewColumns = True
                End If
                yDt = ShowOnlyHdwLoops(yDt)
                .DataSource = yDt

            Catch ex As Exception
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.RefreshloopsGrid set datasource - " & ex.ToString)
            End Try

            Try
                For i = 0 To .Columns.Count - 1
                    .Columns(i).Width = 86
                    .Columns(i).ReadOnly = True
                Next

                'hide the ID fields
                .Columns.Item("LoopID").Visible = False
                .Columns.Item("UserName").Visible = False
                .Columns.Item("EquipmentID").Visible = False
                .Columns.Item("OPCServerTagIDPV").Visible = False
                .Columns.Item("OPCServerTagIDSP").Visible = False
                .Columns.Item("OPCServerTagIDOUT").Visible = False
                .Columns.Item("OPCServerTagIDUNITS").Visible = False
                .Columns.Item("OPCServerTagIDMODE").Visible = False
                .Columns.Item("InitialSetpoint").Visible = False
                .Columns.Item("InActive").Visible = False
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

                .Columns.Item("RecipeID").Visible = False

                ' Only the loop and alias names can be edited. Every other column was made
                ' read-only above.
                .Columns.Item("LoopName").ReadOnly = False
                .Columns.Item("AliasName").ReadOnly = False

                'add the Assign the server and Equipment
                .Columns.Add("OPCServer", "OPC Server")
                .Columns.Item("OPCServer").Width = 86
                .Columns.Item("OPCServer").ReadOnly = True

                .Columns.Add("Equipment", "Equipment")
                .Columns.Item("Equipment").Width = 86
                .Columns.Item("Equipment").ReadOnly = True


            Catch ex As Exception
                MsgBox(ex.ToString)
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.RefreshloopsGrid set columns - " & ex.ToString)
            End Try

            'for those loops that are assigned, indicate such
            Try
                Dim sLoopName As String
                For Each yRow In .Rows
                    ' Rows with a loop name get their alias cut back to LoopName & "_" when it
                    ' already holds that prefix. This lets a later assignment rebuild the suffix
                    ' from the new controller. For example, "TC1_A" becomes "TC1_".
                    If yRow.Cells.Item("LoopName").Value <> "" Then
                        sLoopName = yRow.Cells.Item("LoopName").Value
                        If InStr(yRow.Cells.Item("AliasName").Value, sLoopName & "_") > 0 Then
                            yRow.Cells.Item("AliasName").Value = sLoopName & "_"
                        End If
                        yRow.Cells.Item("LoopName").Style.BackColor = Color.Pink
                        yRow.Cells.Item("Equipment").Style.BackColor = Color.Pink
                        yRow.Cells.Item("OPCServer").Style.BackColor = Color.Pink
                        yRow.Cells.Item("AliasName").Style.BackColor = Color.Pink
                    End If
                Next

            Catch ex As Exception

            End Try
        End With
    End Sub

    Private Function ShowOnlyHdwLoops(ByVal InTbl As DataTable) As DataTable

        'this builds a table containing only loops assigned to hardware
        'that is loops with EquipmentID defined.  The input table is not
        'changed - because it is used to write the string collection later

        Try

            ' Copy keeps the schema, and Clear empties the rows, so the filtered table has the
            ' same columns as the source. Nothing is returned on error, which leaves the grid
            ' unbound.
            Dim yTbl As DataTable = InTbl.Copy
            yTbl.Clear()

            ' EquipmentID is compared with the string '0', so only rows whose value compares above
            ' zero are kept. Rows with a null EquipmentID are dropped.
            Dim yRows() As DataRow = InTbl.Select("EquipmentID IS NOT NULL And EquipmentID > '0'")
            If yRows.Length > 0 Then
                Dim i As Integer
                For i = 0 To yRows.Length - 1
                    yTbl.ImportRow(yRows(i))
                Next
            End If

            Return yTbl

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.ShowOnlyhdwLoops - " & ex.ToString)

            Return Nothing
        End Try

    End Function


#Region "BrowseServers"

    Private Sub BrowseServers()

        'end a list of available OPC servers from
        'the local computer

        Dim i As Integer
        Dim yNode As TreeNode
        Dim ServerBrowser As New OPC.OpcServerBrowser

        Cursor = Cursors.WaitCursor
        Dim ServerList() As String = Nothing
        Try
            ' Only the result of the second call is used.
            ServerBrowser.GetServerList(ServerList)
            Threading.Thread.Sleep(100)
            ServerBrowser.GetServerList(ServerList)

            Array.Sort(ServerList)

            tvOPC.Nodes.Add("Local Servers")
            For i = 0 To UBound(ServerList)
                yNode = tvOPC.Nodes(0).Nodes.Add(ServerList(i))
                yNode.ImageIndex = 11
                yNode.SelectedImageIndex = 11
                ' The placeholder child gives the node an expand glyph. AfterExpand replaces it
                ' with browse results.
                yNode.Nodes.Add(msNoItems)
            Next
            'expand the first server
            moOPC = New OPCDA.NET.OpcServer()
            If ServerList.Length > 0 Then moOPC.Connect(ServerList(0))


            moItemTree = New BrowseTree(moOPC)

            tvOPC.ImageList = moItemTree.ImageList

            'end a list of available OPC servers from
            'the first found network computer
            Dim CompNode As TreeNode = tvOPC.Nodes.Add("Network Servers")
            Dim CompList() As String = OPC.Common.ComApi.EnumComputers()
            For i = 0 To UBound(CompList)
                yNode = CompNode.Nodes.Add(CompList(i))
                yNode.ImageIndex = 16
                yNode.SelectedImageIndex = 16
                yNode.Nodes.Add(msNoItems)
            Next

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseServers - " & ex.ToString)
        End Try

        Cursor = Cursors.Arrow
        tvOPC.Nodes(0).Expand()

        GroupBox1.Text = msOPCServers

    End Sub

    Private Sub tvOPC_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvOPC.AfterExpand

        'Create the specific local, remote, or NBS tree of equipment
        'if beneath the OPC tree item

        If e.Node Is Nothing Then Exit Sub

        Dim ServerFullPath As String = e.Node.Text

        ' Server nodes sit directly under "Local Servers". Deeper local nodes match none of these
        ' branches, and expanding them does nothing.
        If e.Node.FullPath = "Local Servers\" & ServerFullPath Then
            'Local NBS or other server
            If IsNBSServer(ServerFullPath) Then
                BrowseNBSServer(ServerFullPath, e.Node)
            Else
                BrowseOPCServer(ServerFullPath, e.Node)
            End If
        ElseIf e.Node.FullPath = "Network Servers\" & ServerFullPath Then
            'populate the node with servers
            Dim sNode As TreeNode
            Dim i As Integer
            Try
                Dim server As New OPC.OpcServerBrowser(ServerFullPath)
                Dim Servers() As String = Nothing

                server.GetServerList(Servers)
                System.Array.Sort(Servers)
                e.Node.Nodes.Clear()

                'Fill them in the tree
                For i = 0 To UBound(Servers)
                    sNode = e.Node.Nodes.Add(Servers(i))
                    sNode.ImageIndex = 11
                    sNode.SelectedImageIndex = 11
                    sNode.Nodes.Add(msNoItems)
                Next

            Catch ex As Exception
            End Try
        ElseIf Microsoft.VisualBasic.Left(e.Node.FullPath, 16) = "Network Servers\" Then
            'this is a network server expansion
            Dim pnode As TreeNode = e.Node.Parent
            If pnode Is Nothing Then Exit Sub
            If pnode.FullPath = "Network Servers\" & pnode.Text Then
                BrowseNetServer(pnode.Text, ServerFullPath, e.Node)
            End If
        End If

    End Sub

    Private Sub tvOPC_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvOPC.DoubleClick

        If moDragNode Is Nothing Then Exit Sub

        SelectEquipment(moDragNode)

    End Sub

    Private Sub tvOPC_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvOPC.ItemDrag

        'only start a drag if the first click was on a TAG item

        If moDragNode Is Nothing Then Exit Sub

        ' Leaves can always be dragged. A branch can be dragged only when its parent is an NBS
        ' server, which is the device level built by BrowseNBSServer.
        If moDragNode.GetNodeCount(False) = 0 Then
            DoDragDrop(moDragNode.FullPath, DragDropEffects.Copy)
        Else
            'accept One more level down - for NBS servers device.Tag
            If IsNBSServer(moDragNode.Parent.Text) Then
                DoDragDrop(moDragNode.FullPath, DragDropEffects.Copy)
            End If
        End If

    End Sub

    Private Sub tvOPC_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvOPC.MouseDown

        'Set the selected node to the one clicked on
        'also set the dragnode for a potential drag operationn

        Dim pnt As Point
        Dim Path As String
        Dim i As Integer
        Dim Server As String

        Try
            pnt.X = e.X
            pnt.Y = e.Y

            'Get the node that was clicked and use it as both the MOUSEDOWN
            'node and the Drag node.
            'Only bother with this if it is at the 3rd level as
            'it represents a defined device source
            moDragNode = tvOPC.GetNodeAt(pnt)
            tvOPC.SelectedNode = moDragNode

            Path = moDragNode.FullPath

            'get the server name from the path
            'for this to be valid, the path must end with "ServerName\ItemName"
            'if it does not, then the drag node should be blanked
            'therefore by comparing the second sub with the servername
            'we can assure the drag node is valid for start of a drag
            'when doing the actual drag, it must be of the form  "ServerName\ItemName"
            'but when returned to the drop handler, it will be stripped of the Server
            'so as to be of the form "ItemName"

            Server = GetServerFromFullPath(Path)
            i = Len(Server)
            ' Header, computer and server nodes end with the text that GetServerFromFullPath
            ' returns, so they are cleared and cannot be dragged or double-clicked. A click on
            ' empty space gives no node, and FullPath then throws, so moDragNode also stays
            ' Nothing.
            If Microsoft.VisualBasic.Right(Path, i) = Server Then moDragNode = Nothing

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.tvOPCMouseDown - " & ex.ToString)
            Server = ""
        End Try

        If IsNBSServer(Server) Then mbNBSServer = True Else mbNBSServer = False

        Refresh()

    End Sub

    Private Function IsNBSServer(ByVal Servername As String) As Boolean

        Try

            If Servername = "" Then
                Return False
            End If

            'Just in case we call it for the local machine
            If InStr(Servername, "\") > 0 Then
                Return False

            End If
            Dim sPath As String
            sPath = System.Windows.Forms.Application.StartupPath

            'This is only for the OPC servers on the local machine
            'local machine so no need to check suffix at end
            'must check list of NBS servers on machine

            'Just read the file and see if the server is in the list
            Dim sr As New StreamReader(sPath & "\NBSServerList.txt")
            Dim Servers As String = UCase(sr.ReadToEnd)
            sr.Close()

            ' This is a case-insensitive substring test on the whole file, so a name contained in
            ' a longer listed name also counts. A missing file logs an error and returns False.
            If InStr(Servers, UCase(Servername)) > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.IsNBSServer - " & ex.ToString)
            Return False
        End Try

    End Function


    Private Sub BrowseOPCServer(ByVal Server As String, ByVal Node As TreeNode)

        'This procedure browses a selected OPC server and 
        'populates the treeview equipment region with the data


        Dim rc As Integer
        Dim pStatus As OPCDA.SERVERSTATUS = Nothing

        Cursor = Cursors.WaitCursor

        'disconnect from the previous server
        Try
            If Not moOPC Is Nothing Then
                moOPC.Disconnect()
                moOPC = Nothing
            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseOPCServer disconnecting - " & ex.ToString)
        End Try

        'Connect to the new server
        Try
            moOPC = New OpcServer()
            rc = moOPC.Connect(Server)
            If (Failed(rc)) Then
                Cursor = Cursors.Arrow
                MsgBox("Error " & rc.ToString & " at connection to server.", MsgBoxStyle.OkOnly, "NBS OPC Browser")
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.BrowseOPCServer - " & rc.ToString())

                moOPC = Nothing
                Exit Sub
            End If

        Catch ex As Exception
            Cursor = Cursors.Arrow
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "NBS OPC Browser")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseOPCServer connecting - " & ex.ToString)
            moOPC = Nothing
            Exit Sub
        End Try

        ' query the server status
        rc = moOPC.GetStatus(pStatus)
        If (Failed(rc)) Then
            Cursor = Cursors.Arrow
            MsgBox("Error " & rc.ToString & " at GetStatus.", MsgBoxStyle.OkOnly, "NBS OPC Browser")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseOPCServer get status - " & rc.ToString)
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try
            moOPC = Nothing
            Exit Sub
        End If

        Try

            ' Children are cleared only after connect and status succeed, so a failed browse keeps
            ' the placeholder and can be retried by expanding again.
            Node.Nodes.Clear()

            'Browse the servers name space to create the tree
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            rc = moItemTree.CreateTree()
            If (Failed(rc)) Then
                Cursor = Cursors.Arrow
                MsgBox("Error " & rc.ToString & " at browsing the server.", MsgBoxStyle.OkOnly, "NBS OPC Browser")
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.BrowseOPCServer refresh tree - " & rc.ToString())
                Exit Sub
            End If


            If (moItemTree.Root() IsNot Nothing) Then
                Node.Nodes.AddRange(moItemTree.Root())
            End If
        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseOPCServer refresh tree - " & ex.ToString)
        End Try

        Cursor = Cursors.Arrow

    End Sub

    Private Sub BrowseNetServer(ByVal Machine As String, ByVal Server As String, ByVal Node As TreeNode)

        'This procedure browses a selected OPC server and 
        'populates the treeview equipment region with the data

        Dim rc As Integer
        Dim pStatus As OPCDA.SERVERSTATUS = Nothing

        Cursor = Cursors.WaitCursor

        'disconnect from the previous server
        Try
            If Not moOPC Is Nothing Then
                moOPC.Disconnect()
                moOPC = Nothing
            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNetServer disconnecting - " & ex.ToString)
        End Try

        'Connect to the new server
        Try
            moOPC = New OpcServer()
            rc = moOPC.Connect(Machine, Server)
            If (Failed(rc)) Then
                Cursor = Cursors.Arrow
                MsgBox("Error " & rc.ToString & " at connection to server.", MsgBoxStyle.OkOnly, "NBS net OPC Browser")
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.BrowseNetServer - " & rc.ToString())
                moOPC = Nothing
                Exit Sub
            End If

        Catch ex As Exception
            Cursor = Cursors.Arrow
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "NBS net OPC Browser")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNetServer connecting - " & ex.ToString)
            moOPC = Nothing
            Exit Sub
        End Try

        ' query the server status
        rc = moOPC.GetStatus(pStatus)
        If (Failed(rc)) Then
            Cursor = Cursors.Arrow
            MsgBox("Error " & rc.ToString & " at GetStatus.", MsgBoxStyle.OkOnly, "NBS net OPC Browser")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNetServer get status - " & rc.ToString)
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try
            moOPC = Nothing
            Exit Sub
        End If

        Try

            Node.Nodes.Clear()

            'Browse the servers name space to create the tree
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            rc = moItemTree.CreateTree()
            If (Failed(rc)) Then
                Cursor = Cursors.Arrow
                MsgBox("Error " & rc.ToString & " at browsing the server.", MsgBoxStyle.OkOnly, "NBS net OPC Browser")
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.BrowseNetServer refresh tree - " & rc.ToString())
                Exit Sub
            End If


            If (moItemTree.Root() IsNot Nothing) Then
                Node.Nodes.AddRange(moItemTree.Root())
            End If
        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNetServer refresh tree - " & ex.ToString)
        End Try


        Cursor = Cursors.Arrow

    End Sub

    Private Sub BrowseNBSServer(ByVal Server As String, ByVal Node As TreeNode)

        'This procedure browses a selected OPC server and 
        'populates the treeview equipment region with the data


        Dim rc As Integer
        Dim pStatus As OPCDA.SERVERSTATUS = Nothing

        Cursor = Cursors.WaitCursor

        'disconnect from the previous server
        Try
            If Not moOPC Is Nothing Then
                moOPC.Disconnect()
                moOPC = Nothing
            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNBSServer disconnecting - " & ex.ToString)
        End Try

        'Connect to the new server
        Try
            moOPC = New OpcServer()
            rc = moOPC.Connect(Server)
            If (Failed(rc)) Then
                Cursor = Cursors.Arrow
                MsgBox("Error " & rc.ToString & " at connection to server.", MsgBoxStyle.OkOnly, "NBS OPC Browser")
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.BrowseNBSServer connecting - " & rc.ToString)
                moOPC = Nothing
                Exit Sub
            End If

        Catch ex As Exception
            Cursor = Cursors.Arrow
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "NBS OPC Browser")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNBSServer connecting - " & ex.ToString)
            moOPC = Nothing
            Exit Sub
        End Try

        ' query the server status
        rc = moOPC.GetStatus(pStatus)
        If (Failed(rc)) Then
            Cursor = Cursors.Arrow
            MsgBox("Error " & rc.ToString & " at GetStatus.", MsgBoxStyle.OkOnly, "NBS OPC Browser")
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNBSServer get status - " & rc.ToString)
            Try
                moOPC.Disconnect()
            Catch ex As Exception
            End Try
            moOPC = Nothing
            Exit Sub
        End If

        'add the nodes here
        Try

            Node.Nodes.Clear()

            'Browse the servers name space to create the tree
            moItemTree = New OPCDA.NET.BrowseTree(moOPC)
            rc = moItemTree.CreateTree()
            If (Failed(rc)) Then
                Cursor = Cursors.Arrow
                MsgBox("Error " & rc.ToString & " at browsing the server.", MsgBoxStyle.OkOnly, "NBS OPC Browser")
                If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                    LogType.ErrorOccur, LogTargets.LogFile, _
                    "Error in frmSelLoop.BrowseNBSServer refresh tree - " & rc.ToString())
                Exit Sub
            End If

            'add the root items for each NBS server device
            'to form the object group, then for each Tag defined for the device,
            'add a second level node
            If (moItemTree.Root() IsNot Nothing) Then
                Dim nd As TreeNode
                Dim dd As TreeNode
                Dim tt As TreeNode
                Dim dnd As TreeNode
                For Each nd In moItemTree.Root()
                    'create a new node for the selected equipment
                    dd = Node.Nodes.Add(nd.Text)
                    'find the list of loop tanks
                    For Each tt In nd.Nodes
                        ' Only grandchildren that have children of their own are kept, and their
                        ' leaf items are dropped. The NBS tree therefore reads Server\Device\Loop,
                        ' with each loop node as a leaf.
                        If tt.Nodes.Count > 0 Then
                            dnd = dd.Nodes.Add(tt.Text)
                            ' These indices refer to the image list assigned to tvOPC in
                            ' BrowseServers, not to the list of this new BrowseTree.
                            dnd.ImageIndex = 24
                            dnd.SelectedImageIndex = 28
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.BrowseNBSServer refresh tree - " & ex.ToString)
        End Try


        Cursor = Cursors.Arrow

    End Sub

    Private Function GetServerFromFullPath(ByVal Path As String) As String

        'This function extracts a server "ServerName\NetServeName\NetServerName" 
        'string from a full path for sub-directory of the OPC server items

        Dim i As Integer
        Dim res As String = ""
        Dim Server As String = ""
        Dim SrcPath As String = Path

        Try

            ' 14 is Len("Local Servers\"). "Local Servers\SrvA\Ctl1" gives "SrvA".
            If InStr(SrcPath, "Local Servers\") = 1 Then

                'strip the local part from the path
                SrcPath = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - 14)

                'get the server name from the path
                i = InStr(SrcPath, "\")
                If i > 1 Then
                    res = Microsoft.VisualBasic.Left(SrcPath, i - 1)
                Else
                    res = SrcPath
                End If


            ElseIf InStr(SrcPath, "Network Servers\") = 1 Then

                'strip the network part from the path
                SrcPath = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - 16)

                'get the server name from the path
                i = InStr(SrcPath, "\")
                If i > 1 Then

                    Server = Microsoft.VisualBasic.Left(SrcPath, i - 1)
                    'now get the sub server from the path
                    SrcPath = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - i)
                    i = InStr(SrcPath, "\")

                    If i > 1 Then
                        'only two levels of naming
                        res = Microsoft.VisualBasic.Left(SrcPath, i - 1)
                        res = Server & "\" & res
                    Else
                        res = Server & "\" & SrcPath
                    End If
                Else
                    res = ""
                End If

            End If

            Return res

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.GetServerFromFullPath - " & ex.ToString)
            Return ""
        End Try


    End Function

    Private Sub SelectEquipment(ByVal Node As TreeNode)

        Dim ControlNode As TreeNode
        Dim EqID As Integer
        Dim Controller As String
        Dim Path As String
        Dim Equipment As String
        Dim i As Integer
        Dim Server As String

        'get the Server name and path
        Path = Node.FullPath
        Server = GetServerFromFullPath(Path)

        'strip the server to get the full equipment path
        Equipment = GetItemFromFullPath(Path)

        'see if this is a controller name
        i = InStr(Equipment, "\")

        ' The item path is split at its first "\". For "Local Servers\SrvA\Ctl1\TC1" the item is
        ' "Ctl1\TC1", Controller is "Ctl1" and Equipment is "TC1". Deeper paths keep the rest of
        ' the path in Equipment.
        If i > 1 Then
            ' yes controller/equip or controller/parameter

            Controller = Microsoft.VisualBasic.Left(Equipment, i - 1)
            Equipment = Microsoft.VisualBasic.Right(Equipment, Len(Equipment) - i)

            EqID = AddEquipToTable(Controller, Server)

            If EqID < 0 Then Exit Sub ' cant find specied equipment - serious error

            ' mbNBSServer comes from the last mouse-down, not from this node. The mouse-down that
            ' starts the double-click or drag is what chooses the NBS or third-party handling.
            If mbNBSServer Then
                ChangeNBSEquipment(Server, Equipment, Controller, EqID)
            ElseIf Node.GetNodeCount(True) = 0 Then
                Change3PEquipment(Server, Equipment, Controller, EqID)
            End If


        Else
            ' no equipment controler name only assigning equipment to loops
            If mbNBSServer Then
                EqID = AddEquipToTable(Equipment, Server)

                If EqID < 0 Then Exit Sub ' cant find specied equipment - serious error

                'specific parameters in additional nodes
                For Each ControlNode In Node.Nodes
                    ChangeNBSEquipment(Server, ControlNode.Text, Equipment, EqID)
                Next

            End If

        End If

    End Sub

    Private Sub ChangeNBSEquipment(ByVal Server As String, ByVal LpName As String, _
                                   ByVal Equipment As String, ByVal EqID As Integer)

        'adds an available equipment tag to an available loop 
        'in the grid

        Dim i As Integer
        With dgvLoops

            For i = 0 To .RowCount - 1

                ' A row takes a new assignment only while its unbound Equipment cell is still
                ' empty. Exit For then stops after the first such row, so each call fills at most
                ' one loop, and a loop cannot be reassigned until the grid is refilled.
                If (.Rows.Item(i).Cells.Item("LoopName").Value = LpName) And _
                    (.Rows.Item(i).Cells.Item("Equipment").Value = Nothing) Then

                    .Rows.Item(i).Cells.Item("OPCServer").Value = Server
                    .Rows.Item(i).Cells.Item("Equipment").Value = Equipment
                    .Rows.Item(i).Cells.Item("EquipmentID").Value = EqID
                    ' Tag names follow Controller.Loop.Suffix. For controller "Ctl_B" and loop
                    ' "TC1" the PV tag is "Ctl_B.TC1.PV" and the output tag is "Ctl_B.TC1.OU".
                    .Rows.Item(i).Cells.Item("OPCServerTagIDPV").Value = Equipment & "." & LpName & ".PV"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDSP").Value = Equipment & "." & LpName & ".SP"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDOUT").Value = Equipment & "." & LpName & ".OU"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDMODE").Value = Equipment & "." & LpName & ".Mode"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDUNITS").Value = Equipment & "." & LpName & ".Units"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDP").Value = Equipment & "." & LpName & ".PGain"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDI").Value = Equipment & "." & LpName & ".IGain"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDD").Value = Equipment & "." & LpName & ".DGain"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDDB").Value = Equipment & "." & LpName & ".DeadBand"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDCM").Value = Equipment & "." & LpName & ".CtrlMode"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDTotal").Value = Equipment & "." & LpName & ".Total"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDSPL").Value = Equipment & "." & LpName & ".SPLowLim"
                    .Rows.Item(i).Cells.Item("OPCServerTagIDSPH").Value = Equipment & "." & LpName & ".SPHighLim"

                    ' A trailing "_" marks an alias that is still generated. FillLoopsGrid trims
                    ' such aliases back to "TC1_", and this line then makes "TC1_B" from
                    ' controller "Ctl_B".
                    If Microsoft.VisualBasic.Right(.Rows.Item(i).Cells.Item("AliasName").Value, 1) = "_" Then
                        .Rows.Item(i).Cells.Item("AliasName").Value = LpName & "_" & GetControllerSuffix(Equipment)
                    End If

                    .Rows.Item(i).Cells.Item("LoopName").Style.BackColor = Color.PaleGreen
                    .Rows.Item(i).Cells.Item("AliasName").Style.BackColor = Color.PaleGreen
                    .Rows.Item(i).Cells.Item("Equipment").Style.BackColor = Color.PaleGreen
                    .Rows.Item(i).Cells.Item("OPCServer").Style.BackColor = Color.PaleGreen

                    Exit For
                End If

            Next i
        End With

    End Sub

    Private Sub Change3PEquipment(ByVal Server As String, ByVal LpName As String, _
                                   ByVal Equipment As String, ByVal EqID As Integer)

        'adds an available equipment tag to an available loop 
        'in the grid

        Dim i As Integer
        With dgvLoops

            ' Any item name not ending in .SP, .OU, .Units or .Mode is taken as the PV item of a
            ' third-party loop. The suffixed items are handled in the Else branch.
            If Microsoft.VisualBasic.Right(LpName, 3) <> ".SP" And _
                Microsoft.VisualBasic.Right(LpName, 3) <> ".OU" And _
                Microsoft.VisualBasic.Right(LpName, 6) <> ".Units" And _
                Microsoft.VisualBasic.Right(LpName, 5) <> ".Mode" Then

                'This is a third party controller
                For i = 0 To .RowCount - 1

                    ' The match is a substring test, not equality. Loop "L1" matches item "L1 3P",
                    ' and it would also match "L11", so the first unassigned row in grid order
                    ' wins.
                    If .Rows.Item(i).Cells.Item("LoopName").Value <> "" And _
                                InStr(LpName, .Rows.Item(i).Cells.Item("LoopName").Value) > 0 And _
                                   .Rows.Item(i).Cells.Item("Equipment").Value = Nothing Then
                        .Rows.Item(i).Cells.Item("OPCServer").Value = Server
                        .Rows.Item(i).Cells.Item("Equipment").Value = Equipment
                        .Rows.Item(i).Cells.Item("EquipmentID").Value = EqID
                        .Rows.Item(i).Cells.Item("OPCServerTagIDPV").Value = Equipment & "." & LpName
                        ' Third-party loops start with only a PV tag. The other tags are filled
                        ' one by one when their suffixed items are assigned.
                        .Rows.Item(i).Cells.Item("OPCServerTagIDSP").Value = ""
                        .Rows.Item(i).Cells.Item("OPCServerTagIDOUT").Value = ""
                        .Rows.Item(i).Cells.Item("OPCServerTagIDMODE").Value = ""
                        .Rows.Item(i).Cells.Item("OPCServerTagIDUNITS").Value = ""

                        If Microsoft.VisualBasic.Right(.Rows.Item(i).Cells.Item("AliasName").Value, 1) = "_" Then
                            .Rows.Item(i).Cells.Item("AliasName").Value = LpName & "_" & GetControllerSuffix(Equipment)
                        End If

                        .Rows.Item(i).Cells.Item("LoopName").Style.BackColor = Color.PaleGreen
                        .Rows.Item(i).Cells.Item("AliasName").Style.BackColor = Color.PaleGreen
                        .Rows.Item(i).Cells.Item("Equipment").Style.BackColor = Color.PaleGreen
                        .Rows.Item(i).Cells.Item("OPCServer").Style.BackColor = Color.PaleGreen

                        Exit For
                    End If

                Next i
            Else
                'This is for a 3p multi tag entry
                'L1 3P and L2 3P has L1 and L2 and 2 param.SP and .OU
                'L1_3P_L2 3P has L1 L2 2 param and has the following assignments
                '   setpoint to L1.SP
                'L2.DeadBand to L2.DeadBand
                Dim strLpName As String
                ' Suffixed items attach only to a row that already holds the same Equipment and
                ' OPCServer. The PV item must therefore be assigned first. If no row matches,
                ' nothing changes.
                For i = 0 To .RowCount - 1
                    strLpName = .Rows.Item(i).Cells.Item("LoopName").Value
                    If InStr(LpName, strLpName) > 0 And _
                                .Rows.Item(i).Cells.Item("Equipment").Value = Equipment And _
                                .Rows.Item(i).Cells.Item("OPCServer").Value = Server Then
                        If Microsoft.VisualBasic.Right(LpName, 3) = ".SP" Then
                            .Rows.Item(i).Cells.Item("OPCServerTagIDSP").Value = Equipment & "." & LpName
                            Exit For
                        ElseIf Microsoft.VisualBasic.Right(LpName, 3) = ".OU" Then
                            .Rows.Item(i).Cells.Item("OPCServerTagIDOUT").Value = Equipment & "." & LpName
                            Exit For
                        ElseIf Microsoft.VisualBasic.Right(LpName, 5) = ".Mode" Then
                            .Rows.Item(i).Cells.Item("OPCServerTagIDMODE").Value = Equipment & "." & LpName
                            Exit For
                        ElseIf Microsoft.VisualBasic.Right(LpName, 6) = ".Units" Then
                            .Rows.Item(i).Cells.Item("OPCServerTagIDUNITS").Value = Equipment & "." & LpName
                            Exit For
                        End If
                    End If
                Next i
            End If


        End With

    End Sub
    Private Function GetItemFromFullPath(ByVal Path As String) As String

        'This function extracts an item "ServerItemName" string
        'from a full path for sub-directory of the OPC server items

        Dim i As Integer
        Dim Item As String = ""
        Dim SrcPath As String = Path

        Try

            If InStr(SrcPath, "Local Servers\") = 1 Then

                'strip the local part from the path
                SrcPath = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - 14)

                'get the server name from the path
                i = InStr(SrcPath, "\")
                ' The i < Len test keeps a trailing "\" from producing an empty item. A server
                ' node yields "".
                If i > 1 And i < Len(SrcPath) Then Item = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - i)

            ElseIf InStr(SrcPath, "Network Servers\") = 1 Then

                'strip the network part from the path
                SrcPath = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - 16)

                'get the server name from the path
                i = InStr(SrcPath, "\")
                ' Both the computer and the server segments are skipped. "Network
                ' Servers\PC1\SrvA\Ctl1\TC1" gives "Ctl1\TC1".
                If i > 1 And i < Len(SrcPath) Then SrcPath = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - i)

                'and get the item name 
                i = InStr(SrcPath, "\")
                If i > 1 And i < Len(SrcPath) Then Item = Microsoft.VisualBasic.Right(SrcPath, Len(SrcPath) - i)

            End If

            Return Item

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.GetItemFromFullPath - " & ex.ToString)
            Return ""
        End Try


    End Function
    Private Function AddEquipToTable(ByVal Equipment As String, ByVal Server As String) As Integer

        Try

            'Test to find out if this equipment is already in the
            ' recipe / batch Equipment table - if not, add it

            'get the current equipment data an place in the table
            Dim yDt As New DataTable, YSql As SqlInformation
            If msDBType = "Batch" Then
                YSql = moDB.GetDb(yDt, msDBName, "Equipment")
            Else
                YSql = moDB.GetDb(CType(miRecipeID, Decimal), yDt, "RecipeDatabase", "Equipment")
            End If

            ' Single quotes are doubled so that names containing "'" do not break the Select
            ' filter.
            Dim YRows() As DataRow = yDt.Select( _
                "EquipmentName = '" & _
                Replace(Equipment, "'", "''") & _
                "' And OPCServer = '" & _
                Replace(Server, "'", "''") & "'")

            ' New equipment is added and the table is read back, because the EquipmentID comes
            ' from the database.
            If YRows.Length = 0 Then
                Dim YEq As New Equipment
                YEq.EquipmentName = Equipment
                YEq.OPCServerName = Server
                YEq.Description = "NBS Controller"
                YEq.RecipeID = CType(miRecipeID, Decimal)
                yDt = New DataTable
                If msDBType = "Batch" Then
                    moDB.AddDb(YEq, msDBName, "Equipment")
                    YSql = moDB.GetDb(yDt, msDBName, "Equipment")
                Else
                    moDB.AddDb(YEq, "RecipeDatabase", "Equipment")
                    YSql = moDB.GetDb(CType(miRecipeID, Decimal), yDt, "RecipeDatabase", "Equipment")
                End If
                YRows = yDt.Select( _
                         "EquipmentName = '" & _
                         Replace(Equipment, "'", "''") & _
                         "' And OPCServer = '" & _
                         Replace(Server, "'", "''") & "'")
            End If

            If YRows.Length <> 0 Then
                Return YRows(0).Item("EquipmentID")
            Else
                ' -1 means not found or failed, and callers abandon the assignment.
                Return -1
            End If
        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmSelLoop.AddEquipToTable - " & ex.ToString)
            Return -1
        End Try

    End Function

    Private Function GetControllerSuffix(ByVal Controller As String) As String

        Dim i As Integer

        'Used to create an extension to a tag name based on the name
        '  of the controller
        'Try _ then " " whichever is larger and after it will be used
        'in this case, the suffix -

        i = InStr(Controller, "_")
        ' The text after the first "_" is used whenever one is present, and a space is tried only
        ' when there is no underscore. For "Ctl_B_2" the result is "B_2". A name with neither is
        ' returned whole.
        If i > 0 Then Return Microsoft.VisualBasic.Right(Controller, Len(Controller) - i)
        i = InStr(Controller, " ")
        If i > 0 Then Return Microsoft.VisualBasic.Right(Controller, Len(Controller) - i)
        Return Controller


    End Function
#End Region

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        'Save Loop assignments and close
        Close()

    End Sub

    ''' <summary>
    ''' Refilling from the database drops every assignment not yet saved. Saving happens only when
    ''' the form closes.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click

        'refresh grid and clear assignments

        FillLoopsGrid()


    End Sub

    Private Sub dgvLoops_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvLoops.DragDrop

        If moDragNode Is Nothing Then Exit Sub

        ' The drop data is ignored, and the node saved at mouse-down is assigned instead.
        SelectEquipment(moDragNode)

    End Sub

    Private Sub dgvLoops_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles dgvLoops.DragEnter

        'Check for valid object to drop
        Try
            ' Any text payload is accepted, because the drop handler does not read it.
            If e.Data.GetDataPresent(DataFormats.Text) Then
                e.Effect = DragDropEffects.Copy
            End If
        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent( _
                LogType.ErrorOccur, LogTargets.LogFile, _
                "Error in frmAsgnEq.DragEnterHandler - " & ex.ToString)
        End Try

    End Sub

    Private Sub SaveLoopAssignments()

        Dim i As Integer
        Dim yLpDb As DbSetup.Loops
        Dim YSql As SqlInformation

        For i = 0 To dgvLoops.RowCount - 1
            'For For rows that have been processed only!
            If dgvLoops.Rows(i).Cells("LoopName").Style.BackColor = Color.PaleGreen Then
                ' Rows without a positive LoopID are never saved, because the update is keyed on
                ' LoopID.
                If dgvLoops.Rows(i).Cells("LoopID").Value > 0 Then
                    Try
                        yLpDb = New DbSetup.Loops
                        yLpDb.LoopID = CType(dgvLoops.Rows(i).Cells("LoopID").Value, Decimal)
                        yLpDb.RecipeID = CType(dgvLoops.Rows(i).Cells("RecipeID").Value, Decimal)
                        yLpDb.LoopName = CType(dgvLoops.Rows(i).Cells("LoopName").Value, String)
                        yLpDb.AliasName = CType(dgvLoops.Rows(i).Cells("AliasName").Value, String)
                        yLpDb.EquipmentID = dgvLoops.Rows(i).Cells("EquipmentID").Value
                        yLpDb.OPCServerTagMODE = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDMODE").Value, String)
                        yLpDb.OPCServerTagOUT = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDOUT").Value, String)
                        yLpDb.OPCServerTagPV = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDPV").Value, String)
                        yLpDb.OPCServerTagSP = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDSP").Value, String)
                        yLpDb.OPCServerTagUNITS = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDUNITS").Value, String)
                        yLpDb.OPCServerTagProp = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDP").Value, String)
                        yLpDb.OPCServerTagIntegral = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDI").Value, String)
                        yLpDb.OpcServerTagDerivative = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDD").Value, String)
                        yLpDb.OPCServerTagDeadBand = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDDB").Value, String)
                        yLpDb.OPCServerTagControlMode = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDCM").Value, String)
                        yLpDb.OPCServerTagTotalizer = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDTotal").Value, String)
                        yLpDb.OPCServerTagSPL = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDSPL").Value, String)
                        yLpDb.OPCServerTagSPH = CType(dgvLoops.Rows(i).Cells("OPCServerTagIDSPH").Value, String)
                        yLpDb.InActive = CType(dgvLoops.Rows(i).Cells("InActive").Value, Boolean)
                        ' A null InitialSetpoint leaves the Loops default in place.
                        If IsDBNull(dgvLoops.Rows(i).Cells("InitialSetpoint").Value) = False Then
                            yLpDb.InitialSetpoint = CType(dgvLoops.Rows(i).Cells("InitialSetpoint").Value, Single)
                        End If
                        yLpDb.LoopShutdown = CType(dgvLoops.Rows(i).Cells("LoopShutdown").Value, Boolean)
                        yLpDb.LoopShutdownable = CType(dgvLoops.Rows(i).Cells("LoopShutdownable").Value, Boolean)
                        yLpDb.UserName = CType(dgvLoops.Rows(i).Cells("UserName").Value, String)
                        YSql = moDB.UpdateDb(yLpDb, "RecipeDatabase", "Loops")
                    Catch ex As Exception
                        ' A failed row is reported and the loop goes on, so the other rows are
                        ' still saved.
                        MsgBox(ex.ToString)
                    End Try
                End If
            End If
        Next i
    End Sub
End Class
