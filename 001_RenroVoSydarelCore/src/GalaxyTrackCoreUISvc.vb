Imports System.ServiceModel
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.Sydarel.Core

''' <summary>
''' The service CoreUI calls: station administration, database settings and live status. One
''' instance serves one CoreUI session. A session that asks for the live status is a connected
''' CoreUI: SystemManager's events go back to it as callbacks until the session ends. Sessions
''' opened for one call only get none: under Mono, once a session that has taken callbacks ends,
''' the listener may take a later connection from the same process for that session's and never
''' answer it, and CoreUI opens one such session for every station call.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.PerSession, ConcurrencyMode:=ConcurrencyMode.Multiple)>
Public Class GalaxyTrackCoreUISvc
    Implements ICoreUIService

    Private mCallback As ICoreUICallback

    Public Function GetStationList() As List(Of StationMaster) Implements ICoreUIService.GetStationList
        Dim stations As List(Of StationMaster) = Nothing
        GalaxyTrackCoreSvc.LoadAllStations(stations)
        Return stations
    End Function

    Public Function InsertStation(StnInfo As StationMaster) As Boolean Implements ICoreUIService.InsertStation
        Dim result As Boolean = GalaxyTrackCoreSvc.InsertStation(StnInfo)
        SystemManager.UpdateStationList()
        Return result
    End Function

    Public Function UpdateStation(StnInfo As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
        Dim result As Boolean = GalaxyTrackCoreSvc.UpdateStation(StnInfo)
        SystemManager.UpdateStationList()
        Return result
    End Function

    Public Function DeleteStation(StnName As String) As Boolean Implements ICoreUIService.DeleteStation
        Dim result As Boolean = GalaxyTrackCoreSvc.DeleteStation(StnName)
        SystemManager.UpdateStationList()
        Return result
    End Function

    Public Sub UpdateDBConfig(DataSource As String, catalog As String, UID As String, pw As String, IntegratedSec As String) Implements ICoreUIService.UpdateDBConfig
        GalaxyTrackCoreSvc.UpdateDBConfig(DataSource, catalog, UID, pw, IntegratedSec)
    End Sub

    Public Function GetAllStations() As List(Of StationInfo) Implements ICoreUIService.GetAllStations
        Subscribe()
        Return SystemManager.GetAllStations()
    End Function

    Public Function GetDatabaseStatus() As List(Of ServiceStatus) Implements ICoreUIService.GetDatabaseStatus
        Subscribe()
        Return SystemManager.GetDatabaseStatus()
    End Function

    Private Sub Subscribe()
        SyncLock Me
            If mCallback IsNot Nothing Then Return
            mCallback = OperationContext.Current.GetCallbackChannel(Of ICoreUICallback)()
        End SyncLock
        AddHandler SystemManager.StationChanged, AddressOf OnStationChanged
        AddHandler SystemManager.DatabaseConnectionStateChanged, AddressOf OnDatabaseConnectionStateChanged
        AddHandler OperationContext.Current.Channel.Closed, AddressOf OnSessionEnded
        AddHandler OperationContext.Current.Channel.Faulted, AddressOf OnSessionEnded
    End Sub

    Private Sub OnStationChanged(EventType As StationEventType, StnInfo As StationInfo)
        Try
            mCallback.StationChanged(EventType, StnInfo)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warn, "CoreUI callback failed, the session is dropped: {0}", ex.Message)
            OnSessionEnded(Me, EventArgs.Empty)
        End Try
    End Sub

    Private Sub OnDatabaseConnectionStateChanged(state As ServiceStatus)
        Try
            mCallback.DatabaseConnectionStateChanged(state)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warn, "CoreUI callback failed, the session is dropped: {0}", ex.Message)
            OnSessionEnded(Me, EventArgs.Empty)
        End Try
    End Sub

    Private Sub OnSessionEnded(sender As Object, e As EventArgs)
        RemoveHandler SystemManager.StationChanged, AddressOf OnStationChanged
        RemoveHandler SystemManager.DatabaseConnectionStateChanged, AddressOf OnDatabaseConnectionStateChanged
    End Sub

End Class
