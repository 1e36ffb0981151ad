Imports System.Reflection
Imports System.Windows.Forms

Public Class VBScriptEngineTests

    ' An engine as the program holds it. The program here is the SDK's test host, so the engine is
    ' pointed at the test's own folder, where the build puts VBScriptCode.txt as it does beside a program.
    Private Shared Function NewEngine() As VBScriptEngine.clsScriptEng
        Dim eng As New VBScriptEngine.clsScriptEng
        GetType(VBScriptEngine.clsScriptEng).GetField("msAppPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(eng, AppDomain.CurrentDomain.BaseDirectory)
        Return eng
    End Function

    ' The data a program's VB element hands its script, laid out as the batch data logger builds it.
    Private Shared Function ElementData(ByVal In1 As Single, ByVal In2 As Single) As Object()
        Dim statics(15) As Single
        statics(0) = 5.0!
        Return New Object() {New Single() {In1, In2, 0.0!, 0.0!, 1.5!}, New String() {"Loop_1"}, New Single() {37.0!},
                             New Single() {36.5!}, New Single() {20.0!}, statics, New Single(15) {}, "Batch1"}
    End Function

    ' Runs Action on this thread while a timer answers the modal windows it opens on this thread: each
    ' message box is read and closed, and OnForm is handed the script editor.
    Private Shared Function WithDialogs(ByVal Action As Action, Optional ByVal OnForm As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim handled As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.InvokeRequired OrElse Not f.Visible OrElse handled.Contains(f) Then Continue For
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           handled.Add(f)
                                           f.Close()
                                       ElseIf TypeOf f Is VBScriptEngine.frmVBEdit AndAlso OnForm IsNot Nothing Then
                                           handled.Add(f)
                                           OnForm(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Action()
        Finally
            timer.Dispose()
        End Try
        Return messages
    End Function

    ' Types Text into a control as the keyboard does, one character message at a time. (SendKeys needs an
    ' active window, which Xvfb without a window manager never reports.)
    Private Shared Sub TypeInto(ByVal Box As Control, ByVal Text As String)
        Dim wndProc = GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each ch As Char In Text
            wndProc.Invoke(Box, New Object() {Message.Create(Box.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)})
        Next
    End Sub

    <Fact>
    Public Sub ScriptSetsFFromTheInputsAndTheLoggerReadsItBack()
        Dim eng = NewEngine()
        eng.ScriptCode = "Public F As Single" & vbCrLf & "Public Sub Main" & vbCrLf &
                         "F = In1 * 2 + In2 + Statics(0) + PV(0)" & vbCrLf & "Statics(1) = EFT" & vbCrLf & "End Sub" & vbCrLf

        Dim asm = eng.CompileToAssembly()
        Dim res() As Object = eng.ExecuteAssembly(asm, ElementData(3.0!, 4.0!))
        Assert.Equal(52.0!, CSng(res(0)))
        Assert.Equal(1.5!, CType(res(1), Single())(1))

        res = eng.RunScript(ElementData(10.0!, 0.0!))
        Assert.Equal(62.0!, CSng(res(0)))

        ' A last line without a line break, as the editor leaves it when the user deletes the final one.
        eng.ScriptCode = "Public F As Single" & vbCrLf & "Public Sub Main" & vbCrLf & "F = In1 * 2" & vbCrLf & "End Sub"
        Dim messages = WithDialogs(Sub() res = eng.RunScript(ElementData(10.0!, 0.0!)))
        Assert.Empty(messages)
        Assert.Equal(20.0!, CSng(res(0)))
        eng.Dispose()
    End Sub

    <Fact>
    Public Sub ScriptThatFailsWhileRunningReturnsScriptError()
        Dim eng = NewEngine()
        eng.ScriptCode = "Public F As Single" & vbCrLf & "Public Sub Main" & vbCrLf & "F = Globals(16)" & vbCrLf & "End Sub" & vbCrLf

        Dim res() As Object = eng.ExecuteAssembly(eng.CompileToAssembly(), ElementData(1.0!, 2.0!))
        Assert.Null(res(0))
        Assert.Equal("Script Error", res(1))
        Assert.Contains("index", CStr(res(2)).ToLower())
    End Sub

    <Fact>
    Public Sub SyntaxErrorIsReportedAtTheUsersLine()
        Dim eng = NewEngine()
        eng.ScriptCode = "Public F As Single" & vbCrLf & "Public Sub Main" & vbCrLf & "F = In1 +" & vbCrLf & "End Sub" & vbCrLf
        Dim asm As Assembly = Nothing

        Dim messages = WithDialogs(Sub() asm = eng.CompileToAssembly())

        Assert.Null(asm)
        Assert.Equal(1, messages.Count)
        Assert.StartsWith("Error at line 3, ", messages(0))
        Assert.Contains("Expression expected", messages(0))

        ' The function without a Return gives a warning, which the compiler lists before the error.
        eng.ScriptCode = "Public F As Single" & vbCrLf & "Public Function Twice() As Single" & vbCrLf & "End Function" & vbCrLf &
                         "Public Sub Main" & vbCrLf & "F = In9" & vbCrLf & "End Sub" & vbCrLf

        messages = WithDialogs(Sub() asm = eng.CompileToAssembly())

        Assert.Null(asm)
        Assert.Equal(1, messages.Count)
        Assert.StartsWith("Error at line 5, ", messages(0))
        Assert.Contains("In9", messages(0))
    End Sub

    <Fact>
    Public Sub EditorReturnsTheEditedScriptAndReadOnlyModeKeepsIt()
        Dim eng = NewEngine()
        eng.ScriptCode = ""
        Dim original = Replace(eng.ScriptCode, Chr(176), "'")
        Dim shown As String = Nothing

        ' The user types a line into Sub Main and presses OK; the editor compiles it before it closes.
        WithDialogs(Sub() eng.Edit(False),
                    Sub(f)
                        Dim box = f.Controls.OfType(Of TextBox).Single()
                        shown = DirectCast(f, VBScriptEngine.frmVBEdit).ScriptText
                        box.Select(box.Text.IndexOf("End Sub"), 0)
                        TypeInto(box, "F = In1 * 3" & vbCr)
                        f.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                    End Sub)
        Assert.Equal(original, shown)
        Assert.Contains("F = In1 * 3" & vbCrLf & "End Sub", eng.ScriptCode)
        Assert.Equal(9.0!, CSng(eng.RunScript(ElementData(3.0!, 0.0!))(0)))

        ' In read-only mode the same typing does not reach the script.
        Dim edited = eng.ScriptCode
        WithDialogs(Sub() eng.Edit(True),
                    Sub(f)
                        Dim box = f.Controls.OfType(Of TextBox).Single()
                        box.Select(box.Text.IndexOf("End Sub"), 0)
                        TypeInto(box, "F = In1 * 3" & vbCr)
                        f.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                    End Sub)
        Assert.Equal(edited, eng.ScriptCode)
        eng.Dispose()
    End Sub

    <Fact>
    Public Sub EditorRefusesAScriptThatDoesNotCompileAndCancelKeepsTheOldOne()
        Dim eng = NewEngine()
        eng.ScriptCode = ""
        Dim original = eng.ScriptCode
        Dim openAfterOK As Boolean

        ' OK on a broken line shows the compile error and leaves the editor open; the user then cancels.
        Dim messages = WithDialogs(Sub() eng.Edit(False),
                                   Sub(f)
                                       Dim box = f.Controls.OfType(Of TextBox).Single()
                                       box.Select(box.Text.IndexOf("End Sub"), 0)
                                       TypeInto(box, "F = In1 +" & vbCr)
                                       ' Clicked after this tick, so the timer is free to answer the message box.
                                       f.BeginInvoke(Sub()
                                                         f.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                                                         openAfterOK = f.Visible
                                                         f.Controls.OfType(Of Button).Single(Function(b) b.Text = "Cancel").PerformClick()
                                                     End Sub)
                                   End Sub)
        Assert.True(openAfterOK)
        Assert.Equal(1, messages.Count)
        Assert.StartsWith("Error at line 12, ", messages(0))
        Assert.Equal(original, eng.ScriptCode)
        eng.Dispose()
    End Sub

End Class
