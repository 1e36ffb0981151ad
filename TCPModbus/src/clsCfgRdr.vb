' Builds a dictionary of clsTCPController objects, keyed by device ID, from an XML settings file.
' ReadCfgFile steps through the elements and tracks the current section in Section. It passes each
' item element's key and value attributes to ProcessXmlAttr, which creates controllers and their
' loops. Section, CtrlName and DevID carry over between calls, so order in the file matters:
' DeviceName must come before DeviceID, and HostName, TCPPort and LOOPS entries go to the device
' whose DeviceID was last accepted.
Imports System.IO
Imports System.Xml

Public Class clsCfgRdr
    Private msTCPCfgFile As String = ""
    ''' <summary>
    ''' Replaced with a new dictionary on each ReadCfgFile call, so references taken earlier through
    ''' TCPControllers keep the old contents.
    ''' </summary>
    Private moTCPControllers As Dictionary(Of Integer, clsTCPController)
    Private Section As String = ""
    Private CtrlName As String = ""
    ''' <summary>
    ''' ID of the controller now receiving HostName, TCPPort and loop entries; -1 means none, and
    ''' only values above 0 let those entries apply.
    ''' </summary>
    Private DevID As Integer = -1
    Public Sub New(ByVal CfgFile As String)
        msTCPCfgFile = CfgFile
        moTCPControllers = New Dictionary(Of Integer, clsTCPController)
    End Sub

#Region "Public Properties"
    Public ReadOnly Property TCPCfgFile As String
        Get
            TCPCfgFile = msTCPCfgFile
        End Get
    End Property
    Public Function GetTCPController(ByVal DevID As Integer) As clsTCPController
        If moTCPControllers.ContainsKey(DevID) = True Then
            GetTCPController = moTCPControllers.Item(DevID)
        Else : GetTCPController = Nothing
        End If
    End Function
    Public ReadOnly Property TCPControllers As Dictionary(Of Integer, clsTCPController)
        Get
            TCPControllers = moTCPControllers
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Sub ReadCfgFile()
        Dim bTest As Boolean = False
        Dim attrib As String
        Dim attribVal As String
        Dim strName As String = ""
        Dim strValue As String = ""
        Dim keyName As String = ""
        Dim keyVal As String = ""
        moTCPControllers = New Dictionary(Of Integer, clsTCPController)
        ' The file is looked up in the application's directory under a fixed name, not at the path
        ' passed to the constructor; if it is missing, the dictionary stays empty.
        Dim FilePath As String = My.Application.Info.DirectoryPath + "\TCPModbusOPC.xml"
        If FilePath = "" Then Exit Sub
        If File.Exists(FilePath) = False Then Exit Sub
        Dim oSR As New StreamReader(FilePath)
        Dim oXMLReader As New XmlTextReader(oSR.BaseStream)
        ' Stops the reader from fetching external DTDs or entities named in the file.
        oXMLReader.XmlResolver = Nothing
        ' Ends when Read returns False or anything throws; an exception ends the whole read and
        ' keeps the controllers built before it.
        Do
            Try
                bTest = oXMLReader.Read
                If bTest = True Then
                    Try
                        If oXMLReader.IsStartElement = True Then
                            strName = oXMLReader.LocalName
                            If strName = "TCP_DEVICE" Then
                                Section = "TCP_DEVICE"
                                DevID = -1
                            ElseIf strName = "LOOPS" Then
                                Section = "LOOPS"
                            ElseIf strName = "item" Then
                                ' keyName and keyVal are not cleared between items, so an item
                                ' lacking one of the attributes reuses the previous item's value.
                                If oXMLReader.HasAttributes = True Then
                                    For i As Integer = 0 To oXMLReader.AttributeCount - 1
                                        oXMLReader.MoveToAttribute(i)
                                        attrib = oXMLReader.Name
                                        attribVal = oXMLReader.Value
                                        If attrib = "key" Then
                                            keyName = attribVal
                                        ElseIf attrib = "value" Then
                                            keyVal = attribVal
                                        End If
                                    Next
                                    ' Any other start element clears Section, so an item counts
                                    ' only if no other element opens between it and its TCP_DEVICE
                                    ' or LOOPS tag.
                                    If Section = "TCP_DEVICE" Or Section = "LOOPS" Then ProcessXmlAttr(Section,
                                                                                                       keyName,
                                                                                                       keyVal)
                                End If
                            Else : Section = ""
                            End If
                        End If
                    Catch ex As Exception
                        bTest = False
                    End Try
                End If
            Catch ex As Exception
                bTest = False
            End Try
        Loop While bTest = True
        oSR.Close()
        oSR.Dispose()
    End Sub
    ''' <summary>
    ''' Applies one key/value pair to the shared state. Under TCP_DEVICE it names, creates or
    ''' configures a controller. Under LOOPS it adds or renumbers a loop on the controller at DevID.
    ''' </summary>
    Private Sub ProcessXmlAttr(ByVal Grp As String, ByVal Key As String, ByVal Val As String)
        Dim theLoop As clsQUAVOVEXLoop = Nothing
        Dim oItem As clsNBSOPCItem = Nothing
        If Grp = "TCP_DEVICE" Then
            If Key = "DeviceName" Then
                ' Resetting DevID here drops any HostName or TCPPort that follows, until this
                ' device's DeviceID is accepted.
                CtrlName = Val
                DevID = -1
            End If
            If Key = "DeviceID" Then
                ' IsNumeric accepts decimals and CInt rounds them, so "4.6" registers device 5; a
                ' repeated ID is skipped, leaving DevID at -1 so that device's later settings are
                ' dropped.
                If IsNumeric(Val) = True Then
                    If moTCPControllers.ContainsKey(CInt(Val)) = False Then
                        Dim oController As New clsTCPController(CtrlName, CInt(Val))
                        moTCPControllers.Add(CInt(Val), oController)
                        DevID = CInt(Val)
                    End If
                End If
            End If
            ' Only IDs above 0 accept settings, so a device with ID 0 is created but keeps port -1
            ' and an empty address.
            If Key = "HostName" And DevID > 0 Then
                Try
                    moTCPControllers.Item(DevID).IPAddress = Val
                Catch ex As Exception
                End Try
            End If
            If Key = "TCPPort" And DevID > 0 Then
                Try
                    ' A non-numeric port makes CInt throw, and the empty Catch keeps the old port.
                    moTCPControllers.Item(DevID).TCPPort = CInt(Val)
                Catch ex As Exception
                End Try
            End If
        ElseIf Grp = "LOOPS" And DevID > 0 Then
            'Key = loop number; Val = loop name
            Try
                ' An existing loop name is only renumbered; a non-numeric Key makes CInt throw,
                ' and the entry is skipped.
                Dim LpName As clsQUAVOVEXLoop = moTCPControllers(DevID).GetLoopByName(Val)
                If LpName Is Nothing = True Then
                    moTCPControllers(DevID).AddOPCLoop(Val, CInt(Key))
                Else
                    LpName.LoopNum = CInt(Key)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region
End Class
