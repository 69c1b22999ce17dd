Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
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
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property BeginCommentLine() As String
            Get
                Return ResourceManager.GetString("BeginCommentLine", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConfigFileName() As String
            Get
                Return ResourceManager.GetString("ConfigFileName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV1() As String
            Get
                Return ResourceManager.GetString("CSV1", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV10() As String
            Get
                Return ResourceManager.GetString("CSV10", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV11() As String
            Get
                Return ResourceManager.GetString("CSV11", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV12() As String
            Get
                Return ResourceManager.GetString("CSV12", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV13() As String
            Get
                Return ResourceManager.GetString("CSV13", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV14() As String
            Get
                Return ResourceManager.GetString("CSV14", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV15() As String
            Get
                Return ResourceManager.GetString("CSV15", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV16() As String
            Get
                Return ResourceManager.GetString("CSV16", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV17() As String
            Get
                Return ResourceManager.GetString("CSV17", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV18() As String
            Get
                Return ResourceManager.GetString("CSV18", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV19() As String
            Get
                Return ResourceManager.GetString("CSV19", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV2() As String
            Get
                Return ResourceManager.GetString("CSV2", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV20() As String
            Get
                Return ResourceManager.GetString("CSV20", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV21() As String
            Get
                Return ResourceManager.GetString("CSV21", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV22() As String
            Get
                Return ResourceManager.GetString("CSV22", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV23() As String
            Get
                Return ResourceManager.GetString("CSV23", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV24() As String
            Get
                Return ResourceManager.GetString("CSV24", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV25() As String
            Get
                Return ResourceManager.GetString("CSV25", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV26() As String
            Get
                Return ResourceManager.GetString("CSV26", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV27() As String
            Get
                Return ResourceManager.GetString("CSV27", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV28() As String
            Get
                Return ResourceManager.GetString("CSV28", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV29() As String
            Get
                Return ResourceManager.GetString("CSV29", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV3() As String
            Get
                Return ResourceManager.GetString("CSV3", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV30() As String
            Get
                Return ResourceManager.GetString("CSV30", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV31() As String
            Get
                Return ResourceManager.GetString("CSV31", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV4() As String
            Get
                Return ResourceManager.GetString("CSV4", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV5() As String
            Get
                Return ResourceManager.GetString("CSV5", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV6() As String
            Get
                Return ResourceManager.GetString("CSV6", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV7() As String
            Get
                Return ResourceManager.GetString("CSV7", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV8() As String
            Get
                Return ResourceManager.GetString("CSV8", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property CSV9() As String
            Get
                Return ResourceManager.GetString("CSV9", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DBLocationKey() As String
            Get
                Return ResourceManager.GetString("DBLocationKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DBNameKey() As String
            Get
                Return ResourceManager.GetString("DBNameKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DBPasswordKey() As String
            Get
                Return ResourceManager.GetString("DBPasswordKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DBPortKey() As String
            Get
                Return ResourceManager.GetString("DBPortKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DBUserIDKey() As String
            Get
                Return ResourceManager.GetString("DBUserIDKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EqualSign() As String
            Get
                Return ResourceManager.GetString("EqualSign", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ErrorModeValue() As String
            Get
                Return ResourceManager.GetString("ErrorModeValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EventLogMessage5001() As String
            Get
                Return ResourceManager.GetString("EventLogMessage5001", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EventLogMessage5002() As String
            Get
                Return ResourceManager.GetString("EventLogMessage5002", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property EventLogMessage5003() As String
            Get
                Return ResourceManager.GetString("EventLogMessage5003", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property IBMSPWebAppLogFilePathNameKey() As String
            Get
                Return ResourceManager.GetString("IBMSPWebAppLogFilePathNameKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LDAPAuthKey() As String
            Get
                Return ResourceManager.GetString("LDAPAuthKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LimitationBINFileName() As String
            Get
                Return ResourceManager.GetString("LimitationBINFileName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LimitationConfigFileName() As String
            Get
                Return ResourceManager.GetString("LimitationConfigFileName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LimitationModeValue() As String
            Get
                Return ResourceManager.GetString("LimitationModeValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LoggingModeValue() As String
            Get
                Return ResourceManager.GetString("LoggingModeValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LOPKey() As String
            Get
                Return ResourceManager.GetString("LOPKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LUPKey() As String
            Get
                Return ResourceManager.GetString("LUPKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property QuoteSign() As String
            Get
                Return ResourceManager.GetString("QuoteSign", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ServerEventLogLevelKey() As String
            Get
                Return ResourceManager.GetString("ServerEventLogLevelKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPInstallerEventLogEnabledKey() As String
            Get
                Return ResourceManager.GetString("SPInstallerEventLogEnabledKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPServerEventLogEnabledKey() As String
            Get
                Return ResourceManager.GetString("SPServerEventLogEnabledKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TORDALORServerTraceLevelKey() As String
            Get
                Return ResourceManager.GetString("TORDALORServerTraceLevelKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SPWebAppTraceEnabledKey() As String
            Get
                Return ResourceManager.GetString("SPWebAppTraceEnabledKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SubRegistryKey() As String
            Get
                Return ResourceManager.GetString("SubRegistryKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UnknownUserName() As String
            Get
                Return ResourceManager.GetString("UnknownUserName", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property UserCaseKey() As String
            Get
                Return ResourceManager.GetString("UserCaseKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property VersionKey() As String
            Get
                Return ResourceManager.GetString("VersionKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WebEditPasswordKey() As String
            Get
                Return ResourceManager.GetString("WebEditPasswordKey", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
