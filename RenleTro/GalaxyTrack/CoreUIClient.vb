Imports System.ServiceModel

Namespace RenleTro.GalaxyTrack.Sydarel.Core

    ''' <summary>
    ''' Receives Core's callbacks and raises them as events, on the thread that delivered them.
    ''' </summary>
    <CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Multiple, UseSynchronizationContext:=False)>
    Public Class CoreUICallbackHandler
        Implements ICoreUICallback

        Public Event StationChanged As StationChangedDelegate
        Public Event DatabaseConnectionStateChanged As ServiceStateChangedDelegate

        Public Sub OnStationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICoreUICallback.StationChanged
            RaiseEvent StationChanged(EventType, StnInfo)
        End Sub

        Public Sub OnDatabaseConnectionStateChanged(state As ServiceStatus) Implements ICoreUICallback.DatabaseConnectionStateChanged
            RaiseEvent DatabaseConnectionStateChanged(state)
        End Sub

    End Class

    ''' <summary>
    ''' The duplex client of Core's UI service, configured by endpoint name.
    ''' </summary>
    Public Class CoreUIClient
        Inherits DuplexClientBase(Of ICoreUIService)
        Implements ICoreUIService

        Public Sub New(callbackInstance As InstanceContext, endpointConfigurationName As String)
            MyBase.New(callbackInstance, endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Mono's duplex Close waits out its timeout and then throws although the session has
        ''' ended; there Abort sends the same session end and closes the socket at once.
        ''' </summary>
        Public Shadows Sub Close()
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                Abort()
            Else
                MyBase.Close()
            End If
        End Sub

        ''' <summary>
        ''' On Mono a duplex channel connects as it is made. When that failed there is nothing to
        ''' abort, but the base Abort makes the channel again and throws the connect error.
        ''' </summary>
        Public Shadows Sub Abort()
            Try
                MyBase.Abort()
            Catch ex As Net.Sockets.SocketException
            End Try
        End Sub

        Public Function GetStationList() As List(Of StationMaster) Implements ICoreUIService.GetStationList
            Return Channel.GetStationList()
        End Function

        Public Function InsertStation(StnInfo As StationMaster) As Boolean Implements ICoreUIService.InsertStation
            Return Channel.InsertStation(StnInfo)
        End Function

        Public Function UpdateStation(StnInfo As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
            Return Channel.UpdateStation(StnInfo)
        End Function

        Public Function DeleteStation(StnName As String) As Boolean Implements ICoreUIService.DeleteStation
            Return Channel.DeleteStation(StnName)
        End Function

        Public Sub UpdateDBConfig(DataSource As String, catalog As String, UID As String, pw As String, IntegratedSec As String) Implements ICoreUIService.UpdateDBConfig
            Channel.UpdateDBConfig(DataSource, catalog, UID, pw, IntegratedSec)
        End Sub

        Public Function GetAllStations() As List(Of StationInfo) Implements ICoreUIService.GetAllStations
            Return Channel.GetAllStations()
        End Function

        Public Function GetDatabaseStatus() As List(Of ServiceStatus) Implements ICoreUIService.GetDatabaseStatus
            Return Channel.GetDatabaseStatus()
        End Function

    End Class

    ''' <summary>
    ''' Sends settings to Core over a client of its own, opened for the call only.
    ''' </summary>
    Public Class CoreUIClientControl

        Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, isConnected As Boolean)

        Private ReadOnly mEndpointName As String

        Public Sub New(endpointName As String)
            mEndpointName = endpointName
        End Sub

        Public Sub UpdateDBConfig(DataSource As String, catalog As String, UID As String, pw As String, IntegratedSec As String)
            Dim client As New CoreUIClient(New InstanceContext(New CoreUICallbackHandler()), mEndpointName)
            Try
                client.UpdateDBConfig(DataSource, catalog, UID, pw, IntegratedSec)
                client.Close()
            Catch
                client.Abort()
                Throw
            End Try
        End Sub

    End Class

End Namespace
