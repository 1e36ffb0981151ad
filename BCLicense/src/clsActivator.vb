Option Strict On
Option Explicit On 

Imports System
Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Services
Imports System.Data
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports NBSCRegistration.clsDataConnection

<ComClass("d385c334-0284-45b5-bacb-c073134be07a", "5f26ec39-1fd0-4375-b4a8-4d5febdcb6b3", "0d5d063d-f9f9-4f61-80fa-f18241809cb4")> _
Public Class clsActivator

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "d385c334-0284-45b5-bacb-c073134be07a"
    Public Const InterfaceId As String = "5f26ec39-1fd0-4375-b4a8-4d5febdcb6b3"
    Public Const EventsId As String = "0d5d063d-f9f9-4f61-80fa-f18241809cb4"
#End Region

#Region "Private Variable Declarations"
    ' Local variable declarations
    Private msProdNum As String = ""
    Private msSerNum As String = ""
    Private msVersion As String = "Demo"
    Private msServerName As String = ""
    Private msDatabaseName As String = ""
    Private msDataTableName As String = ""

    Private msPreName As String = ""
    Private msFirstName As String = ""
    Private msLastName As String = ""
    Private msTitle As String = ""
    Private msOrganization As String = ""
    Private msAddress As String = ""
    Private msBldg As String = ""
    Private msDept As String = ""
    Private msCity As String = ""
    Private msState As String = ""
    Private msZip As String = ""
    Private msCountry As String = ""
    Private msPhone As String = ""
    Private msFax As String = ""
    Private msEMail As String = ""
    Private msLicense As String = ""
    Private msProductType As String = ""
    Private msIPAddr As String = ""

    Private msSpreadSheetFilePath As String = ""
    Private msSpreadsheetName As String = "Sheet1"

    Private msRegFilePath As String = ""
    Private msRegSheet As String = "Registrations"

    Private msFullUserName As String = ""
    Private msErrorDesc As String = ""
    Private msTestMode As Boolean = False  'True means bypass portions of the process
    Private msSvrConnStr As String = ""
#End Region

#Region "Public Read-Write Properties"
    Public Property ProductNumber() As String
        Get
            ProductNumber = msProdNum
        End Get
        Set(ByVal Value As String)
            'Set the version from the product number
            msProdNum = Value
            If UCase(msProdNum) = "M1326-0000" Then
                msVersion = "Silver"
            ElseIf UCase(msProdNum) = "M1326-0010" Then
                msVersion = "Gold"
            ElseIf UCase(msProdNum) = "M1326-0020" Then
                msVersion = "Platinum"
            Else
                msVersion = "Demo"
            End If
        End Set
    End Property

    Public Property SerialNumber() As String
        Get
            SerialNumber = msSerNum
        End Get
        Set(ByVal Value As String)
            msSerNum = Value
        End Set
    End Property

    Public Property TestMode() As Boolean
        'This property can be used to bypass the database connection.
        Get
            TestMode = msTestMode
        End Get
        Set(ByVal Value As Boolean)
            msTestMode = Value
        End Set
    End Property

    Public ReadOnly Property LicenseVersion() As String
        Get
            'This is the same msVersion that is set by the product number property
            LicenseVersion = msVersion
        End Get
    End Property

    Public Property SpreadsheetFilePath() As String
        Get
            SpreadsheetFilePath = msSpreadSheetFilePath
        End Get
        Set(ByVal Value As String)
            msSpreadSheetFilePath = Value
        End Set
    End Property
    Public Property SpreadsheetName() As String
        Get
            SpreadsheetName = msSpreadsheetName
        End Get
        Set(ByVal Value As String)
            msSpreadsheetName = Value
        End Set
    End Property

    Public Property RegistrationFilePath() As String
        Get
            RegistrationFilePath = msRegFilePath
        End Get
        Set(ByVal Value As String)
            msRegFilePath = Value
        End Set
    End Property
    Public Property RegistrationSheetName() As String
        Get
            RegistrationSheetName = msRegSheet
        End Get
        Set(ByVal Value As String)
            msRegSheet = Value
        End Set
    End Property

    Public Property PreName() As String
        Get
            PreName = msPreName
        End Get
        Set(ByVal Value As String)
            msPreName = Value
            msFullUserName = msPreName & " " & msFirstName & " " & msLastName
        End Set
    End Property

    Public Property FirstName() As String
        Get
            FirstName = msFirstName
        End Get
        Set(ByVal Value As String)
            msFirstName = Value
            msFullUserName = msPreName & " " & msFirstName & " " & msLastName
        End Set
    End Property

    Public Property LastName() As String
        Get
            LastName = msLastName
        End Get
        Set(ByVal Value As String)
            msLastName = Value
            msFullUserName = msPreName & " " & msFirstName & " " & msLastName
        End Set
    End Property

    Public ReadOnly Property FullUserName() As String
        Get
            FullUserName = msFullUserName
        End Get
    End Property


    Public Property Title() As String
        Get
            Title = msTitle
        End Get
        Set(ByVal Value As String)
            msTitle = Value
        End Set
    End Property

    Public Property Organization() As String
        Get
            Organization = msOrganization
        End Get
        Set(ByVal Value As String)
            msOrganization = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Address = msAddress
        End Get
        Set(ByVal Value As String)
            msAddress = Value
        End Set
    End Property
    Public Property Building() As String
        Get
            Building = msBldg
        End Get
        Set(ByVal Value As String)
            msBldg = Value
        End Set
    End Property
    Public Property City() As String
        Get
            City = msCity
        End Get
        Set(ByVal Value As String)
            msCity = Value
        End Set
    End Property
    Public Property State() As String
        Get
            State = msState
        End Get
        Set(ByVal Value As String)
            msState = Value
        End Set
    End Property
    Public Property ZipCode() As String
        Get
            ZipCode = msZip
        End Get
        Set(ByVal Value As String)
            msZip = Value
        End Set
    End Property
    Public Property Country() As String
        Get
            Country = msCountry
        End Get
        Set(ByVal Value As String)
            msCountry = Value
        End Set
    End Property
    Public Property PhoneNumber() As String
        Get
            PhoneNumber = msPhone
        End Get
        Set(ByVal Value As String)
            msPhone = Value
        End Set
    End Property
    Public Property Fax() As String
        Get
            Fax = msFax
        End Get
        Set(ByVal Value As String)
            msFax = Value
        End Set
    End Property
    Public Property eMailAddress() As String
        Get
            eMailAddress = msEMail
        End Get
        Set(ByVal Value As String)
            msEMail = Value
        End Set
    End Property
    Public Property Department() As String
        Get
            Department = msDept
        End Get
        Set(ByVal Value As String)
            msDept = Value
        End Set
    End Property
    Public Property ProductType() As String
        Get
            ProductType = msProductType
        End Get
        Set(ByVal Value As String)
            msProductType = Value
        End Set
    End Property
    Public Property IPAddress() As String
        Get
            IPAddress = msIPAddr
        End Get
        Set(ByVal Value As String)
            msIPAddr = Value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            ServerName = msServerName
        End Get
        Set(ByVal Value As String)
            msServerName = Value
        End Set
    End Property
    Public Property DatabaseName() As String
        Get
            DatabaseName = msDatabaseName
        End Get
        Set(ByVal Value As String)
            msDatabaseName = Value
        End Set
    End Property
    Public Property DataTableName() As String
        Get
            DataTableName = msDataTableName
        End Get
        Set(ByVal Value As String)
            msDataTableName = Value
        End Set
    End Property

    Public Property ServerConnString() As String
        'Allows a pre-built connection string to be provided to the data connection
        Get
            ServerConnString = msSvrConnStr
        End Get
        Set(ByVal Value As String)
            msSvrConnStr = Value
        End Set
    End Property

    Public ReadOnly Property ErrorDescription() As String
        Get
            ErrorDescription = msErrorDesc
        End Get
    End Property
    Friend Function ActKeyFromRegKey(ByVal RegKey As String, ByVal Version As String, ByVal ProdNum As String, ByVal SerNum As String) As String
        'This function calculates the activation key from the registration key provided by the user
        'The code is complex, but it basically involves an encryption technique
        'using the RC2 encryption method in the System.Security library of VB.Net
        Dim CryptStream As CryptoStream
        Dim ByteOut() As Byte
        Dim KeyStream As MemoryStream
        Dim Encryptor As ICryptoTransform
        Dim CIdx As Integer
        Dim SecStr As String
        Dim SKey() As Byte
        Dim SIV() As Byte
        Dim ResStr As String
        Dim PubKey As String = "YOUR_16BYTE_KEY_"
        Dim PubIV As String = "InitVect12345678"
        Dim ByteFlds() As Byte
        Dim Res As Integer
        Dim AESObj As New RC2CryptoServiceProvider
        'The RegKey Parameter is the one generated when the user registered

        'We use the Version, ProdNum and SerNum to create the key
        SecStr = RegKey & Version & ProdNum & SerNum & LCase(RegKey)
        AESObj.KeySize = 128
        'Obfuscate the Initialization Vector
        SIV = System.Text.Encoding.ASCII.GetBytes(PubIV)
        SKey = System.Text.Encoding.ASCII.GetBytes(PubKey)
        For Idx As Integer = 0 To 15
            SIV(Idx) += CType(128, Byte)
        Next

        'Define a CryptoTransform to create the encryptor
        Encryptor = AESObj.CreateEncryptor(SKey, SIV)

        'Create a memory stream to hold the result of the encryption
        KeyStream = New MemoryStream

        'Create a CryptoStream to perform the encryption
        CryptStream = New CryptoStream(KeyStream, Encryptor,
            CryptoStreamMode.Write)

        'Get the bytes of the string to encrypt
        ByteFlds = System.Text.Encoding.ASCII.GetBytes(SecStr)

        'Encrypt the string bytes and place in the CryptoStream
        CryptStream.Write(ByteFlds, 0, ByteFlds.Length)

        'Flush the final block from the RC2 object
        CryptStream.FlushFinalBlock()

        'Get the encrypted string from the memory stream
        ByteOut = KeyStream.ToArray

        'Process the encrypted string and convert to characters
        CIdx = 0
        ResStr = ""
        Do While Len(ResStr) < 20 And CIdx < UBound(ByteOut)

            If ByteOut(CIdx) > 127 Then
                ByteOut(CIdx) -= CType(128, Byte)
            End If
            If ByteOut(CIdx) > 47 And ByteOut(CIdx) < 58 Then
                ResStr &= Chr(ByteOut(CIdx))
            ElseIf ByteOut(CIdx) > 64 And ByteOut(CIdx) < 91 Then
                ResStr &= Chr(ByteOut(CIdx))
            ElseIf ByteOut(CIdx) > 96 And ByteOut(CIdx) < 123 Then
                ResStr &= Chr(ByteOut(CIdx) - 32)
            End If
            CIdx += 1
        Loop
        'Ensure the string is at least 20 bytes
        Res = Len(ResStr)
        If Res < 20 Then
            For CIdx = 1 To 20 - Res
                ResStr &= Mid(ResStr, CIdx + 2)
            Next
        End If
        Return ResStr
    End Function
#End Region

#Region "Public Functions"
    Public Function CalculateActivationKey(ByVal RegistrationKey As String) As String
        'This is the function used for obtaining the activation key
        'Clear the error description
        msErrorDesc = ""
        'First, load the product and serial numbers and product version from the
        'spreadsheet table that was given by the user

        If Not ValidateSerialNumber() Then
            'Activation key cannot be calculated if the serial number is not valid
            msVersion = "Demo"
            CalculateActivationKey = ""
            Exit Function
        End If

        'Compute the activation key from the serial number and original
        'registration code
        Dim ActKey As String = ActKeyFromRegKey(RegistrationKey, msVersion, msProdNum, msSerNum)

        If Not TestMode Then
            ' Update the user registration table and generate an error
            ' if the serial number was already registered 3 times
            If Not ValidateRegistration(ActKey) Then

                'Note, if this occurs, the activation key still has to be shared with
                'the customer to avoid over-writing their existing installation
                msVersion = "Demo"
                CalculateActivationKey = ""
                Exit Function
            End If
        End If

        'Return informational message
        msErrorDesc = "Registration and Activation completed successfully."
        'Return the successfully calculated key
        Return ActKey
    End Function
#End Region

#Region "Private Procedures and Functions"

    Private Function ValidateSerialNumber() As Boolean
        'This method reads the registered serial numbers table (can be XLS or CSV format)
        'and determines whether the given serial number is valid

        'Note: this method can also be used for reading out the registration table.

        Dim ColName As String
        Dim dr() As DataRow
        Dim rdt As DataTable = Nothing
        Dim PN As String
        Dim ErrCnt As Integer = 0
        If IsSpecialAccessNumber(msSerNum) Then
            'No need to access the table if the given number is a special access number
            Return True
        End If
        If File.Exists(msSpreadSheetFilePath) Then
            Do While ErrCnt < 5 And rdt Is Nothing
                'Request read from table
                rdt = ReadXLSFile(msSpreadSheetFilePath, msSpreadsheetName)
                ErrCnt += 1
                Thread.Sleep(100)
            Loop
            If Not (rdt Is Nothing) Then
                Try
                    ColName = rdt.Columns(0).ColumnName
                    dr = rdt.Select(ColName & " = '" & Replace(msSerNum, "'", "''") & "'")
                    If dr.Length > 0 Then
                        ColName = rdt.Columns(1).ColumnName
                        For Row As Integer = 0 To dr.Length - 1

                            PN = CStr(dr(Row).Item(ColName))
                            If Left(PN, 6) = "M1326-" Then
                                'Set the product number and version
                                ProductNumber = PN
                                Return True
                            Else
                                'This is not a MellaVia product serial number
                                msErrorDesc = "The specified serial number is not for a MellaVia " &
                                        "product."
                                Return False
                            End If
                        Next
                    End If
                    msErrorDesc = "No matching serial number was found in table " &
                                msSpreadsheetName & "."
                Catch ex As Exception
                    'Exception error encountered
                    msErrorDesc = "Exception thrown: " & ex.ToString
                End Try
            Else
                'Table could not be opened
                msErrorDesc = "Table " & msSpreadsheetName & " could not be opened."
            End If
        Else
            'File not found
            msErrorDesc = "File " & msSpreadSheetFilePath & " could not be found."
        End If
        Return False

    End Function
    Private Function ValidateRegistration(ByVal ActKey As String) As Boolean
        'This method adds a registration row into the registered users table
        ' -Note, the table to be used is in the SQL server specified
        'Methods used by this one in  clsDataConnection.vb in NBSCRegistration.Support project:
        '1. GetDb - retrieves the registration table into a DataTable 
        '2. UpdateDb - writes the changes in the DataTable back to the database


        Dim cn As clsDataConnection
        Dim dr() As DataRow
        Dim rdt As DataTable = Nothing
        Dim drr As DataRow
        'Search the registered user table to see if the product number-serial number
        'combination already exists in the table.  If so,do not allow
        Dim RetVal As String = ""
        If msFullUserName = "" Then
            msErrorDesc = "The UserName Property must be set."
            Return False
        End If
        If msOrganization = "" Then
            msErrorDesc = "The CompanyName Property must be set."
            Return False
        End If

        If msServerName = "" Then
            msErrorDesc = "The ServerName Property must be set."
            Return False
        End If
        If msDatabaseName = "" Then
            msErrorDesc = "The DatabaseName Property must be set."
            Return False
        End If
        If msDataTableName = "" Then
            msErrorDesc = "The DataTableName Property must be set."
            Return False
        End If

        If msSvrConnStr <> "" Then
            cn = New clsDataConnection(msServerName, msSvrConnStr)
        Else
            cn = New clsDataConnection(msServerName)
        End If
        If Not TestMode Then
            'clsDataConnection.GetDb is used for getting the name, address and 
            'serial Number set of fields from SQL server
            'Also used by other projects.
            rdt = New DataTable(msDataTableName)
            RetVal = cn.GetDb(rdt, msDatabaseName, msDataTableName)
            If RetVal <> "Success" Then
                msErrorDesc = RetVal
                Return False
            End If
        End If

        'Next, search for matching serial numbers.  If one is found, modify the
        'activation accordingly.
        If Not (rdt Is Nothing) Then
            dr = rdt.Select("SerialNum = '" & Replace(msSerNum, "'", "''") & "'")
            If dr.Length >= 3 Then
                If Not IsSpecialAccessNumber(msSerNum) Then
                    'The serial number has already been registered 3 times.
                    'Need to contact the vendor to get an activation update.
                    msErrorDesc = "This serial number has already been registered three " &
                                "times."
                    Return False
                End If
            End If
            'Create a new row for the registration dataset
            drr = rdt.NewRow
            drr.Item("TStamp") = Date.Now
            drr.Item("PreName") = msPreName
            drr.Item("FName") = msFirstName
            drr.Item("LName") = msLastName
            drr.Item("FullName") = msFullUserName
            drr.Item("Title") = msTitle
            drr.Item("Organization") = msOrganization
            drr.Item("Address") = msAddress
            drr.Item("Building") = msBldg
            drr.Item("Dept") = msDept
            drr.Item("City") = msCity
            drr.Item("State") = msState
            drr.Item("Zip") = msZip
            drr.Item("Country") = msCountry
            drr.Item("Phone") = msPhone
            drr.Item("Fax") = msFax
            drr.Item("Email") = msEMail
            drr.Item("SerialNum") = msSerNum
            drr.Item("LicenseNum") = ActKey
            If msVersion = "Platinum" Then
                drr.Item("ProductType") = "MellaVia Batch Control Plus"
            ElseIf msVersion = "Gold" Then
                drr.Item("ProductType") = "MellaVia Batch Control"
            ElseIf msVersion = "Silver" Then
                drr.Item("ProductType") = "MellaVia Track and Trend"
            Else
                drr.Item("ProductType") = "MellaVia Demo"
            End If
            drr.Item("IPAdder") = msIPAddr
            drr.Item("Status") = "New"
            'Add the row
            rdt.Rows.Add(drr)
            'Update the database
            If Not TestMode Then
                'clsDataConnection.UpdateDb used to update the registration database (SQL server)
                RetVal = cn.UpdateDb(rdt, msDatabaseName, msDataTableName)
            End If
            If RetVal <> "Success" Then
                'Failed to add new registration row
                msErrorDesc = "Unable to add new registration to table " & msDataTableName &
                                ".  " & RetVal
            Else
                'Registration procedure successful
                Return True
            End If
        Else
            'Table could not be opened
            msErrorDesc = "Table " & msDataTableName & " could not be opened."
        End If
        Return False

    End Function

    Private Function IsSpecialAccessNumber(ByVal SerNum As String) As Boolean
        'Layout of a special access number
        'Characters 1 - 2:       Year offset from 1942
        'Characters 3 - 4, 7:    Check value
        'Characters 5 - 6:       Day of month, digits reversed
        'Characters 8 - 9:       Month, digits reversed
        Dim SysCI As CultureInfo
        Dim strDate As String
        Dim Mo As Integer
        Dim DValue As Long
        Dim Tdate As Date
        Dim Dy As Integer
        Dim Yr As Integer
        Dim SN As Integer
        Dim Ck As Integer
        Dim Mr As Integer

        If Len(SerNum) <> 9 Then
            Return False
            'Not a special access number
        End If
        If Not IsNumeric(SerNum) Then
            Return False
            'Not a special access number
        End If
        SN = CInt(Left(SerNum, 2))
        'Compute the month from characters 9 and 8
        Mr = CInt(Right(SerNum, 1)) * 10 + CInt(Mid(SerNum, 8, 1))
        'Compute the day of month from characters 6 and 5
        Ck = CInt(Mid(SerNum, 6, 1)) * 10 + CInt(Mid(SerNum, 5, 1))
        'Extract the check value from characters 3, 4 and 7
        Yr = CInt(Mid(SerNum, 3, 2)) * 10 + CInt(Mid(SerNum, 7, 1))
        'Validate the serial number check digits
        'Check for modulus 1000 of the computed constant
        If ((((SN Mod 100) * Ck) * Mr) Mod 1000) <> Yr Then
            Return False
            'Not a special access number
        End If

        SysCI = New CultureInfo("en-us")
        'Build a date string (year/month/day)
        strDate = Format(SN + 1942, "00") & "/" & Format(Mr, "00") & "/" & Format(Ck, "00")
        'Convert to a date with US culture
        If Not Date.TryParse(strDate, SysCI, DateTimeStyles.None, Tdate) Then
            'Not a special access number
            Return False
        End If
        'Compute the difference in days between the Tdate and the current date
        DValue = DateDiff(DateInterval.Day, Tdate, Now)
        If DValue < 0 Or DValue > 7 Then
            'Not a special access number
            Return False
        End If

        Return True
        'This is a special access number
    End Function
    Private Function ReadXLSFile( _
            ByVal sourceFile As String, ByVal worksheetName As String) As DataTable
        'This procedure is for reading selected data from an XLS file and returning it in a 
        'data table

        Dim excel As String

        Dim dix As System.Data.DataTable

        Dim line As String
        Dim sr As StreamReader
        Dim dkr As DataRow
        Dim cc As Integer
        Dim ARet As Boolean
        Dim FVal As String
        Dim dkc As DataColumn

        If UCase(Right(sourceFile, 4)) = ".XLS" Then
            Try
                Dim myOleDbCommand As System.Data.OleDb.OleDbCommand
                Dim myOleDbDataAdapter As System.Data.OleDb.OleDbDataAdapter
                'Define the OleDB connection

                Dim excelConnection As System.Data.OleDb.OleDbConnection = Nothing
                myOleDbCommand = Nothing
                myOleDbDataAdapter = Nothing
                excel = "Provider=Microsoft.Jet.OLEDB.4.0" & _
                    ";Data Source=" & sourceFile & _
                     ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1"""
                excelConnection = New _
                System.Data.OleDb.OleDbConnection(excel)
                'Open the connection
                excelConnection.Open()

                'Define the command object
                myOleDbCommand = New _
                System.Data.OleDb.OleDbCommand( _
                "SELECT * FROM [" & worksheetName & "$]", excelConnection)

                'Define the command type. Default it is Text.
                myOleDbCommand.CommandType = CommandType.Text

                'Define the Data Adapter and fill the passed dataset
                myOleDbDataAdapter = New _
                System.Data.OleDb.OleDbDataAdapter(myOleDbCommand)

                dix = New DataTable
                myOleDbDataAdapter.Fill(dix)

                'Close the connection
                excelConnection.Close()

                'release the resources held by the objects
                excelConnection.Dispose()
                myOleDbCommand.Dispose()
                myOleDbDataAdapter.Dispose()
                Return dix

            Catch ex As Exception
                Return Nothing
            End Try
        ElseIf UCase(Right(sourceFile, 4)) = ".CSV" Then
            'Open the text file
            Dim n As Integer = 0
            FVal = ""
            sr = New StreamReader(sourceFile)
            dix = New DataTable
            Do While Not sr.EndOfStream
                line = sr.ReadLine
                If n = 0 Then
                    'This is the header line - describes the column names.  Since there can't be
                    'two columns with the same number, this is also the property name
                    'that must be used in selection.
                    Do
                        ARet = GetCSVFld(line, FVal)
                        If ARet Then
                            'Add a column to the datatable
                            dkc = New DataColumn(FVal)
                            dkc.DataType = System.Type.GetType("System.String")
                            dix.Columns.Add(dkc)
                        End If
                    Loop While ARet
                    dix.TableName = "bcextract"
                    dix.AcceptChanges()
                Else
                    'Get the fields from the line
                    dkr = dix.NewRow
                    cc = 0
                    Do
                        ARet = GetCSVFld(line, FVal)
                        If ARet Then
                            dkr(cc) = FVal
                            cc += 1
                        End If
                    Loop While ARet
                    dix.Rows.Add(dkr)
                End If
                n += 1
            Loop
            sr.Close()
            sr.Dispose()
            Return dix
        Else
            Return Nothing    'Neither extension can be read
        End If

    End Function
    Private Function AddRegistrationRow( _
            ByVal sourceFile As String, ByVal worksheetName As String, ByVal ActKey As String) _
            As Boolean
        'This function adds the specified registration info into a new
        'row in the xls file specified, computing the license number as specified
        '
        'The sourceFile parameter is the registration file containing the
        'serial number description, product number and original license info
        'The worksheetName parameter is the name of the table.
        'The ActKey parameter is the activation key to record in the
        'registration xls file.


        'Start by connecting to the XLS file containing the registration database
        Dim strConn As String = "Provider=Microsoft.Jet.OLEDB.4.0" & _
            ";Data Source=" & sourceFile & _
             ";Extended Properties=""Excel 8.0;HDR=Yes"""
        Dim MSEXLConn As OleDbConnection = Nothing
        Dim AddCmd As OleDbCommand = Nothing

        'Open the workbook and worksheet
        Try
            MSEXLConn = New OleDb.OleDbConnection(strConn)
            MSEXLConn.Open()
            AddCmd = New OleDbCommand
            AddCmd.Connection = MSEXLConn

            'Add a row to the worksheet
            AddCmd.CommandText = "Insert into [" & worksheetName & _
                    "$] (SERIALNUMBER, PRODUCTNUMBER, USERNAME, COMPANYNAME, ACTIVATIONKEY) " & _
                    "values (?, ?, ?, ?, ?)"
            AddCmd.Parameters.AddWithValue("@SerialNumber", msSerNum)
            AddCmd.Parameters.AddWithValue("@ProductNumber", msProdNum)
            AddCmd.Parameters.AddWithValue("@UserName", msFullUserName)
            AddCmd.Parameters.AddWithValue("@CompanyName", msOrganization)
            AddCmd.Parameters.AddWithValue("@ActivationKey", ActKey)
            AddCmd.ExecuteNonQuery()

            'Close the connection
            MSEXLConn.Close()
            MSEXLConn.Dispose()
            AddCmd.Dispose()
            Return True
        Catch ex As Exception
            'Not an error for the registration to fail
            Return False
        End Try
    End Function
    Private Function GetCSVFld(ByRef Inp As String, ByRef Fld As String) As Boolean
        Dim Res As Integer

        Res = InStr(Inp, Chr(34))   'Look for a quote
        If Res > 0 Then
            Inp = Right(Inp, Len(Inp) - Res)
            Res = InStr(Inp, Chr(34))   'Look for next quote
            If Res > 0 Then
                Fld = Left(Inp, Res - 1)
                Inp = Right(Inp, Len(Inp) - Res)
                If Left(Inp, 1) = "," Then
                    Inp = Right(Inp, Len(Inp) - 1)
                End If
                Return True
            End If
            Return False
        End If
        Return False
    End Function

#End Region

End Class
