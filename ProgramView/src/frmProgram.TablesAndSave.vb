' Loads and stores the data behind the program-view editor form. Most database calls branch on
' msDBType, using either a batch database named by msDBName or the shared "RecipeDatabase"
' filtered by miRecipeID. ReadProgramConfig reads the EFT table to decide whether a batch has
' ended. It then rebuilds colProgCtrl and colLinks from the Program rows whose ProgramID equals
' miProgramID. The loop-editing functions change one Loops row and raise ParentNotify with "Loops
' Table Changed". SaveProgramViewToDB writes the view name, then each element, then each link, and
' new elements get their RecordID through a marker written into Comments.
Option Strict Off
Option Explicit On

Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

#Region " Get Table Methods "

    ''' <summary>
    ''' Fills a new DataTable with the Equipment rows. The batch path passes False where the recipe
    ''' path passes miRecipeID, and the returned SqlInformation is never inspected.
    ''' </summary>
    Friend Function GetEquipementTable() As DataTable
        Dim tbl As New DataTable
        Dim sqlinfo As DbSetup.SqlInformation

        If msDBType = "Batch" Then
            sqlinfo = moDB.GetDb(False, tbl, msDBName, "Equipment")
        Else
            sqlinfo = moDB.GetDb(miRecipeID, tbl, "RecipeDatabase", "Equipment")
        End If

        Return tbl
    End Function

#End Region

#Region " Form Properties "

    ''' <summary>
    ''' Plain accessor over mbDecEFT; setting it does not redraw anything here.
    ''' </summary>
    Public Property DisplayDecimalEFT() As Boolean
        Get
            DisplayDecimalEFT = mbDecEFT
        End Get
        Set(ByVal Value As Boolean)
            mbDecEFT = Value
        End Set
    End Property

    Public Property ReadOnlyMode() As Boolean
        Get
            ReadOnlyMode = mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Setting True always takes effect. Setting False is ignored while the recipe is in
            ' use or the batch has ended, so mbReadOnly and the disabled toolbar stay as they were
            ' in those states.
            If Value = True Then
                mbReadOnly = True
                ToolStrip1.Enabled = False
            Else
                If mbRecipeInUse = False And mbBatchEnded = False Then
                    mbReadOnly = False
                    ToolStrip1.Enabled = True
                End If
            End If
            ' Runs on every set, including an ignored False, so the title suffix always reflects
            ' the current mbReadOnly.
            SetFormTitle()
        End Set
    End Property

    ''' <summary>
    ''' Returns the scroll offset as a negative point. For example, HScrollBar1.Value 120 and
    ''' VScrollBar1.Value 40 give (-120, -40).
    ''' </summary>
    Friend ReadOnly Property ScrollPos() As System.Drawing.Point
        Get
            Dim plocation As Drawing.Point
            plocation.X = 0 - Me.HScrollBar1.Value
            plocation.Y = 0 - Me.VScrollBar1.Value
            Return (plocation)
        End Get
    End Property

    ''' <summary>
    ''' Builds "&lt;type&gt;: &lt;name&gt; - &lt;view&gt;", for example "Batch: Lot7 - Main
    ''' (ReadOnly)". The ReadOnly test comes first, so a form that is both read-only and locked
    ''' shows only "(ReadOnly)".
    ''' </summary>
    Private Sub SetFormTitle()
        Dim Title As String

        Title = msDBType & ": " & msDBName
        Title &= " - " & msViewName
        If mbReadOnly = True Then
            Title &= " (ReadOnly)"
        ElseIf mbLocked = True Then
            Title &= " (Locked)"
        End If
        Me.Text = Title
    End Sub

    ''' <summary>
    ''' Scans every Recipe row for a RecipeName equal to msDBName and returns the first match's
    ''' RecipeID. When nothing matches, or the read throws, the function ends without a Return and
    ''' yields the Integer default 0.
    ''' </summary>
    Private Function GetRecipeID() As Integer
        ' Assumes that the recipe name is unique
        Dim arlProgram As New ArrayList
        Dim i As Integer
        Dim lprogram As DbSetup.Recipe
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            sqlinfo = moDB.GetDb(arlProgram, _
                "RecipeDatabase", "Recipe")

            For i = 0 To arlProgram.Count - 1
                lprogram = arlProgram.Item(i)
                If lprogram.RecipeName = msDBName Then
                    Return lprogram.RecipeID
                End If
            Next i

        Catch err As Exception
            ' When moErrLog is not set, the exception is swallowed with no message.
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                    JalbeLia.JalbeLia.LogTargets.MsgBox, _
                    "Error in frmProgram.GetRecipeID - " & _
                    err.ToString)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uses the same scan as GetRecipeID but returns UsedInBatch. A name that is not found falls
    ''' through to the Boolean default False, which matches the explicit False returned on error.
    ''' </summary>
    Private Function GetRecipeInUse() As Boolean
        ' Checks to see if the current recipe is in use
        Dim arlProgram As New ArrayList
        Dim i As Integer
        Dim lprogram As DbSetup.Recipe
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            sqlinfo = moDB.GetDb(arlProgram, _
                "RecipeDatabase", "Recipe")

            For i = 0 To arlProgram.Count - 1
                lprogram = arlProgram.Item(i)
                If lprogram.RecipeName = msDBName Then
                    Return lprogram.UsedInBatch
                End If
            Next i

        Catch err As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                    JalbeLia.JalbeLia.LogTargets.MsgBox, _
                    "Error in frmProgram.GetRecipeInUse - " & _
                    err.ToString)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes the StartTime of the last EFT row as the most recent EFT reset. With no database, a
    ''' non-date StartTime or any error, the current time is returned instead.
    ''' </summary>
    Private Function GetLastEFTReset() As DateTime
        If moDB Is Nothing Then Return Date.Now

        Dim dRow As DataRow
        Dim sqlinfo As DbSetup.SqlInformation
        Dim tbl As DataTable

        Try
            tbl = New DataTable
            sqlinfo = moDB.GetDb(False, tbl, msDBName, "EFT")
            ' An empty EFT table makes the index -1, which throws and lands in the Catch. An empty
            ' batch therefore shows the message box and reports Date.Now.
            dRow = tbl.Rows.Item(tbl.Rows.Count - 1)

            If IsDate(dRow.Item("StartTime")) Then
                Return CDate(dRow.Item("StartTime"))
            Else
                Return Date.Now
            End If
        Catch ex As Exception
            MsgBox("Error in ReadLastEFTTReset")
            Return Date.Now
        End Try
    End Function

    ''' <summary>
    ''' Expects msDBType, msDBName, miRecipeID and miProgramID to be set already. It settles the
    ''' batch state and start time first, then clears and rebuilds the element and link collections,
    ''' then recomputes syntax and repaints.
    ''' </summary>
    Private Sub ReadProgramConfig()
        If moDB Is Nothing Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Dim BatchConfig As DbSetup.BatchCfg
        Dim sqlinfo As DbSetup.SqlInformation
        'Batch EFT's
        If msDBType = "Batch" Then
            'Read the EFT Reset value from the database
            Try
                'Read the last EFT record to find the start time of the batch
                Dim dRow As DataRow
                Dim tbl As DataTable
                Dim lastEFT As Date

                ' mdBatchStartTime becomes the last EFT reset for batches and the current time for
                ' every other database type.
                lastEFT = GetLastEFTReset()
                mdBatchStartTime = lastEFT

                ' The EFT table is read a second time here. The same empty-table case throws and
                ' is reported by the Catch below, which leaves mbBatchEnded and mbReadOnly
                ' unchanged.
                tbl = New DataTable
                sqlinfo = moDB.GetDb(False, tbl, msDBName, "EFT")
                dRow = tbl.Rows.Item(tbl.Rows.Count - 1)
                'Check for End Time
                'If the batch has ended, run the batch in Load mode
                If IsDate(dRow.Item("EndTime")) = True Then
                    ' An EndTime after 1800 marks a finished batch and forces read-only mode. An
                    ' EndTime at or before 1800 counts as still running, and only then does a
                    ' locked form get its toolbar locked. A non-date EndTime skips both branches
                    ' and the title refresh.
                    If dRow.Item("EndTime") > CDate("1/1/1800") Then
                        mbBatchEnded = True
                        mbReadOnly = True
                        ToolStrip1.Enabled = False
                    ElseIf mbLocked = True Then
                        LockToolbar()
                    End If
                    SetFormTitle()
                End If

            Catch err As Exception
                MsgBox("Error in ReadProgramConfig - GetStartEFT - " & err.ToString)
            End Try
        Else
            mdBatchStartTime = Date.Now
        End If

        ' Both collections are cleared before reading, so a repeated call replaces items rather
        ' than appending them. If the read below throws, the items added before the error stay in
        ' the collections.
        colProgCtrl.ClearItems()
        colLinks.ClearItems()
        Try
            Dim tProgram As DbSetup.Program
            Dim arlControls As New ArrayList
            Dim ctrl As ProgControl
            Dim i As Integer
            Dim Link As clsLink

            If msDBType = "Batch" Then
                sqlinfo = moDB.GetDb(arlControls, _
                    msDBName, "Program")
            Else
                sqlinfo = moDB.GetDb(arlControls, _
                    miRecipeID, "RecipeDatabase", "Program")
            End If

            ' Load the controls
            For i = 0 To arlControls.Count - 1
                tProgram = arlControls.Item(i)

                ' Only rows of this view are used. Unless the form is new, each matching row
                ' assigns msViewName, so if the rows carry differing names the last one read wins.
                If tProgram.ProgramID = miProgramID Then
                    'Get the first view as the Form Title
                    If mbNewForm = False Then msViewName = tProgram.ProgramViewName

                    ' Rows are split three ways. "Link" rows become clsLink objects, "View" rows
                    ' add nothing to the canvas, and every other Element becomes a ProgControl.
                    If tProgram.Element = "Link" Then
                        ' Add the link to the link collection
                        Link = New clsLink(tProgram)
                        colLinks.AddNewLink(Link)
                        Link.Selected = False

                        ' Destroy the link
                        Link = Nothing
                    Else
                        If tProgram.Element <> "View" Then
                            ctrl = New ProgControl(tProgram, Me)
                            ' Places the control at its stored position plus the current scroll
                            ' value. For example, XPos 50 with HScrollBar1.Value 0 gives Left 50.
                            ctrl.Left = ctrl.XPos + Me.HScrollBar1.Value
                            ctrl.Top = ctrl.YPos + Me.VScrollBar1.Value
                            colProgCtrl.AddNewElement(ctrl)
                            ctrl.Selected = False

                            ' Destroy the ctrl
                            ctrl = Nothing
                        End If
                    End If
                End If
            Next

            ' FORCE program syntax
            UpdateProgramSyntax()

        Catch err As Exception
            MsgBox("Error in ReadProgramConfig - " & err.ToString)
        End Try

        ' Force a redraw
        Refresh()
        ' The cursor is restored even after an error, because both Try blocks above handle their
        ' own exceptions.
        Me.Cursor = Cursors.Arrow
    End Sub

#End Region

#Region " Is Element Methods "

    ''' <summary>
    ''' Returns True when a Program row with a different ProgramID already uses Name, so rows of
    ''' this view never count as a clash. An empty Program table returns False. This function has no
    ''' Try, so a read failure reaches the caller.
    ''' </summary>
    Private Function IsViewnameUsed(ByVal Name As String) As Boolean
        Dim tProgram As DbSetup.Program
        Dim arlControls As New ArrayList
        Dim i As Integer
        Dim sqlinfo As DbSetup.SqlInformation

        If msDBType = "Batch" Then
            sqlinfo = moDB.GetDb(arlControls, _
                msDBName, "Program")
        Else
            sqlinfo = moDB.GetDb(arlControls, _
                miRecipeID, "RecipeDatabase", "Program")
        End If

        ' Load the controls
        For i = 0 To arlControls.Count - 1
            tProgram = arlControls.Item(i)

            If tProgram.ProgramID <> miProgramID And _
                tProgram.ProgramViewName = Name Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Menu Methods "

    ''' <summary>
    ''' Disables every element-creation button and Paste, and swaps the Lock button for Unlock. The
    ''' view can then be inspected but not extended. UnlockToolbar is the exact inverse, so the two
    ''' lists must change together when buttons are added.
    ''' </summary>
    Private Sub LockToolbar()
        'Should only add elements to the batch if the user
        'Hasn't locked out add new functions
        btnAbs.Enabled = False
        btnAdd.Enabled = False
        btnAnd.Enabled = False
        btnDiv.Enabled = False
        btnExp.Enabled = False
        btnIf.Enabled = False
        btnInp.Enabled = False
        btnInv.Enabled = False
        btnLimit.Enabled = False
        btnLink.Enabled = False
        btnLog.Enabled = False
        btnMul.Enabled = False
        btnNot.Enabled = False
        btnOr.Enabled = False
        btnPaste.Enabled = False
        btnPWM.Enabled = False
        btnSelect.Enabled = False
        btnSet.Enabled = False
        btnSP.Enabled = False
        btnSqrt.Enabled = False
        btnSub.Enabled = False
        btnTmPro.Enabled = False
        btnTotal.Enabled = False
        btnUsr.Enabled = False
        btnVB.Enabled = False
        btnXor.Enabled = False
        btnLock.Visible = False
        btnUnlock.Visible = True
        btnUnlock.Enabled = True
    End Sub

    ''' <summary>
    ''' Re-enables the buttons LockToolbar disables and restores the Lock button. It does not check
    ''' mbReadOnly, so callers decide whether unlocking is allowed.
    ''' </summary>
    Private Sub UnlockToolbar()
        btnAbs.Enabled = True
        btnAdd.Enabled = True
        btnAnd.Enabled = True
        btnDiv.Enabled = True
        btnExp.Enabled = True
        btnIf.Enabled = True
        btnInp.Enabled = True
        btnInv.Enabled = True
        btnLimit.Enabled = True
        btnLink.Enabled = True
        btnLog.Enabled = True
        btnMul.Enabled = True
        btnNot.Enabled = True
        btnOr.Enabled = True
        btnPaste.Enabled = True
        btnPWM.Enabled = True
        btnSelect.Enabled = True
        btnSet.Enabled = True
        btnSP.Enabled = True
        btnSqrt.Enabled = True
        btnSub.Enabled = True
        btnTmPro.Enabled = True
        btnTotal.Enabled = True
        btnUsr.Enabled = True
        btnVB.Enabled = True
        btnXor.Enabled = True
        btnLock.Visible = True
        btnLock.Enabled = True
        btnUnlock.Visible = False
    End Sub
#End Region

#Region " Get SetPtCtrl Element "

    ''' <summary>
    ''' Returns the RecordID of the first "SetPt" row bound to LoopID. The rows are not filtered by
    ''' ProgramID, so a match in any view of the database counts. A result of 0 means both "not
    ''' found" and "error".
    ''' </summary>
    Friend Function GetSetPtCtrlElement(ByVal LoopID As Integer) As Integer
        ' Returns the element ID of the setPointCtrl element if it is used in
        ' this view - otherwise returns 0
        Dim tProgram As DbSetup.Program
        Dim arlControls As New ArrayList
        Dim i As Integer
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            If msDBType = "Batch" Then
                sqlinfo = moDB.GetDb(arlControls, _
                    miRecipeID, msDBName, "Program")
            Else
                sqlinfo = moDB.GetDb(arlControls, _
                    miRecipeID, "RecipeDatabase", "Program")
            End If

            ' Load the controls
            For i = 0 To arlControls.Count - 1
                tProgram = arlControls.Item(i)
                If tProgram.Element = "SetPt" And _
                    tProgram.LoopID1 = LoopID Then
                    Return tProgram.RecordID
                End If
            Next
            Return 0
        Catch err As Exception
            MsgBox("Error in GetSetPtCtrlElement - " & err.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Generalised overload that searches for the given element type. For example, ("SetPt", 3)
    ''' behaves like the single-argument form called with LoopID 3.
    ''' </summary>
    Friend Function GetSetPtCtrlElement(ByVal ElementType As String, _
        ByVal LoopID As Integer) As Integer
        ' Returns the element ID of the element if it is used in
        ' this view - otherwise returns 0
        Dim tProgram As DbSetup.Program
        Dim arlControls As New ArrayList
        Dim i As Integer
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            If msDBType = "Batch" Then
                sqlinfo = moDB.GetDb(arlControls, _
                    miRecipeID, msDBName, "Program")
            Else
                sqlinfo = moDB.GetDb(arlControls, _
                    miRecipeID, "RecipeDatabase", "Program")
            End If

            ' Load the controls
            For i = 0 To arlControls.Count - 1
                tProgram = arlControls.Item(i)
                If tProgram.Element = ElementType And _
                    tProgram.LoopID1 = LoopID Then
                    Return tProgram.RecordID
                End If
            Next
            Return 0
        Catch err As Exception
            MsgBox("Error in GetSetPtCtrlElement - " & err.ToString)
            Return 0
        End Try
    End Function

#End Region

#Region " Add User Loop "
    ''' <summary>
    ''' Returns True when a loop was created or reactivated. It returns False when the name is
    ''' already taken or an error occurs.
    ''' </summary>
    Friend Function AddUserLpToDB(ByVal LpName As String) As Boolean

        Dim Loops As DbSetup.Loops
        Dim arlLoops As New ArrayList
        Dim i As Integer
        Dim MyArgs As ChildFormEventArgs
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            'Get the current loop list
            If msDBType = "Batch" Then
                sqlinfo = moDB.GetDb(arlLoops, _
                    msDBName, "Loops")
            Else
                sqlinfo = moDB.GetDb(arlLoops, _
                    miRecipeID, "RecipeDatabase", "Loops")
            End If

            ' A name collides if it equals either the LoopName or the AliasName of any existing
            ' loop, so a new loop cannot reuse another loop's alias.
            For i = 0 To arlLoops.Count - 1
                Loops = arlLoops.Item(i)
                If Loops.LoopName = LpName Or _
                    Loops.AliasName = LpName Then
                    'Check to see if it matches a system loop.
                    'If so, should reactivate if user has rights to do batch edits.
                    If msDBType = "Batch" And Loops.InActive = True And Loops.EquipmentID Is Nothing Then
                        ' Only an inactive batch loop with no EquipmentID is revived. Any other
                        ' match, whether active, tied to equipment or in a recipe, returns False
                        ' without writing anything.
                        Loops.InActive = False
                        moDB.UpdateDb(Loops, msDBName, "Loops")
                        'Add this program id to the base config
                        MyArgs = New ChildFormEventArgs("Loops Table Changed")
                        MyArgs.BatchName = msDBName
                        RaiseEvent ParentNotify(Me, MyArgs)
                        Return True
                    End If
                    Return False
                End If
            Next i

            ' A new user loop gets the name as both LoopName and AliasName, no equipment and no
            ' shutdown capability. Recipe loops are also stamped with miRecipeID so they stay tied
            ' to this recipe.
            Loops = New DbSetup.Loops
            Loops.LoopName = LpName
            Loops.AliasName = LpName
            Loops.EquipmentID = Nothing
            Loops.InActive = False
            Loops.LoopShutdown = False
            Loops.LoopShutdownable = False
            If msDBType = "Batch" Then
                moDB.AddDb(Loops, msDBName, "Loops")
            Else
                Loops.RecipeID = miRecipeID
                moDB.AddDb(Loops, "RecipeDatabase", "Loops")
            End If

            ' Add this program id to the base config
            MyArgs = New ChildFormEventArgs("Loops Table Changed")
            ' ParentNotify is raised only after the write returns without throwing, so listeners
            ' are not told about an add that failed.
            MyArgs.BatchName = msDBName
            RaiseEvent ParentNotify(Me, MyArgs)

            Return True
        Catch err As Exception
            MsgBox(err.ToString)
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                                JalbeLia.JalbeLia.LogTargets.MsgBox, _
                                "Error in frmProgram.AddUserLpToDB - " & err.ToString)
            End If
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Recipe loops are deleted outright, while every other database type only marks the loop
    ''' InActive. An inactivated loop with no EquipmentID can later be revived by AddUserLpToDB. An
    ''' unknown LoopID returns False.
    ''' </summary>
    Friend Function RemoveUserLoop(ByVal LoopID As Integer) As Boolean
        Dim arlLoops As New ArrayList
        Dim Loops As DbSetup.Loops
        Dim MyArgs As ChildFormEventArgs
        Dim i As Integer
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            'Get the current loop
            If msDBType = "Recipe" Then
                sqlinfo = moDB.GetDb(arlLoops, _
                    miRecipeID, "RecipeDatabase", "Loops")
            Else
                sqlinfo = moDB.GetDb(arlLoops, _
                    msDBName, "Loops")
            End If

            For i = 0 To arlLoops.Count - 1
                Loops = arlLoops.Item(i)
                If Loops.LoopID = LoopID Then
                    'Recipe defined Loops will not be in the table if inactive.
                    'So delete here, not set inactive.
                    If msDBType = "Recipe" Then
                        moDB.DeleteDb(Loops, "RecipeDatabase", "Loops")
                    Else
                        'Batch sysdef loops can not be deleted but should be inactivated.
                        Loops.InActive = True
                        moDB.UpdateDb(Loops, msDBName, "Loops")
                    End If
                    MyArgs = New ChildFormEventArgs("Loops Table Changed")
                    MyArgs.BatchName = msDBName
                    RaiseEvent ParentNotify(Me, MyArgs)
                    Return True
                End If
            Next i

            Return False
        Catch err As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                    JalbeLia.JalbeLia.LogTargets.MsgBox, _
                    "Error in frmProgram.RemoveUserLoop - " & _
                    err.ToString)
            End If
            Return False
        End Try
    End Function

    Friend Function ChangeAliasName(ByVal LoopId As Integer, ByVal NewName As String) As Boolean
        Dim arlLoops As New ArrayList
        Dim Loops As DbSetup.Loops
        Dim MyArgs As ChildFormEventArgs
        Dim sqlinfo As DbSetup.SqlInformation
        Dim i As Integer

        ' Without moGV the check is skipped. A production-level user is refused only for batches;
        ' recipes stay editable.
        If moGV IsNot Nothing Then
            '-If userlevel=production then don't allow any changes to loop alias
            If moGV.MellaViaType = GlobalVariables.GlobalVar.Type.ProductionType Then
                If msDBType = "Batch" Then
                    Return False
                End If
            End If
        End If

        Try
            'Get the current loop list
            If msDBType = "Recipe" Then
                sqlinfo = moDB.GetDb(arlLoops, _
                    miRecipeID, "RecipeDatabase", "Loops")
            Else
                sqlinfo = moDB.GetDb(arlLoops, _
                    msDBName, "Loops")
            End If

            For i = 0 To arlLoops.Count - 1
                Loops = arlLoops.Item(i)
                ' Only the first loop with this LoopID is changed. An unknown LoopID returns False
                ' with no write and no event.
                If Loops.LoopID = LoopId Then
                    Loops.AliasName = NewName
                    If msDBType = "Recipe" Then
                        moDB.UpdateDb(Loops, "RecipeDatabase", "Loops")
                    Else
                        moDB.UpdateDb(Loops, msDBName, "Loops")
                    End If
                    MyArgs = New ChildFormEventArgs("Loops Table Changed")
                    MyArgs.BatchName = msDBName
                    RaiseEvent ParentNotify(Me, MyArgs)
                    Return True
                End If
            Next

            Return False

        Catch err As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                    JalbeLia.JalbeLia.LogTargets.MsgBox, _
                    "Error in frmProgram.ChangeAliasName - " & _
                    err.ToString)
            End If
            Return False
        End Try
    End Function
#End Region

#Region " Return User Cfg "

    ''' <summary>
    ''' Falls back to ResearchType when no moGV is set.
    ''' </summary>
    Friend Function GetMellaViaType() As GlobalVariables.GlobalVar.Type
        ' Returns the Mellavia type of the parent
        If moGV IsNot Nothing Then
            Return moGV.MellaViaType
        Else
            Return GlobalVariables.GlobalVar.Type.ResearchType
        End If
    End Function

    ''' <summary>
    ''' Exposes msDBType, which the branches in this class compare against "Batch" and "Recipe".
    ''' </summary>
    Friend Function DBType() As String
        Return msDBType
    End Function

#End Region

#Region " Save Program to Db "

    ''' <summary>
    ''' Saves the whole view in the order header, elements, links. One Try covers all three steps,
    ''' so an exception stops the remaining saves and leaves the database partly updated.
    ''' </summary>
    Private Sub SaveProgramViewToDB()
        Dim ctrl As ProgControl
        Dim Link As clsLink
        Try
            'Must save header info for blank batch
            SaveProgramViewname()

            For Each ctrl In colProgCtrl.Items
                SaveProgramElementToDB(ctrl)
            Next

            For Each Link In colLinks.Items
                SaveProgramLinkToDB(Link)
            Next

        Catch err As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                    JalbeLia.JalbeLia.LogTargets.MsgBox, _
                    "Error in frmProgram.SaveProgramViewToDB - " & _
                    err.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds a Program row from the control's state and writes it. A control with RecordID 0 is
    ''' first inserted, then read back to learn its new RecordID. That ID is stored on the control
    ''' so later saves update the row instead of inserting again.
    ''' </summary>
    Friend Sub SaveProgramElementToDB(ByVal ctrl As ProgControl)
        ' Saves a new/existing program element to the database
        If moDB Is Nothing Then Exit Sub

        Dim tProgram As DbSetup.Program
        Dim arlControls As ArrayList
        Dim i As Integer
        Dim sqlinfo As DbSetup.SqlInformation

        Try
            tProgram = New DbSetup.Program
            tProgram.RecipeID = miRecipeID
            tProgram.ProgramID = miProgramID
            tProgram.ProgramViewName = msViewName
            tProgram.Element = ctrl.Element
            tProgram.Active = ctrl.Active
            tProgram.LoopID1 = ctrl.LoopID1
            tProgram.LoopID2 = ctrl.LoopID2
            tProgram.Param1 = ctrl.Param1
            tProgram.Param2 = ctrl.Param2
            tProgram.X1 = ctrl.XPos
            tProgram.Y1 = ctrl.YPos
            tProgram.X2 = ctrl.Width
            tProgram.Y2 = ctrl.Height
            tProgram.Input1 = ctrl.InLink(0)
            tProgram.Input2 = ctrl.InLink(1)
            tProgram.Input3 = ctrl.InLink(2)
            tProgram.Input4 = ctrl.InLink(3)
            tProgram.ProgramText = ctrl.ProgramText
            tProgram.Value = ctrl.ElemValue
            tProgram.Comments = ctrl.Comment

            ' Check if we are adding a new record. We use comments to store the string '~New~Prog~Record~'
            If ctrl.RecordID = 0 Then
                ' The marker lets the freshly inserted row be recognised when the rows are read
                ' back, since its RecordID is not known yet. The control's real comment is written
                ' back by the update below.
                tProgram.Comments = "~New~Prog~Record~"
                ' Add a new record to the database
                If msDBType = "Batch" Then
                    moDB.AddDb(tProgram, msDBName, "Program")
                Else
                    moDB.AddDb(tProgram, "RecipeDatabase", "Program")
                End If

                ' Read the new program back from the database
                arlControls = New ArrayList

                If msDBType = "Batch" Then
                    sqlinfo = moDB.GetDb(arlControls, _
                        miRecipeID, msDBName, "Program")
                Else
                    sqlinfo = moDB.GetDb(arlControls, _
                        miRecipeID, "RecipeDatabase", "Program")
                End If

                ' The first row of this ProgramID that still carries the marker is taken as the
                ' new record, and its Comments is set back to the control's comment before the
                ' update.
                For i = 0 To arlControls.Count - 1
                    tProgram = arlControls.Item(i)
                    If tProgram.ProgramID = miProgramID And _
                        tProgram.Comments = "~New~Prog~Record~" Then
                        ctrl.RecordID = tProgram.RecordID
                        tProgram.Comments = ctrl.Comment
                        Exit For
                    End If
                Next

                ' Quit if we didn't find the record
                If ctrl.RecordID = 0 Then
                    ' If no marked row is found, RecordID stays 0 and nothing is updated, so the
                    ' next save attempts the insert again.
                    MsgBox("Add new program record failed")
                    Exit Sub
                End If
            End If

            ' Update the database
            tProgram.RecordID = ctrl.RecordID
            ' For a new element, the update writes the row that was read back, carrying the
            ' assigned RecordID and the restored comment.
            If msDBType = "Batch" Then
                moDB.UpdateDb(tProgram, msDBName, "Program")
            Else
                moDB.UpdateDb(tProgram, "RecipeDatabase", "Program")
            End If

            ' After the restore above, the marker can only remain when the control's own comment
            ' equals the marker text.
            If tProgram.Comments = "~New~Prog~Record~" Then
                MsgBox("Error adding element-ctrl")
            End If

            ' Syntax is recomputed after every single element save, so saving a view with N
            ' elements runs it N times.
            UpdateProgramSyntax()

        Catch err As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.DetailedError, _
                    JalbeLia.JalbeLia.LogTargets.MsgBox, _
                    "Error in frmProgram.SaveProgramElementToDB - " & _
                    err.ToString)
            End If
        End Try
    End Sub

#End Region

End Class
