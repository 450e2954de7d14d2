' Builds the shared application data path once and returns the cached value on later calls.
Imports System.IO

Namespace AppData
Friend Module AppDataPaths

	''' <summary>
	''' Path to the application data directory
	''' </summary>
	Friend Function GetAppDataPath() As String
		Static msAppDataFolder As String = Nothing

		If msAppDataFolder Is Nothing Then
			msAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
			' Trim removes invalid path characters only from the ends of the company and product
			' names, not from their middles.
			msAppDataFolder = Path.Combine(msAppDataFolder,
										   My.Application.Info.CompanyName.Trim(Path.GetInvalidPathChars))
			msAppDataFolder = Path.Combine(msAppDataFolder,
										   My.Application.Info.ProductName.Trim(Path.GetInvalidPathChars))
		End If

		Return msAppDataFolder
	End Function

End Module
End Namespace
