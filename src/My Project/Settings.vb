Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Default wraps one MySettings in Synchronized, so every caller of My.Settings shares that
        ''' instance, and a value set through ChangeConnectionString is what later reads of
        ''' escolarConnectionString return.
        ''' </summary>
        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.ConnectionString),
         Global.System.Configuration.DefaultSettingValueAttribute("Data Source=localhost;Initial Catalog=escolar;Integrated Security=True")>
        Public ReadOnly Property escolarConnectionString() As String
            Get
                ' The indexer gives the configuration file's value, or the attribute's default
                ' when the file has none, until ChangeConnectionString writes the same key.
                Return CType(Me("escolarConnectionString"), String)
            End Get
        End Property

        ''' <summary>
        ''' The connection string handed in at start replaces escolarConnectionString for this run.
        ''' </summary>
        Public WriteOnly Property ChangeConnectionString() As String
            Set(ByVal value As String)
                ' Writing the indexer slot is how this application-scoped setting, which has no
                ' setter of its own, is changed in memory.
                Me("escolarConnectionString") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.Mostrar_Listas_Espera.My.MySettings
            Get
                Return Global.Mostrar_Listas_Espera.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
