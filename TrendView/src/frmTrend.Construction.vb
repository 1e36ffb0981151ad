Option Strict Off
Option Explicit On
Imports System
Imports JalbeLia
Imports DatabaseSetup
Imports System.Drawing
Imports System.ComponentModel


Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region " Class Level Variables "
    Private mbReadCfg As Boolean = False
    ''' <summary>
    ''' The upper bound is 7, so each per-loop array holds eight entries, indexes 0 to 7, one per
    ''' plotted loop.
    ''' </summary>
    Private moLpBtn(7) As System.Windows.Forms.Button
    Private moPVTxt(7) As System.Windows.Forms.TextBox
    Private moSPTxt(7) As System.Windows.Forms.TextBox
    Private moOUTxt(7) As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The upper bound is 4, so there are five time-axis labels, indexes 0 to 4.
    ''' </summary>
    Private moTmLbl(4) As System.Windows.Forms.Label
    ''' <summary>
    ''' Defaults to showing setpoint and output text next to each process value.
    ''' </summary>
    Private mbShowSPOU As Boolean = True   ' DO WE WANT TO DISPLAY SP/OU TEXT
    Private miNumAxes As Integer = 1   ' Number of Y Axes to display on graph(s)
    Private miAxisMode As Integer = 0  ' 0= Single Axis for all, 1= individual axes
    Private miViewStart As Integer = 0 ' SEC FROM NOW(END TIME) WE START DISPLAYING DATA
    ''' <summary>
    ''' The default is 14400 seconds, so the initial window spans 14400 / 3600 = 4 hours back from
    ''' the end time.
    ''' </summary>
    Private miViewEnd As Integer = 14400  ' SEC FROM NOW(END TIME) WE STOP DISPLAYING DATA(Current Time)
    Private miLastGraphStart As Integer = 0   ' LastGraph Start Time
    Private miLastGraphEnd As Integer = 0     ' LastGraph End Time
    ''' <summary>
    ''' -1 matches neither axis mode 0 nor 1, so the first graph never looks like a repeat of the
    ''' previous one.
    ''' </summary>
    Private miLastAxisMode As Integer = -1    ' LastGraph Axis Mode
    Private miGraphCount As Integer = 0 ' NUMBER OF GRAPH VIEWS
    Private miViewTop As Integer = 0
    Private miViewBot As Integer = 100000
    Private mbReadMode As Boolean = False
    Private mbZoomMode As Boolean = False
    Private miReadPos As Integer = -1
    Private mdLastRefreshTime As DateTime = CType("1/1/2000", DateTime)

    Private msLpNames(7) As String
    Private msParam(7) As String
    ''' <summary>
    ''' The upper bound is 8, so this holds nine entries, one more than the per-loop arrays.
    ''' </summary>
    Private miRecordID(8) As Integer
    Private miLoopID(7) As Integer
    Private mfDispHigh(7) As Single
    Private mfDispLow(7) As Single
    Private miDispColor(7) As Color
    Private msFormat(7) As String
    Private mfCurVal(7) As Single
    Private mfSP(7) As Single
    Private mfOU(7) As Single
    Private miLastX(7) As Integer
    Private milastY(7) As Integer

    ''' <summary>
    ''' These flags and the timer counter start cleared, so a freshly built form neither
    ''' auto-scrolls nor has a pending redraw.
    ''' </summary>
    Private mbRefGraph As Boolean = False
    Private mbAutoScroll As Boolean = False
    Private mbLoopChanged As Boolean = False
    Private miTimerCount As Integer = 0
    Private mbNewForm As Boolean = False
    Private mbReadOnly As Boolean = False
    ''' <summary>
    ''' Set only by the constructors, and only when the source is "Report".
    ''' </summary>
    Private mbReportMode As Boolean = False

    Private mbRecipeInUse As Boolean = False
    Private mbBatchEnded As Boolean = False

#End Region
#Region "   Delegate,  Events, and Properties"

#End Region

    ''' <summary>
    ''' This instance is created with the form and starts with no columns or rows.
    ''' </summary>
    Private dtTrendData As New DataTable

    Public Sub New(ByVal DBName As String, ByVal DBType As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        ' A "Report" source is stored as "Batch", so the title and every later msDBType check
        ' treat it as a batch database. Only mbReportMode keeps the difference.
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If

        moErrLog = Nothing
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")

    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal ErrLog As JalbeLia.JalbeLia)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        ' Only a "Report" source reads its configuration in this overload. Every overload that
        ' takes a TrendID sets mbReadCfg unconditionally.
        If DBType = "Report" Then mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal TrendID As Integer, ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        moStatus = CurrStat
        miTrendID = TrendID
        ' This is the default view name when none is supplied, e.g. a TrendID of 3 gives "Trend
        ' View 3".
        msViewName = "Trend View " & miTrendID
        mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal TrendID As Integer, ByVal ErrLog As JalbeLia.JalbeLia)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        miTrendID = TrendID
        msViewName = "Trend View " & miTrendID
        mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal TrendID As Integer, ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        moStatus = CurrStat
        miTrendID = TrendID
        ' A caller-supplied name marks the form as new. The TrendID-only overloads set neither the
        ' name nor mbNewForm.
        msViewName = DefName
        mbNewForm = True
        mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal TrendID As Integer, ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        miTrendID = TrendID
        msViewName = DefName
        mbNewForm = True
        mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal TrendID As Integer, ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia, ByVal GVar As GlobalVariables.GlobalVar)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        ' moGV is assigned before the "Report" remapping. The order does not matter here because
        ' the remapping only touches msDBType and mbReportMode.
        moGV = GVar
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        moStatus = CurrStat
        miTrendID = TrendID
        msViewName = "Trend View " & miTrendID
        mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal TrendID As Integer, ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String, ByVal GVar As GlobalVariables.GlobalVar)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        msDBName = DBName
        msDBType = DBType
        moGV = GVar
        If DBType = "Report" Then
            msDBType = "Batch"
            mbReportMode = True
        End If
        moErrLog = ErrLog
        moStatus = CurrStat
        miTrendID = TrendID
        msViewName = DefName
        mbNewForm = True
        mbReadCfg = True
        LocalizeForm()
        'Fill Trend button and text box arrays
        FillControlArrays()
        ' Set default trendview colors
        SetDefaultColors()
        InitializeLoopSettings()
        If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.INFO_, JalbeLia.JalbeLia.LogTargets.LOGTOAPPLICATION, "frmTrend Created")
    End Sub

    Public ReadOnly Property Revision As String
        Get
            Return VersionTracking.RevisionString
        End Get
    End Property


    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Const CS_NOCLOSE As Integer = &H200
            Const CS_DBLCLKS As Integer = &H8
            Dim cp As CreateParams = MyBase.CreateParams
            ' This replaces the class style instead of OR-ing into it, so only these two styles
            ' apply. CS_NOCLOSE greys out Close on the window menu and disables the title-bar X.
            ' CS_DBLCLKS lets the window receive double-click messages.
            cp.ClassStyle = CS_NOCLOSE Or CS_DBLCLKS
            Return cp
        End Get
    End Property

    Private Sub SetFormTitle()
        ' Sets the title of this popup to databasename: Viewname based on miTrendID
        Dim sTitle As String

        ' The title comes from msViewName, not directly from miTrendID. For example, "Batch",
        ' "Line1" and "Trend View 3" give "Batch: Line1 - Trend View 3", plus " (ReadOnly)" when
        ' mbReadOnly is set.
        sTitle = msDBType & ": " & msDBName
        sTitle = sTitle + " - " + msViewName
        If mbReadOnly Then
            sTitle = sTitle & " (ReadOnly)"
        End If
        Me.Text = sTitle
    End Sub

End Class
