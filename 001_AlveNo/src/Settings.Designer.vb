Option Strict On
Option Explicit On

''' <summary>
''' The DXF-import dialog's user settings: the last DXF file and the recently used files.
''' </summary>
Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

    Public Shared ReadOnly Property [Default]() As MySettings
        Get
            Return defaultInstance
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(),
     Global.System.Configuration.DefaultSettingValueAttribute("")>
    Public Property FileName() As String
        Get
            Return CType(Me("FileName"), String)
        End Get
        Set(ByVal value As String)
            Me("FileName") = value
        End Set
    End Property

    ''' <summary>
    ''' The recently used DXF files, newest first (kept by CMRmedia.MRUMenu).
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute()>
    Public Property MRUList() As Global.System.Collections.Specialized.StringCollection
        Get
            Return CType(Me("MRUList"), Global.System.Collections.Specialized.StringCollection)
        End Get
        Set(ByVal value As Global.System.Collections.Specialized.StringCollection)
            Me("MRUList") = value
        End Set
    End Property
End Class

Namespace My
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.AlveNo.MySettings
            Get
                Return Global.AlveNo.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
