Imports System.Web.Services.Protocols
Imports BCLicense
Imports BCLicense.com.calvotro.www

''' <summary>
''' 009 BCLicense's licence checks refuse: an activation key for a serial number that the serial list
''' does not grant, and both registrations at the registration service stand-in (stubs/Registration,
''' started by stubs/start), which the proxy's Url setting names.
''' </summary>
Public Class BCLicenseRefusalTests

    Private Shared Function Activate(serial As String, csvRows As String, Optional productNumber As String = "") As clsActivator
        Dim csv = Path.GetTempFileName() & ".csv"
        File.WriteAllText(csv, """SerialNumber"",""ProductNumber""" & vbCrLf & csvRows)
        Try
            Dim act As New clsActivator() With {.SerialNumber = serial, .SpreadsheetFilePath = csv}
            If productNumber <> "" Then act.ProductNumber = productNumber
            Assert.Equal("", act.CalculateActivationKey("REG-KEY-BCLicenseTests"))
            Return act
        Finally
            File.Delete(csv)
        End Try
    End Function

    <Fact>
    Public Sub ActivationKeyRefusedForSerialNotInList()
        Dim act = Activate("SN-BCLicenseTests-1", """SN-BCLicenseTests-2"",""X0000-0000""" & vbCrLf)
        Assert.Equal("Demo", act.LicenseVersion)
        Assert.Equal("No matching serial number was found in table Sheet1.", act.ErrorDescription)
    End Sub

    <Fact>
    Public Sub ActivationKeyRefusedForSerialOfAnotherProductAndEditionFallsBackToDemo()
        Dim act = Activate("SN-BCLicenseTests-2", """SN-BCLicenseTests-2"",""X0000-0010""" & vbCrLf, "M1326-0010")
        Assert.Equal("Demo", act.LicenseVersion)
        Assert.Contains("not for a", act.ErrorDescription)
    End Sub

    <Fact>
    Public Sub RegisterSoftwareRefusedByService()
        Dim ws As New ProductRegistration()
        Assert.StartsWith("http://127.0.0.1:", ws.Url)
        Dim ex = Assert.Throws(Of SoapException)(
            Function() ws.RegisterSoftware(New ProductDetails(), New RegisteredUser() With {.SerialNumber = "SN-BCLicenseTests-3"}, New RegistrationFiles()))
        Assert.Contains("RegisterSoftware refused", ex.Message)
        Assert.Contains("SN-BCLicenseTests-3", ex.Message)
    End Sub

    <Fact>
    Public Sub RegisterSoftwareProductionAsyncReportsRefusal()
        Dim ws As New ProductRegistration()
        Dim done As New Threading.ManualResetEventSlim()
        Dim args As RegisterSoftwareProductionCompletedEventArgs = Nothing
        AddHandler ws.RegisterSoftwareProductionCompleted, Sub(s, e)
                                                               args = e
                                                               done.Set()
                                                           End Sub
        ws.RegisterSoftwareProductionAsync(New ProductDetails(), New RegisteredUser() With {.SerialNumber = "SN-BCLicenseTests-4"})
        Assert.True(done.Wait(30000))
        Assert.Contains("RegisterSoftwareProduction refused", args.Error.Message)
        Assert.Throws(Of Reflection.TargetInvocationException)(Function() args.Result)
    End Sub

End Class
