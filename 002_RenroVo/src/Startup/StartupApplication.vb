' Starts the Windows Forms application as a single instance with visual styles, and the
' framework's startup sequence creates the main form. Main stores the instance in a shared field
' that the shared helpers read. OnInitialize names the UI thread and pins the process to one
' processor before base initialization.
Imports System.Collections.ObjectModel
Imports Microsoft.VisualBasic.ApplicationServices

Namespace Startup
Friend Class StartupApplication
	Inherits WindowsFormsApplicationBase

	Private Shared moInstance As StartupApplication

	<STAThread()>
	Public Shared Sub Main(ByVal args() As String)

		' The field is set before Run so that GetInstance and CloseSplashScreen have an instance
		' while the application runs.
		moInstance = New StartupApplication()
		moInstance.Run(args)

	End Sub

	Public Shared Function GetInstance() As StartupApplication

		Return moInstance

	End Function

	Public Sub New()

		MyBase.New(AuthenticationMode.Windows)
		Me.EnableVisualStyles = True
		Me.IsSingleInstance = True
		Me.SaveMySettingsOnExit = True
		Me.ShutdownStyle = ShutdownMode.AfterMainFormCloses

	End Sub

	Public Shared Sub CloseSplashScreen()

		If moInstance.SplashScreen IsNot Nothing Then
			If moInstance.SplashScreen.InvokeRequired Then
				' When called from another thread, the method calls itself again on the splash
				' screen's thread and returns, so Close runs only on that thread.
				moInstance.SplashScreen.Invoke(New MethodInvoker(AddressOf CloseSplashScreen))
				Return
			End If
			moInstance.SplashScreen.Close()
		End If

	End Sub

	Public Shared Function Is64BitProcess() As Boolean

		Return IntPtr.Size = 8

	End Function

	Protected Overrides Sub OnCreateMainForm()

		Me.MainForm = New RenroVo.Sydarel.CoreUI.frmMain()

	End Sub

	Protected Overrides Sub OnCreateSplashScreen()

	End Sub

	Protected Overrides Function OnInitialize(ByVal commandLineArgs As ReadOnlyCollection(Of String)) As Boolean

		Threading.Thread.CurrentThread.Name = "Main"
		' Affinity mask 1 sets only bit 0, which limits the process to the first logical
		' processor.
		Process.GetCurrentProcess().ProcessorAffinity = New IntPtr(1)
		Return MyBase.OnInitialize(commandLineArgs)

	End Function

	Protected Overrides Function OnStartup(ByVal eventArgs As StartupEventArgs) As Boolean

		Return MyBase.OnStartup(eventArgs)

	End Function

	Protected Overrides Function OnUnhandledException(ByVal e As ApplicationServices.UnhandledExceptionEventArgs) As Boolean

		MessageBox.Show("An unexpected error has occurred: " + e.Exception.Message, "Unexpected Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
		Return MyBase.OnUnhandledException(e)

	End Function

End Class
End Namespace
