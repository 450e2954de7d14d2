' Runs as a Windows service. The constructor prepares the event log. OnStart configures logging,
' starts the system manager, and opens two WCF service hosts that can be found through UDP
' discovery. OnStop reverses this: it closes both hosts first and then asks the thread manager to
' shut down the system manager.
Option Explicit On
Imports System.ServiceProcess
Imports System.ServiceModel
Imports NA = RenleTro
Imports LC = RenleTro.Logger

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class SvcMain
    Inherits ServiceBase

    Private components As System.ComponentModel.IContainer

    Public Const EVENTLOGGER_SOURCE = "Sydarel.Core"
    Public Const EVENTLOGGER_LOGNAME = "GalaxyTrack"
    Protected mSysMgr As SystemManager

    Protected mCoreHost As ServiceHost
    Protected mCoreUIHost As ServiceHost

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "CoreService"
    End Sub

    Public Sub New()

        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Registers the source against the log the first time it is missing; creating a source
        ' needs administrative rights.
        EventLog.Log = EVENTLOGGER_LOGNAME
        EventLog.Source = EVENTLOGGER_SOURCE
        If (System.Diagnostics.EventLog.SourceExists(EVENTLOGGER_SOURCE) = False) Then
            System.Diagnostics.EventLog.CreateEventSource(EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME)
        End If

        ' Only ever grows the log to 10240 KB and never shrinks a larger setting.
        If (EventLog.MaximumKilobytes < 10240) Then
            EventLog.MaximumKilobytes = 10240
        End If

    End Sub

    ''' <summary>
    ''' The Main Entry point for the Process
    ''' </summary>
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Shared Sub Main()
        ' Blocks until the service stops, dispatching OnStart and OnStop calls to this instance.
        ServiceBase.Run(New ServiceBase() {New SvcMain()})

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

#If DEBUG Then
        ' In a debug build run interactively, nothing is started or opened.
        If System.Environment.UserInteractive Then
            Exit Sub ' Don't launch service for debugging, Let interface do all the work.
        End If
#End If

        ' Logging is set up first so the startup message below reaches the event log.
        ConfigureLogging(App.Configuration.LoggingLevel)

        LC.AppLogger.LogMsgUncond(LC.LogLevel.Info, "Starting the GalaxyTrack Sydarel Core Service Version:{0} {1}", My.Application.Info.Title, My.Application.Info.Version.ToString)

        ' start up the manager - it will start up all other managers
        mSysMgr = New SystemManager
        ' The manager is started before either host is opened.
        mSysMgr.Start()

        mCoreHost = New ServiceHost(GetType(GalaxyTrackCoreSvc))
        mCoreUIHost = New ServiceHost(GetType(GalaxyTrackCoreUISvc))

        ' Only the core host announces itself over UDP when it opens and closes. The UI host gets
        ' discovery without announcements, so clients can find it only by probing.
        Dim lSvcDiscoBehavior As New System.ServiceModel.Discovery.ServiceDiscoveryBehavior
        lSvcDiscoBehavior.AnnouncementEndpoints.Add(New System.ServiceModel.Discovery.UdpAnnouncementEndpoint())

        mCoreHost.Description.Behaviors.Add(lSvcDiscoBehavior)
        mCoreHost.AddServiceEndpoint(New System.ServiceModel.Discovery.UdpDiscoveryEndpoint())
        mCoreUIHost.Description.Behaviors.Add(New System.ServiceModel.Discovery.ServiceDiscoveryBehavior)
        mCoreUIHost.AddServiceEndpoint(New System.ServiceModel.Discovery.UdpDiscoveryEndpoint())

        ' If the core host fails to open, the UI host is never opened.
        mCoreHost.Open() ' open the services 
        mCoreUIHost.Open()

    End Sub

    Protected Overrides Sub OnStop()
        LC.AppLogger.LogMsgUncond(LC.LogLevel.Info, "Stopping the GalaxyTrack Sydarel Core Service, Version: {0} {1}", My.Application.Info.Title, My.Application.Info.Version.ToString)

        ' Both hosts are closed before the manager is shut down, so no new calls arrive while it
        ' stops.
        mCoreHost.Close()
        mCoreUIHost.Close()

        ' shut down the system manager thread
        NA.Threading.ThreadManager.ShutdownThreads(10000, mSysMgr)

    End Sub

    ''' <summary>
    ''' Clears every registered logger and adds a single event log logger at the given level.
    ''' Calling it again therefore replaces the logging setup instead of adding to it. It always
    ''' returns True.
    ''' </summary>
    Friend Shared Function ConfigureLogging(level As LC.LogLevel) As Boolean
        ' add a logger that writes all log messages to the Windows event log

        LC.AppLogger.Clear()

        LC.AppLogger.Add(New LC.WindowsEventLogLogger(level, EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME))

        Return True

    End Function

End Class
