Public Class TCPModbusTests

    <Fact>
    Public Sub ReadCfgFileFillsControllersAndLoops()
        ' clsCfgRdr always reads TCPModbusOPC.xml beside the running program.
        Dim cfgFile = Path.Combine(My.Application.Info.DirectoryPath, "TCPModbusOPC.xml")
        File.WriteAllText(cfgFile,
            "<DEVICE_TABLE><SYSCONFIG/>" &
            "<TCP_DEVICE><item key=""DeviceName"" value=""Reactor1""/><item key=""DeviceID"" value=""3""/>" &
            "<item key=""HostName"" value=""127.0.0.1""/><item key=""TCPPort"" value=""5020""/>" &
            "<LOOPS><item key=""0"" value=""Temp""/><item key=""1"" value=""pH""/></LOOPS></TCP_DEVICE>" &
            "</DEVICE_TABLE>")
        Try
            Dim rdr As New TCPModbus.clsCfgRdr("ignored.xml")
            rdr.ReadCfgFile()

            Assert.Equal(1, rdr.TCPControllers.Count)
            Dim ctrl = rdr.GetTCPController(3)
            Assert.Equal("Reactor1", ctrl.ControllerName)
            Assert.Equal("127.0.0.1", ctrl.IPAddress)
            Assert.Equal(5020, ctrl.TCPPort)
            Assert.Equal(1, ctrl.GetLoopByName("pH").LoopNum)
            Assert.Equal("Temp", ctrl.GetLoopByNumber(0).LoopName)
        Finally
            File.Delete(cfgFile)
        End Try
    End Sub

End Class
