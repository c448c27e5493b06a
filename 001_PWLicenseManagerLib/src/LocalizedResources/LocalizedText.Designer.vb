Option Strict On
Option Explicit On

Namespace LocalizedResources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class LocalizedText
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        Friend Sub New()
            MyBase.New()
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager(ResourceKeyLookup.ResourceKeyTable.GetString(64), GetType(LocalizedText).Assembly)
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
        
        Friend Shared ReadOnly Property ActivatedWithOutProxy() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(130), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ActivatedWithProxy() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(176), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EnterPass() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(216), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EnterProxyIPAndPort() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(238), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property EnterUsername() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(280), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ERRx00() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(310), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ERRx01() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(326), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ERRx02() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(342), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC001() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(358), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC002() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(374), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC003() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(390), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC004() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(406), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC005() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(422), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC006() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(438), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC007() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(454), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC008() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(470), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC009() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(486), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC010() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(502), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC011() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(518), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC012() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(534), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC013() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(550), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC014() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(566), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC015() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(582), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC016() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(598), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC017() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(614), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ExC018() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(630), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Help() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(646), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property HttpWwwCylanorDe() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(658), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LicenseActSuccessful() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(698), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LicenseReturnSuccessful() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(742), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property LogsikEvaluation() As String
            Get
                Return ResourceManager.GetString("LogsikEvaluation", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property NotActivated() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(792), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PleaseWaitLicenseActivation() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(820), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property PleaseWaitLicenseReturn() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(878), resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SOFTWARESolidWorksLicensesSerialNumbers() As String
            Get
                Return ResourceManager.GetString(ResourceKeyLookup.ResourceKeyTable.GetString(928), resourceCulture)
            End Get
        End Property
    End Class
End Namespace
