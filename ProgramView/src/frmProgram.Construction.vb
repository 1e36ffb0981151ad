' Sets up the program-editing form and its data source. Each of the four constructors stores the
' database name and type, the error log and the program ID, plus an optional view name and
' GlobalVar, then calls InitializeProgramFormControls and logs creation. Initialization picks the
' source by database type: "Batch" reads the named database, and any other type resolves a recipe
' ID, reads the recipe database and goes read-only if the recipe is in use. It then reads the
' program's view name, builds the block, link and toolbox button collections, sets the title and
' starts Timer1. GetLoopsTable repeats the same source choice and uses the miRecipeID set during
' initialization.
Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

#Region " Private Class parameter Declarations "
    'Added to implement GCM system commands from Bio screen

    Private mbReadProg As Boolean = False
    ''' <summary>
    ''' Set True only for a Batch database when a BioSetup session has security enabled, and
    ''' btnUnlock is shown in that case.
    ''' </summary>
    Private mbLocked As Boolean = False
    ''' <summary>
    ''' True only from the constructors taking DefName, so a stored ProgramViewName never overwrites
    ''' the name passed in.
    ''' </summary>
    Private mbNewForm As Boolean = False
    ''' <summary>
    ''' Set together with disabling ToolStrip1 when the recipe is reported in use.
    ''' </summary>
    Private mbReadOnly As Boolean = False
    Private mbRecipeInUse As Boolean = False
    Private mbBatchEnded As Boolean = False
    Private mbDecEFT As Boolean = False
    Private mbToolButtonChecked As Boolean = False
    Private mbDrawLineChecked As Boolean = False
    Private mbDrawing As Boolean = False
    Private mbDragging As Boolean = False
    Private mbMoved As Boolean = False
    Private mbMouseDown As Boolean = False
    Private mbSizerMoved As Boolean = False

    Private miLinkStartID As Integer = -1
    Private miCtrlWidth As Integer = 0
    Private miCtrlHeight As Integer = 0
    Private mbShift As Boolean = False
    ''' <summary>
    ''' Raised at the end of initialization, just before Timer1 is enabled.
    ''' </summary>
    Private mbReadCfg As Boolean = False
    Private miTimerCount As Integer = 0
    Private mbHScrollFocus As Boolean = False
    Private mbVScrollFocus As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so its events can be bound with Handles clauses.
    ''' </summary>
    Private WithEvents PD As System.Drawing.Printing.PrintDocument
#End Region

    ''' <summary>
    ''' InitializeComponent has to run first because initialization touches designer controls such
    ''' as btnUnlock and ToolStrip1. This overload does not assign moGV, so the BioSetup security
    ''' check is not reached from here.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal DBType As String, _
            ByVal ProgramID As Integer, ByVal ErrLog As JalbeLia.JalbeLia)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        miProgramID = ProgramID
        mbReadProg = True
        InitializeProgramFormControls()
        ' ErrLog may be Nothing, in which case creation is simply not logged.
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO, _
                    JalbeLia.JalbeLia.LogTargets.FILE Or _
                    JalbeLia.JalbeLia.LogTargets.EVENTLOG, _
                    "frmProgram Created")
        End If
    End Sub

    ''' <summary>
    ''' Only the reference in GV is kept in moGV. It is assigned before initialization so the
    ''' security check can read it.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal DBType As String, _
            ByVal ProgramID As Integer, ByVal ErrLog As JalbeLia.JalbeLia, ByRef GV As GlobalVariables.GlobalVar)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        moGV = GV                        'Added to implement GCM system commands from Bio screen
        miProgramID = ProgramID
        mbReadProg = True
        InitializeProgramFormControls()
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO, _
                    JalbeLia.JalbeLia.LogTargets.FILE Or _
                    JalbeLia.JalbeLia.LogTargets.EVENTLOG, _
                    "frmProgram Created")
        End If
    End Sub

    ''' <summary>
    ''' Setting mbNewForm keeps DefName as msViewName even when a stored program row exists.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal DBType As String, _
            ByVal ProgramID As Integer, ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        miProgramID = ProgramID
        msViewName = DefName
        mbNewForm = True
        mbReadProg = True
        InitializeProgramFormControls()
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO, _
                    JalbeLia.JalbeLia.LogTargets.FILE Or _
                    JalbeLia.JalbeLia.LogTargets.EVENTLOG, _
                    "frmProgram Created")
        End If
    End Sub

    ''' <summary>
    ''' Combines the DefName overload with the GV overload, and moGV is set before initialization
    ''' for the same reason.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal DBType As String, _
            ByVal ProgramID As Integer, ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String, ByRef GV As GlobalVariables.GlobalVar)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        moGV = GV                        'Added to implement GCM system commands from Bio screen
        miProgramID = ProgramID
        msViewName = DefName
        mbNewForm = True
        mbReadProg = True
        InitializeProgramFormControls()
        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO, _
                    JalbeLia.JalbeLia.LogTargets.FILE Or _
                    JalbeLia.JalbeLia.LogTargets.EVENTLOG, _
                    "frmProgram Created")
        End If
    End Sub

    Public ReadOnly Property Revision() As String
        Get
            Revision = RevisionTracking.RevisionString
        End Get
    End Property

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            ' Replaces the base class style outright with this fixed value instead of combining it
            ' with the base bits.
            cp.ClassStyle = &H208
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Any exception is logged and swallowed. A failure part way leaves only the state set before
    ''' it, for example no colButtons and a stopped timer.
    ''' </summary>
    Private Sub InitializeProgramFormControls()
        Try
            Dim bIsBioAdmin As Boolean = False

            moRightClickPt.X = 0
            moRightClickPt.Y = 0

            ' The database helper is created only once. If it is still Nothing, the method returns
            ' before the collections, the title and the timer are set up.
            If moDB Is Nothing Then moDB = New DbSetup.DatabaseSetup(moErrLog)
            If moDB Is Nothing Then Return

            ' Admin is recognized only when moGV exists, its MellaViaType is BioSetup and
            ' SecurityEnabled is True.
            If (Not moGV Is Nothing) Then
                If (moGV.MellaViaType = GlobalVariables.GlobalVar.Type.BioSetup) _
                        And moGV.SecurityEnabled = True Then
                    bIsBioAdmin = True
                End If
            End If

            Dim oDr As DataRow
            Dim aDrProgram As DataRow()
            Dim dtProgram As New DataTable
            Dim sql As DbSetup.SqlInformation

            ' This is an exact, case-sensitive match. Any other value, including an empty string,
            ' takes the recipe path.
            If msDBType = "Batch" Then
                sql = moDB.GetDb(False, dtProgram, msDBName, "Program")
                ' Batch programs have no recipe, so the ID is reset to 0.
                miRecipeID = 0
                If bIsBioAdmin Then
                    mbLocked = True
                    btnUnlock.Visible = True
                Else
                    mbLocked = False
                    btnUnlock.Visible = False
                    btnLock.Visible = False
                End If
            Else
                ' The recipe ID is resolved before the in-use check and is then used as the key
                ' for the recipe database read below.
                miRecipeID = GetRecipeID()
                mbRecipeInUse = GetRecipeInUse()

                If mbRecipeInUse Then
                    mbReadOnly = True
                    ToolStrip1.Enabled = False
                End If

                sql = moDB.GetDb(miRecipeID, dtProgram, "RecipeDatabase", "Program")
            End If

            ' The filter quotes the ID, so program 7 gives "ProgramID = '7'". Only the first
            ' matching row is used.
            aDrProgram = dtProgram.Select("ProgramID = '" & miProgramID & "'")
            If aDrProgram.Length > 0 Then
                oDr = aDrProgram(0)
                If Not mbNewForm Then msViewName = oDr("ProgramViewName")
            Else
                ' With no stored row, the current msViewName is saved. That is DefName for a new
                ' form.
                SaveProgramViewname()
            End If

            ' Both collections get a reference to this form.
            colProgCtrl = New clsPBlkCollection(Me)
            colLinks = New clsLinkCollection(Me)

            ' Insertion order fixes each button's 1-based index in the VB Collection.
            colButtons = New Collection
            colButtons.Add(btnInp)
            colButtons.Add(btnSP)
            colButtons.Add(btnUsr)
            colButtons.Add(btnPGain)
            colButtons.Add(btnIGain)
            colButtons.Add(btnMode)
            colButtons.Add(btnAdd)
            colButtons.Add(btnSub)
            colButtons.Add(btnMul)
            colButtons.Add(btnDiv)
            colButtons.Add(btnAbs)
            colButtons.Add(btnInv)
            colButtons.Add(btnExp)
            colButtons.Add(btnLog)
            colButtons.Add(btnSqrt)
            colButtons.Add(btnIf)
            colButtons.Add(btnSet)
            colButtons.Add(btnAnd)
            colButtons.Add(btnOr)
            colButtons.Add(btnNot)
            colButtons.Add(btnXor)
            colButtons.Add(btnTotal)
            colButtons.Add(btnLimit)
            colButtons.Add(btnPWM)
            colButtons.Add(btnTmPro)
            colButtons.Add(btnVB)
            colButtons.Add(btnLink)
            colButtons.Add(btnLabel)
            colButtons.Add(btnComment)
            colButtons.Add(btnPaste)

            SetFormTitle()

            ' The flag is raised before the timer starts so it is already set on the first tick.
            mbReadCfg = True
            Timer1.Enabled = True

        Catch ex As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR, _
                    JalbeLia.JalbeLia.LogTargets.FILE Or _
                    JalbeLia.JalbeLia.LogTargets.EVENTLOG, _
                    "Error in frmProgram.InitializeProgFormControls - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Has no exception handling, so database errors reach the caller. It also needs moDB to exist,
    ''' which only initialization guarantees.
    ''' </summary>
    Friend Function GetLoopsTable() As DataTable
        Dim dtLoops As New DataTable
        Dim sql As DbSetup.SqlInformation

        If msDBType = "Batch" Then
            sql = moDB.GetDb(False, dtLoops, msDBName, "Loops")
        Else
            ' For non-Batch types this reads from the recipe chosen during initialization, not the
            ' one named by msDBName.
            sql = moDB.GetDb(miRecipeID, dtLoops, "RecipeDatabase", "Loops")
        End If

        Return dtLoops
    End Function

End Class
