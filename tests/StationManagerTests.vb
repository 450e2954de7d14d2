Imports System.IO
Imports RenleTro.GalaxyTrack.Sydarel.Core
Imports RenroVo.Sydarel.Core

''' <summary>
''' Station monitoring: StationManager's rules in this process, and Core's own through a CoreUI session.
''' </summary>
Module StationManagerTests

    ''' <summary>Opens StationManager's steps to the tests.</summary>
    Private Class OpenStationManager
        Inherits StationManager

        ''' <summary>
        ''' Each StationChanged this manager raises is kept as "&lt;event type&gt; &lt;station
        ''' name&gt;", e.g. "Removed STN-TEMP"; the tests clear the list after loading, so it holds
        ''' only the events of the step under test.
        ''' </summary>
        Public ReadOnly Events As New List(Of String)

        Public Sub New()
            ' The handler is added in the constructor, before any load, so no event the manager
            ' raises is missed; the tests drop the load's events themselves.
            AddHandler StationChanged, Sub(eventType, stnInfo) Events.Add(eventType.ToString() & " " & stnInfo.StnMaster.Name)
        End Sub

        ''' <summary>
        ''' Returns InitializeAllStations' result, which the tests require to be True before they
        ''' read the station list.
        ''' </summary>
        Public Function Load() As Boolean
            Return InitializeAllStations()
        End Function

        Public Sub Reload()
            ResetAllStations()
        End Sub

        Public Sub CheckIdle()
            CheckForIdleStations()
        End Sub
    End Class

    ''' <summary>
    ''' The station is marked on line with its last transmission 46 s back, just past the 45 s the
    ''' name gives, so CheckIdle should take it off line, raise ConnectionStatus and clear its token
    ''' in the database.
    ''' </summary>
    Public Sub AnOnlineStationIdleFor45SecondsGoesOffline()
        Dim manager As New OpenStationManager()
        Check(manager.Load(), "stations loaded")
        Dim idle As StationInfo = manager.GetStationList().Find(Function(s) s.StnMaster.Name = Station)
        idle.StnStatus.IsOnLine = True
        idle.LastTxTime = DateTime.Now.AddSeconds(-46)
        ' Gives STN-01 a token in the database, so that the token can be seen cleared once the
        ' station goes off line.
        LogOnStation()
        manager.Events.Clear()
        Dim logDir As String = Path.Combine(WorkDir, "manager-eventlog")
        ' The variable is set in this process before the logger is added, so the manager's
        ' messages land in their own folder under WorkDir, apart from Core's event log, and the
        ' check below reads them from there.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & logDir)
        RenleTro.Logger.AppLogger.Add(New RenleTro.Logger.WindowsEventLogLogger(RenleTro.Logger.LogLevel.Info, "GalaxyTrack Tests", "GalaxyTrack"))

        manager.CheckIdle()
        ' The logger is cleared right after the idle check, so later tests in this process write
        ' nothing to that folder.
        RenleTro.Logger.AppLogger.Clear()
        Check(Not idle.IsOnLine, "offline")
        Check(String.Join(vbLf, Directory.GetFiles(Path.Combine(logDir, "GalaxyTrack")).Select(AddressOf File.ReadAllText)).Contains("Marking " & Station & ":"), "the offline message names the station")
        Check(manager.Events.Contains("ConnectionStatus " & Station), "ConnectionStatus raised")
        Check(Sql("SELECT AuthToken FROM StationMaster WHERE Name = @n", "@n", Station) Is DBNull.Value, "its token cleared")

        ' A station heard from within the 45 s stays on line.
        idle.StnStatus.IsOnLine = True
        ' The first check turned the station off, so IsOnLine is set back first; 30 s is within
        ' the limit, so the same call must now leave it on line.
        idle.LastTxTime = DateTime.Now.AddSeconds(-30)
        manager.CheckIdle()
        Check(idle.IsOnLine, "still on line")
    End Sub

    ''' <summary>
    ''' STN-TEMP is in the database at load time and deleted after it, while STN-NEW is added only
    ''' after it. The reload must therefore raise Removed for one, Added for the other and Changed
    ''' for STN-01, which stayed.
    ''' </summary>
    Public Sub AReloadAddsNewStationsAndRemovesDeletedOnes()
        Sql("INSERT INTO StationMaster (Name, Description) VALUES (@n, @d)", "@n", "STN-TEMP", "@d", "temporary")
        Dim manager As New OpenStationManager()
        Check(manager.Load(), "stations loaded")
        Sql("DELETE FROM StationMaster WHERE Name = @n", "@n", "STN-TEMP")
        Sql("INSERT INTO StationMaster (Name, Description) VALUES (@n, @d)", "@n", "STN-NEW", "@d", "new")
        manager.Events.Clear()

        manager.Reload()
        Check(manager.Events.Contains("Removed STN-TEMP"), "Removed raised")
        Check(manager.Events.Contains("Added STN-NEW"), "Added raised")
        Check(manager.Events.Contains("Changed " & Station), "Changed raised")
        Dim names As List(Of String) = manager.GetStationList().Select(Function(s) s.StnMaster.Name).ToList()
        Check(names.Contains("STN-NEW") AndAlso Not names.Contains("STN-TEMP"), "list follows the database")
        Sql("DELETE FROM StationMaster WHERE Name = @n", "@n", "STN-NEW")
    End Sub

    ''' <summary>
    ''' STN-LATE goes straight into the database with a token after Core has loaded its list, so
    ''' Core does not know it yet. A status call carrying that token is still accepted, and Core's
    ''' list, read through the monitor session, must then gain the station within 10 s.
    ''' </summary>
    Public Sub ACallFromAnUnknownStationReloadsCoresList()
        Sql("INSERT INTO StationMaster (Name, Description, AuthToken) VALUES (@n, @d, @t)", "@n", "STN-LATE", "@d", "added behind Core", "@t", "late-token")
        Try
            Check(Not CoreStations().Contains("STN-LATE"), "not yet known")
            Check(Not StationService().SetStationStatus("late-token", New StationStatus With {.IsEnabled = True}).IsError, "call accepted")
            WaitFor(Function() CoreStations().Contains("STN-LATE"), 10, "Core reloads its list")
        Finally
            ' The row is deleted even when a check fails, so later tests see no extra station.
            Sql("DELETE FROM StationMaster WHERE Name = @n", "@n", "STN-LATE")
        End Try
    End Sub

    ''' <summary>
    ''' IsRunning is sent False and then True, so the second call is a change. Runner's handler
    ''' records it as "&lt;event&gt; &lt;name&gt; &lt;IsRunning&gt;", giving "StatusChanged STN-01
    ''' True".
    ''' </summary>
    Public Sub AStationsStatusChangeReachesCoreUIAsACallback()
        Dim token As String = LogOnStation()
        StationService().SetStationStatus(token, New StationStatus With {.IsEnabled = True, .IsRunning = False})
        StationService().SetStationStatus(token, New StationStatus With {.IsEnabled = True, .IsRunning = True})
        WaitFor(Function() Heard("StatusChanged " & Station & " True"), 10, "StationChanged callback")
        Dim stn As StationInfo = Monitor.GetAllStations().Find(Function(s) s.StnMaster.Name = Station)
        Check(stn.IsOnLine AndAlso stn.StnStatus.IsRunning, "Core's list shows the status")
    End Sub

End Module
