Imports Westwind.Utilities.Configuration
Imports RenleTro.Logger

''' <summary>
''' Core's settings, kept as XML in Core's data folder with the SQL login encrypted.
''' </summary>
Public Class AppConfig
    Inherits AppConfiguration

    Public Property SQLGalaxyTrackDataSource As String = "127.0.0.1"
    Public Property SQLGalaxyTrackInitialCatalog As String = "GalaxyTrack"
    Public Property SQLGalaxyTrackUser As String = "sydarel"
    Public Property SQLGalaxyTrackPassword As String = "sydarel-pw"
    ''' <summary>
    ''' When True, GetConnectionString sends neither SQLGalaxyTrackUser nor SQLGalaxyTrackPassword.
    ''' </summary>
    Public Property SQLGalaxyTrackIntegratedSecurity As Boolean = False
    Public Property LoggingLevel As LogLevel = LogLevel.Info

    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider
        ' The configuration file is placed in this folder, so the folder is created before the
        ' provider is returned.
        If Not IO.Directory.Exists(GlobalFunctions.GetAppFolder) Then
            IO.Directory.CreateDirectory(GlobalFunctions.GetAppFolder)
        End If

        Dim provider As New ConfigurationFileConfigurationProvider(Of AppConfig)()
        provider.ConfigurationSection = TextResources.ConfigSectionName
        provider.ConfigurationFile = IO.Path.Combine(GlobalFunctions.GetAppFolder, TextResources.SydarelConfig)
        provider.EncryptionKey = TextResources.ConfigEncryptionKey
        ' The list names properties as text, so renaming either login property needs the same
        ' change here or it is no longer listed for encryption.
        provider.PropertiesToEncrypt = "SQLGalaxyTrackUser,SQLGalaxyTrackPassword"
        Return provider
    End Function

End Class
