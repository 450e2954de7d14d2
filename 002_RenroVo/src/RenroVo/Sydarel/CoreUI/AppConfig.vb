' Holds the user interface settings and has the Westwind configuration base class store them in an
' XML file in the shared application data folder. The constructor fills every property through
' SetDefaults before any loading happens. OnCreateDefaultProvider makes sure the folder exists and
' names the file after RootNamespace.
Imports Westwind.Utilities
Imports Westwind.Utilities.Configuration
Imports AppData

Namespace RenroVo.Sydarel.CoreUI
Public Class AppConfig
	Inherits AppConfiguration

	Friend Const RootNamespace As String = "RenroVo.Sydarel.CoreUI"

	Private Const DEFAULT_PATH_TO_TVNC As String = "C:\Mellelio\TightVNC\tvnviewer.exe"
	Private Const DEFAULT_VIEW_ORDER As String = ""
	''' <summary>
	''' ReadOnly rather than Const because a Rectangle structure cannot be declared as a constant.
	''' </summary>
	Private ReadOnly DEFAULT_BOUNDS As Rectangle = New Rectangle(0, 0, 0, 0)
	Private Const DEFAULT_WINDOW_STATE As FormWindowState = FormWindowState.Normal
	Private Const DEFAULT_KEEPONTOP As Boolean = False
	Private Const DEFAULT_MINTOTRAY As Boolean = False
	Private Const DEFAULT_COREENDPOINT_NAME As String = "netPipe_CoreUI"

	Public Property PathToTVNC As String
	Public Property StationViewOrder As String
	Public Property Bounds As Rectangle
	Public Property WindowState As FormWindowState
	Public Property KeepWindowOnTop As Boolean
	Public Property MinimizeToSysTray As Boolean
	Public Property CoreEndpointName As String

	Public Sub SetDefaults()

		Me.PathToTVNC = DEFAULT_PATH_TO_TVNC
		Me.StationViewOrder = DEFAULT_VIEW_ORDER
		Me.Bounds = DEFAULT_BOUNDS
		Me.WindowState = DEFAULT_WINDOW_STATE
		Me.KeepWindowOnTop = DEFAULT_KEEPONTOP
		Me.MinimizeToSysTray = DEFAULT_MINTOTRAY
		Me.CoreEndpointName = DEFAULT_COREENDPOINT_NAME

	End Sub

	Public Sub New()

		Me.SetDefaults()

	End Sub

	Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider

		' Extended example of changing the default provider generating a class implementing the
		' IConfigurationProvider
		If Not IO.Directory.Exists(AppDataPaths.GetAppDataPath()) Then
			IO.Directory.CreateDirectory(AppDataPaths.GetAppDataPath())
		End If

		Dim provider As New ConfigurationFileConfigurationProvider(Of AppConfig)()
		provider.ConfigurationSection = sectionName
		' For example, the file is named RenroVo.Sydarel.CoreUI.config.xml inside the folder
		' returned by GetAppDataPath.
		provider.ConfigurationFile = IO.Path.Combine(AppDataPaths.GetAppDataPath(), RootNamespace + ".config.xml")
		provider.EncryptionKey = "ENCRYPTION_KEY_PLACEHOLDER"
		provider.PropertiesToEncrypt = ""
		Return provider

	End Function

End Class
End Namespace
