' Compiles user-written Visual Basic into an in-memory assembly and runs it by reflection. Setting
' ScriptCode must come first: it reads the enclosing code from VBScriptCode.txt in the startup
' folder and creates the compiler and its parameters. CompileSource then places the user code
' between that prefix and a closing "End Module"/"End NameSpace" suffix, writes the result to a
' temp file and compiles it. RunScript or ExecuteAssembly then creates
' QUAVOVEXScript.QUAVOVEXScriptObject from the assembly and invokes its ExecuteCode method with
' the caller's parameters. Edit shows a modal editor over the stored script text.
Imports System.Reflection
Imports System.IO
Imports JalbeLia
Imports System.Threading

Public Class clsCodeProvider
    Inherits System.CodeDom.Compiler.CodeDomProvider
    ''' <summary>
    ''' Both factory overrides assign no result and so return Nothing; clsScriptEng gets its
    ''' compiler from CodeDomProvider.CreateProvider instead.
    ''' </summary>
    Public Overrides Function CreateCompiler() As System.CodeDom.Compiler.ICodeCompiler
    End Function

    Public Overrides Function CreateGenerator() As System.CodeDom.Compiler.ICodeGenerator
    End Function
End Class



Public Class clsScriptEng
    Implements IDisposable

    Private objCodeCompiler As System.CodeDom.Compiler.CodeDomProvider
    Private objCompilerParameters As System.CodeDom.Compiler.CompilerParameters
    Private objAssembly As System.Reflection.Assembly = Nothing
    Private mSrcCodePrefix As String
    Private mSrcCodeSuffix As String
    Private mScriptCode As String = ""
    Private mResult As Object = Nothing
    Private fEdit As frmVBEdit
    Private msAppPath As String = Application.StartupPath
    Private mPreFxLineCount As Integer
    Private mUserLineCount As Integer
    ''' <summary>
    ''' Every failure path checks this for Nothing, so with no logger set, failures only show up as
    ''' Nothing results.
    ''' </summary>
    Private moErrLog As JalbeLia.JalbeLia = Nothing
    Private disposedValue As Boolean = False 'Flag to track disposal

    'Report revision level
    Public ReadOnly Property Revision() As String
        Get
            Return VersionTracking.RevisionString
        End Get
    End Property

    'Invoke the editor
    Public Sub Edit(Optional ByVal ReadOnlyMode As Boolean = False)
        Try

            'Call the script editor
            fEdit = New frmVBEdit(msAppPath)
            ' The engine and current text are handed over before ShowDialog, because the modal
            ' call blocks until the user closes the form.
            fEdit.Engine = Me
            fEdit.ScriptText = mScriptCode
            fEdit.ReadOnlyMode = ReadOnlyMode
            fEdit.ShowDialog()
            'query the editor to get the edited script (unless cancelled)
            If fEdit.Cancel = False Then
                mScriptCode = fEdit.ScriptText
            End If
            fEdit.Dispose()
            fEdit = Nothing

        Catch ex As Exception
            Throw New ApplicationException("Error in clsScriptEng.Edit - " & ex.ToString)
        End Try
    End Sub

    'Compile script to memory
    Public Function Compile(ByVal Code As String, ByVal EditMode As Boolean) As Boolean
        ' The assembly is kept in objAssembly, and RunScript tests it after compiling. EditMode
        ' only chooses which temp file receives the source.
        objAssembly = CompileSource(Code, EditMode)
        If objAssembly Is Nothing Then Return False
        Return True
    End Function

    'Compile script to Assembly
    Public Function CompileToAssembly() As System.Reflection.Assembly
        ' Unlike Compile, this does not store the assembly. A caller can keep it and pass it to
        ' ExecuteAssembly repeatedly without recompiling.
        Return CompileSource(mScriptCode, False)
    End Function

    'Run compiled script
    Public Function RunScript(ByVal Params() As Object) As Object
        ' Every call recompiles the stored script from scratch. The log messages on each path read
        ' Params(7), so callers pass at least eight parameters when a logger is set.
        If Compile(mScriptCode, False) And (objAssembly IsNot Nothing) Then
            Dim objScript As Object = objAssembly.CreateInstance("QUAVOVEXScript.QUAVOVEXScriptObject")
            If objScript Is Nothing Then
                If moErrLog IsNot Nothing Then _
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Unable to create Script Object - Batch: " & CStr(Params(7)))
                Return Nothing
            Else
                Try
                    ' Params is passed as the argument list of ExecuteCode, so its length and
                    ' types must match that method. Exceptions thrown inside the script are caught
                    ' below and turned into a Nothing result.
                    mResult = objScript.GetType().InvokeMember( _
                                "ExecuteCode", _
                                BindingFlags.InvokeMethod, _
                                Nothing, objScript, Params)
                    ' On any failure path mResult is not reset, so Result keeps the value from the
                    ' last successful run.
                    Return mResult
                Catch ex As Exception
                    If moErrLog IsNot Nothing Then _
                        moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Error in RunScript - Batch: " & CStr(Params(7)) & " - " & ex.Message)
                    Return Nothing
                End Try
            End If
        Else
            If moErrLog IsNot Nothing Then _
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Error compiling VBScript - Batch: " & CStr(Params(7)))
            Return Nothing
        End If
    End Function

    'Execute an already-compiled script
    Public Function ExecuteAssembly(ByVal Assembly As Assembly, ByVal Params() As Object) As Object
        ' Same create-and-invoke sequence as RunScript, but on an assembly the caller already
        ' holds, so no compile step happens.
        If Assembly IsNot Nothing Then
            Dim objScript As Object = Assembly.CreateInstance("QUAVOVEXScript.QUAVOVEXScriptObject")
            If objScript Is Nothing Then
                If moErrLog IsNot Nothing Then _
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Unable to create Script Object - Batch: " & CStr(Params(7)))
                Return Nothing
            Else
                Try
                    mResult = objScript.GetType().InvokeMember( _
                                "ExecuteCode", _
                                BindingFlags.InvokeMethod, _
                                Nothing, objScript, Params)
                    Return mResult
                Catch ex As Exception
                    If moErrLog IsNot Nothing Then _
                        moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Error in ExecuteAssembly - Batch: " & CStr(Params(7)) & " - " & ex.Message)
                    Return Nothing
                End Try
            End If
        Else
            If moErrLog IsNot Nothing Then _
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Error in ExecuteAssembly: Assembly was Nothing - Batch: " & CStr(Params(7)))
            Return Nothing
        End If
    End Function

    'Read result variable in executed script
    Public ReadOnly Property Result() As Object
        Get
            Return mResult
        End Get
    End Property

    'Get edited script
    Public Property ScriptCode() As String
        Get
            ' Both accessors switch the calling thread's culture to en-US as a side effect that
            ' outlasts the call.
            Dim oInfo As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")
            Threading.Thread.CurrentThread.CurrentCulture = oInfo

            'Pass users script anytime it is requested
            'Converts single quote (') to Chr(176)
            Return ReplaceCharCode(mScriptCode, "'", Chr(176))
        End Get
        Set(ByVal value As String)
            Dim oInfo As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")
            Threading.Thread.CurrentThread.CurrentCulture = oInfo

            'Convert Chr(176) back to single quote
            'Chr(176) is used to avoid problems saving to wiz data
            mScriptCode = ReplaceCharCode(value, Chr(176), "'")

            'Initialize the script engine
            Try
                InitScriptEng(mScriptCode)
            Catch ex As Exception
                Throw New ApplicationException(ex.ToString)
            End Try
        End Set
    End Property

    'Set error logger
    Public Property ErrorLogger() As JalbeLia.JalbeLia
        Get
            Return moErrLog
        End Get
        Set(ByVal Value As JalbeLia.JalbeLia)
            moErrLog = Value
        End Set
    End Property

    'Enumerate characters in a string, replacing a character if found
    Private Function ReplaceCharCode( _
            ByVal InString As String, _
            ByVal FindChar As String, _
            ByVal RepChar As String) As String
        ' Each match cuts the work string just past the found character, so FindChar is treated as
        ' one character. Example: "a'b'" with ' replaced by X gives "a"+"X", then "b"+"X" and an
        ' empty remainder, producing "aXbX".
        Dim Indx As Integer
        Dim OutString As String = ""
        Dim WorkString As String = InString

        'Enumerate the input string, replacing as we go
        Indx = InStr(WorkString, FindChar)
        While Indx > 0
            If Indx > 1 Then OutString &= Left(WorkString, Indx - 1)
            OutString &= RepChar
            WorkString = Right(WorkString, Len(WorkString) - Indx)
            Indx = InStr(WorkString, FindChar)
        End While

        'Add remainder of string
        OutString &= WorkString

        Return OutString
    End Function

    'Initialize the scripting engine
    Private Sub InitScriptEng(ByVal Code As String)
        Try
            'Get the temp folder for the script file
            If Not Directory.Exists("/MellaVia/temp") Then Directory.CreateDirectory("/MellaVia/temp")


            'Create Code Compiler object
            objCodeCompiler = System.CodeDom.Compiler.CodeDomProvider.CreateProvider("VB")


            'Set basic properties
            objCompilerParameters = New System.CodeDom.Compiler.CompilerParameters

            'Reference other assemblies here
            objCompilerParameters.ReferencedAssemblies.Add("System.dll")
            objCompilerParameters.ReferencedAssemblies.Add("System.Windows.Forms.dll")
            objCompilerParameters.ReferencedAssemblies.Add("Microsoft.VisualBasic.dll")

            ' GenerateInMemory keeps the compiled assembly off disk. Passing False to the temp
            ' file collection removes the compiler's intermediate files afterwards.
            objCompilerParameters.GenerateInMemory = True
            objCompilerParameters.TempFiles = New System.CodeDom.Compiler.TempFileCollection("/MellaVia/temp", False)  'New temp directory...

            'Fetch the enclosing class
            Dim objReader As New StreamReader(msAppPath & "\VBScriptCode.txt")

            ' The prefix lines are counted so that compiler error line numbers can later be
            ' shifted back to user line numbers.
            mSrcCodePrefix = ""
            mPreFxLineCount = 0
            While Not objReader.EndOfStream
                mSrcCodePrefix &= objReader.ReadLine() & vbNewLine
                mPreFxLineCount += 1
            End While
            objReader.Close()
            objReader.Dispose()
            objReader = Nothing

            'We'll terminate the class with these two items
            'Close all open contexts
            mSrcCodeSuffix = "End Module" & vbNewLine
            mSrcCodeSuffix &= "End NameSpace" & vbNewLine


            'Load default code if no existing code
            If Code = "" Then
                ' The template declares F and Sub Main, the names the default comments tell the
                ' user the script relies on.
                mScriptCode = "Public F As Single    'The function return value" & vbCrLf
                mScriptCode &= "Public Sub Main" & vbCrLf
                mScriptCode &= "'Do not delete this Sub!!" & vbCrLf
                mScriptCode &= "'Script execution always begins with Sub Main" & vbCrLf & "'" & vbCrLf
                mScriptCode &= "'You may create additional functions and subroutines" & vbCrLf
                mScriptCode &= "'and call them from Sub Main." & vbCrLf & "'" & vbCrLf
                mScriptCode &= "'Set public variable F to desired return value" & vbCrLf
                mScriptCode &= "'Enter user VB code here" & vbCrLf & vbCrLf
                mScriptCode &= "End Sub" & vbCrLf
            Else
                mScriptCode = Code
            End If

        Catch ex As Exception
            Throw New ApplicationException("Error in clsScriptEng.InitScriptEng - " & ex.ToString)
        End Try
    End Sub

    'Compile a passed-in script source (along with the open prefix)
    Private Function CompileSource(ByVal Source As String, ByVal EditMode As Boolean) As System.Reflection.Assembly
        Dim objCompilerResults As System.CodeDom.Compiler.CompilerResults
        Dim Indx As Integer
        Dim arCodeSource(0) As String
        If EditMode Then
            arCodeSource(0) = "/MellaVia/temp/editscript.txt"
        Else
            arCodeSource(0) = "/MellaVia/temp/progscript.txt"
        End If

        'Write setup and user code to file
        Dim wFile As New StreamWriter(arCodeSource(0), False)
        ' A newline is added unless the source already ends with a line feed, so "End Module"
        ' always starts on its own line.
        wFile.Write(mSrcCodePrefix & Source & CStr(IIf(Right(Source, 1) = vbLf, "", vbNewLine)) & mSrcCodeSuffix)
        wFile.Close()
        wFile.Dispose()
        wFile = Nothing

        'First, count the lines of code in the user's input
        mUserLineCount = 0
        ' Only CRLF pairs are counted, and each cut drops the two break characters. Example:
        ' "a"&CRLF&"b"&CRLF counts 1, leaves "b"&CRLF, counts 2, then leaves "" and stops at 2.
        ' Lines ending in a bare LF are not counted.
        Indx = InStr(Source, vbCrLf)
        Dim sInput As String = Source
        Do While Indx > 0
            mUserLineCount += 1
            sInput = Right(sInput, Len(sInput) - Indx - 1)
            Indx = InStr(sInput, vbCrLf)
        Loop

        Try
            'Compile the script from the file
            objCompilerResults = objCodeCompiler.CompileAssemblyFromFile(objCompilerParameters, arCodeSource)

            If objCompilerResults.Errors.HasErrors Then
                'Report errors to the user

                Dim objErr As System.CodeDom.Compiler.CompilerError = Nothing
                ' The loop stops at the first entry that is not a warning. HasErrors guarantees at
                ' least one exists, so objErr ends on that first real error.
                For Each objErr In objCompilerResults.Errors
                    If Not objErr.IsWarning Then Exit For
                Next

                'Adjust line number for error by presetting line count
                If objErr.Line - mPreFxLineCount > mUserLineCount Then
                    MsgBox("Syntax error near end of user code - missing 'End If' or 'End Sub' statement.")
                Else
                    ' Compile errors are shown in a message box and also make the method return
                    ' Nothing, which Compile reports as False.
                    MsgBox("Error at line " & objErr.Line - mPreFxLineCount & ", " & objErr.ErrorText)
                End If
                Return Nothing
            Else
                Return objCompilerResults.CompiledAssembly
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then _
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.eError, JalbeLia.JalbeLia.LogTargets.eLogFile, "Error in CompileSource - " & ex.ToString & vbNewLine & _
                                    "Script: " & mSrcCodePrefix & Source & mSrcCodeSuffix)
            Return Nothing
        End Try
    End Function

#Region "IDisposable Support"

    'IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposedValue flag makes repeated calls harmless. The disposing argument is not
        ' consulted, so the same cleanup runs either way.
        If Not Me.disposedValue Then
            If objCodeCompiler IsNot Nothing Then
                objCodeCompiler.Dispose()
                objCodeCompiler = Nothing
            End If
            objAssembly = Nothing
            objCompilerParameters = Nothing
            Me.disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
