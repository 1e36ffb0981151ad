Imports BCLicense
Imports BCLicense.com.calvotro.www

' Runs 009's calls as a caller would: an activation key for a serial number that the serial list
' beside the program (SerialNumbers.csv) does not hold, then both registrations at the service
' that the Url setting names (the stand-in stubs/Registration).
Module Example
    Sub Main(ByVal args() As String)
        Dim act As New clsActivator()
        act.SerialNumber = If(args.Length > 0, args(0), "SN-0001")
        act.SpreadsheetFilePath = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SerialNumbers.csv")
        act.FirstName = "Ada"
        act.LastName = "Lab"
        act.Organization = "Example Lab"
        Dim key As String = act.CalculateActivationKey("REG-KEY-0001")
        Console.WriteLine("CalculateActivationKey: key '" & key & "', edition " & act.LicenseVersion & ", " & act.ErrorDescription)

        Dim ws As New ProductRegistration()
        Dim details As New ProductDetails() With {.ProductName = "BCLicense example"}
        Dim user As New RegisteredUser() With {.SerialNumber = act.SerialNumber, .FirstName = act.FirstName, .LastName = act.LastName, .Organization = act.Organization}
        Console.WriteLine("Service: " & ws.Url)
        Try
            Console.WriteLine("RegisterSoftware: " & ws.RegisterSoftware(details, user, New RegistrationFiles()))
        Catch ex As Web.Services.Protocols.SoapException
            Console.WriteLine("RegisterSoftware: " & ex.Message)
        End Try
        Try
            Console.WriteLine("RegisterSoftwareProduction: " & ws.RegisterSoftwareProduction(details, user))
        Catch ex As Web.Services.Protocols.SoapException
            Console.WriteLine("RegisterSoftwareProduction: " & ex.Message)
        End Try
    End Sub
End Module
