Option Explicit On
Imports RenleTro.Logger
Imports RenleTro.Utility
Imports RenleTro.GalaxyTrack.Sydarel.Core


''' 
''' <summary>
''' This will be the overall system manager. The initial version of this will only 
''' manipulate the Station Manager class
''' </summary>
Public Class SystemManager
    Inherits RenleTro.Threading.ThreadManager

    Protected Const WakeUpInterval_ms As Integer = 5000
    ''' <summary>
    ''' This must equal the ServiceName in database state reports. Reports under any other name are
    ''' only forwarded through DatabaseConnectionStateChanged.
    ''' </summary>
    Private Const DB_SERVICE_NAME As String = "GalaxyTrack DB"

#Region "Structures"

    Private Class StateChangeRequest

        Public Sub New(State As RunState)
            mState = State
        End Sub

        Public Function GetState() As RunState
            Return mState
        End Function

        Public Overrides Function ToString() As String
            Return mState.ToString
        End Function

        Private mState As RunState

    End Class

    Private Class EventError

        Public Sub New(msg As String, ParamArray Params() As Object)
            ' String.Format throws if msg names a placeholder beyond Params, e.g. "{1}" with one
            ' parameter.
            mMsg = String.Format(msg, Params)
        End Sub

        Public Function GetMessage() As String
            Return mMsg
        End Function

        Public Overrides Function ToString() As String
            Return mMsg
        End Function

        Private mMsg As String
    End Class

    Protected Class SysEvent

        Public Sub New(EventCode As SysEventCode, Data As Object)
            mEventCode = EventCode
            mData = Data
        End Sub

        Public ReadOnly Property EventCode As SysEventCode
            Get
                Return mEventCode
            End Get
        End Property

        Public ReadOnly Property Data As Object
            Get
                Return mData
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' With EventCode StationLogOn and Data 3 this gives "StationLogOn - (3)".
            If (mData Is Nothing) Then
                Return mEventCode.ToString
            Else
                Return mEventCode.ToString & " - (" & mData & ")"
            End If
        End Function

        Private mEventCode As SysEventCode
        Private mData As Object

    End Class

    Protected Enum SysEventCode
        Initialize
        ReInitialize
        ReaderStartupTimerExpired
        StationLogOn
        StationLogOff
        StartLoad
        StopLoad
        ItemScanned
        TagObserved
        SensorChange
        AntennaAlert
        StopSystem
        StationManagerInitialized
        RFIDStatusChanged
        RFIDConnectionChanged
        DigitalIOConnectionChanged
        HostStatusChanged
        HostIPAddressChanged
        NetworkSettingsChanged
        ReaderSettingsChanged
        ResetFault
    End Enum

#End Region

#Region "Public Methods/Properties"

    ''' <summary>
    '''   The main execution state of the reader
    ''' </summary>
    ''' <remarks>
    '''    The Reader will startup, stay in Idle state until some one wants to do something
    '''    or enters a Fault state that needs to be addressed.
    '''    When a fault occurs the system will attempt to recover as best as possible unless 
    '''    it has hardware issues where one recovery is to completely reset the system.
    ''' </remarks>
    Public Enum RunState
        ''' <summary>  Starting Up </summary>
        Startup
        ''' <summary>  Still Starting Up but ready for events </summary>
        Idle
        ''' <summary>  Running, a pallet is loading/unloading </summary>
        Running
        ''' <summary>  Stopped due to an error </summary>
        Faulted
        ''' <summary>  Stopped, Up but not open for business </summary>
        Stopped
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            ' property used to identify thread to other processors
            Return "SystemManager"
        End Get
    End Property

    ''' <summary>
    ''' The events, station manager and database status are Shared, so they are per process, not per
    ''' SystemManager instance.
    ''' </summary>
    Public Shared Event DatabaseConnectionStateChanged As ServiceStateChangedDelegate
    Protected Shared mStnMgr As StationManager
    ''' <summary>
    ''' The status starts as Unknown and stays so until the first report named DB_SERVICE_NAME
    ''' arrives.
    ''' </summary>
    Private Shared mDBSvcStatus As ServiceStatus = New ServiceStatus(DB_SERVICE_NAME, ServiceStatus.ServiceState.Unknown, "")

    ''' <summary>
    ''' Get a list of all of the configured stations by the user
    ''' </summary>
    ''' <returns>List of Station Information</returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllStations() As List(Of StationInfo)
        ' mStnMgr is set only when InitManager runs on the manager thread. Before that, callers
        ' get an empty list.
        If (mStnMgr IsNot Nothing) Then
            Return mStnMgr.GetStationList
        Else
            Return New List(Of StationInfo)
        End If
    End Function

    Public Shared Event StationChanged As StationChangedDelegate
    Public Shared Function UpdateStationList() As Boolean
        If (mStnMgr IsNot Nothing) Then
            mStnMgr.UpdateStationList()
            Return True
        End If
        Return False
    End Function

    Public Shared Function GetDatabaseStatus() As List(Of ServiceStatus)
        Return New List(Of ServiceStatus)(New ServiceStatus() {mDBSvcStatus})
    End Function

#End Region

#Region "Protected Methods"

    Protected Overrides Sub ThreadMain()

        InitManager()

        ' The shutdown event is the only handle, so the loop does no work until shutdown. The zero
        ' wait checks it without blocking.
        Dim [handles](0) As Threading.WaitHandle
        [handles](0) = MyBase.ShutdownEvent

        ' Start the messaging thread
        While (True)

            ' Wait for something to do
            If (MyBase.ShutdownEvent.WaitOne(0, False)) Then
                Exit While
            Else
                ' This blocks until shutdown is signalled; the next pass sees it and leaves the
                ' loop.
                Threading.WaitHandle.WaitAny([handles])
            End If

        End While

        ShutdownManager()

    End Sub

    Protected Sub InitManager()

        AppLogger.LogMsgUncond(LogLevel.Info, "Starting the GalaxyTrack Sydarel Core Service")


        ' The handler is attached before the test, so a state change raised by the test updates
        ' mDBSvcStatus.
        AddHandler GalaxyTrackCoreSvc.DBConnectionStateChange, AddressOf DBConnectionStateHandler
        GalaxyTrackCoreSvc.TestConnectionString(GlobalFunctions.GetConnectionString())

        mStnMgr = New StationManager
        ' The handler is subscribed before Start, so no station event raised after Start is
        ' missed.
        AddHandler mStnMgr.StationChanged, AddressOf Me.mStnMgr_StationChanged
        mStnMgr.Start()

        mStnMgr.UpdateStationList()

    End Sub

    Private Sub DBConnectionStateHandler(state As ServiceStatus)
        Select Case state.ServiceName
            Case DB_SERVICE_NAME
                mDBSvcStatus.SetState(state.State, state.ErrMsg)
        End Select

        ' This is raised for every report, whatever its service name.
        RaiseEvent DatabaseConnectionStateChanged(state)
    End Sub

    Protected Sub ShutdownManager()

        AppLogger.LogMsgUncond(LogLevel.Info, "Shutting down the GalaxyTrack Sydarel Core Service")

        mStnMgr.Shutdown()
        ' -1 waits with no time limit for the station manager to stop.
        mStnMgr.WaitForShutdown(-1)

    End Sub

    ''' <summary>
    ''' Events are re-raised through the Shared StationChanged event, so subscribers need no
    ''' reference to the station manager.
    ''' </summary>
    Public Sub mStnMgr_StationChanged(EventType As StationEventType, StnInfo As StationInfo) ' Just pass the events back to the component
        RaiseEvent StationChanged(EventType, StnInfo)

    End Sub


#End Region

    Private mSysEventQueue As BlockingQueue(Of SysEvent)

    Private mState As RunState = RunState.Startup
    Private mRequestedState As RunState = RunState.Startup

    Private mStateChangeEvent As StateChangeRequest = Nothing
    Private mErrorEvent As EventError = Nothing

End Class
