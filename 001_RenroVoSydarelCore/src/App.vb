''' <summary>
''' Creates and initializes the shared settings once, before App is first used.
''' </summary>
Public Class App

    Public Shared Configuration As AppConfig

    Shared Sub New()
        Configuration = New AppConfig()
        Configuration.Initialize()
    End Sub

End Class
