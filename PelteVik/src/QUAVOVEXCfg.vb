Imports System.IO

''' <summary>
''' The configuration tool's shared state and its start: the 32 controller slots, the unsaved-changes
''' flag, the last search settings and the four server XML files, which lie beside the OPC server's
''' executable, that is, in this program's own folder.
''' </summary>
Public Module QUAVOVEXCfg
    Public Devices(31) As clsCtrlConfig
    Public bDirty As Boolean
    Public SearchCommIndex As Integer
    Public SearchProtocol As Integer = 1 '1 = AFS, 2 = Modbus, 3 = BioFloProAB
    Public SearchLowID As Integer = 1
    Public SearchHighID As Integer = 8

    Private ReadOnly CfgFolder As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    Public AFSCFGFILE As String = Path.Combine(CfgFolder, "AfsOPC.xml")
    Public MODCFGFILE As String = Path.Combine(CfgFolder, "ModOPC.xml")
    Public BIOFLOPROABFILE As String = Path.Combine(CfgFolder, "BioFloProAB.xml")
    Public TCPMODFILE As String = Path.Combine(CfgFolder, "TCPModbusOPC.xml")

    ''' <summary>
    ''' The configured controller (DevID not "none") with this name, or Nothing.
    ''' </summary>
    Public Function GetControllerByName(ByVal Name As String) As clsCtrlConfig
        For Each ctrl As clsCtrlConfig In Devices
            If ctrl IsNot Nothing AndAlso ctrl.DevID <> "none" AndAlso ctrl.Name = Name Then Return ctrl
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The wait box stands as splash screen until frmMain has read the files and polled the controllers.
    ''' </summary>
    Public Sub Main()
        Application.EnableVisualStyles()
        Dim splash As New Dialog1
        splash.Message = "One moment please, starting the server configuration."
        splash.Show()
        splash.Update()
        Dim main As New frmMain
        main.SetStartForm(splash)
        Application.Run(main)
    End Sub
End Module
