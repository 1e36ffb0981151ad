' Draws one element of a graphical control program on a parent program form and edits that
' element's settings. A constructor builds the control either from an element-type name alone or
' from a stored program record, and SetupProgElement then sizes it, fixes its connection points
' and places its child editors. ProgControl_Paint draws the element's shape and, while the control
' is not selected, imitations of the hidden editors. Setting Selected shows the editors, filled
' from the parent form's loops table. Clearing Selected, when the change handlers have set
' mbDirty, copies the edits back into the fields and asks the parent form to save the element. The
' flags cmbChg and mbSpinFlag let code fill the editors without the change handlers validating or
' recursing, and Host must be set before the sizers can work.
Imports DbSetup

Public Class ProgControl

#Region "Components"
    ''' <summary>
    ''' Owning program form, set by both constructors. Every loop and equipment lookup reads its
    ''' tables, and every save, rename or new user loop goes through it, so nearly every method
    ''' fails if it is missing.
    ''' </summary>
    Private moParent As frmProgram
    ''' <summary>
    ''' Read by ShowControls to decide which editors are visible and by Paint to choose between
    ''' drawing imitation editors and drawing highlight lines around the real ones.
    ''' </summary>
    Private mbSelected As Boolean = False
    Private moHost As Form = Nothing
#End Region

#Region "Properties"
    ''' <summary>
    ''' Identifies this element. FillSPCombo treats a loop already claimed by this same record as
    ''' still available, so the element's own current loop stays in its list.
    ''' </summary>
    Private miRecordID As Integer = 0
    Private miProgramID As Integer
    Private msViewName As String = ""
    Private msElement As String = ""
    Private mbActive As Boolean = False
    Private mbSyntaxOK As Boolean = False
    Private mbInpWarn As Boolean = False
    ''' <summary>
    ''' Nothing means the first input is a constant or EFT held in msParam1. Otherwise it holds a
    ''' loop ID: a Decimal when loaded from a record, or the loops table's LoopID value when picked
    ''' from a list.
    ''' </summary>
    Private moLoopID1 As Object = Nothing
    Private moLoopID2 As Object = Nothing
    ''' <summary>
    ''' Four link slots, indexes 0 to 3, matching the four possible input points in moInX and moInY.
    ''' Both constructors store 0 in any slot that has no numeric link.
    ''' </summary>
    Private miInLink(3) As Integer
    ''' <summary>
    ''' For a loop-bound input this holds "PV", "SP" or "Output"; for a constant input it holds the
    ''' constant text. For PWM, Limit and Total it holds the first text box value, and for PWM and
    ''' Limit msParam2 holds the second.
    ''' </summary>
    Private msParam1 As String = ""
    Private msParam2 As String = ""
    Private mfValue As Single = 0
    Private msComment As String = ""
    ''' <summary>
    ''' Holds the comparison operator chosen in cmbB for If elements and the free text for Label and
    ''' Comment elements.
    ''' </summary>
    Private msProgText As String = ""
    ''' <summary>
    ''' When this is non-empty, an active setpoint-type element paints "Err" on orange instead of
    ''' "On" on green, even if SyntaxOK is True.
    ''' </summary>
    Private msErrText As String = ""
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised only by txtA_Click, so a click on a read-only Comment text box reaches whoever
    ''' handles mouse clicks on the element itself.
    ''' </summary>
    Public Event ChildMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event ChildMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Output point X in pixels, relative to the control. It is Nothing for element types that
    ''' SetupProgElement gives no output, such as SetPt, UserLp, Label and Comment.
    ''' </summary>
    ReadOnly Property OutX() As Object
        Get
            Return moOutX
        End Get
    End Property

    ReadOnly Property OutY() As Object
        Get
            Return moOutY
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property over the input X coordinates. An index outside 0 to 3 returns
    ''' Nothing instead of throwing, and so does an unused input.
    ''' </summary>
    Default ReadOnly Property InX(ByVal Index As Integer) As Object
        Get
            If Index >= 0 And Index < 4 Then
                Return moInX(Index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Set from outside. Paint reads it only for SetPt, UserLp, PGain, IGain and Mode elements,
    ''' where it helps choose the status colour.
    ''' </summary>
    Property SyntaxOK() As Boolean
        Get
            Return mbSyntaxOK
        End Get
        Set(ByVal Value As Boolean)
            mbSyntaxOK = Value
        End Set
    End Property

    ''' <summary>
    ''' While True, Paint fills the input points of most element types with dark orange markers. VB,
    ''' TimePro and PWM never show these markers.
    ''' </summary>
    Property InpWarning() As Boolean
        Get
            Return mbInpWarn
        End Get
        Set(ByVal Value As Boolean)
            mbInpWarn = Value
        End Set
    End Property

    ''' <summary>
    ''' Same bounds rule as InX: an index outside 0 to 3, or an unused input, gives Nothing.
    ''' </summary>
    ReadOnly Property InY(ByVal Index As Integer) As Object
        Get
            If Index >= 0 And Index < 4 Then
                Return moInY(Index)
            Else
                Return Nothing
            End If
        End Get
    End Property

    '   The Host property must be set in order for sizing to work
    Property Host() As Form
        Get
            Return moHost
        End Get
        Set(ByVal Value As Form)
            moHost = Value
            ' Each assignment builds a new sizer helper bound to the new host form. Until Host is
            ' assigned, ShowSizers and HideSizers do nothing and SizersOn stays False.
            moSizers = New clsSizerControl(moHost)
        End Set
    End Property

    Private miXPos As Integer = 0
    ''' <summary>
    ''' The load constructor sets this from the record's X1 value. The getter and setter only store
    ''' and return the number.
    ''' </summary>
    Property XPos() As Integer
        Get
            Return miXPos
        End Get
        Set(ByVal Value As Integer)
            miXPos = Value
        End Set
    End Property

    Private miYPos As Integer = 0
    Property YPos() As Integer
        Get
            Return miYPos
        End Get
        Set(ByVal Value As Integer)
            miYPos = Value
        End Set
    End Property

    Property ErrorText() As String
        Get
            Return msErrText
        End Get
        Set(ByVal Value As String)
            msErrText = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this is the commit point for editing. Selecting shows the type's editors and
    ''' refreshes their lists. Deselecting, when mbDirty is set, copies editor values into the
    ''' fields and calls the parent's SaveProgramElementToDB with this control.
    ''' </summary>
    Property Selected() As Boolean
        Get
            Return mbSelected
        End Get
        Set(ByVal Value As Boolean)
            ' Stored before any branch runs because ShowControls reads mbSelected to decide
            ' whether to show or hide the combo boxes and spin controls.
            mbSelected = Value
            ' If elements use both comparison sides, cmbA and cmbC, plus the operator in cmbB. On
            ' deselect the operator text goes to msProgText before both sides are saved, so the
            ' parent reads all three values in one save.
            If msElement = "If" Then
                ShowControls(0)
                ShowControls(1)
                cmbB.Visible = Value
                If Value Then
                    ' Refilling clears and rebuilds the item list. Loops added or renamed
                    ' elsewhere since the last selection therefore appear in the list.
                    FillLpsCombo(cmbA)
                    FillLpsCombo(cmbC)
                ElseIf mbDirty Then
                    mbDirty = False
                    msProgText = cmbB.Text
                    ' Side 0 writes moLoopID1 and msParam1, and side 1 writes moLoopID2 and
                    ' msParam2. Both run before the parent save so the save sees the new values.
                    SaveEdits(0)
                    SaveEdits(1)
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "Set" Then
                ShowControls(0)
                ShowControls(1)
                If Value Then
                    FillLpsCombo(cmbA)
                    FillLpsCombo(cmbC)
                ElseIf mbDirty Then
                    mbDirty = False
                    SaveEdits(0)
                    SaveEdits(1)
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "PWM" Then
                ' For PWM the two text boxes exist only while selected. When the element is not
                ' selected, Paint draws their text inside light blue boxes instead.
                txtA.Visible = Value
                txtB.Visible = Value
                If Not Value And mbDirty Then
                    mbDirty = False
                    msParam1 = txtA.Text
                    msParam2 = txtB.Text
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "Limit" Then
                txtA.Visible = Value
                txtB.Visible = Value
                If Not Value And mbDirty Then
                    mbDirty = False
                    msParam1 = txtA.Text
                    msParam2 = txtB.Text
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "Total" Then
                txtA.Visible = Value
                If Not Value And mbDirty Then
                    mbDirty = False
                    msParam1 = txtA.Text
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "Input" Then
                ' Input uses only the first side. ShowControls(0) shows or hides cmbA, and a dirty
                ' deselect saves side 0 alone.
                ShowControls(0)
                If Value Then
                    FillLpsCombo(cmbA)
                ElseIf mbDirty Then
                    mbDirty = False
                    SaveEdits(0)
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "Label" Then
                ' On select, the box is reloaded from msProgText so editing starts from the last
                ' saved text, not from any unsaved leftover.
                txtA.Visible = Value
                If Value Then
                    txtA.Text = msProgText
                ElseIf mbDirty Then
                    mbDirty = False
                    msProgText = txtA.Text
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "Comment" Then
                ' Comment text stays visible at all times. Selection only switches it between
                ' editable on white and read-only on grey, and the text is saved only when leaving
                ' the editable state.
                If Value Then
                    txtA.Text = msProgText
                    txtA.BackColor = Color.White
                    txtA.ReadOnly = False
                Else
                    txtA.BackColor = Color.Gainsboro
                    txtA.ReadOnly = True
                    If mbDirty Then
                        mbDirty = False
                        msProgText = txtA.Text
                        moParent.SaveProgramElementToDB(Me)
                    End If
                End If
            ElseIf msElement = "SetPt" Or msElement = "PGain" Or msElement = "IGain" Or msElement = "Mode" Then
                cmbA.Visible = Value
                If Value Then
                    FillSPCombo(msElement, cmbA)
                ElseIf mbDirty Then
                    mbDirty = False
                    moLoopID1 = LoopIDFromAliasName(cmbA.Text)
                    moParent.SaveProgramElementToDB(Me)
                End If
            ElseIf msElement = "UserLp" Then
                txtA.Visible = Value
                If Value Then
                    FillUserLoop(txtA)
                ElseIf mbDirty Then
                    mbDirty = False
                    ' Empty text saves nothing, but mbDirty has already been cleared, so that edit
                    ' is dropped until the text changes again.
                    If txtA.Text <> "" Then
                        If Not moLoopID1 Is Nothing Then
                            Dim oAlias As Object = AliasNameFromLoopID(CInt(moLoopID1))
                            If Not oAlias Is Nothing Then
                                ' A text equal to the current alias causes neither a rename nor a
                                ' save.
                                If CObj(txtA.Text) <> oAlias Then
                                    If Not moParent.ChangeAliasName(CInt(moLoopID1), txtA.Text) Then
                                        txtA.Text = CStr(oAlias)
                                    End If
                                    moParent.SaveProgramElementToDB(Me)
                                End If
                            End If
                        ElseIf moParent.AddUserLpToDB(txtA.Text) Then
                            moLoopID1 = LoopIDFromAliasName(txtA.Text)
                            moParent.SaveProgramElementToDB(Me)
                        Else
                            MsgBox("Unable to add user loop " & txtA.Text & _
                                            ".  The loop name may already exist in this batch or recipe.", MsgBoxStyle.OkOnly, "MellaVia Program Editor")
                            ' After a failed add, the box is cleared and left editable so another
                            ' name can be typed.
                            txtA.Text = ""
                            txtA.ReadOnly = False
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    Private mbPointsOn As Boolean = False
    ''' <summary>
    ''' Toggles the display of connection points. The early exit skips the cursor change and repaint
    ''' when the value does not change. While on, Paint draws small black markers at each input and
    ''' output point.
    ''' </summary>
    Property ConnectionPointsOn() As Boolean
        Get
            Return mbPointsOn
        End Get
        Set(ByVal Value As Boolean)
            If Value = mbPointsOn Then
                Exit Property
            End If
            mbPointsOn = Value
            If Value Then
                Me.Cursor = Cursors.UpArrow
            Else
                Me.Cursor = Cursors.Default
            End If
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Items 0 and 1 are always "EFT" and "Constant", and loop aliases start at index 2. For
    ''' example, loops A and B give EFT, Constant, A, B, so picking B gives index 3. ShowControls
    ''' and SaveEdits use this layout, treating any index below 2 as not a loop. With no loops table
    ''' only the two fixed items are added.
    ''' </summary>
    Private Sub FillLpsCombo(ByVal cmb As ComboBox)
        Dim row As DataRow
        ' BeginUpdate and EndUpdate bracket the refill so the list redraws once, not once per
        ' added item.
        cmb.BeginUpdate()
        cmb.Items.Clear()
        cmb.Items.Add("EFT")
        cmb.Items.Add("Constant")
        Dim Subtab As DataTable = moParent.GetLoopsTable

        'Fill the others
        If Not Subtab Is Nothing Then
            For Each row In Subtab.Rows
                cmb.Items.Add(row.Item("AliasName"))
            Next
        End If
        cmb.EndUpdate()
    End Sub

    Private Sub FillSPCombo(ByVal ElementType As String, ByVal cmb As ComboBox)

        '   This function loads a combobox with all available setpoints
        '   The contents depend on the program element type.  For
        '   example, a SetPt element needs a setpoint to write to, so
        '   this function loads all setpoints.  The PGain element needs
        '   a ProElem associated with a PID loop but no other types, so
        '   this function only loads setpoints associated with a Standard
        '   PID algorithm

        cmb.DropDownStyle = ComboBoxStyle.DropDownList
        ' DropDownList style, set just above, allows only listed aliases, so typed constants are
        ' not possible for setpoint-type elements.
        cmb.BeginUpdate()
        cmb.Items.Clear()
        Dim row As DataRow
        Dim Subtab As DataTable = moParent.GetLoopsTable
        Dim lngLoopID As Integer
        Dim miCtrlProg As Integer

        'Fill the others
        If Not Subtab Is Nothing Then
            For Each row In Subtab.Rows
                ' CInt converts the table's LoopID value so it can be passed to
                ' GetSetPtCtrlElement and compared below.
                lngLoopID = CInt(row.Item("LoopID"))
                ' The item count before this row is captured so the selection below applies only
                ' when this row was actually added to the list.
                Dim iCount As Integer = cmb.Items.Count
                ' A loop is listed only when the parent returns 0 for it or returns this element's
                ' own RecordID. A loop already claimed for this element type by some other element
                ' is left out.
                miCtrlProg = moParent.GetSetPtCtrlElement(ElementType, lngLoopID)
                If miCtrlProg = 0 Or miCtrlProg = miRecordID Then
                    If ElementType = "PGain" Or ElementType = "IGain" Or ElementType = "DGain" Or ElementType = "Mode" Then
                        ' Gain and mode elements list only loops that pass CheckPIDEligibility.
                        ' SetPt lists every loop that is not claimed.
                        If CheckPIDEligibility(row) Then
                            cmb.Items.Add(row.Item("AliasName"))
                        End If
                    Else
                        cmb.Items.Add(row.Item("AliasName"))
                    End If
                End If
                If Not moLoopID1 Is Nothing Then
                    ' When the row just added is the element's current loop, it becomes the
                    ' selected item. It was added last, so its index is Count - 1.
                    If lngLoopID = moLoopID1 AndAlso cmb.Items.Count > iCount Then
                        cmb.SelectedIndex = cmb.Items.Count - 1
                    End If
                End If
            Next
        End If
        cmb.EndUpdate()
    End Sub

    ''' <summary>
    ''' Eligible only if the loop row is not InActive, has a numeric EquipmentID above 0, and a
    ''' matching equipment row exists whose OPCServer value, upper-cased from character 5 for 7
    ''' characters, equals the fixed literal.
    ''' </summary>
    Private Function CheckPIDEligibility(ByVal LpRow As DataRow) As Boolean
        Try
            Dim tab As DataTable = moParent.GetEquipementTable
            If Not LpRow.Item("InActive") And IsNumeric(LpRow.Item("EquipmentID")) Then
                Dim lngEquipmentID As Integer = CInt(LpRow.Item("EquipmentID"))
                If lngEquipmentID > 0 Then
                    Dim rows As DataRow() = tab.Select("EquipmentID = '" & lngEquipmentID & "'")
                    If rows.Length > 0 Then
                        Dim sTCP As String = CStr(rows(0).Item("OPCServer"))
                        ' Mid is 1-based, so this compares characters five through eleven of the
                        ' server string.
                        Return UCase(Mid(sTCP, 5, 7)) = "R320TCP"
                    End If
                End If
            End If
            ' Any exception, such as a DBNull in InActive or OPCServer, lands in the empty Catch.
            ' The function then ends without a Return and gives Boolean's default, False.
            Return False
        Catch ex As Exception
        End Try
    End Function

    Property RecordID() As Integer
        Get
            Return miRecordID
        End Get
        Set(ByVal Value As Integer)
            miRecordID = Value
        End Set
    End Property

    Property ProgramID() As Integer
        Get
            Return miProgramID
        End Get
        Set(ByVal Value As Integer)
            miProgramID = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing this after construction does not run SetupProgElement again, so size, connection
    ''' points and editors keep the old type's layout. Paint and Selected, however, switch to the
    ''' new type.
    ''' </summary>
    Property Element() As String
        Get
            Return msElement
        End Get
        Set(ByVal Value As String)
            msElement = Value
        End Set
    End Property

    Property Active() As Boolean
        Get
            Return mbActive
        End Get
        Set(ByVal Value As Boolean)
            mbActive = Value
        End Set
    End Property

    Property LoopID1() As Object
        Get
            Return moLoopID1
        End Get
        Set(ByVal Value As Object)
            moLoopID1 = Value
        End Set
    End Property

    Property LoopID2() As Object
        Get
            Return moLoopID2
        End Get
        Set(ByVal Value As Object)
            moLoopID2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads outside 0 to 3 return 0, the same value used for an unconnected input. Writes outside
    ''' that range are ignored without error.
    ''' </summary>
    Property InLink(ByVal Index As Integer) As Integer
        Get
            If Index >= 0 And Index < 4 Then
                Return miInLink(Index)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If Index >= 0 And Index < 4 Then
                miInLink(Index) = Value
            End If
        End Set
    End Property

    Property Param1() As String
        Get
            Return msParam1
        End Get
        Set(ByVal Value As String)
            msParam1 = Value
        End Set
    End Property

    Property Param2() As String
        Get
            Return msParam2
        End Get
        Set(ByVal Value As String)
            msParam2 = Value
        End Set
    End Property

    Property Comment() As String
        Get
            Return msComment
        End Get
        Set(ByVal Value As String)
            msComment = Value
        End Set
    End Property

    Property ProgramText() As String
        Get
            Return msProgText
        End Get
        Set(ByVal Value As String)
            msProgText = Value
        End Set
    End Property

    Property ElemValue() As Single
        Get
            Return mfValue
        End Get
        Set(ByVal Value As Single)
            mfValue = Value
        End Set
    End Property

#End Region

#Region "Private variables"

    '   Sizing variables
    Private mbSizersOn As Boolean = False
    ''' <summary>
    ''' Stays Nothing until Host is assigned, which is why ShowSizers and HideSizers check it first.
    ''' </summary>
    Private moSizers As clsSizerControl

    '   Variables for handling connection points
    Private moInX(3) As Object
    ''' <summary>
    ''' Input point coordinates in pixels relative to the control, indexed 0 to 3 like miInLink.
    ''' They are Object so that Nothing can mark an input the element type does not have. Only
    ''' SetupProgElement fills them.
    ''' </summary>
    Private moInY(3) As Object
    Private moOutX As Object
    Private moOutY As Object

    '   Miscellaneous variables
    Private cmbChg As Boolean = False       'Change variable
    ''' <summary>
    ''' Raised while code, not the user, sets spin values, so the ValueChanged handlers return at
    ''' once. Without it, the wrap-around assignments in those handlers would re-enter them. cmbChg
    ''' plays a similar part for the combo boxes: it makes the next TextChanged only refresh the
    ''' editors instead of validating the text.
    ''' </summary>
    Private mbSpinFlag As Boolean = False   'Spin flag
    ''' <summary>
    ''' Last SelectedIndex seen by cmbA_TextChanged. It is -1 after a typed numeric constant, 0 or 1
    ''' for EFT or Constant, and 2 or more for a loop. ShowControls and SaveEdits branch on it.
    ''' </summary>
    Private miIndexA As Integer = -1             'Combobox index
    Private miIndexC As Integer = -1             'Combobox index
    ''' <summary>
    ''' Set by every change handler and cleared only by the constructors and by the deselect path in
    ''' Selected. It gates whether deselecting writes edits back and saves.
    ''' </summary>
    Private mbDirty As Boolean = False
#End Region

#Region "Public methods"

    ''' <summary>
    ''' ImageOnly is True here, so no lists are filled and the editors start hidden; they are filled
    ''' the first time the element is selected.
    ''' </summary>
    Public Sub New(ByVal Element As String, ByVal Parent As frmProgram)
        '   This version of the constructor is for creating a new object
        '   of the design-time type to be added to the view

        MyBase.New()
        InitializeComponent()
        moParent = Parent
        msElement = Element
        SetupProgElement(True)
        ' Cleared after setup in case any control text changed during it and set the flag.
        mbDirty = False
        For i As Integer = 0 To 3
            miInLink(i) = 0
        Next

    End Sub

    ''' <summary>
    ''' Builds the element from a stored record. Each field is converted so that non-numeric or
    ''' missing database values become Nothing, 0 or the field default before SetupProgElement runs
    ''' with ImageOnly False.
    ''' </summary>
    Public Sub New(ByVal ProgObj As DbSetup.Program, ByVal Parent As ProgramView.frmProgram)
        '   This version of the constructor is for recreating an object
        '   retrieved from the database

        MyBase.New()
        InitializeComponent()
        moParent = Parent
        miProgramID = CInt(ProgObj.ProgramID)
        miRecordID = CInt(ProgObj.RecordID)
        msViewName = CStr(ProgObj.ProgramViewName)
        msElement = CStr(ProgObj.Element)
        mbActive = CBool(ProgObj.Active)
        ' A non-numeric LoopID1 leaves moLoopID1 Nothing, which FillEditFields and Paint read as a
        ' constant or EFT input instead of a loop.
        If IsNumeric(ProgObj.LoopID1) Then
            moLoopID1 = CDec(ProgObj.LoopID1)
        Else
            moLoopID1 = Nothing
        End If
        If IsNumeric(ProgObj.LoopID2) Then
            moLoopID2 = CDec(ProgObj.LoopID2)
        Else
            moLoopID2 = Nothing
        End If
        ' Each of the four input links falls back to 0 when the record value is not numeric.
        If IsNumeric(ProgObj.Input1) Then
            miInLink(0) = CInt(ProgObj.Input1)
        Else
            miInLink(0) = 0
        End If
        If IsNumeric(ProgObj.Input2) Then
            miInLink(1) = CInt(ProgObj.Input2)
        Else
            miInLink(1) = 0
        End If
        If IsNumeric(ProgObj.Input3) Then
            miInLink(2) = CInt(ProgObj.Input3)
        Else
            miInLink(2) = 0
        End If
        If IsNumeric(ProgObj.Input4) Then
            miInLink(3) = CInt(ProgObj.Input4)
        Else
            miInLink(3) = 0
        End If
        msParam1 = CStr(ProgObj.Param1)
        msParam2 = CStr(ProgObj.Param2)
        ' A non-numeric Value keeps mfValue at its initial 0.
        If IsNumeric(ProgObj.Value) Then
            mfValue = CSng(ProgObj.Value)
        End If
        msComment = CStr(ProgObj.Comments)
        msProgText = CStr(ProgObj.ProgramText)
        miXPos = ProgObj.X1
        miYPos = ProgObj.Y1
        ' With ImageOnly False the lists, operator and edit fields are loaded from the record.
        ' Loading sets control text, whose TextChanged handlers set mbDirty.
        SetupProgElement(False)
        ' Clears the mbDirty set while loading, so a later deselect without user edits does not
        ' save again.
        mbDirty = False

    End Sub
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Clears every connection point first, so each element type sets only the points it has and
    ''' the rest stay Nothing. Then it sets the control size, point coordinates and editor positions
    ''' by type. With ImageOnly, list filling and text loading are skipped and the editors are
    ''' hidden.
    ''' </summary>
    Private Sub SetupProgElement(Optional ByVal ImageOnly As Boolean = False)
        '   This method encodes the information for all program element types

        Dim i As Integer

        '   Reset connection points
        For i = 0 To 3
            moInX(i) = Nothing
            moInY(i) = Nothing
        Next
        moOutX = Nothing
        moOutY = Nothing

        Select Case msElement
            ' Output only, at the right edge and half the height: 54 / 2 = 27.
            Case "Input"
                If Not ImageOnly Then
                    FillLpsCombo(cmbA)
                End If
                Width = 100
                Height = 54
                moOutX = 100
                moOutY = 27
                ' cmbA, lblA and spinA are lined up left to right, so the loop alias, its .P/.S/.O
                ' suffix and the spinner read as one field.
                cmbA.Left = 10
                cmbA.Top = 17
                lblA.Top = 18
                lblA.Left = 60
                lblA.Visible = True
                spinA.Top = 17
                spinA.Left = 75
                If Not ImageOnly Then
                    FillEditFields(0)
                Else
                    spinA.Visible = False
                    cmbA.Visible = False
                    lblA.Text = ""
                End If
            ' One input on the left and no output, so OutX stays Nothing for these types.
            Case "SetPt", "PGain", "IGain", "Mode"
                If Not ImageOnly Then
                    FillSPCombo(msElement, cmbA)
                Else
                    cmbA.Visible = False
                End If
                Width = 100
                Height = 54
                ' Input X of -1 combined with Paint's +2 offset puts the marker at x = 1, just
                ' inside the left edge.
                moInX(0) = -1
                moInY(0) = 27
                cmbA.Left = 12
                ' Width 77 matches what cmbA_DropDownClosed restores for these types after the
                ' list was widened to 90.
                cmbA.Width = 77
                cmbA.Top = 16
            Case "UserLp"
                Width = 100
                Height = 54
                moInX(0) = -1
                moInY(0) = 27
                txtA.Left = 12
                txtA.Top = 16
                txtA.Width = 77
                If Not ImageOnly Then
                    FillUserLoop(txtA)
                End If
            ' Two inputs at y 10 and 30 on a 40-pixel-high body, and the output at its mid-height,
            ' y 20.
            Case "And"
                Width = 48
                Height = 40
                moInX(0) = -1
                moInY(0) = 10
                moInX(1) = -1
                moInY(1) = 30
                moOutX = 48
                moOutY = 20
            Case "Or"
                Width = 48
                Height = 40
                ' Or and Xor use X = 1 because Paint offsets their markers by -1 instead of +2, so
                ' the marker still lands at x = 0.
                moInX(0) = 1
                moInY(0) = 10
                moInX(1) = 1
                moInY(1) = 30
                moOutX = 48
                moOutY = 20
            Case "Xor"
                Width = 54
                Height = 40
                moInX(0) = 1
                moInY(0) = 10
                moInX(1) = 1
                moInY(1) = 30
                moOutX = 54
                moOutY = 20
            Case "Not"
                Width = 50
                Height = 40
                moInX(0) = -1
                moInY(0) = 20
                moOutX = 50
                moOutY = 20
            ' No input points: If compares two values picked in cmbA and cmbC with the operator in
            ' cmbB and offers only an output at (120, 36).
            Case "If"
                If Not ImageOnly Then
                    FillLpsCombo(cmbA)
                End If
                If Not ImageOnly Then
                    FillLpsCombo(cmbC)
                End If
                Width = 120
                Height = 72
                moOutX = 120
                moOutY = 36
                cmbA.Left = 37
                cmbA.Top = 10
                lblA.Top = 11
                lblA.Left = 87
                lblA.Visible = True
                spinA.Top = 10
                spinA.Left = 102
                cmbB.Left = 2
                cmbB.Top = 40
                cmbC.Left = 37
                cmbC.Top = 40
                lblB.Top = 41
                lblB.Left = 87
                lblB.Visible = True
                spinB.Top = 40
                spinB.Left = 102
                If Not ImageOnly Then
                    ' The four operators are added on each non-image setup. The item equal to the
                    ' stored msProgText is then selected, and if none matches, no operator is
                    ' selected.
                    cmbB.Items.Add(">")
                    cmbB.Items.Add(">=")
                    cmbB.Items.Add("<")
                    cmbB.Items.Add("<=")
                    For i = 0 To cmbB.Items.Count - 1
                        If cmbB.Items(i) = msProgText Then
                            cmbB.SelectedIndex = i
                            Exit For
                        End If
                    Next
                    FillEditFields(0)
                    FillEditFields(1)
                Else
                    spinA.Visible = False
                    spinB.Visible = False
                    cmbA.Visible = False
                    cmbC.Visible = False
                    cmbB.Visible = False
                    lblA.Text = ""
                    lblB.Text = ""
                End If
            ' One trigger input on the left at mid-height and one output on the right at
            ' mid-height.
            Case "TimePro"
                Width = 100
                Height = 72
                moOutX = 100
                moOutY = 36
                moInX(0) = -1
                moInY(0) = 36
            ' Four inputs spaced 18 pixels apart, at y 9, 27, 45 and 63 on a 72-pixel body,
            ' labelled X1 to X4 by Paint.
            Case "VB"
                Width = 100
                Height = 72
                moOutX = 100
                moOutY = 36
                moInX(0) = -1
                moInY(0) = 9
                moInX(1) = -1
                moInY(1) = 27
                moInX(2) = -1
                moInY(2) = 45
                moInX(3) = -1
                moInY(3) = 63
            ' Output only. When a stored parameter is not numeric, the defaults 10 and 0 are
            ' written both to the box and to the field, so the next save stores them.
            Case "PWM"
                Width = 100
                Height = 72
                moOutX = 100
                moOutY = 36
                txtA.Left = 36
                txtA.Top = 24
                txtB.Left = 36
                txtB.Top = 46
                If Not ImageOnly Then
                    If IsNumeric(msParam1) Then
                        txtA.Text = msParam1
                    Else
                        txtA.Text = CStr(10)
                        msParam1 = CStr(10)
                    End If
                    If IsNumeric(msParam2) Then
                        txtB.Text = msParam2
                    Else
                        txtB.Text = CStr(0)
                        msParam2 = CStr(0)
                    End If
                End If
            ' Like If but with one input and no operator, so cmbB is hidden even when not
            ' image-only.
            Case "Set"
                If Not ImageOnly Then
                    FillLpsCombo(cmbA)
                End If
                If Not ImageOnly Then
                    FillLpsCombo(cmbC)
                End If
                Width = 120
                Height = 72
                moInX(0) = -1
                moInY(0) = 36
                moOutX = 120
                moOutY = 36
                cmbA.Left = 36
                cmbA.Top = 18
                lblA.Top = 19
                lblA.Left = 86
                lblA.Visible = True
                spinA.Top = 18
                spinA.Left = 101
                cmbB.Visible = False
                cmbC.Left = 36
                cmbC.Top = 42
                lblB.Top = 43
                lblB.Left = 86
                lblB.Visible = True
                spinB.Top = 42
                spinB.Left = 101
                If Not ImageOnly Then
                    FillEditFields(0)
                    FillEditFields(1)
                Else
                    cmbA.Visible = False
                    cmbC.Visible = False
                    spinA.Visible = False
                    spinB.Visible = False
                    cmbB.Visible = False
                    lblA.Text = ""
                    lblB.Text = ""
                End If
            ' Defaults are 100 high and 0 low, which satisfy the high-greater-than-low rule in the
            ' LostFocus handlers.
            Case "Limit"
                Width = 100
                Height = 72
                moOutX = 100
                moOutY = 36
                moInX(0) = -1
                moInY(0) = 36
                txtA.Left = 34
                txtA.Top = 22
                txtB.Left = 34
                txtB.Top = 44
                If Not ImageOnly Then
                    If IsNumeric(msParam1) Then
                        txtA.Text = msParam1
                    Else
                        txtA.Text = CStr(100)
                        msParam1 = CStr(100)
                    End If
                    If IsNumeric(msParam2) Then
                        txtB.Text = msParam2
                    Else
                        txtB.Text = CStr(0)
                        msParam2 = CStr(0)
                    End If
                End If
            ' Two inputs at y 24 and 48, drawn by Paint as In and Clr, and one gain box with
            ' default 0.
            Case "Total"
                Width = 100
                Height = 72
                moOutX = 100
                moOutY = 36
                moInX(0) = -1
                moInY(0) = 24
                moInX(1) = -1
                moInY(1) = 48
                txtA.Left = 34
                txtA.Top = 44
                If Not ImageOnly Then
                    If IsNumeric(msParam1) Then
                        txtA.Text = msParam1
                    Else
                        txtA.Text = CStr(0)
                        msParam1 = CStr(0)
                    End If
                End If
            ' Two inputs at y 12 and 38. Paint draws each operator's sign glyphs at these same
            ' heights.
            Case "Add", "Sub", "Mult", "Div"
                Width = 40
                Height = 50
                moInX(0) = -1
                moInY(0) = 12
                moInX(1) = -1
                moInY(1) = 38
                moOutX = 40
                moOutY = 25
            Case "Abs", "Inv", "Exp", "Sqrt", "Log"
                Width = 48
                Height = 39
                moInX(0) = -1
                moInY(0) = 19
                moOutX = 48
                moOutY = 19
            ' No connection points. Only a text box sized to sit inside the label's outline.
            Case "Label"
                Width = 88
                Height = 24
                txtA.Left = 10
                txtA.Top = 3
                txtA.Width = 67
                If Not ImageOnly Then
                    txtA.Text = msProgText
                End If
            ' The multi-line box covers the body below the painted header and starts read-only on
            ' grey until the element is selected.
            Case "Comment"
                Width = 140
                Height = 100
                txtA.Multiline = True
                txtA.Left = 1
                txtA.Top = 18
                txtA.Width = 138
                txtA.Height = 80
                txtA.BackColor = Color.Gainsboro
                txtA.ReadOnly = True
                txtA.Visible = True
                If Not ImageOnly Then
                    txtA.Text = msProgText
                End If
            ' Unknown element names get a plain 80 by 50 box with no connection points.
            Case Else
                Width = 80
                Height = 50
        End Select
    End Sub

    ''' <summary>
    ''' Draws the element with a 2-pixel black pen and a Gainsboro fill. When not selected, it also
    ''' draws fake boxes showing the current editor values, since the editors are then hidden. The
    ''' pen, brush and last font are disposed at the end.
    ''' </summary>
    Private Sub ProgControl_Paint(ByVal sender As Object, _
                         ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint


        Dim rec As Rectangle = Nothing
        Dim pen As System.Drawing.Pen = Nothing
        Dim brush As System.Drawing.SolidBrush = Nothing
        Dim fnt As System.Drawing.Font = Nothing

        rec = Me.ClientRectangle
        pen = New Pen(Color.Black, 2)
        brush = New SolidBrush(Color.Gainsboro)

        Select Case msElement
            Case "Input"
                e.Graphics.FillEllipse(brush, rec.Left, rec.Top, rec.Width - 1, rec.Height - 1)
                e.Graphics.DrawEllipse(pen, rec.Left, rec.Top, rec.Width - 1, rec.Height - 1)
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Input", fnt, Brushes.Black, rec.Left + 34, rec.Top + 2)

                If Not mbSelected Then
                    pen.Width = 1
                    ' The box is made wider than cmbA so it also covers the label and spin area to
                    ' its right. For example, with cmbA at left 10 and 50 wide, the outline runs
                    ' from x 10 to x 89.
                    e.Graphics.FillRectangle(Brushes.PowderBlue, cmbA.Left + 1, cmbA.Top + 1, _
                                                            cmbA.Width + 28, cmbA.Height - 1)
                    e.Graphics.DrawRectangle(pen, cmbA.Left, cmbA.Top, cmbA.Width + 29, cmbA.Height)
                    ' The loop alias and its suffix are shown together, such as an alias followed
                    ' by ".S".
                    e.Graphics.DrawString(cmbA.Text + lblA.Text, fnt, Brushes.Black, _
                                            cmbA.Left, cmbA.Top + 2)
                    If mbPointsOn Then
                        ' Output marker: for Input's point at (100, 27) it fills x 96 to 98 and y
                        ' 25 to 28, just inside the right edge.
                        e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    End If
                Else
                    With cmbA
                        ' While selected, two light blue lines join the top and bottom of the real
                        ' combo box across the label, so combo and label look like one field.
                        If lblA.Visible Then
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top, _
                                .Left + .Width + lblA.Width, .Top)
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top + .Height - 1, _
                                    .Left + .Width + lblA.Width, .Top + .Height - 1)
                        End If
                    End With
                End If
            ' The default grey brush is disposed and replaced by a status colour: green with "On"
            ' when active and error-free, orange with "Err" when active with a problem, and red
            ' with "Off" when inactive.
            Case "SetPt", "UserLp", "PGain", "IGain", "Mode"
                brush.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                Dim str As String

                If mbActive Then
                    If mbSyntaxOK And msErrText = "" Then
                        brush = New SolidBrush(Color.ForestGreen)
                        str = "On"
                    Else
                        brush = New SolidBrush(Color.DarkOrange)
                        str = "Err"
                    End If
                Else
                    brush = New SolidBrush(Color.Red)
                    str = "Off"
                End If
                e.Graphics.FillEllipse(brush, rec.Left, rec.Top, rec.Width - 1, rec.Height - 1)
                e.Graphics.DrawEllipse(pen, rec.Left, rec.Top, rec.Width - 1, rec.Height - 1)
                e.Graphics.DrawString(msElement, fnt, Brushes.White, rec.Left + 32, rec.Top + 1)
                e.Graphics.DrawString(str, fnt, Brushes.White, rec.Left + 40, _
                                    rec.Top + rec.Height - 17)
                If Not mbSelected Then
                    pen.Width = 1
                    ' UserLp shows txtA instead of cmbA, so its fake box reads the text box.
                    If msElement = "SetPt" Or msElement = "PGain" Or msElement = "IGain" Or msElement = "Mode" Then
                        e.Graphics.FillRectangle(Brushes.LemonChiffon, cmbA.Left + 1, cmbA.Top + 1, _
                                                    cmbA.Width - 2, cmbA.Height - 1)
                        e.Graphics.DrawRectangle(pen, cmbA.Left, cmbA.Top, cmbA.Width - 1, cmbA.Height)
                        e.Graphics.DrawString(cmbA.Text, fnt, Brushes.Black, _
                                            cmbA.Left + 4, cmbA.Top + 2)
                    Else
                        e.Graphics.FillRectangle(Brushes.LemonChiffon, txtA.Left + 1, txtA.Top + 1, _
                                                            txtA.Width - 2, txtA.Height - 1)
                        e.Graphics.DrawRectangle(pen, txtA.Left, txtA.Top, txtA.Width - 1, txtA.Height)
                        e.Graphics.DrawString(txtA.Text, fnt, Brushes.Black, _
                                            txtA.Left + 4, txtA.Top + 2)
                    End If

                    ' A warning marker replaces the plain connection marker instead of being drawn
                    ' over it.
                    If mbInpWarn Then
                        e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                moInY(0) - 2, 3, 4)
                    ElseIf mbPointsOn Then
                        e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                    End If
                End If
            ' Flat left side, straight top and bottom, and a half circle of diameter Height on the
            ' right. For a 48 by 40 body the arc's box starts at x 8 and the straight lines stop
            ' at 48 - 20 = 28.
            Case "And"
                Dim CpPath As New Drawing2D.GraphicsPath
                CpPath.AddLine(rec.Left + 1, rec.Top + 1, _
                                rec.Left + rec.Width - (rec.Height \ 2), _
                                rec.Top + 1)
                CpPath.AddArc(rec.Left + rec.Width - rec.Height, _
                                    rec.Top, rec.Height - 1, rec.Height - 1, -90.0!, 180.0!)
                CpPath.AddLine(rec.Left + rec.Width - (rec.Height \ 2) + 1, _
                                rec.Top + rec.Height - 1, _
                                rec.Left + 1, rec.Top + rec.Height - 1)
                CpPath.AddLine(rec.Left + 1, rec.Top + rec.Height - 1, _
                                rec.Left + 1, rec.Top + 1)
                e.Graphics.FillPath(brush, CpPath)
                e.Graphics.DrawPath(pen, CpPath)
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("AND", fnt, Brushes.Black, rec.Left + 10, _
                            rec.Top + rec.Height \ 2 - 7)
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(1) + 2, moInY(1) - 2, 3, 4)
                End If
                If mbInpWarn Then
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(1) + 2, _
                                                moInY(1) - 2, 3, 4)
                End If
            ' Two Bezier curves meet at the right-hand mid point, and a shallow concave arc forms
            ' the left side. The arc comes from a circle 3 × Height across whose rightmost point
            ' lies at x 4; for Height 40 its centre is at y 19. The ±18.1 degree sweep keeps only
            ' the part near that rightmost point.
            Case "Or"
                Dim CpPath As New Drawing2D.GraphicsPath
                CpPath.AddBezier(rec.Left + 1, rec.Top + 1, rec.Left + rec.Width \ 3, _
                                rec.Top + rec.Height \ 12, rec.Left + rec.Width * 2 \ 3, _
                                rec.Top + rec.Height * 3 \ 16, rec.Left + rec.Width - 1, _
                                rec.Top + rec.Height \ 2 - 1)
                CpPath.AddBezier(rec.Left + rec.Width - 1, rec.Top + rec.Height \ 2, _
                                rec.Left + rec.Width * 2 \ 3, rec.Top + rec.Height * 13 \ 16, _
                                rec.Left + rec.Width \ 3, rec.Top + rec.Height * 11 \ 12, _
                                rec.Left + 1, rec.Top + rec.Height - 1)
                CpPath.AddArc(rec.Left - rec.Height * 3 + 4, rec.Top - rec.Height - 1, _
                                rec.Height * 3, rec.Height * 3, 18.1!, -36.2!)
                e.Graphics.FillPath(brush, CpPath)
                e.Graphics.DrawPath(pen, CpPath)

                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("OR", fnt, Brushes.Black, rec.Left + 12, _
                            rec.Top + rec.Height \ 2 - 7)
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) - 1, moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(1) - 1, moInY(1) - 2, 3, 4)
                End If
                If mbInpWarn Then
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) - 1, _
                                                moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(1) - 1, _
                                                moInY(1) - 2, 3, 4)
                End If
            ' Same outline as Or but shifted 6 pixels right, with a short flat lead-in at top and
            ' bottom.
            Case "Xor"
                Dim CpPath As New Drawing2D.GraphicsPath
                CpPath.AddLine(rec.Left + 1, rec.Top + 1, rec.Left + 7, rec.Top + 1)
                CpPath.AddBezier(rec.Left + 7, rec.Top + 1, _
                                rec.Left + (rec.Width - 6) \ 3 + 6, rec.Top + rec.Height \ 12, _
                                rec.Left + (rec.Width - 6) * 2 \ 3 + 6, _
                                rec.Top + rec.Height * 3 \ 16, rec.Left + rec.Width - 1, _
                                rec.Top + rec.Height \ 2 - 1)
                CpPath.AddBezier(rec.Left + rec.Width - 1, rec.Top + rec.Height \ 2, _
                                rec.Left + (rec.Width - 6) * 2 \ 3 + 6, _
                                rec.Top + rec.Height * 13 \ 16, _
                                rec.Left + (rec.Width - 6) \ 3 + 6, _
                                rec.Top + rec.Height * 11 \ 12, _
                                rec.Left + 7, rec.Top + rec.Height - 2)
                CpPath.AddLine(rec.Left + 7, rec.Top + rec.Height - 1, rec.Left + 1, _
                                rec.Top + rec.Height - 1)
                CpPath.AddArc(rec.Left - rec.Height * 3 + 4, rec.Top - rec.Height - 1, _
                                rec.Height * 3, rec.Height * 3, 18.1!, -36.2!)
                e.Graphics.FillPath(brush, CpPath)
                e.Graphics.DrawPath(pen, CpPath)
                ' Second arc of the same circle, 6 pixels further right (rightmost x 10), drawn as
                ' a line only. It gives the double curve on the left side.
                e.Graphics.DrawArc(pen, rec.Left - rec.Height * 3 + 10, _
                            rec.Top - rec.Height - 1, rec.Height * 3, rec.Height * 3, 18, -36)
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("XOR", fnt, Brushes.Black, rec.Left + 12, _
                            rec.Top + rec.Height \ 2 - 7)
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) - 1, moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(1) - 1, moInY(1) - 2, 3, 4)
                End If
                If mbInpWarn Then
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) - 1, _
                                                moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(1) - 1, _
                                                moInY(1) - 2, 3, 4)
                End If

            ' A triangle whose tip stops 7 pixels short of the right edge, leaving room for the
            ' small negation circle.
            Case "Not"
                Dim CpPath As New Drawing2D.GraphicsPath
                CpPath.AddLine(rec.Left + 1, rec.Top + 1, rec.Left + rec.Width - 7, _
                              rec.Top + rec.Height \ 2)
                CpPath.AddLine(rec.Left + rec.Width - 7, rec.Top + rec.Height \ 2, _
                                rec.Left + 1, rec.Top + rec.Height - 1)
                CpPath.AddLine(rec.Left + 1, rec.Top + rec.Height - 1, rec.Left + 1, _
                                rec.Top + 1)
                e.Graphics.FillPath(brush, CpPath)
                e.Graphics.DrawPath(pen, CpPath)
                e.Graphics.FillEllipse(brush, rec.Left + rec.Width - 7, _
                            rec.Top + rec.Height \ 2 - 3, 6, 6)
                e.Graphics.DrawEllipse(pen, rec.Left + rec.Width - 8, _
                            rec.Top + rec.Height \ 2 - 4, 7, 7)
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("NOT", fnt, Brushes.Black, rec.Left + 4, _
                            rec.Top + rec.Height \ 2 - 6)
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                End If
                If mbInpWarn Then
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                moInY(0) - 2, 3, 4)
                End If

            ' Trapezoid narrowing to a 16-pixel face around mid-height on the right. The element
            ' name is drawn inside it, with sign glyphs beside the inputs at y 12 and 38.
            Case "Add", "Sub", "Mult", "Div"
                Dim CpPath As New Drawing2D.GraphicsPath
                CpPath.AddLine(rec.Left + 1, rec.Top + 1, rec.Left + rec.Width - 1, _
                              rec.Top + rec.Height \ 2 - 8)
                CpPath.AddLine(rec.Left + rec.Width - 1, rec.Top + rec.Height \ 2 - 8, _
                                rec.Left + rec.Width - 1, rec.Top + rec.Height \ 2 + 8)
                CpPath.AddLine(rec.Left + rec.Width - 1, rec.Top + rec.Height \ 2 + 8, _
                                rec.Left + 1, rec.Top + rec.Height - 1)
                CpPath.AddLine(rec.Left + 1, rec.Top + rec.Height - 1, rec.Left + 1, rec.Top + 1)
                e.Graphics.FillPath(brush, CpPath)
                e.Graphics.DrawPath(pen, CpPath)
                fnt = New System.Drawing.Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString(msElement, fnt, Brushes.Black, rec.Left + 8, _
                            rec.Top + rec.Height \ 2 - 8)
                ' Add shows plus signs at both inputs. Sub shows plus then minus, Mult shows
                ' crosses at both, and Div shows a cross then a division sign made of a bar and
                ' two short dashes.
                If msElement = "Add" Then
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 12, rec.Left + 12, rec.Top + 12)
                    e.Graphics.DrawLine(pen, rec.Left + 9, rec.Top + 9, rec.Left + 9, rec.Top + 15)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 38, rec.Left + 12, rec.Top + 38)
                    e.Graphics.DrawLine(pen, rec.Left + 9, rec.Top + 35, rec.Left + 9, rec.Top + 41)

                ElseIf msElement = "Sub" Then
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 12, rec.Left + 12, rec.Top + 12)
                    e.Graphics.DrawLine(pen, rec.Left + 9, rec.Top + 9, rec.Left + 9, rec.Top + 15)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 38, rec.Left + 12, rec.Top + 38)
                ElseIf msElement = "Mult" Then
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 9, rec.Left + 12, rec.Top + 15)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 15, rec.Left + 12, rec.Top + 9)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 35, rec.Left + 12, rec.Top + 41)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 41, rec.Left + 12, rec.Top + 35)
                ElseIf msElement = "Div" Then
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 9, rec.Left + 12, rec.Top + 15)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 15, rec.Left + 12, rec.Top + 9)
                    e.Graphics.DrawLine(pen, rec.Left + 6, rec.Top + 38, rec.Left + 12, rec.Top + 38)
                    e.Graphics.DrawLine(pen, rec.Left + 8, rec.Top + 35, rec.Left + 10, rec.Top + 35)
                    e.Graphics.DrawLine(pen, rec.Left + 8, rec.Top + 41, rec.Left + 10, rec.Top + 41)
                End If
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(1) + 2, moInY(1) - 2, 3, 4)
                End If

                If mbInpWarn Then
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(1) + 2, _
                                                moInY(1) - 2, 3, 4)
                End If
            ' The outline is drawn first and the fill is inset one pixel inside it, so the fill
            ' does not cover the 2-pixel border.
            Case "Abs", "Exp", "Log", "Sqrt", "Inv"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                If msElement = "Abs" Then
                    fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                    e.Graphics.DrawString("Abs", fnt, Brushes.Black, rec.Left + 10, _
                                rec.Top + rec.Height \ 2 - 5)
                ElseIf msElement = "Inv" Then
                    fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                    e.Graphics.DrawString("Recip", fnt, Brushes.Black, rec.Left + 8, _
                                rec.Top + rec.Height \ 2 - 5)
                ElseIf msElement = "Exp" Then
                    fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                    e.Graphics.DrawString("Exp", fnt, Brushes.Black, rec.Left + 10, _
                                rec.Top + rec.Height \ 2 - 5)
                ElseIf msElement = "Log" Then
                    fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                    e.Graphics.DrawString("Ln", fnt, Brushes.Black, rec.Left + 12, _
                                rec.Top + rec.Height \ 2 - 5)
                ElseIf msElement = "Sqrt" Then
                    fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                    e.Graphics.DrawString("Sqrt", fnt, Brushes.Black, rec.Left + 10, _
                                rec.Top + rec.Height \ 2 - 5)
                End If
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                End If
                If mbInpWarn Then
                    e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                moInY(0) - 2, 3, 4)
                End If

            Case "If"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                ' The "If" caption and the chosen operator use the larger font. The smaller font
                ' that follows is used for the side values.
                e.Graphics.DrawString("If", fnt, Brushes.Black, rec.Left + 8, cmbA.Top)
                e.Graphics.DrawString(cmbB.Text, fnt, Brushes.Black, cmbB.Left + 8, cmbB.Top + 2)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                If Not mbSelected Then
                    pen.Width = 1
                    e.Graphics.FillRectangle(Brushes.PowderBlue, cmbA.Left + 1, cmbA.Top + 1, _
                                                            cmbA.Width + 28, cmbA.Height - 1)
                    e.Graphics.DrawRectangle(pen, cmbA.Left, cmbA.Top, cmbA.Width + 29, cmbA.Height)
                    e.Graphics.FillRectangle(Brushes.PowderBlue, cmbC.Left + 1, cmbC.Top + 1, _
                                                            cmbC.Width + 28, cmbC.Height - 1)
                    e.Graphics.DrawRectangle(pen, cmbC.Left, cmbC.Top, cmbC.Width + 29, cmbC.Height)
                    e.Graphics.DrawString(cmbA.Text + lblA.Text, fnt, Brushes.Black, _
                                            cmbA.Left + 2, cmbA.Top + 2)
                    e.Graphics.DrawString(cmbC.Text + lblB.Text, _
                                fnt, Brushes.Black, cmbC.Left + 2, cmbC.Top + 2)

                    If mbPointsOn Then
                        e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    End If
                Else
                    With cmbA
                        If lblA.Visible Then
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top, _
                                .Left + .Width + lblA.Width, .Top)
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top + .Height - 1, _
                                    .Left + .Width + lblA.Width, .Top + .Height - 1)
                        End If
                    End With
                    With cmbC
                        If lblB.Visible Then
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top, _
                                .Left + .Width + lblB.Width, .Top)
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top + .Height - 1, _
                                    .Left + .Width + lblB.Width, .Top + .Height - 1)
                        End If
                    End With

                End If

            Case "Set"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Set", fnt, Brushes.Black, rec.Left + 20, rec.Top + 2)
                fnt.Dispose()

                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("True:", fnt, Brushes.Black, rec.Left + 2, cmbA.Top + 2)
                e.Graphics.DrawString("False:", fnt, Brushes.Black, rec.Left + 2, cmbC.Top + 2)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                ' The fake boxes here are two pixels narrower than If's (+26/+27 instead of
                ' +28/+29) to fit this layout.
                If Not mbSelected Then
                    pen.Width = 1
                    e.Graphics.FillRectangle(Brushes.PowderBlue, cmbA.Left + 1, cmbA.Top + 1, _
                                                            cmbA.Width + 26, cmbA.Height - 1)
                    e.Graphics.DrawRectangle(pen, cmbA.Left, cmbA.Top, cmbA.Width + 27, cmbA.Height)
                    e.Graphics.FillRectangle(Brushes.PowderBlue, cmbC.Left + 1, cmbC.Top + 1, _
                                                            cmbC.Width + 26, cmbC.Height - 1)
                    e.Graphics.DrawRectangle(pen, cmbC.Left, cmbC.Top, cmbC.Width + 27, cmbC.Height)
                    e.Graphics.DrawString(cmbA.Text + lblA.Text, fnt, Brushes.Black, _
                                            cmbA.Left + 1, cmbA.Top + 2)
                    e.Graphics.DrawString(cmbC.Text + lblB.Text, _
                                fnt, Brushes.Black, cmbC.Left + 1, cmbC.Top + 2)
                    If mbPointsOn Then
                        e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                        e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                    End If
                    ' The input warning is drawn only when not selected, unlike the logic gates,
                    ' which draw it in both states.
                    If mbInpWarn Then
                        e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                    moInY(0) - 2, 3, 4)
                    End If
                Else
                    With cmbA
                        If lblA.Visible Then
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top, _
                                .Left + .Width + lblA.Width, .Top)
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top + .Height - 1, _
                                    .Left + .Width + lblA.Width, .Top + .Height - 1)
                        End If
                    End With
                    With cmbC
                        If lblB.Visible Then
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top, _
                                .Left + .Width + lblB.Width, .Top)
                            e.Graphics.DrawLine(Pens.CornflowerBlue, .Left + .Width, .Top + .Height - 1, _
                                    .Left + .Width + lblB.Width, .Top + .Height - 1)
                        End If
                    End With

                End If

            Case "PWM"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("PWM Wave", fnt, Brushes.Black, rec.Left + 4, _
                                            rec.Top + 4)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 10, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("(min)", fnt, Brushes.Black, rec.Left + 6, _
                            txtA.Top + 10)
                e.Graphics.DrawString("(min)", fnt, Brushes.Black, rec.Left + 6, _
                            txtB.Top + 10)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Per.", fnt, Brushes.Black, rec.Left + 4, _
                                txtA.Top)
                e.Graphics.DrawString("Duty", fnt, Brushes.Black, rec.Left + 4, _
                            txtB.Top)
                ' Only the output marker is drawn, since PWM has no input points.
                If Not mbSelected Then
                    pen.Width = 1
                    e.Graphics.FillRectangle(Brushes.PowderBlue, txtA.Left + 1, txtA.Top + 1, _
                                                            txtA.Width - 2, txtA.Height - 1)
                    e.Graphics.DrawRectangle(pen, txtA.Left, txtA.Top, txtA.Width - 1, txtA.Height)
                    e.Graphics.FillRectangle(Brushes.PowderBlue, txtB.Left + 1, txtB.Top + 1, _
                                                            txtB.Width - 2, txtB.Height - 1)
                    e.Graphics.DrawRectangle(pen, txtB.Left, txtB.Top, txtB.Width - 1, txtB.Height)
                    e.Graphics.DrawString(txtA.Text, fnt, Brushes.Black, _
                                            txtA.Left + 4, txtA.Top + 2)
                    e.Graphics.DrawString(txtB.Text, _
                                fnt, Brushes.Black, txtB.Left + 4, txtB.Top + 2)

                    If mbPointsOn Then
                        e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    End If
                End If
            ' Drawn the same whether selected or not: four input captions, the output caption F
            ' and a small inner box.
            Case "VB"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Function", fnt, Brushes.Black, _
                            rec.Left + 24, rec.Top + 4)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("X1", fnt, Brushes.Black, rec.Left + 4, _
                            rec.Top + 2)
                e.Graphics.DrawString("X2", fnt, Brushes.Black, rec.Left + 4, _
                            rec.Top + 20)
                e.Graphics.DrawString("X3", fnt, Brushes.Black, rec.Left + 4, _
                            rec.Top + 38)
                e.Graphics.DrawString("X4", fnt, Brushes.Black, rec.Left + 4, _
                            rec.Top + 56)
                e.Graphics.DrawString("F", fnt, Brushes.Black, rec.Left + rec.Width - 12, _
                            rec.Top + 29)
                ' Pen width drops to 1 for the inner details after the 2-pixel outline.
                pen.Width = 1
                e.Graphics.DrawRectangle(pen, rec.Left + 24, rec.Top + 24, 60, 40)
                e.Graphics.FillRectangle(Brushes.PowderBlue, rec.Left + 25, rec.Top + 25, _
                                59, 39)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Sub", fnt, Brushes.Black, rec.Left + 28, _
                        rec.Top + 28)
                e.Graphics.DrawString("End", fnt, Brushes.Black, rec.Left + 28, _
                        rec.Top + 48)
                e.Graphics.DrawLine(pen, rec.Left + 30, rec.Top + 40, rec.Left + 50, _
                            rec.Top + 40)
                e.Graphics.DrawLine(pen, rec.Left + 30, rec.Top + 46, rec.Left + 50, _
                            rec.Top + 46)
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(1) + 2, moInY(1) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(2) + 2, moInY(2) - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(3) + 2, moInY(3) - 2, 3, 4)
                End If
            ' A trigger caption at the input and a small ramp sketch in an inner box. There is no
            ' editor to imitate.
            Case "TimePro"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Time Profile", fnt, Brushes.Black, _
                            rec.Left + 10, rec.Top + 6)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Trg", fnt, Brushes.Black, rec.Left + 2, _
                            rec.Top + rec.Height \ 2 - 7)
                pen.Width = 1
                e.Graphics.DrawRectangle(pen, rec.Left + 24, rec.Top + 24, 60, 40)
                e.Graphics.FillRectangle(Brushes.PowderBlue, rec.Left + 25, rec.Top + 25, _
                                59, 39)
                e.Graphics.DrawLine(pen, rec.Left + 32, rec.Top + 60, rec.Left + 43, rec.Top + 60)
                e.Graphics.DrawLine(pen, rec.Left + 43, rec.Top + 60, rec.Left + 80, rec.Top + 30)
                If mbPointsOn Then
                    e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                    e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                End If

            Case "Limit"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Limit", fnt, Brushes.Black, rec.Left + 16, _
                            rec.Top + 4)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("High", fnt, Brushes.Black, rec.Left + 4, _
                            txtA.Top + 4)
                e.Graphics.DrawString("Low", fnt, Brushes.Black, rec.Left + 4, _
                            txtB.Top + 4)
                ' Limit's fake boxes are one pixel shorter than PWM's, matching the Height - 1
                ' outline.
                If Not mbSelected Then
                    pen.Width = 1
                    e.Graphics.FillRectangle(Brushes.PowderBlue, txtA.Left + 1, txtA.Top + 1, _
                                                            txtA.Width - 2, txtA.Height - 1)
                    e.Graphics.DrawRectangle(pen, txtA.Left, txtA.Top, txtA.Width - 1, _
                                                txtA.Height - 1)
                    e.Graphics.FillRectangle(Brushes.PowderBlue, txtB.Left + 1, txtB.Top + 1, _
                                                            txtB.Width - 2, txtB.Height - 1)
                    e.Graphics.DrawRectangle(pen, txtB.Left, txtB.Top, txtB.Width - 1, _
                                                txtB.Height - 1)
                    e.Graphics.DrawString(txtA.Text, fnt, Brushes.Black, _
                                            txtA.Left + 4, txtA.Top + 2)
                    e.Graphics.DrawString(txtB.Text, _
                                fnt, Brushes.Black, txtB.Left + 4, txtB.Top + 2)

                    If mbPointsOn Then
                        e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                        e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                    End If
                    If mbInpWarn Then
                        e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                    moInY(0) - 2, 3, 4)
                    End If
                End If
            Case "Total"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Totalizer", fnt, Brushes.Black, rec.Left + 8, _
                            rec.Top + 2)
                fnt.Dispose()
                fnt = New System.Drawing.Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)
                ' Captions sit beside the two input points at y 24 and 48 set by SetupProgElement.
                e.Graphics.DrawString("In", fnt, Brushes.Black, rec.Left + 6, _
                            rec.Top + 17)
                e.Graphics.DrawString("Clr", fnt, Brushes.Black, rec.Left + 6, _
                            rec.Top + 42)
                e.Graphics.DrawString("Gain / min", fnt, Brushes.Black, rec.Left + 32, _
                            txtA.Top - 14)
                If Not mbSelected Then
                    pen.Width = 1
                    e.Graphics.FillRectangle(Brushes.PowderBlue, txtA.Left + 1, txtA.Top + 1, _
                                                            txtA.Width - 2, txtA.Height - 2)
                    e.Graphics.DrawRectangle(pen, txtA.Left, txtA.Top, txtA.Width - 1, _
                                                txtA.Height - 1)
                    e.Graphics.DrawString(txtA.Text, fnt, Brushes.Black, _
                                            txtA.Left + 4, txtA.Top + 2)

                    If mbPointsOn Then
                        e.Graphics.FillRectangle(Brushes.Black, moOutX - 4, moOutY - 2, 3, 4)
                        e.Graphics.FillRectangle(Brushes.Black, moInX(0) + 2, moInY(0) - 2, 3, 4)
                        e.Graphics.FillRectangle(Brushes.Black, moInX(1) + 2, moInY(1) - 2, 3, 4)
                    End If
                    If mbInpWarn Then
                        e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(0) + 2, _
                                                    moInY(0) - 2, 3, 4)
                        e.Graphics.FillRectangle(Brushes.DarkOrange, moInX(1) + 2, _
                                                    moInY(1) - 2, 3, 4)
                    End If
                End If
            ' Eight-sided outline with 8-pixel cut corners.
            Case "Label"
                Dim CpPath As New Drawing2D.GraphicsPath
                CpPath.AddLine(rec.Left + 8, rec.Top + 1, rec.Left + rec.Width - 9, rec.Top + 1)
                CpPath.AddLine(rec.Left + rec.Width - 9, rec.Top + 1, rec.Left + rec.Width - 1, _
                    rec.Top + 9)
                CpPath.AddLine(rec.Left + rec.Width - 1, rec.Top + 9, rec.Left + rec.Width - 1, _
                    rec.Top + rec.Height - 9)
                CpPath.AddLine(rec.Left + rec.Width - 1, rec.Top + rec.Height - 9, _
                    rec.Left + rec.Width - 9, rec.Top + rec.Height - 1)
                CpPath.AddLine(rec.Left + rec.Width - 9, rec.Top + rec.Height - 1, _
                    rec.Left + 8, rec.Top + rec.Height - 1)
                CpPath.AddLine(rec.Left + 8, rec.Top + rec.Height - 1, rec.Left + 1, _
                    rec.Top + rec.Height - 8)
                CpPath.AddLine(rec.Left + 1, rec.Top + rec.Height - 8, rec.Left + 1, rec.Top + 8)
                CpPath.AddLine(rec.Left + 1, rec.Top + 8, rec.Left + 8, rec.Top + 1)
                e.Graphics.FillPath(brush, CpPath)
                e.Graphics.DrawPath(pen, CpPath)
                ' The text is painted only when not selected, because selection shows txtA over
                ' the body instead.
                If Not Selected Then
                    fnt = New System.Drawing.Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
                    e.Graphics.DrawString(msProgText, fnt, Brushes.Black, rec.Left + 8, _
                                rec.Top + rec.Height \ 2 - 8)
                End If
            ' Only the header is painted; the text box set up in SetupProgElement covers the rest
            ' of the body.
            Case "Comment"
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 2, _
                                            rec.Height - 2)
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                fnt = New System.Drawing.Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
                e.Graphics.DrawString("Comment Box", fnt, Brushes.Black, rec.Left + 10, _
                            rec.Top + 2)
            Case Else
                e.Graphics.FillRectangle(brush, rec.Left + 2, rec.Top + 2, rec.Width - 4, _
                                            rec.Height - 4)
                e.Graphics.DrawRectangle(pen, rec.Left + 1, rec.Top + 1, rec.Width - 3, _
                                            rec.Height - 3)
        End Select

        ' fnt stays Nothing for element types that draw no text, such as unknown types. Several
        ' branches replace it and dispose the earlier font along the way, and this disposes the
        ' last one.
        If Not fnt Is Nothing Then
            fnt.Dispose()
        End If
        pen.Dispose()
        ' For setpoint-type elements this disposes the status-colour brush, because the original
        ' grey brush was disposed when it was replaced.
        brush.Dispose()
    End Sub

    Public Sub ShowSizers()
        '   The sizers have two modes, on and off.  In the on mode, the
        '   object can be repositioned.  This puts it in the on mode.
        '   Note that it also waits for a click on the object to move it
        '   to the front.  A dragging therefore has a click before it
        If Not moSizers Is Nothing Then
            ' Set only when a sizer exists, so SizersOn reports True only when sizers were
            ' actually shown.
            mbSizersOn = True
            moSizers.ShowSizersNoMove(Me)
        End If
    End Sub

    Public Sub HideSizers()
        '   The sizers have two modes, on and off.  In the on mode, the
        '   object can be repositioned.  This puts it in the off mode.
        If Not moSizers Is Nothing Then
            mbSizersOn = False
            moSizers.HideSizers()
        End If
    End Sub

    ReadOnly Property SizersOn() As Boolean
        Get
            Return mbSizersOn
        End Get
    End Property

#End Region

#Region "Child Mouse Click methods"
    ''' <summary>
    ''' The combo is widened to 90 while its list is open so longer aliases can be read.
    ''' </summary>
    Private Sub cmbA_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbA.DropDown
        cmbA.Width = 90
    End Sub

    ''' <summary>
    ''' Setpoint-type elements go back to their 77-pixel layout. The others narrow to 50, move focus
    ''' to the spinner and set cmbChg, so the next TextChanged only refreshes the editors instead of
    ''' checking the picked alias as a number.
    ''' </summary>
    Private Sub cmbA_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbA.DropDownClosed
        If msElement = "SetPt" Or msElement = "PGain" Or msElement = "IGain" Or msElement = "Mode" Then
            cmbA.Width = 77
        Else
            cmbA.Width = 50
            spinA.Focus()
            cmbChg = True
        End If
    End Sub

    ''' <summary>
    ''' An arrow cursor over the combo boxes signals normal editing. Leaving them restores the move
    ''' cursor used on the element body.
    ''' </summary>
    Private Sub cmbA_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbA.MouseEnter
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub cmbA_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbA.MouseLeave
        Me.Cursor = Cursors.SizeAll
    End Sub

    Private Sub cmbB_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbB.MouseEnter
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub cmbC_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbC.DropDown
        cmbC.Width = 90
    End Sub

    ''' <summary>
    ''' Same width and focus handling for the second side, using spinB.
    ''' </summary>
    Private Sub cmbC_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbC.DropDownClosed
        cmbC.Width = 50
        spinB.Focus()
        cmbChg = True
    End Sub

    Private Sub cmbC_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbC.MouseEnter
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub cmbC_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbC.MouseLeave
        Me.Cursor = Cursors.SizeAll
    End Sub

    Private Sub cmbB_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbB.MouseLeave
        Me.Cursor = Cursors.SizeAll
    End Sub

#End Region

#Region "Child Text Change methods"
    ' Mono raises no TextChanged when an item of a DropDownList is picked, so for these elements
    ' the pick itself marks the loop as changed.
    Private Sub cmbA_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbA.SelectionChangeCommitted
        If msElement = "SetPt" Or msElement = "PGain" Or msElement = "IGain" Or msElement = "Mode" Then mbDirty = True
    End Sub

    ''' <summary>
    ''' The selected index is recorded before any early exit, so later code always sees the latest
    ''' value. Setpoint-type elements stop after marking the element dirty, since their list-only
    ''' combo needs no constant checks.
    ''' </summary>
    Private Sub cmbA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbA.TextChanged
        miIndexA = cmbA.SelectedIndex
        mbDirty = True
        If msElement = "SetPt" Or msElement = "PGain" Or msElement = "IGain" Or msElement = "Mode" Then
            Exit Sub
        End If

        ' A text change caused by a list pick or by FillEditFields only refreshes the editors once
        ' and then clears the flag.
        If cmbChg Then
            ShowControls(0)
            cmbChg = False
            Exit Sub
        End If

        ' A lone minus sign is turned into "-0" with the caret after the zero. Typing "-" then "5"
        ' therefore gives "-05", which passes the numeric check instead of failing at the "-"
        ' step.
        If cmbA.Text = "-" Then
            cmbA.Text = "-0"
            cmbA.SelectionStart = 2
            cmbA.SelectionLength = 0
        End If
        ' Typed text must be empty or numeric. Clearing rejected text fires this handler again
        ' with "", which takes the other branch. Accepted text sets miIndexA to -1, so it is
        ' treated as a constant.
        If Not IsThisNumeric(cmbA.Text) And Not cmbA.Text = "" Then
            MsgBox("Select an item from the list or enter a numeric constant.", _
                                MsgBoxStyle.OkOnly, "MellaVia Program Editor")
            cmbA.Text = ""
        Else
            miIndexA = -1
            ShowControls(0)
        End If
    End Sub

    ''' <summary>
    ''' Rejects any comma before calling IsNumeric, which may accept grouped text such as 1,000
    ''' under the current culture.
    ''' </summary>
    Private Function IsThisNumeric(ByVal Value As String) As Boolean
        If InStr(Value, ",") <> 0 Then Return False
        Return IsNumeric(Value)
    End Function

    Private Sub cmbC_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbC.TextChanged
        mbDirty = True
        miIndexC = cmbC.SelectedIndex
        ' Unlike cmbA, empty text also takes the refresh-only path here.
        If cmbChg Or cmbC.Text = "" Then
            ShowControls(1)
            cmbChg = False
            Exit Sub
        End If

        If cmbC.Text = "-" Then
            cmbC.Text = "-0"
            cmbC.SelectionStart = 2
            cmbC.SelectionLength = 0
        End If
        If Not IsThisNumeric(cmbC.Text) And Not cmbC.Text = "" Then
            MsgBox("Select an item from the list or enter a numeric constant.", _
                                MsgBoxStyle.OkOnly, "MellaVia Program Editor")
            cmbC.Text = ""
        Else
            miIndexC = -1
            ShowControls(1)
        End If
    End Sub

    ''' <summary>
    ''' Wraps the spinner through 0, 1 and 2, which ShowControls shows as .P, .S and .O. For
    ''' example, stepping up from 2 gives 3, which is set back to 0. The flag stops that
    ''' reassignment from re-entering the handler.
    ''' </summary>
    Private Sub spinA_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles spinA.ValueChanged
        If mbSpinFlag Then Exit Sub
        mbDirty = True
        mbSpinFlag = True 'Prevents infinite loop
        If spinA.Value >= 3 Then
            spinA.Value = 0
        ElseIf spinA.Value < 0 Then
            spinA.Value = 2
        End If
        ShowControls(0)
        mbSpinFlag = False
    End Sub

    Private Sub spinB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles spinB.ValueChanged
        If mbSpinFlag Then Exit Sub
        mbDirty = True
        mbSpinFlag = True 'Prevents infinite loop
        If spinB.Value >= 3 Then
            spinB.Value = 0
        ElseIf spinB.Value < 0 Then
            spinB.Value = 2
        End If
        ShowControls(1)
        mbSpinFlag = False
    End Sub

    ''' <summary>
    ''' With index 0 it handles the first side (cmbA, lblA, spinA), and with index 1 the second
    ''' (cmbC, lblB, spinB). When not selected, all of that side's editors are hidden. An index
    ''' below 2 (EFT, Constant or a typed constant) hides the spinner and clears the suffix; a loop
    ''' shows the spinner and the suffix matching its value. A repaint always follows.
    ''' </summary>
    Private Sub ShowControls(ByVal Index As Integer)
        '   This subroutine makes the appropriate object controls
        '   (combo box and spin control) visible to the user.

        If Index = 0 Then
            'If it is not selected then hide the controls
            If Not mbSelected Then
                spinA.Visible = False
                lblA.Visible = False
                cmbA.Visible = False
            Else
                cmbA.Visible = True
                If miIndexA < 2 Then
                    lblA.Text = ""
                    spinA.Visible = False
                Else
                    Select Case spinA.Value
                        Case 1
                            lblA.Text = ".S"
                        Case 2
                            lblA.Text = ".O"
                        Case Else
                            lblA.Text = ".P"
                    End Select
                    lblA.Visible = True
                    spinA.Visible = True
                End If
            End If
        ElseIf Index = 1 Then
            'If it is not selected then hide the controls
            If Not mbSelected Then
                spinB.Visible = False
                lblB.Visible = False
                cmbC.Visible = False
            Else
                cmbC.Visible = True
                If miIndexC < 2 Then
                    lblB.Text = ""
                    spinB.Visible = False
                Else
                    Select Case spinB.Value
                        Case 1
                            lblB.Text = ".S"
                        Case 2
                            lblB.Text = ".O"
                        Case Else
                            lblB.Text = ".P"
                    End Select
                    lblB.Visible = True
                    spinB.Visible = True
                End If
            End If
        End If
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Loads one side's editors from the stored loop ID and parameter, raising cmbChg and
    ''' mbSpinFlag while doing so to keep the change handlers from validating or wrapping. The
    ''' handlers still set mbDirty, which is why both constructors clear it afterwards.
    ''' </summary>
    Private Sub FillEditFields(ByVal Index As Integer)
        '   The Index parameter indicates which object is to be edited here,
        '   either the object connected to cmbA and lblA or the object connected
        '   to cmbC and lblB

        Dim lngLoopID As Object = Nothing
        Dim blnMatch As Boolean
        Dim rows() As DataRow
        Dim SubTable As DataTable
        Dim i As Integer
        Dim Param As String
        Dim [Alias] As String = ""
        Dim iVal As Integer

        '   Set variables depending on the object to be edited
        If Index = 0 Then
            lngLoopID = moLoopID1
            Param = msParam1
        Else
            lngLoopID = moLoopID2
            Param = msParam2
        End If

        '   First, get the loop alias from the LpsTab table
        If Not lngLoopID Is Nothing Then
            SubTable = moParent.GetLoopsTable
            If Not SubTable Is Nothing Then
                rows = SubTable.Select("LoopID = '" & _
                                CInt(lngLoopID) & "'")
                If rows.Length > 0 Then
                    [Alias] = CStr(rows(0).Item("AliasName"))
                End If
            End If
            ' The stored parameter maps to suffix and spinner value: "Output" gives .O and 2, "SP"
            ' gives .S and 1, anything else gives .P and 0. For example, a loop with msParam1 "SP"
            ' gets lblA ".S" and spinA 1.
            If Param = "Output" Then
                Param = ".O"
                iVal = 2
            ElseIf Param = "SP" Then
                Param = ".S"
                iVal = 1
            Else
                Param = ".P"
                iVal = 0
            End If
        Else
            '   If there is no loop, then it's a constant
            iVal = 0
            ' With no loop, the parameter text is shown as the constant. It is kept only if it is
            ' numeric or "EFT"; any other text is shown blank.
            [Alias] = Param
            Param = ""
            If Not IsNumeric([Alias]) And Not [Alias] = "EFT" Then
                [Alias] = ""
            End If
        End If

        '   Procedure for first object
        cmbChg = True
        mbSpinFlag = True
        blnMatch = False
        If Index = 0 Then
            For i = 0 To cmbA.Items.Count - 1
                ' Selecting a matching item fires cmbA_TextChanged, which records the index in
                ' miIndexA before cmbChg makes it return. A loop alias therefore leaves miIndexA
                ' at 2 or more for SaveEdits.
                If cmbA.Items(i) = [Alias] Then
                    cmbA.SelectedIndex = i
                    blnMatch = True
                    Exit For
                End If
            Next
            If Not blnMatch Then
                ' With no list match, such as a typed constant like 2.5, the text is set directly
                ' and the selected index stays -1.
                cmbA.Text = [Alias]
            End If
            lblA.Text = Param
            spinA.Value = iVal
        Else
            For i = 0 To cmbC.Items.Count - 1
                If cmbC.Items(i) = [Alias] Then
                    cmbC.SelectedIndex = i
                    blnMatch = True
                    Exit For
                End If
            Next
            If Not blnMatch Then
                cmbC.Text = [Alias]
            End If
            lblB.Text = Param
            spinB.Value = iVal
        End If
        mbSpinFlag = False
        cmbChg = False
    End Sub

    Private Sub SaveEdits(ByVal Index As Integer)
        '   The order of the next two If statements is critical, because
        '   SaveEdits is called when Selected = False (e.g., when one element
        '   is selected and another clicked).  The selection procedure changes
        '   fields, which changes the value of miIndexA (used below).

        If Index = 0 Then
            ' An index above 1 means a loop alias: its ID is looked up and the suffix becomes the
            ' stored parameter (.S gives "SP", .O gives "Output", anything else "PV"). Otherwise
            ' the side is a constant or EFT and the loop ID is cleared.
            If miIndexA > 1 Then
                moLoopID1 = LoopIDFromAliasName(cmbA.Text)
                If lblA.Text = ".S" Then
                    msParam1 = "SP"
                ElseIf lblA.Text = ".O" Then
                    msParam1 = "Output"
                Else : msParam1 = "PV"
                End If
            Else
                ' Picking "Constant" without typing a value stores the number 0 and shows it in
                ' the combo.
                If cmbA.Text = "Constant" Then
                    cmbA.Text = "0"
                    msParam1 = "0"
                    moLoopID1 = Nothing
                Else
                    msParam1 = cmbA.Text
                    moLoopID1 = Nothing
                End If
            End If
        Else
            If miIndexC > 1 Then
                moLoopID2 = LoopIDFromAliasName(cmbC.Text)
                If lblB.Text = ".S" Then
                    msParam2 = "SP"
                ElseIf lblB.Text = ".O" Then
                    msParam2 = "Output"
                Else : msParam2 = "PV"
                End If
            Else
                If cmbC.Text = "Constant" Then
                    cmbC.Text = "0"
                    msParam2 = "0"
                    moLoopID2 = Nothing
                Else
                    msParam2 = cmbC.Text
                    moLoopID2 = Nothing
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Single quotes in the alias are doubled so the filter expression stays valid for an alias
    ''' containing an apostrophe. It returns the first matching LoopID, or Nothing when there is no
    ''' match or no loops table.
    ''' </summary>
    Private Function LoopIDFromAliasName(ByVal Name As String) As Object
        Dim rows() As DataRow
        Dim SubTable As DataTable
        SubTable = moParent.GetLoopsTable
        If Not SubTable Is Nothing Then
            rows = SubTable.Select("AliasName = '" & Replace(Name, "'", "''") & "'")
            If rows.Length > 0 Then
                Return rows(0).Item("LoopID")
            Else : Return Nothing
            End If
        Else : Return Nothing
        End If
    End Function

    Private Function AliasNameFromLoopID(ByVal ID As Integer) As Object
        Dim rows() As DataRow
        Dim SubTable As DataTable
        SubTable = moParent.GetLoopsTable
        If Not SubTable Is Nothing Then
            ' The ID is numeric, so the filter compares it unquoted. It returns the first alias
            ' found or Nothing.
            rows = SubTable.Select("LoopID = " & ID)
            If rows.Length > 0 Then
                Return rows(0).Item("AliasName")
            Else : Return Nothing
            End If
        Else : Return Nothing
        End If
    End Function

    Private Sub cmbB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbB.TextChanged
        ' Any operator change marks the element dirty. The Selected setter reads the operator into
        ' msProgText on deselect.
        mbDirty = True
    End Sub

    Private Sub txtA_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtA.Click
        '   This procedure handles clicking a textbox that is in the
        '   read-only state (since there is no way for the parent to
        '   tell that it has been clicked).  The click is passed
        '   to the parent 
        If msElement = "Comment" And txtA.ReadOnly = True Then
            ' Down is raised before up so the receiver sees the same order as for a click on the
            ' element body.
            RaiseEvent ChildMouseDown(Me, CType(e, MouseEventArgs))
            RaiseEvent ChildMouseUp(Me, CType(e, MouseEventArgs))
        End If
    End Sub

    Private Sub txtA_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtA.LostFocus
        ' For Limit the high value must be strictly greater than the low. The check runs only when
        ' both boxes hold numbers, so a blank box is left alone. For example, high 50 and low 50
        ' clears the high box, shows the message and returns focus there.
        If msElement = "Limit" Then
            If IsThisNumeric(txtA.Text) And IsThisNumeric(txtB.Text) Then
                If CSng(txtA.Text) <= CSng(txtB.Text) Then
                    txtA.Text = ""
                    MsgBox("The high limit must be greater than the low limit.", _
                        MsgBoxStyle.OkOnly, "MellaVia Program Editor")
                    txtA.Focus()
                End If
            End If
        End If
    End Sub

    Private Sub txtA_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtA.TextChanged
        mbDirty = True
        ' Label and Comment accept any text, and UserLp accepts any alias name. Every other type
        ' that uses txtA must hold a number or nothing.
        If msElement = "Label" Or msElement = "Comment" Then
            Exit Sub
        End If
        If msElement <> "UserLp" Then 'U-Loop does not look for numeric
            If Not IsThisNumeric(txtA.Text) And Not txtA.Text = "" Then
                MsgBox("This value must be a numeric constant.", _
                                    MsgBoxStyle.OkOnly, "MellaVia Program Editor")
                ' Clearing the rejected text fires this handler again with "", which passes the
                ' check.
                txtA.Text = ""
                Exit Sub
            End If
        End If
    End Sub

    Private Sub txtB_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtB.LostFocus
        ' Same rule as txtA_LostFocus, but the low value is the one cleared and refocused.
        If msElement = "Limit" Then
            If IsThisNumeric(txtA.Text) And IsThisNumeric(txtB.Text) Then
                If CSng(txtA.Text) <= CSng(txtB.Text) Then
                    txtB.Text = ""
                    MsgBox("The high limit must be greater than the low limit.", _
                        MsgBoxStyle.OkOnly, "MellaVia Program Editor")
                    txtB.Focus()
                End If
            End If
        End If
    End Sub

    Private Sub txtB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtB.TextChanged
        mbDirty = True
        ' txtB is only used for the numeric second values of PWM and Limit, so it is always
        ' checked, with no element test.
        If Not IsThisNumeric(txtB.Text) And Not txtB.Text = "" Then
            MsgBox("This value must be a numeric constant.", _
                                MsgBoxStyle.OkOnly, "MellaVia Program Editor")
            txtB.Text = ""
            Exit Sub
        End If
    End Sub

    Private Sub FillUserLoop(ByVal txt As TextBox)
        '   For the user loop element only.  This function verifies that
        '   the element points to a user loop in the database and, if so,
        '   fills the text box with the loop's alias name.

        If Not moLoopID1 Is Nothing Then
            ' Looks up the bound loop by ID. When there is no loop ID, no loops table or no
            ' matching row, the box is emptied and its ReadOnly setting is not touched.
            Dim rows() As DataRow
            Dim SubTable As DataTable
            SubTable = moParent.GetLoopsTable
            If Not SubTable Is Nothing Then
                rows = SubTable.Select("LoopID = '" & _
                                CInt(moLoopID1) & "'")
                If rows.Length > 0 Then
                    txt.Text = CStr(rows(0).Item("AliasName"))
                    ' The box follows the parent's read-only mode, and it is forced read-only when
                    ' the parent's DBType is "Batch" and its type is Batch_VB.
                    txt.ReadOnly = moParent.ReadOnlyMode
                    If moParent.DBType = "Batch" And moParent.GetMellaViaType = GlobalVariables.GlobalVar.Type.Batch_VB Then
                        txt.ReadOnly = True
                    End If
                Else : txt.Text = ""
                End If
            Else : txt.Text = ""
            End If
        Else : txt.Text = ""
        End If
    End Sub
#End Region

End Class
