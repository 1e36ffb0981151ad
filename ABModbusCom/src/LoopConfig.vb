' Reads controller settings from an XML configuration file whose path is set through FileName,
' which must be assigned before ControlModes or GetLoopNames is used. ControlModes reopens and
' scans the file on every read and returns the trimmed text of the first ControlModes element.
' GetLoopNames scans to the LoopNames element and passes each item's attribute values back to the
' caller as comma-joined strings. Each call opens its own XmlTextReader and closes it before
' returning, so no reader is held between calls.
Option Explicit On

Imports System.Xml
Imports System.Reflection

Public Class LoopConfig
    'Defines Internal File parameters
    Private mModName As String = "LoopConfig"
    Private sControlModes As String
    Private sFileName As String

    Private mProcName As String = vbNullString
    Private mLogger As JalbeLia.JalbeLia


#Region "Properties"

    Public WriteOnly Property LogFile() As JalbeLia.JalbeLia
        Set(ByVal Value As JalbeLia.JalbeLia)
            mLogger = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return sFileName
        End Get
        Set(ByVal Value As String)
            sFileName = Value
        End Set
    End Property

    Public ReadOnly Property ControlModes() As String
        Get
            ' Each read runs GetModes first, so the value reflects the file as it is now; if no
            ' ControlModes element is found or the read fails, the previous value is returned,
            ' which is Nothing before the first successful read.
            GetModes()
            Return sControlModes
        End Get
    End Property

#End Region

    Private Sub GetModes()
        Dim oXmlRdr As New XmlTextReader(sFileName)

        Try
            Dim nTypeX As XmlNodeType
            mProcName = MethodBase.GetCurrentMethod.Name

            Do While oXmlRdr.Read()
                nTypeX = oXmlRdr.NodeType
                If nTypeX = XmlNodeType.Element Then
                    If oXmlRdr.Name = "ControlModes" Then
                        ' ReadString collects the element's text, and trimming CR, LF and spaces
                        ' strips the line breaks and indentation around a value written on its own
                        ' line, so "  PID" followed by a newline becomes "PID".
                        sControlModes = oXmlRdr.ReadString().Trim(ControlChars.Cr, ControlChars.Lf, " "c)
                        Exit Do
                    End If
                End If
            Loop

        Catch ex As Exception
        End Try
        ' Any exception from parsing is discarded by the empty Catch, and the reader is still
        ' closed here.
        oXmlRdr.Close()
        oXmlRdr = Nothing
    End Sub

    ''' <summary>
    ''' This function was modified to return a non-array format consistent with process for creating and saving the device info to the config file
    ''' </summary>
    ''' <param name="LoopConfigData">Return the data as a collection (Built at runtime initialize the loop list without having to access the config file.</param>
    Public Function GetLoopNames(ByRef LoopConfigData As Collection) As Boolean

        Dim oXmlRdr As New XmlTextReader(sFileName)
        Dim bStatus As Boolean
        Dim aValue(1) As List(Of String)
        Try
            Dim nTypeX As XmlNodeType
            mProcName = MethodBase.GetCurrentMethod.Name

            Do While oXmlRdr.Read()
                nTypeX = oXmlRdr.NodeType
                If nTypeX = XmlNodeType.Element Then
                    If oXmlRdr.Name = "LoopNames" Then
                        ' This inner loop walks the children of LoopNames and stops at the first
                        ' end tag it meets, which is </LoopNames> when every item is a
                        ' self-closing element; setting bStatus then also ends the outer scan.
                        Do While oXmlRdr.Read()
                            If oXmlRdr.NodeType = XmlNodeType.EndElement Then
                                bStatus = True
                                Exit Do
                            Else
                                ' Whitespace nodes have an empty Name, so only item elements reach
                                ' the attribute loop.
                                If oXmlRdr.Name = "item" Then
                                    Dim LpCfgEntity As String = ""
                                    If oXmlRdr.HasAttributes Then
                                        Do While (oXmlRdr.MoveToNextAttribute())
                                            ' Attribute values are joined in document order, each
                                            ' followed by a comma, so <item name="L1"
                                            ' units="degF"/> builds "L1,degF,".
                                            LpCfgEntity &= oXmlRdr.Value & ","
                                            Console.Write(" {0}='{1}'", oXmlRdr.Name, oXmlRdr.Value)
                                        Loop
                                        ' HasAttributes guarantees at least one value, so dropping
                                        ' the last character removes only the trailing comma.
                                        LpCfgEntity = LpCfgEntity.Substring(0, (LpCfgEntity.Length - 1))
                                        ' The caller must pass an existing collection; a Nothing
                                        ' collection throws here, the Catch discards the error,
                                        ' and the function returns False.
                                        LoopConfigData.Add(LpCfgEntity)
                                    End If
                                End If
                            End If
                        Loop
                    End If
                End If
                If bStatus Then Exit Do
            Loop

        Catch ex As Exception
        End Try
        oXmlRdr.Close()
        oXmlRdr = Nothing
        ' True only when the end of the LoopNames list was reached; a missing element or any
        ' exception gives False, and items already added stay in the collection.
        Return bStatus
    End Function

End Class
