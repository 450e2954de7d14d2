Imports RenleTro.GalaxyTrack.Sydarel.Core
Imports RenroVo.Sydarel.CoreUI

''' <summary>
''' Core as a service: its event log, the database going down and coming back, stop and restart.
''' These run near the end, as they take Core's database and Core itself away.
''' </summary>
Module ServiceTests

    Public Sub TheEventLogShowsTheStartAndTheCalls()
        Dim log As String = EventLogText()
        Check(log.Contains("Starting the GalaxyTrack Sydarel Core Service Version"), "start logged")
        Check(log.Contains("Station Manager initializing"), "station manager started")
        Check(log.Contains("GetOrderInformation from 127.0.0.1, order 1061000001"), "a station call logged")
    End Sub

    Public Sub WithTheDatabaseDownStationsGetNoDBConnectionAndCoreUISeesFail()
        Dim token As String = LogOnStation()
        AreEqual(ServiceStatus.ServiceState.Ok, Monitor.GetDatabaseStatus()(0).State, "database status before")
        StopSqlServer()
        Try
            ' A pooled connection opens without a word from the server, so the first call may meet
            ' a dead one and fail otherwise; once the pool is spent, every call finds no database.
            Dim resp As CoreResponse = Nothing
            WaitFor(Function()
                        resp = StationService().SetStationStatus(token, New StationStatus())
                        Return resp.ErrCode = ErrorCode.DBUpdateFail
                    End Function, 60, "DBUpdateFail")
            AreEqual("No connection to the database.", resp.ErrMsg, "error message")
            AreEqual(ErrorCode.DBUpdateFail, StationService().AuthenticateStation(New ActivationToken With {.Key = "ACT-01"}).ErrCode, "authentication")
            AreEqual(ServiceStatus.ServiceState.Fail, Monitor.GetDatabaseStatus()(0).State, "database status")
            WaitFor(Function() Heard("Database Fail"), 10, "DatabaseConnectionStateChanged callback")
        Finally
            StartSqlServer()
        End Try
    End Sub

    Public Sub CoreStopsOnSigtermAndStartsAgain()
        StopCore()
        Check(EventLogText().Contains("Stopping the GalaxyTrack Sydarel Core Service"), "stop logged")
        Check(EventLogText().Contains("Station Manager shutdown complete"), "station manager stopped")

        ' CoreUI's calls fail plainly while Core is down.
        Check(DBManager.GetStationList() Is Nothing, "GetStationList gives Nothing")
        Check(Not DBManager.DeleteStation(Station), "DeleteStation gives False")

        ' StartCore waits until the new Core answers a station.
        StartCore()
    End Sub

End Module
