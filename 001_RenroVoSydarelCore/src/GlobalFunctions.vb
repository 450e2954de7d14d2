Imports System.Data.SqlClient

Friend Module GlobalFunctions

    ''' <summary>
    ''' The connection string for the configured GalaxyTrack database.
    ''' </summary>
    Friend Function GetConnectionString() As String
        Dim builder As New SqlConnectionStringBuilder()
        builder.DataSource = App.Configuration.SQLGalaxyTrackDataSource
        builder.InitialCatalog = App.Configuration.SQLGalaxyTrackInitialCatalog
        builder.IntegratedSecurity = App.Configuration.SQLGalaxyTrackIntegratedSecurity
        If Not builder.IntegratedSecurity Then
            builder.UserID = App.Configuration.SQLGalaxyTrackUser
            builder.Password = App.Configuration.SQLGalaxyTrackPassword
        End If
        ' Core uses no ambient transactions; under Mono, opening a netTcp channel or host leaves one
        ' open on the opening thread, which a connection would otherwise join and never end.
        builder.Enlist = False
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Core's data folder, under the machine's common application data.
    ''' </summary>
    Friend Function GetAppFolder() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                               My.Application.Info.CompanyName, My.Application.Info.ProductName)
    End Function

End Module
