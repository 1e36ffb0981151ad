''' <summary>
''' Modal dialog that lets the caller pick a loop, a colour, a number format, a parameter and a
''' min/max range for a trend, then read those choices back. The caller builds it with an error log,
''' which may be Nothing, and adds loop names with AddLoopsItem. It then sets the properties, which
''' push values into the controls, shows the form, and checks Cancel before reading results. Loop,
''' colour, format and parameter fields track control events as the user changes them. Max and Min
''' are taken from their text boxes only when OK passes validation. Index 0 of the loop list is
''' always the "none" entry.
''' </summary>
Public Class frmSetup
    ''' <summary>
    ''' Starts True, so closing by Cancel or by the title bar reports cancelled; only the two
    ''' accepting paths in btnOK_Click set it False.
    ''' </summary>
    Private mbCancel As Boolean = True
    ''' <summary>
    ''' "none" stands for no loop and is what index 0 of cmbLoops maps to.
    ''' </summary>
    Private msLoop As String = ""
    Private mColor As Drawing.Color

    Private mMax As Single
    Private mMin As Single
    Private msFormat As String = "0.0"
    Private msParam As String = "PV"

    ''' <summary>
    ''' May be Nothing; every log call checks it before use.
    ''' </summary>
    Private moErrLog As JalbeLia.JalbeLia

    Public Property LoopName() As String
        Get
            Return msLoop
        End Get
        Set(ByVal Name As String)
            SetLoopName(Name)
        End Set
    End Property

    Private Sub SetLoopName(ByVal Name As String)
        Dim lnIndx As Integer

        Try
            ' "none" selects index 0 directly, and any name FindStringExact cannot find also falls
            ' back to index 0, so msLoop becomes "none" through cmbLoops_SelectedIndexChanged.
            If Name = "none" Then
                cmbLoops.SelectedIndex = 0
                Exit Sub
            End If

            lnIndx = cmbLoops.FindStringExact(Name)
            If lnIndx >= 0 Then
                cmbLoops.SelectedItem = Name
            Else
                cmbLoops.SelectedIndex = 0
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ltError, JalbeLia.JalbeLia.LogTargets.ltDevelopment, "Error in frmTrendSetup.SetLoopName - " & ex.ToString)
        End Try

    End Sub

    Public ReadOnly Property Cancel() As Boolean
        Get
            Return mbCancel
        End Get
    End Property

    Public Property Color() As Drawing.Color
        Get
            Return mColor
        End Get
        Set(ByVal value As Drawing.Color)
            ' mColor is not set here; it changes only when the selection change fires
            ' cmbColor_SelectedIndexChanged, which rebuilds the colour from the item's name.
            Try
                cmbColor.SelectedItem = value.Name
            Catch ex As Exception
                If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ltError, JalbeLia.JalbeLia.LogTargets.ltDevelopment, "Error in frmTrendSetup.SetColor - " & ex.ToString)
            End Try
        End Set
    End Property
    Public Property Max() As Single
        Get
            Return mMax
        End Get
        Set(ByVal Value As Single)
            mMax = Value
            ' The text box shows the value formatted for the current culture, and btnOK_Click
            ' parses it back, so an edit by the user replaces the value set here.
            txtMax.Text = mMax
        End Set
    End Property
    Public Property Min() As Single
        Get
            Return mMin
        End Get
        Set(ByVal Value As Single)
            mMin = Value
            txtMin.Text = mMin
        End Set
    End Property
    Public Property Format() As String
        Get
            Return msFormat
        End Get
        Set(ByVal value As String)
            Try
                ' As with Color, msFormat follows through cmbFormat_SelectedIndexChanged rather
                ' than being assigned here.
                cmbFormat.SelectedItem = value
            Catch ex As Exception
                If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ltError, JalbeLia.JalbeLia.LogTargets.ltDevelopment, "Error in frmTrendSetup.SetFormat - " & ex.ToString)
            End Try
        End Set
    End Property
    Public Property Param() As String
        Get
            Return msParam
        End Get
        Set(ByVal value As String)
            ' Any value other than "SP" or "OU", Nothing included, selects PV; the checked
            ' option's CheckedChanged handler then sets msParam.
            Select Case value
                Case "SP"
                    optSP.Checked = True
                Case "OU"
                    optOU.Checked = True
                Case Else
                    optPV.Checked = True
            End Select
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim loRm As Resources.ResourceManager
        loRm = New Resources.ResourceManager("TrendView.LangStrings", GetType(frmSetup).Assembly)

        ' Choosing "none" accepts at once and skips the range checks, leaving Max and Min at their
        ' earlier values.
        If cmbLoops.SelectedIndex = 0 Then
            msLoop = "none"
            mbCancel = False
            Me.Close()
            Exit Sub
        End If
        ' Max is checked before Min; on the first failure a message is shown and the dialog stays
        ' open with mbCancel unchanged.
        If IsThisNumeric(txtMax.Text) Then
            mMax = CSng(txtMax.Text)
        Else
            MsgBox(loRm.GetString("strMaxNum"), , "MellaVia Trend Setup")
            Exit Sub
        End If
        If IsThisNumeric(txtMin.Text) Then
            mMin = CSng(txtMin.Text)
        Else
            MsgBox(loRm.GetString("strMinNum"), , "MellaVia Trend Setup")
            Exit Sub
        End If

        mbCancel = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' With a German culture the group separator is ".", so "12.5" is refused and the user must
    ''' type "12,5"; under en-US "12.5" passes.
    ''' </summary>
    Private Function IsThisNumeric(ByVal Value As String) As Boolean
        ' IsNumeric accepts text with group separators, such as "1,000". Any group separator of
        ' the current culture is refused here before CSng can parse it.
        If InStr(Value, Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator) Then Return False
        Return IsNumeric(Value)
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub cmbColor_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbColor.DrawItem
        Dim loBrush As Drawing.SolidBrush = Nothing
        Dim lsColor As String
        Dim loFont As Drawing.Font = Nothing
        Dim loBox As New Rectangle

        Try
            ' A negative index arrives when the edit area is drawn with nothing selected.
            If e.Index < 0 Then Exit Sub

            lsColor = cmbColor.Items(e.Index)

            loBrush = New Drawing.SolidBrush(Drawing.Color.FromName(lsColor))
            loFont = New Font("Arial", 8, FontStyle.Regular)

            loBox = e.Bounds
            ' DrawRectangle covers one pixel more than its width and height, so the 26 by 9 border
            ' spans Left+1 to Left+27 and the 25 by 8 fill at Left+2 sits just inside it; the name
            ' text starts at Left+32, clear of the swatch.
            e.Graphics.DrawRectangle(Pens.Black, loBox.Left + 1, loBox.Top + 2, 26, 9)
            e.Graphics.FillRectangle(loBrush, loBox.Left + 2, loBox.Top + 3, 25, 8)

            e.Graphics.DrawString(lsColor, loFont, Brushes.Black, loBox.Left + 32, loBox.Top)

            loFont.Dispose()
            loBrush.Dispose()
        Catch ex As Exception
            ' Dispose whatever was created before the failure; either may still be Nothing.
            If loFont IsNot Nothing Then loFont.Dispose()
            If loBrush IsNot Nothing Then loBrush.Dispose()
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ltError, JalbeLia.JalbeLia.LogTargets.ltDevelopment, "Error in frmTrendSetup.cmbColor_DrawItem - " & ex.ToString)
        End Try

    End Sub

    Private Sub cmbColor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbColor.SelectedIndexChanged
        Try
            ' Items are colour names, so FromName turns the selected text back into a Color.
            mColor = Drawing.Color.FromName(cmbColor.SelectedItem)
        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ltError, JalbeLia.JalbeLia.LogTargets.ltDevelopment, "Error in frmTrendSetup.cmbColor_SelIndexChg - " & ex.ToString)
        End Try
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        msFormat = cmbFormat.SelectedItem
    End Sub

    Private Sub optOU_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOU.CheckedChanged
        ' Unchecking the previous option also raises CheckedChanged, so each handler writes only
        ' when its own button is the checked one.
        If optOU.Checked Then msParam = "OU"
    End Sub
    Private Sub optPV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPV.CheckedChanged
        If optPV.Checked Then msParam = "PV"
    End Sub
    Private Sub optSP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optSP.CheckedChanged
        If optSP.Checked Then msParam = "SP"
    End Sub

    Public Sub New(ByVal ErrLog As JalbeLia.JalbeLia)
        InitializeComponent()

        moErrLog = ErrLog

        ' Clears designer items so "none" always sits at index 0, which SetLoopName, btnOK_Click
        ' and cmbLoops_SelectedIndexChanged treat as no loop; AddLoopsItem appends real loops
        ' after it.
        cmbLoops.Items.Clear()
        cmbLoops.Items.Add("none")
    End Sub
    ' 005's element dialog shows only the rows an element uses.
    Public WriteOnly Property ShowParamOptions() As Boolean
        Set(ByVal value As Boolean)
            optPV.Visible = value
            optSP.Visible = value
            optOU.Visible = value
        End Set
    End Property

    Public WriteOnly Property ShowColor() As Boolean
        Set(ByVal value As Boolean)
            Label4.Visible = value
            cmbColor.Visible = value
        End Set
    End Property

    Public WriteOnly Property ShowMinMax() As Boolean
        Set(ByVal value As Boolean)
            ' Hidden limit boxes are still validated by btnOK_Click unless "none" is chosen.
            Label1.Visible = value
            txtMin.Visible = value
            Label2.Visible = value
            txtMax.Visible = value
        End Set
    End Property

    Public Sub AddLoopsItem(ByVal LoopName As String)
        cmbLoops.Items.Add(LoopName)
    End Sub

    Private Sub cmbLoops_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbLoops.SelectedIndexChanged
        ' Index 0 maps to the "none" sentinel; any other item's text becomes the loop name.
        If cmbLoops.SelectedIndex = 0 Then
            msLoop = "none"
        Else
            msLoop = cmbLoops.SelectedItem
        End If
    End Sub

    Private Sub LocalizeForm()
        Dim loRm As Resources.ResourceManager
        loRm = New Resources.ResourceManager("TrendView.LangStrings", GetType(frmSetup).Assembly)
        Try
            optPV.Text = loRm.GetString("strPV")
            optSP.Text = loRm.GetString("strSP")
            optOU.Text = loRm.GetString("strOU")
            GroupBox1.Text = loRm.GetString("strLoop")
            Label1.Text = loRm.GetString("strMin")
            Label2.Text = loRm.GetString("strMax")
            Label3.Text = loRm.GetString("strFormat")
            Label4.Text = loRm.GetString("strColor")

        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ltError, JalbeLia.JalbeLia.LogTargets.ltDevelopment, "Error in frmTrendSetup.LocalizeForm - " & ex.ToString)
        End Try

    End Sub
End Class
