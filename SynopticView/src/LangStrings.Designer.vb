<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class LangStrings
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SynopticView.LangStrings", GetType(LangStrings).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Color.
    '''</summary>
    Friend Shared ReadOnly Property strColor() As String
        Get
            Return ResourceManager.GetString("strColor", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Format.
    '''</summary>
    Friend Shared ReadOnly Property strFormat() As String
        Get
            Return ResourceManager.GetString("strFormat", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Loop.
    '''</summary>
    Friend Shared ReadOnly Property strLoop() As String
        Get
            Return ResourceManager.GetString("strLoop", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Max.
    '''</summary>
    Friend Shared ReadOnly Property strMax() As String
        Get
            Return ResourceManager.GetString("strMax", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Max Value.
    '''</summary>
    Friend Shared ReadOnly Property strMaxNum() As String
        Get
            Return ResourceManager.GetString("strMaxNum", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Min.
    '''</summary>
    Friend Shared ReadOnly Property strMin() As String
        Get
            Return ResourceManager.GetString("strMin", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Minimum cannot be greater than Maximum.
    '''</summary>
    Friend Shared ReadOnly Property strMin_Max() As String
        Get
            Return ResourceManager.GetString("strMin>Max", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Min Value.
    '''</summary>
    Friend Shared ReadOnly Property strMinNum() As String
        Get
            Return ResourceManager.GetString("strMinNum", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to New Name.
    '''</summary>
    Friend Shared ReadOnly Property strNewName() As String
        Get
            Return ResourceManager.GetString("strNewName", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to None.
    '''</summary>
    Friend Shared ReadOnly Property strNone() As String
        Get
            Return ResourceManager.GetString("strNone", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to OU.
    '''</summary>
    Friend Shared ReadOnly Property strOU() As String
        Get
            Return ResourceManager.GetString("strOU", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to PV.
    '''</summary>
    Friend Shared ReadOnly Property strPV() As String
        Get
            Return ResourceManager.GetString("strPV", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Read EFT.
    '''</summary>
    Friend Shared ReadOnly Property strRdEFT() As String
        Get
            Return ResourceManager.GetString("strRdEFT", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Read.
    '''</summary>
    Friend Shared ReadOnly Property strRead() As String
        Get
            Return ResourceManager.GetString("strRead", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Rename.
    '''</summary>
    Friend Shared ReadOnly Property strReName() As String
        Get
            Return ResourceManager.GetString("strReName", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Setup.
    '''</summary>
    Friend Shared ReadOnly Property strSetup() As String
        Get
            Return ResourceManager.GetString("strSetup", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Single.
    '''</summary>
    Friend Shared ReadOnly Property strSingle() As String
        Get
            Return ResourceManager.GetString("strSingle", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to SP.
    '''</summary>
    Friend Shared ReadOnly Property strSP() As String
        Get
            Return ResourceManager.GetString("strSP", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Span.
    '''</summary>
    Friend Shared ReadOnly Property strSpan() As String
        Get
            Return ResourceManager.GetString("strSpan", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to S.
    '''</summary>
    Friend Shared ReadOnly Property strSummAbrv() As String
        Get
            Return ResourceManager.GetString("strSummAbrv", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Summary.
    '''</summary>
    Friend Shared ReadOnly Property strSummary() As String
        Get
            Return ResourceManager.GetString("strSummary", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Z/O.
    '''</summary>
    Friend Shared ReadOnly Property strZmOuAbrv() As String
        Get
            Return ResourceManager.GetString("strZmOuAbrv", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Zero/Offset.
    '''</summary>
    Friend Shared ReadOnly Property strZmOut() As String
        Get
            Return ResourceManager.GetString("strZmOut", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Zoom.
    '''</summary>
    Friend Shared ReadOnly Property strZoom() As String
        Get
            Return ResourceManager.GetString("strZoom", resourceCulture)
        End Get
    End Property
End Class
