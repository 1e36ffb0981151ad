' Provides one shared, thread-synchronized settings object whose only shown value is the address
' the registration service proxy connects to. The address is application-scoped, so it comes from
' the configuration file, or from the default on the property when the file has none. In a Windows
' Forms build, the first read of Default also attaches a shutdown handler. That handler saves
' settings on exit when the application is configured to do so.
Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        ''' <summary>
        ''' Built once when the class is first used. Synchronized wraps it so access through the
        ''' base class is serialized across threads, and every caller of Default gets this same
        ''' object.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' Set after the shutdown handler is attached, so later reads of Default do not attach it
    ''' again.
    ''' </summary>
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        ' Saving happens only if the application is set to save settings on exit; otherwise
        ' changes made at run time are discarded on shutdown.
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               ' Double-checked test: the outer check skips the lock on later reads, and the inner
               ' check stops two threads that both passed the outer one from adding the handler
               ' twice.
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        ''' <summary>
        ''' Application-scoped, so the value is read-only at run time and can only be changed
        ''' through configuration; the special-setting marker tags it as a web service address.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8091/ws/ProductRegistration.asmx")>  _
        Public ReadOnly Property BCLicense_com_calvotro_www_ProductRegistration() As String
            Get
                ' Reads through the base indexer by setting name; the cast is needed because the
                ' indexer returns Object, and the key must match the property name exactly.
                Return CType(Me("BCLicense_com_calvotro_www_ProductRegistration"),String)
            End Get
        End Property
    End Class
End Namespace
