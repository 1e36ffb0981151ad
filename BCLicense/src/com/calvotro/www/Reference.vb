' Client proxy for a SOAP web service with two operations: one sends product details, user data
' and file and database locations, and the other sends only product details and user data. Both
' operations return a string. Each can run synchronously through Invoke, returning element 0 of
' the reply array, or asynchronously through InvokeAsync, which calls a private handler that
' raises a completed event carrying the typed result. The constructor takes the address from the
' shared settings object. The shadowed Url and UseDefaultCredentials properties share a flag so
' that default credentials switched on automatically for a localhost address are dropped when the
' address moves elsewhere. The three data classes are plain property bags that the XML serializer
' turns into request elements.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.calvotro.www
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ProductRegistrationSoap", [Namespace]:="http://calvotro.com/")>  _
    Partial Public Class ProductRegistration
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached callback passed to InvokeAsync for RegisterSoftware; it is created on the first
        ''' asynchronous call and reused afterwards.
        ''' </summary>
        Private RegisterSoftwareOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Same role as the field above, for RegisterSoftwareProduction calls.
        ''' </summary>
        Private RegisterSoftwareProductionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller set UseDefaultCredentials, or when the starting address was not
        ''' local. While it is False, moving Url from a local address to a non-local one turns
        ''' default credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigned through the shadowed Url setter below, so the credential check runs even
            ' during construction.
            Me.Url = My.MySettings.Default.BCLicense_com_calvotro_www_ProductRegistration
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed setter, which marks the flag True. The next line
                ' must reset it so the Url setter can still undo this automatic choice.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting address counts as an explicit choice, so later Url changes
                ' leave UseDefaultCredentials as it is.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base property so that leaving a local address can undo the credentials the
        ''' constructor switched on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose the value, which stops
        ''' the Url setter from overriding that choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event RegisterSoftwareCompleted As RegisterSoftwareCompletedEventHandler
        
        '''<remarks/>
        Public Event RegisterSoftwareProductionCompleted As RegisterSoftwareProductionCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://calvotro.com/RegisterSoftware", RequestNamespace:="http://calvotro.com/", ResponseNamespace:="http://calvotro.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterSoftware(ByVal details As ProductDetails, ByVal user As RegisteredUser, ByVal files As RegistrationFiles) As <System.Xml.Serialization.XmlElementAttribute("RegisterSoftwareResult")> String
            ' Blocking call. The name passed must match this method so its SOAP attributes are
            ' found. The argument array follows the parameter order, and element 0 of the reply is
            ' the operation's return value.
            Dim results() As Object = Me.Invoke("RegisterSoftware", New Object() {details, user, files})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RegisterSoftwareAsync(ByVal details As ProductDetails, ByVal user As RegisteredUser, ByVal files As RegistrationFiles)
            ' Overload without user state, so handlers cannot tell concurrent completions apart by
            ' UserState.
            Me.RegisterSoftwareAsync(details, user, files, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RegisterSoftwareAsync(ByVal details As ProductDetails, ByVal user As RegisteredUser, ByVal files As RegistrationFiles, ByVal userState As Object)
            ' The callback is built once and reused, so repeated calls do not allocate a new one.
            If (Me.RegisterSoftwareOperationCompleted Is Nothing) Then
                Me.RegisterSoftwareOperationCompleted = AddressOf Me.OnRegisterSoftwareOperationCompleted
            End If
            ' Returns at once. The framework later calls the cached callback with an
            ' InvokeCompletedEventArgs, posted to the context captured when the call started.
            Me.InvokeAsync("RegisterSoftware", New Object() {details, user, files}, Me.RegisterSoftwareOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the framework's completion data into the typed event arguments for this
        ''' operation.
        ''' </summary>
        Private Sub OnRegisterSoftwareOperationCompleted(ByVal arg As Object)
            ' RegisterSoftwareCompletedEvent is the hidden delegate field the language creates for
            ' the event, so this skips the work when no handler is attached.
            If (Not (Me.RegisterSoftwareCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, error, cancellation and user state are passed through unchanged, even
                ' on failure; the typed Result property checks the outcome before reading the
                ' array.
                RaiseEvent RegisterSoftwareCompleted(Me, New RegisterSoftwareCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://calvotro.com/RegisterSoftwareProduction", RequestNamespace:="http://calvotro.com/", ResponseNamespace:="http://calvotro.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegisterSoftwareProduction(ByVal details As ProductDetails, ByVal user As RegisteredUser) As <System.Xml.Serialization.XmlElementAttribute("RegisterSoftwareProductionResult")> String
            ' Same pattern as RegisterSoftware, with only two arguments in the array, so no file
            ' or database locations are sent.
            Dim results() As Object = Me.Invoke("RegisterSoftwareProduction", New Object() {details, user})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RegisterSoftwareProductionAsync(ByVal details As ProductDetails, ByVal user As RegisteredUser)
            ' Overload without user state, matching the one for RegisterSoftware.
            Me.RegisterSoftwareProductionAsync(details, user, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RegisterSoftwareProductionAsync(ByVal details As ProductDetails, ByVal user As RegisteredUser, ByVal userState As Object)
            ' Lazily built and cached, like the RegisterSoftware callback.
            If (Me.RegisterSoftwareProductionOperationCompleted Is Nothing) Then
                Me.RegisterSoftwareProductionOperationCompleted = AddressOf Me.OnRegisterSoftwareProductionOperationCompleted
            End If
            ' The argument order must match RegisterSoftwareProduction's parameters.
            Me.InvokeAsync("RegisterSoftwareProduction", New Object() {details, user}, Me.RegisterSoftwareProductionOperationCompleted, userState)
        End Sub
        
        Private Sub OnRegisterSoftwareProductionOperationCompleted(ByVal arg As Object)
            ' Tests the hidden event field so nothing is built or raised without subscribers.
            If (Not (Me.RegisterSoftwareProductionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Completion data is wrapped in this operation's own event argument type, whose
                ' Result reads element 0.
                RaiseEvent RegisterSoftwareProductionCompleted(Me, New RegisterSoftwareProductionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call started with the same userState; its
            ' completion handler then sees Cancelled set.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Despite the name, no file system is checked. The result is True only for an absolute URI
        ''' whose host name is localhost, in any letter case, on port 1024 or above; Nothing or an
        ''' empty string gives False without parsing.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address throws here instead of returning False.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://calvotro.com/")>  _
    Partial Public Class ProductDetails
        
        ''' <summary>
        ''' Both values are serialized as child elements in the service namespace and sent with each
        ''' of the two operations.
        ''' </summary>
        Private productNameField As String
        
        Private secretKeyField As String
        
        '''<remarks/>
        Public Property ProductName() As String
            Get
                Return Me.productNameField
            End Get
            Set
                Me.productNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SecretKey() As String
            Get
                Return Me.secretKeyField
            End Get
            Set
                Me.secretKeyField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://calvotro.com/")>  _
    Partial Public Class RegisteredUser
        
        ''' <summary>
        ''' Every field is a string written as a child element in declaration order. Fields left as
        ''' Nothing are omitted from the request by the serializer.
        ''' </summary>
        Private errorDescriptionField As String
        
        Private licenseVersionField As String
        
        Private productNumberField As String
        
        Private serialNumberField As String
        
        Private registrationKeyField As String
        
        Private preNameField As String
        
        Private firstNameField As String
        
        Private lastNameField As String
        
        Private titleField As String
        
        Private organizationField As String
        
        Private addressField As String
        
        Private buildingField As String
        
        Private cityField As String
        
        Private stateField As String
        
        Private zipField As String
        
        Private countryField As String
        
        Private phoneNumberField As String
        
        Private faxField As String
        
        Private emailAddressField As String
        
        Private departmentField As String
        
        Private productTypeField As String
        
        Private ipAddressField As String
        
        '''<remarks/>
        Public Property ErrorDescription() As String
            Get
                Return Me.errorDescriptionField
            End Get
            Set
                Me.errorDescriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LicenseVersion() As String
            Get
                Return Me.licenseVersionField
            End Get
            Set
                Me.licenseVersionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ProductNumber() As String
            Get
                Return Me.productNumberField
            End Get
            Set
                Me.productNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SerialNumber() As String
            Get
                Return Me.serialNumberField
            End Get
            Set
                Me.serialNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RegistrationKey() As String
            Get
                Return Me.registrationKeyField
            End Get
            Set
                Me.registrationKeyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PreName() As String
            Get
                Return Me.preNameField
            End Get
            Set
                Me.preNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FirstName() As String
            Get
                Return Me.firstNameField
            End Get
            Set
                Me.firstNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LastName() As String
            Get
                Return Me.lastNameField
            End Get
            Set
                Me.lastNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Organization() As String
            Get
                Return Me.organizationField
            End Get
            Set
                Me.organizationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Building() As String
            Get
                Return Me.buildingField
            End Get
            Set
                Me.buildingField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property State() As String
            Get
                Return Me.stateField
            End Get
            Set
                Me.stateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Zip() As String
            Get
                Return Me.zipField
            End Get
            Set
                Me.zipField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PhoneNumber() As String
            Get
                Return Me.phoneNumberField
            End Get
            Set
                Me.phoneNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Fax() As String
            Get
                Return Me.faxField
            End Get
            Set
                Me.faxField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property EmailAddress() As String
            Get
                Return Me.emailAddressField
            End Get
            Set
                Me.emailAddressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Department() As String
            Get
                Return Me.departmentField
            End Get
            Set
                Me.departmentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ProductType() As String
            Get
                Return Me.productTypeField
            End Get
            Set
                Me.productTypeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IpAddress() As String
            Get
                Return Me.ipAddressField
            End Get
            Set
                Me.ipAddressField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.3082"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://calvotro.com/")>  _
    Partial Public Class RegistrationFiles
        
        ''' <summary>
        ''' Holds data source and store paths, a worksheet name, and database server, database and
        ''' table names. Only RegisterSoftware takes this type.
        ''' </summary>
        Private registrationFilePathToDataSourceField As String
        
        Private registrationFilePathToDataStoreField As String
        
        Private registrationFileWorkSheetNameField As String
        
        Private databaseServerNameField As String
        
        Private databaseNameField As String
        
        Private databaseTableNameField As String
        
        '''<remarks/>
        Public Property RegistrationFilePathToDataSource() As String
            Get
                Return Me.registrationFilePathToDataSourceField
            End Get
            Set
                Me.registrationFilePathToDataSourceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RegistrationFilePathToDataStore() As String
            Get
                Return Me.registrationFilePathToDataStoreField
            End Get
            Set
                Me.registrationFilePathToDataStoreField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RegistrationFileWorkSheetName() As String
            Get
                Return Me.registrationFileWorkSheetNameField
            End Get
            Set
                Me.registrationFileWorkSheetNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DatabaseServerName() As String
            Get
                Return Me.databaseServerNameField
            End Get
            Set
                Me.databaseServerNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DatabaseName() As String
            Get
                Return Me.databaseNameField
            End Get
            Set
                Me.databaseNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DatabaseTableName() As String
            Get
                Return Me.databaseTableNameField
            End Get
            Set
                Me.databaseTableNameField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RegisterSoftwareCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The whole reply array from the call; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, so only code in this assembly, here the proxy's completion handler,
        ''' creates these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so the array is read only after a
                ' successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RegisterSoftwareProductionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The whole reply array from the call; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Built only by the proxy's completion handler for RegisterSoftwareProduction.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws on failure or cancellation before element 0 is cast to String.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
