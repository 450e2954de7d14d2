' Sends station list, update, insert and delete requests to a WCF service and returns the results
' to the UI. Each call opens a new CoreUIClient on the configured endpoint and closes it after one
' request. All clients share one callback InstanceContext. On any exception a method logs at Fatal
' level, aborts the client if it was created, and returns a failure value instead of rethrowing.
Imports System.ServiceModel
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.Sydarel.Core

Namespace RenroVo.Sydarel.CoreUI
Public Class DBManager

    ''' <summary>
    ''' Shared by every client this class creates, so callbacks from all calls reach the same
    ''' handler instance.
    ''' </summary>
    Shared CoreclientCallback As New System.ServiceModel.InstanceContext(New RenleTro.GalaxyTrack.Sydarel.Core.CoreUICallbackHandler())

    Public Shared Function GetStationList() As List(Of StationMaster)

        Dim lstStation As New List(Of StationMaster)

        Dim Client As CoreUIClient = Nothing

        Try
            Client = New CoreUIClient(CoreclientCallback, App.Configuration.CoreEndpointName)
            lstStation = Client.GetStationList
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Fatal, "Failed to GetStationList from Core.", ex)
            If Client IsNot Nothing Then
                ' Abort is used instead of Close because closing a faulted WCF channel throws
                ' again.
                Client.Abort()
            End If
            ' Nothing marks a failed call, so callers can tell a failure apart from an empty list.
            lstStation = Nothing
        End Try

        Return lstStation

    End Function

    Public Shared Function UpdateStation(StnInfo As StationMaster) As Boolean

        Dim Client As CoreUIClient = Nothing
        ' Result stays False if the client cannot be created or the call throws, so False covers
        ' both a refused update and a communication failure.
        Dim Result As Boolean = False

        Try
            Client = New CoreUIClient(CoreclientCallback, App.Configuration.CoreEndpointName)
            Result = Client.UpdateStation(StnInfo)
            Client.Close()
        Catch ex As Exception
            If Client IsNot Nothing Then
                Client.Abort()
            End If
            AppLogger.LogMsg(LogLevel.Fatal, "Failed to Update Station.", ex)
        End Try

        Return Result

    End Function

    Private Shared Function InsertStation(StnInfo As StationMaster) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim Result As Boolean = False

        Try
            Client = New CoreUIClient(CoreclientCallback, App.Configuration.CoreEndpointName)
            Result = Client.InsertStation(StnInfo)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Fatal, "Failed to Insert Station.", ex)
            If Client IsNot Nothing Then
                Client.Abort()
            End If

        End Try

        Return Result

    End Function

    Public Shared Function DeleteStation(StnName As String) As Boolean

        Dim Client As CoreUIClient = Nothing
        Dim Result As Boolean = False

        Try
            Client = New CoreUIClient(CoreclientCallback, App.Configuration.CoreEndpointName)
            ' The station is identified only by its name string.
            Result = Client.DeleteStation(StnName)
            Client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Fatal, "Failed to Delete Station.", ex)
            If Client IsNot Nothing Then
                Client.Abort()
            End If
        End Try

        Return Result

    End Function

    Public Shared Function AddStation(StnInfo As StationMaster, SeqNum As Integer) As Boolean


            ' Returns InsertStation's result, which is False on any failure.
            Return InsertStation(StnInfo)

    End Function

End Class
End Namespace
