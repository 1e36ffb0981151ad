Imports System.IO
Imports System.Reflection
Imports System.Threading

Public Class JalbeLia
	Private ReadOnly msDefaultLogFile As String = Assembly.GetExecutingAssembly.GetName.Name & ".log"
	Private msLogFile As String = ""
	Private msLogHeader As String
	Private miFilterLevel As LogType = LogType.ALL
	Private mMutex As Mutex
	Private mbAppend As Boolean = False

	Public Enum LogTargets
		NONE = 0 '// Empty set 
		File = 1 '// Log to File 
		Database = 2 '// Log to Database 
		SERVER_EVENT_LOG = 4 '// Log to Server Event log 
		CONSOLE = 8 '// Log to CONSOLE 
		All = 255		'Log everywhere
		' Names the other parts use: files, event and application logs, "both" and message boxes write the file.
		Both = File
		EventLog = File
		LogFile = File
		Log_file = File
		LOGTOAPPLICATION = File
		eLogFile = File
		MsgBox = File
		Application = File
		ERR_FLE = File
		elFileOnly = File
		FileOnly = File
		WindowsEventLog = File
		SystemLog = File
		ErrorDB = Database
		db = Database
		ltDevelopment = CONSOLE
		Debug = CONSOLE
	End Enum
	Public Enum LogType
		NONE = 0	 '// Empty set 
		CRITICAL = 1	 '// Critical 
		ERR = 2	  '// Error 
		WARNING = 4	 '// Warning 
		INFO = 8	 '// Information 
		Debug = 16	' Debug 
		OTHER = &H20S 'Other 
		ALL = &HFFS	'Everything 
		' Names the other parts use, each the closest level above.
		[Error] = ERR
		ErrorOccur = ERR
		ErrMsgBox = ERR
		Errs = ERR
		LogError = ERR
		eError = ERR
		DetailedError = ERR
		ltError = ERR
		Errors = ERR
		ERR_MSG = ERR
		elError = ERR
		ErrorMsg = ERR
		ErrorLog = ERR
		ErrorConditions = ERR
		Exception = ERR
		Severe = CRITICAL
		AuditWarnings = WARNING
		Informational = INFO
		INFO_ = INFO
		InformationLog = INFO
		Message = INFO
		WindowsEventLog = INFO
		Detailed = Debug
		Bug = Debug
		LogTroubleShoot = Debug
	End Enum

	Public Property FilterLevel() As LogType
		Get
			FilterLevel = miFilterLevel
		End Get
		Set(ByVal miFilterValue As LogType)
			miFilterLevel = miFilterValue
		End Set
	End Property

	Public ReadOnly Property Append() As Boolean
		Get
			Append = mbAppend
		End Get
	End Property

	''' <summary>Constructor</summary>
	Public Sub New()
		' The default file name is placed in the assembly directory.
		If msLogFile = "" Then
			Dim msPath As String
			Dim miLoc As Integer = 0

			msPath = Assembly.GetExecutingAssembly.Location
			miLoc = InStrRev((msPath.Trim), "\")
			msPath = Mid(msPath.Trim, 1, miLoc - 1)
			msLogFile = msPath & "\" & msDefaultLogFile
		End If
		CreateLogFile(msLogFile)
	End Sub

	''' <summary>Constructor</summary>
	''' <param name="LogFile">Name of log file</param>
	''' <param name="LogHeader">Text that appears at the head of a new file</param>
	Public Sub New(ByVal LogFile As String, ByVal LogHeader As String)
		Dim msPath As String
		Dim miLoc As Integer = 0

		msLogFile = LogFile
		msLogHeader = LogHeader
		msLogFile = LogFile
		If msLogFile = "" Then
			msPath = Assembly.GetExecutingAssembly.Location
			miLoc = InStrRev((msPath.Trim), "\")
			msPath = Mid(msPath.Trim, 1, miLoc - 1)
			msLogFile = msPath & "\" & msDefaultLogFile
		End If
		CreateLogFile(msLogFile)
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(ByVal LogFile As String, ByVal LogHeader As String, ByVal Append As Boolean)
		Dim msPath As String
		Dim miLoc As Integer = 0

		msLogFile = LogFile
		msLogHeader = LogHeader
		mbAppend = Append
		msLogFile = LogFile
		If msLogFile = "" Then
			msPath = Assembly.GetExecutingAssembly.Location
			miLoc = InStrRev((msPath.Trim), "\")
			msPath = Mid(msPath.Trim, 1, miLoc - 1)
			msLogFile = msPath & "\" & msDefaultLogFile
		End If
		CreateLogFile(msLogFile)
	End Sub

	''' <summary>
	''' Log the Event via the target specified, to the requested file type and contents
	''' </summary>
	''' <param name="EvType">Event type, refer LogType</param>
	''' <param name="EvTarget">Messaging target, refer LogTargets</param>
	''' <param name="Ev">Free form text of event to log</param>
	Public Sub LogEvent(ByVal EvType As LogType, ByVal EvTarget As LogTargets, ByVal Ev As String)
		Dim FileLine As String = ""

		' The type is masked by the filter. WARNING (4) with a filter of CRITICAL Or ERR (3) gives
		' 0, and the event is dropped.
		EvType = (EvType And miFilterLevel)

		If EvType > 0 Then
			' Any target that includes the FILE flag, ALL among them, writes to the file.
			If (EvTarget And LogTargets.FILE) = LogTargets.FILE Then
				' The mutex stays Nothing when CreateLogFile failed, so events are then skipped
				' silently.
				If mMutex Is Nothing Then Exit Sub

				' Only single flags match here. A combined type leaves the line without a prefix.
				Select Case EvType
					Case LogType.NONE
						FileLine = "NONE: "
					Case LogType.CRITICAL
						FileLine = "CRITICAL: "
					Case LogType.ERR
						FileLine = "ERROR: "
					Case LogType.WARNING
						FileLine = "WARNING: "
					Case LogType.DEBUG
						FileLine = "DEBUG: "
					Case LogType.INFO
						FileLine = "INFO: "
					Case LogType.ALL
						FileLine = "ALL: "
					Case LogType.OTHER
						FileLine = "OTHER: "
				End Select

				' The mutex is unnamed and belongs to this instance, so it only orders writers
				' that share this object.
				mMutex.WaitOne()
				Dim oLogStream As StreamWriter = Nothing 'Creates or Opens for Append
				Dim oRead As StreamReader = Nothing
				Try
				Dim oFileIO As New FileInfo(msLogFile)

				'Determine now that the file is open if we are rolling the file
				If Not oFileIO.Exists Then
					oLogStream = oFileIO.CreateText
				ElseIf oFileIO.Length > 5120000 Then
					oRead = oFileIO.OpenText
					Dim msAllData As String = oRead.ReadToEnd

					' Mid is 1-based, so this keeps the text from character Len\2 to the end. For
					' a 10-character file that is Mid(s, 5), which keeps 6 characters.
					msAllData = Mid(msAllData, Len(msAllData) \ 2)
					oRead.Close()
					oFileIO.Delete()

					oLogStream = oFileIO.CreateText
					oLogStream.Write(msAllData)
				Else
					oLogStream = oFileIO.AppendText
				End If


				If Not oLogStream Is Nothing Then
					'File is open and have file index position for writing
					FileLine &= Now
					FileLine &= "  " & Ev
					oLogStream.WriteLine(FileLine)
					oLogStream.Close()
				End If
				oFileIO = Nothing
				Finally
					If oRead IsNot Nothing Then oRead.Close()
					If oLogStream IsNot Nothing Then oLogStream.Close()
					mMutex.ReleaseMutex()
				End Try
			End If
		End If
	End Sub


        Private Sub CreateLogFile(ByVal FileName As String)
            Try
                Dim oFileIn As New FileInfo(msLogFile)

                ' Without append, an existing file is replaced. With append, the header is still
                ' added to the end.
                If oFileIn.Exists And Not mbAppend Then oFileIn.Delete()
                Dim oFileStream As StreamWriter
                oFileStream = New StreamWriter(msLogFile, mbAppend)

                oFileStream.WriteLine(msLogHeader & Now)
                oFileStream.Close()
                ' The mutex is created only after the header is written, which turns logging on.
                mMutex = New Mutex
            Catch ex As Exception
                MsgBox("An error occured creating log file. " & ex.Message, MsgBoxStyle.Exclamation, "Error")
            End Try
        End Sub

    End Class
