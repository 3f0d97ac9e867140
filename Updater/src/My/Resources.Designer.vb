Option Strict On
Option Explicit On

Namespace My.Resources

    'Strongly typed access to the string resources in Resources.resx.
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property SoftwareFolder() As String
            Get
                Return ResourceManager.GetString("SoftwareFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgTitlInfo() As String
            Get
                Return ResourceManager.GetString("MsgTitlInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CredentialsRegistryPath() As String
            Get
                Return ResourceManager.GetString("CredentialsRegistryPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegUserName() As String
            Get
                Return ResourceManager.GetString("RegUserName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegPassword() As String
            Get
                Return ResourceManager.GetString("RegPassword", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RegDomain() As String
            Get
                Return ResourceManager.GetString("RegDomain", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrSaveCredentials() As String
            Get
                Return ResourceManager.GetString("MsgErrSaveCredentials", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrLoadCredentials() As String
            Get
                Return ResourceManager.GetString("MsgErrLoadCredentials", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrClearCredentials() As String
            Get
                Return ResourceManager.GetString("MsgErrClearCredentials", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrDownloadString1() As String
            Get
                Return ResourceManager.GetString("MsgErrDownloadString1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrDownloadString2() As String
            Get
                Return ResourceManager.GetString("MsgErrDownloadString2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Msg050() As String
            Get
                Return ResourceManager.GetString("Msg050", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AppName() As String
            Get
                Return ResourceManager.GetString("AppName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AppVersion() As String
            Get
                Return ResourceManager.GetString("AppVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrConvToBool() As String
            Get
                Return ResourceManager.GetString("MsgErrConvToBool", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrVerificationCleanRegistryCU1() As String
            Get
                Return ResourceManager.GetString("MsgErrVerificationCleanRegistryCU1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrVerificationCleanRegistryCU2() As String
            Get
                Return ResourceManager.GetString("MsgErrVerificationCleanRegistryCU2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrClearPreviousInstalled() As String
            Get
                Return ResourceManager.GetString("MsgErrClearPreviousInstalled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgInfBeginRGKeyToLookForAndDelete() As String
            Get
                Return ResourceManager.GetString("MsgInfBeginRGKeyToLookForAndDelete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrValueKindNotSupported() As String
            Get
                Return ResourceManager.GetString("MsgErrValueKindNotSupported", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrApplyRegistryEntries() As String
            Get
                Return ResourceManager.GetString("MsgErrApplyRegistryEntries", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrVerificationApplyRegistryCU1() As String
            Get
                Return ResourceManager.GetString("MsgErrVerificationApplyRegistryCU1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgInfBeginRemoveRegistryEntries() As String
            Get
                Return ResourceManager.GetString("MsgInfBeginRemoveRegistryEntries", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrRemoveRegistryEntries() As String
            Get
                Return ResourceManager.GetString("MsgErrRemoveRegistryEntries", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrGetParentFolderName() As String
            Get
                Return ResourceManager.GetString("MsgErrGetParentFolderName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrDeleteSubKey() As String
            Get
                Return ResourceManager.GetString("MsgErrDeleteSubKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrGetChildKey() As String
            Get
                Return ResourceManager.GetString("MsgErrGetChildKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrCreateLinkToRK() As String
            Get
                Return ResourceManager.GetString("MsgErrCreateLinkToRK", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrSetValueInKee() As String
            Get
                Return ResourceManager.GetString("MsgErrSetValueInKee", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgErrSetDwordValueInKee() As String
            Get
                Return ResourceManager.GetString("MsgErrSetDwordValueInKee", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strName() As String
            Get
                Return ResourceManager.GetString("strName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoDeskFolder() As String
            Get
                Return ResourceManager.GetString("AutoDeskFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoDeskWow6432Folder() As String
            Get
                Return ResourceManager.GetString("AutoDeskWow6432Folder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ApplicationXCAD() As String
            Get
                Return ResourceManager.GetString("ApplicationXCAD", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property addInFolder() As String
            Get
                Return ResourceManager.GetString("addInFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KEY_APPLICATION() As String
            Get
                Return ResourceManager.GetString("KEY_APPLICATION", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strTypeNameA() As String
            Get
                Return ResourceManager.GetString("strTypeNameA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strTypeNameB() As String
            Get
                Return ResourceManager.GetString("strTypeNameB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property scriptsFolder() As String
            Get
                Return ResourceManager.GetString("scriptsFolder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property StrApplicationVariableA() As String
            Get
                Return ResourceManager.GetString("StrApplicationVariableA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgInfEndRkmsPrevInstalled() As String
            Get
                Return ResourceManager.GetString("MsgInfEndRkmsPrevInstalled", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoDeskRootPath() As String
            Get
                Return ResourceManager.GetString("AutoDeskRootPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AutoDeskWow6432RootPath() As String
            Get
                Return ResourceManager.GetString("AutoDeskWow6432RootPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ApplicationXCADPath() As String
            Get
                Return ResourceManager.GetString("ApplicationXCADPath", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strTypeNameUpperA() As String
            Get
                Return ResourceManager.GetString("strTypeNameUpperA", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strTypeNameUpperB() As String
            Get
                Return ResourceManager.GetString("strTypeNameUpperB", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AccountAddIn() As String
            Get
                Return ResourceManager.GetString("AccountAddIn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MicrosoftAccount() As String
            Get
                Return ResourceManager.GetString("MicrosoftAccount", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MsgInfEndRGMS() As String
            Get
                Return ResourceManager.GetString("MsgInfEndRGMS", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
