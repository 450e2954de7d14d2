Imports System.IO
Imports Westwind.Utilities.Configuration
Imports RenleTro.Logger

Namespace RenroVo.Sydarel.CoreUI
Public Class App

	Public Shared Configuration As AppConfig

	''' <summary>
	''' Runs once, before App is first used. Configuration always ends up either loaded from the
	''' file or, after a failed load, freshly defaulted.
	''' </summary>
	Shared Sub New()

		Configuration = New AppConfig()
		Try
			Configuration.Initialize()
		Catch ex As Exception

			Dim sConfigFile As String = CType(Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig)).ConfigurationFile

			Dim sBackupFile As String = Path.Combine(Path.GetDirectoryName(sConfigFile), String.Format("{0}_{1}", sConfigFile, Now.ToString("yyyyMMdd_HHmmss")))


			' Save the problem config file off for later inspection (if necessary) and create a fresh one with defaults
			If File.Exists(sConfigFile) Then File.Move(sConfigFile, sBackupFile)
			' A new instance is used because the failed one may hold partly loaded values. The old
			' file has been moved away, so Initialize finds none.
			Configuration = New AppConfig()
			Configuration.Initialize()

			' Log that we did this
			AppLogger.LogMsgUncond(LogLevel.LogWarning, "Settings file [{0}] may have been corrupt.  It has been backed up and defaults restored", sConfigFile)

		End Try

	End Sub

End Class
End Namespace
