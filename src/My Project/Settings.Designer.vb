Option Strict On
Option Explicit On

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "11.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("localhost")> _
        Public Property Localhost() As String
            Get
                Return CType(Me("Localhost"), String)
            End Get
            Set(ByVal value As String)
                Me("Localhost") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("MyVideos75")> _
        Public Property Database() As String
            Get
                Return CType(Me("Database"), String)
            End Get
            Set(ByVal value As String)
                Me("Database") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("3306")> _
        Public Property Port() As String
            Get
                Return CType(Me("Port"), String)
            End Get
            Set(ByVal value As String)
                Me("Port") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("xbmc")> _
        Public Property User() As String
            Get
                Return CType(Me("User"), String)
            End Get
            Set(ByVal value As String)
                Me("User") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("xbmc")> _
        Public Property Password() As String
            Get
                Return CType(Me("Password"), String)
            End Get
            Set(ByVal value As String)
                Me("Password") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("NO")> _
        Public Property Connect() As String
            Get
                Return CType(Me("Connect"), String)
            End Get
            Set(ByVal value As String)
                Me("Connect") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("MySQL")> _
        Public Property Connection() As String
            Get
                Return CType(Me("Connection"), String)
            End Get
            Set(ByVal value As String)
                Me("Connection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastConnection() As String
            Get
                Return CType(Me("LastConnection"), String)
            End Get
            Set(ByVal value As String)
                Me("LastConnection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("/root/.config/XBMC/userdata/Database/MyVideos75.db")> _
        Public Property LocalDatabase() As String
            Get
                Return CType(Me("LocalDatabase"), String)
            End Get
            Set(ByVal value As String)
                Me("LocalDatabase") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("SETS")> _
        Public Property TreeType() As String
            Get
                Return CType(Me("TreeType"), String)
            End Get
            Set(ByVal value As String)
                Me("TreeType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("MOVIES")> _
        Public Property Group() As String
            Get
                Return CType(Me("Group"), String)
            End Get
            Set(ByVal value As String)
                Me("Group") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("YES")> _
        Public Property Search() As String
            Get
                Return CType(Me("Search"), String)
            End Get
            Set(ByVal value As String)
                Me("Search") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Profiles() As String
            Get
                Return CType(Me("Profiles"), String)
            End Get
            Set(ByVal value As String)
                Me("Profiles") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ProfileName() As String
            Get
                Return CType(Me("ProfileName"), String)
            End Get
            Set(ByVal value As String)
                Me("ProfileName") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property BackupDestination() As String
            Get
                Return CType(Me("BackupDestination"), String)
            End Get
            Set(ByVal value As String)
                Me("BackupDestination") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property BackupRestore() As String
            Get
                Return CType(Me("BackupRestore"), String)
            End Get
            Set(ByVal value As String)
                Me("BackupRestore") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("NO")> _
        Public Property checkBox() As String
            Get
                Return CType(Me("checkBox"), String)
            End Get
            Set(ByVal value As String)
                Me("checkBox") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("NO")> _
        Public Property Test() As String
            Get
                Return CType(Me("Test"), String)
            End Get
            Set(ByVal value As String)
                Me("Test") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Title() As String
            Get
                Return CType(Me("Title"), String)
            End Get
            Set(ByVal value As String)
                Me("Title") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Year() As String
            Get
                Return CType(Me("Year"), String)
            End Get
            Set(ByVal value As String)
                Me("Year") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MPAA() As String
            Get
                Return CType(Me("MPAA"), String)
            End Get
            Set(ByVal value As String)
                Me("MPAA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Description() As String
            Get
                Return CType(Me("Description"), String)
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Genres() As String
            Get
                Return CType(Me("Genres"), String)
            End Get
            Set(ByVal value As String)
                Me("Genres") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Runtime() As String
            Get
                Return CType(Me("Runtime"), String)
            End Get
            Set(ByVal value As String)
                Me("Runtime") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Cast() As String
            Get
                Return CType(Me("Cast"), String)
            End Get
            Set(ByVal value As String)
                Me("Cast") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property Director() As String
            Get
                Return CType(Me("Director"), String)
            End Get
            Set(ByVal value As String)
                Me("Director") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property FilePath() As String
            Get
                Return CType(Me("FilePath"), String)
            End Get
            Set(ByVal value As String)
                Me("FilePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property FileWithExt() As String
            Get
                Return CType(Me("FileWithExt"), String)
            End Get
            Set(ByVal value As String)
                Me("FileWithExt") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property IDFile() As String
            Get
                Return CType(Me("IDFile"), String)
            End Get
            Set(ByVal value As String)
                Me("IDFile") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property IDMovie() As String
            Get
                Return CType(Me("IDMovie"), String)
            End Get
            Set(ByVal value As String)
                Me("IDMovie") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.MySQLDatabase_Final1.My.MySettings
            Get
                Return Global.MySQLDatabase_Final1.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
