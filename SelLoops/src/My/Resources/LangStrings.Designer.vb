Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")> _
    Friend Class LangStrings
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SelLoops.LangStrings", GetType(LangStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property strAdd() As String
            Get
                Return ResourceManager.GetString("strAdd", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strBrowsing() As String
            Get
                Return ResourceManager.GetString("strBrowsing", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strCantDrop() As String
            Get
                Return ResourceManager.GetString("strCantDrop", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strCfmRmv() As String
            Get
                Return ResourceManager.GetString("strCfmRmv", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strClose() As String
            Get
                Return ResourceManager.GetString("strClose", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strLoopItems() As String
            Get
                Return ResourceManager.GetString("strLoopItems", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strLoopsGrpBx() As String
            Get
                Return ResourceManager.GetString("strLoopsGrpBx", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strMainLabel() As String
            Get
                Return ResourceManager.GetString("strMainLabel", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strMDItem() As String
            Get
                Return ResourceManager.GetString("strMDItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strMinReq() As String
            Get
                Return ResourceManager.GetString("strMinReq", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strName() As String
            Get
                Return ResourceManager.GetString("strName", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strNoItems() As String
            Get
                Return ResourceManager.GetString("strNoItems", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strOUItem() As String
            Get
                Return ResourceManager.GetString("strOUItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strPVItem() As String
            Get
                Return ResourceManager.GetString("strPVItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strRmv() As String
            Get
                Return ResourceManager.GetString("strRmv", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strRmvAll() As String
            Get
                Return ResourceManager.GetString("strRmvAll", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strSameServer() As String
            Get
                Return ResourceManager.GetString("strSameServer", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strServerGrpBx() As String
            Get
                Return ResourceManager.GetString("strServerGrpBx", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strSPItem() As String
            Get
                Return ResourceManager.GetString("strSPItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strUNItem() As String
            Get
                Return ResourceManager.GetString("strUNItem", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property strWarnRmvLp() As String
            Get
                Return ResourceManager.GetString("strWarnRmvLp", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
