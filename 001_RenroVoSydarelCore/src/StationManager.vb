' Keeps an in-memory list of station records in step with the station store and with live client
' activity, and raises StationChanged for each add, change, removal, status or connection change.
' A worker thread retries initialization every 10 seconds until it succeeds, then serves two
' manual-reset signals: a station-list refresh and an idle check raised by a 45-second timer.
' Client callbacks from the core service find stations by name; an unknown name only sets the
' refresh signal, so stations are added and removed on the worker thread. Access to mStnInfoList
' is guarded by locking the list object itself.
Imports System.Threading
Imports System.Timers
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.Sydarel.Core

Public Class StationManager
    Inherits RenleTro.Threading.ThreadManager
    ''' <summary>
    ''' Used both as the timer period and as the idle window, so a station with no transaction in
    ''' the last 45 seconds is marked offline at the next check.
    ''' </summary>
    Const cIdleCheckIntervalMS As Integer = 45000

    Public Event StationChanged As StationChangedDelegate

    Protected mShutdownInProgress As Boolean
    Protected mInitialized As Boolean
    ''' <summary>
    ''' The list instance is also the lock object for every read and edit of the station records.
    ''' </summary>
    Protected mStnInfoList As List(Of StationInfo)
    ''' <summary>
    ''' Manual-reset events stay set until ThreadMain resets them, so several Set calls made before
    ''' the worker wakes collapse into one pass.
    ''' </summary>
    Protected mUpdateStationList As ManualResetEvent
    Protected mCheckForIdleStationsEvent As ManualResetEvent
    Protected mCheckForIdleStationsTimer As System.Timers.Timer

    Public Sub New()
        MyBase.New
        mInitialized = False
        mStnInfoList = New List(Of StationInfo)
        mUpdateStationList = New ManualResetEvent(False)
        mCheckForIdleStationsEvent = New ManualResetEvent(False)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Station Manager"
        End Get
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return mInitialized
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same StationInfo objects, so callers can enumerate it without
    ''' the lock while the items themselves stay shared.
    ''' </summary>
    Public Function GetStationList() As List(Of StationInfo)
        Dim stnInfoList As List(Of StationInfo)
        stnInfoList = New List(Of StationInfo)
        SyncLock mStnInfoList
            stnInfoList.AddRange(mStnInfoList)
        End SyncLock
        Return stnInfoList
    End Function

    ''' <summary>
    ''' Only signals; the reload runs later on the worker thread in ResetAllStations.
    ''' </summary>
    Public Sub UpdateStationList()
        mUpdateStationList.Set()
    End Sub

    Protected Overrides Sub ThreadMain()
        Dim shutdown As Boolean
        shutdown = False

        ' Perform initialization until successful or until shutdown has been signalled
        Do Until mInitialized Or shutdown
            ' If shutdown is signalled before initialization succeeds, the service loop is skipped
            ' but ShutdownManager still runs, which is why it checks the timer for Nothing.
            mInitialized = InitManager()
            If Not mInitialized Then
                ' Not yet initialized, wait to try the initialization again
                If ShutdownEvent.WaitOne(10000, False) Then shutdown = True
            End If
        Loop

        ' WaitAny returns as soon as any of these is set; since the events are manual-reset, an
        ' event left set makes it return at once and the next iteration handles it.
        Dim waitEvents(2) As WaitHandle
        waitEvents(0) = mUpdateStationList
        waitEvents(1) = mCheckForIdleStationsEvent
        waitEvents(2) = ShutdownEvent

        Do Until shutdown
            ' Zero-timeout polls give priority order: refresh, then idle check, then shutdown, so
            ' pending work is finished before the loop exits. Each event is reset before its work,
            ' so a Set arriving during the work triggers another pass.
            If mUpdateStationList.WaitOne(0, False) Then
                mUpdateStationList.Reset()
                ResetAllStations()
            ElseIf mCheckForIdleStationsEvent.WaitOne(0, False) Then
                mCheckForIdleStationsEvent.Reset()
                CheckForIdleStations()
            Else
                If ShutdownEvent.WaitOne(0, False) Then
                    shutdown = True
                    Exit Do
                End If
                WaitHandle.WaitAny(waitEvents)
            End If
        Loop

        ShutdownManager()
    End Sub

    ''' <summary>
    ''' Handlers and the timer are set up only after the stations load, so a failed attempt returns
    ''' early without subscribing and retries never subscribe twice.
    ''' </summary>
    Protected Function InitManager() As Boolean
        Dim result As Boolean
        result = False

        LogMsgUncond(LogLevel.Message, "Station Manager initializing")

        If Not InitializeAllStations() Then
            result = False
            Return result
        End If

        AddHandler GalaxyTrackCoreSvc.ClientStatusUpdate, AddressOf OnClientStatusUpdate
        AddHandler GalaxyTrackCoreSvc.ClientTransactionReceived, AddressOf OnClientTransaction
        AddHandler GalaxyTrackCoreSvc.ClientConnectionChanged, AddressOf OnClientConnectionChanged

        ' AutoReset makes Elapsed fire every 45 seconds on a timer thread; the handler only sets
        ' an event, so the check itself runs on the worker thread.
        mCheckForIdleStationsTimer = New System.Timers.Timer(cIdleCheckIntervalMS)
        mCheckForIdleStationsTimer.AutoReset = True
        mCheckForIdleStationsTimer.Enabled = True
        AddHandler mCheckForIdleStationsTimer.Elapsed, AddressOf CheckForIdleStationsEvent

        result = True
        Return result
    End Function

    ''' <summary>
    ''' Handlers are removed before the list is emptied, so later client events no longer reach this
    ''' manager during teardown.
    ''' </summary>
    Protected Sub ShutdownManager()
        mShutdownInProgress = True

        RemoveHandler GalaxyTrackCoreSvc.ClientStatusUpdate, AddressOf OnClientStatusUpdate
        RemoveHandler GalaxyTrackCoreSvc.ClientTransactionReceived, AddressOf OnClientTransaction
        RemoveHandler GalaxyTrackCoreSvc.ClientConnectionChanged, AddressOf OnClientConnectionChanged

        If mCheckForIdleStationsTimer IsNot Nothing Then mCheckForIdleStationsTimer.Dispose()
        CloseAllStations()
        RemoveAllStations()

        LogMsgUncond(LogLevel.Message, "Station Manager shutdown complete")
    End Sub

    Protected Function InitializeAllStations() As Boolean
        Dim result As Boolean
        Dim stnList As List(Of StationMaster)

        result = False

        Try
            ' The maintenance command must succeed before stations are loaded; a failure returns
            ' False and the caller retries.
            result = GalaxyTrackCoreSvc.RunMaintenanceCommand()

            If result Then
                stnList = Nothing
                GalaxyTrackCoreSvc.LoadAllStations(stnList)
                ' An empty store counts as failure, so initialization keeps retrying every 10
                ' seconds until at least one station exists. If LoadAllStations leaves stnList as
                ' Nothing, Count throws and the catch returns False.
                If stnList.Count > 0 Then
                    Dim stnInfo As StationInfo
                    mStnInfoList = New List(Of StationInfo)
                    For Each stn As StationMaster In stnList
                        stnInfo = New StationInfo(stn)
                        mStnInfoList.Add(stnInfo)
                        RaiseEvent StationChanged(StationEventType.Added, stnInfo)
                    Next
                    result = True
                Else
                    result = False
                End If
            End If
        Catch ex As Exception
            LogMsg(LogLevel.Exception, "Error setting up station list : {0}", ex)
            result = False
        End Try

        Return result
    End Function


    ''' <summary>
    ''' Reconciles the held records with a fresh load by Name in three passes under the lock.
    ''' Example: held A, B, C and loaded B, C, D gives B and C updated, A removed, D added.
    ''' </summary>
    Protected Sub ResetAllStations()
        Dim stnList As List(Of StationMaster)
        Dim stnsRmvList As List(Of StationInfo)
        Dim stnActive As Boolean

        Try
            SyncLock mStnInfoList
                stnList = Nothing
                GalaxyTrackCoreSvc.LoadAllStations(stnList)

                ' Removals are gathered separately because the list cannot change while For Each
                ' enumerates it.
                stnsRmvList = New List(Of StationInfo)
                For Each stnInfo As StationInfo In mStnInfoList
                    stnActive = False
                    For Each stnMaster As StationMaster In stnList
                        If stnMaster.Name = stnInfo.StnMaster.Name Then
                            ' Changed is raised whenever the loaded object is a different
                            ' instance, even if all five copied fields are equal; only these five
                            ' fields are copied onto the held record.
                            If stnMaster IsNot stnInfo.StnMaster Then
                                stnInfo.StnMaster.IPAddress = stnMaster.IPAddress
                                stnInfo.StnMaster.Description = stnMaster.Description
                                stnInfo.StnMaster.AuthToken = stnMaster.AuthToken
                                stnInfo.StnMaster.AuthTimestamp = stnMaster.AuthTimestamp
                                stnInfo.StnMaster.LicenseKey = stnMaster.LicenseKey
                                RaiseEvent StationChanged(StationEventType.Changed, stnInfo)
                            End If
                            stnActive = True
                            Exit For
                        End If
                    Next
                    If Not stnActive Then stnsRmvList.Add(stnInfo)
                Next
                For Each stnInfo As StationInfo In stnsRmvList
                    mStnInfoList.Remove(stnInfo)
                    RaiseEvent StationChanged(StationEventType.Removed, stnInfo)
                Next
                ' Matches against the list after removals. If the load has a name twice, the first
                ' copy is added and the later one finds it and is skipped.
                For Each stnMaster As StationMaster In stnList
                    stnActive = False
                    For Each stnInfo As StationInfo In mStnInfoList
                        If stnMaster.Name = stnInfo.StnMaster.Name Then
                            stnActive = True
                            Exit For
                        End If
                    Next
                    If Not stnActive Then
                        Dim stnInfo As New StationInfo(stnMaster)
                        mStnInfoList.Add(stnInfo)
                        RaiseEvent StationChanged(StationEventType.Added, stnInfo)
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            LogMsg(LogLevel.Exception, "Error resetting station workers : {0}", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Only logs each station's name; nothing else is released here.
    ''' </summary>
    Protected Sub CloseAllStations()
        Try
            SyncLock mStnInfoList
                For Each stnInfo As StationInfo In mStnInfoList
                    LogMsg(LogLevel.Message, "CloseStation: {0}", stnInfo.StnMaster.Name)
                Next
            End SyncLock
        Catch ex As Exception
            LogMsg(LogLevel.Exception, "Error closing station : {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removed is raised while the record is still in the list, and handlers run while the lock is
    ''' held.
    ''' </summary>
    Protected Sub RemoveAllStations()
        SyncLock mStnInfoList
            Do Until mStnInfoList.Count = 0
                RaiseEvent StationChanged(StationEventType.Removed, mStnInfoList(0))
                mStnInfoList.RemoveAt(0)
            Loop
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the first record whose name equals Name, or Nothing if none matches or the search
    ''' throws.
    ''' </summary>
    Protected Function LookupStationByName(Name As String) As StationInfo
        Try
            SyncLock mStnInfoList
                For Each stnInfo As StationInfo In mStnInfoList
                    If stnInfo.StnMaster.Name = Name Then Return stnInfo
                Next
            End SyncLock
        Catch ex As Exception
            LogMsg(LogLevel.Exception, "Error finding station : {0}", ex)
        End Try

        Return Nothing
    End Function

    Protected Function LookupStationByIPAddress(IPAdrs As String) As StationInfo
        Try
            Try
                ' Parsing normalizes the text to the address's standard string form; input that
                ' does not parse becomes IPAddress.None's text instead of throwing, so the match
                ' depends on stored addresses being in that same form.
                IPAdrs = Net.IPAddress.Parse(IPAdrs).ToString
            Catch ex As Exception
                IPAdrs = Net.IPAddress.None.ToString
            End Try

            SyncLock mStnInfoList
                For Each stnInfo As StationInfo In mStnInfoList
                    If stnInfo.StnMaster.IPAddress = IPAdrs Then Return stnInfo
                Next
            End SyncLock
        Catch ex As Exception
            LogMsg(LogLevel.Exception, "Error finding station by IP Address : {0}", ex)
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' One event can raise both StatusChanged (enabled or running changed) and ConnectionStatus
    ''' (online changed); an unknown station name is ignored.
    ''' </summary>
    Protected Sub OnStationStatusEvent(StnStatusEvent As StationStatusEvent)
        If StnStatusEvent IsNot Nothing Then
            Try
                Dim stnInfo As StationInfo
                stnInfo = LookupStationByName(StnStatusEvent.StnMaster.Name)
                If stnInfo IsNot Nothing Then
                    stnInfo.StnStatus = StnStatusEvent.NewStatus
                    LogStationStatusEvent(StnStatusEvent)
                    If StnStatusEvent.IsEnabledChanged Or StnStatusEvent.IsRunningChanged Then
                        RaiseEvent StationChanged(StationEventType.StatusChanged, stnInfo)
                    End If
                    If StnStatusEvent.IsOnLineChanged Then
                        RaiseEvent StationChanged(StationEventType.ConnectionStatus, stnInfo)
                    End If
                End If
            Catch ex As Exception
                LogMsg(LogLevel.Exception, "Error processing station status event : {0}", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Logs the same text as CheckForIdleStations, so each check writes that message twice.
    ''' </summary>
    Private Sub CheckForIdleStationsEvent(sender As Object, e As ElapsedEventArgs)
        LogMsg(LogLevel.Message, "Checking for Idle Stations")
        mCheckForIdleStationsEvent.Set()
    End Sub

    Protected Sub CheckForIdleStations()
        Try
            Dim tCutoff As DateTime
            Dim stnStatus As StationStatus

            LogMsg(LogLevel.Message, "Checking for Idle Stations")
            ' Cutoff is now minus 45 seconds. At 10:00:50 the cutoff is 10:00:05, so a station
            ' last heard at 10:00:05 or earlier is marked offline; equal times count as idle
            ' because of the <= 0 test.
            tCutoff = DateTime.Now.AddMilliseconds(-cIdleCheckIntervalMS)

            SyncLock mStnInfoList
                For Each stnInfo As StationInfo In mStnInfoList
                    If stnInfo.IsOnLine Then
                        If stnInfo.LastTxTime.CompareTo(tCutoff) <= 0 Then
                            ' Runs while holding the list lock; the nested LookupStationByName
                            ' takes the same lock again, which Monitor allows on the same thread.
                            GalaxyTrackCoreSvc.ClearStationAuth(stnInfo.StnMaster)
                            stnStatus = New StationStatus()
                            ' The offline status is a copy with only IsOnLine cleared, fed through
                            ' OnStationStatusUpdate so change detection, logging and events follow
                            ' the same path as client updates.
                            stnStatus.Copy(stnInfo.StnStatus)
                            stnStatus.IsOnLine = False
                            LogMsg(LogLevel.Message, "Marking {0}:{1} offline after {2}:{3} (>= {4}:{5})", stnInfo.StnMaster.Name, stnInfo.StnMaster.IPAddress, stnInfo.LastTxTime.Minute.ToString, stnInfo.LastTxTime.Second.ToString, tCutoff.Minute.ToString, tCutoff.Second.ToString)
                            OnStationStatusUpdate(stnInfo, stnStatus)
                        End If
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            LogMsg(LogLevel.Exception, "Error resetting station workers : {0}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line for each flag that changed, so a single event can log up to three lines.
    ''' </summary>
    Protected Sub LogStationStatusEvent(ByVal StnStatusEvent As StationStatusEvent)
        Dim msg As String

        If StnStatusEvent.IsOnLineChanged Then
            If StnStatusEvent.NewStatus.IsOnLine Then
                msg = String.Format("STATION {0}: Now On Line", StnStatusEvent.StnMaster.Name)
            Else
                msg = String.Format("STATION {0}: Now Off Line", StnStatusEvent.StnMaster.Name)
            End If
            LogMsg(LogLevel.Message, msg)
        End If

        If StnStatusEvent.IsEnabledChanged Then
            If StnStatusEvent.NewStatus.IsEnabled Then
                msg = String.Format("STATION {0}: Now Enabled", StnStatusEvent.StnMaster.Name)
            Else
                msg = String.Format("STATION {0}: Now Disabled", StnStatusEvent.StnMaster.Name)
            End If
            LogMsg(LogLevel.Message, msg)
        End If

        If StnStatusEvent.IsRunningChanged Then
            If StnStatusEvent.NewStatus.IsRunning Then
                msg = String.Format("STATION {0}: Now Running", StnStatusEvent.StnMaster.Name)
            Else
                msg = String.Format("STATION {0}: Now Not Running", StnStatusEvent.StnMaster.Name)
            End If
            LogMsg(LogLevel.Message, msg)
        End If
    End Sub

    Protected Sub OnStationStatusUpdate(StnInfo As StationInfo, NewStnStatus As StationStatus)
        Dim stnEvent As StationStatusEvent

        If NewStnStatus IsNot Nothing Then
            ' The event is built from the current status before Copy overwrites it; nothing
            ' happens when NewStnStatus is Nothing, and handlers are notified only when some state
            ' changed.
            stnEvent = New StationStatusEvent(StnInfo.StnMaster, StnInfo.StnStatus, NewStnStatus)
            StnInfo.StnStatus.Copy(NewStnStatus)
            If stnEvent.AnyStateChanges() Then OnStationStatusEvent(stnEvent)
        End If
    End Sub
    ''' <summary>
    ''' Any status report from a known client sets IsOnLine True on the passed object before
    ''' applying it, which is how a station marked idle comes back online. The held StationMaster is
    ''' replaced by the incoming one.
    ''' </summary>
    Private Sub OnClientStatusUpdate(StnMaster As StationMaster, StnStatus As StationStatus)
        Dim stnInfo As StationInfo

        stnInfo = LookupStationByName(StnMaster.Name)
        If stnInfo IsNot Nothing Then
            stnInfo.StnMaster = StnMaster
            stnInfo.LogTransaction("From Update All Status")
            StnStatus.IsOnLine = True
            OnStationStatusUpdate(stnInfo, StnStatus)
        Else
            mUpdateStationList.Set()
        End If
    End Sub
    ''' <summary>
    ''' Records the transaction and takes the incoming StationMaster; an unknown name only requests
    ''' a list refresh.
    ''' </summary>
    Private Sub OnClientTransaction(StnMaster As StationMaster, TransactionType As String)
        Dim stnInfo As StationInfo

        stnInfo = LookupStationByName(StnMaster.Name)
        If stnInfo IsNot Nothing Then
            stnInfo.LogTransaction(TransactionType)
            stnInfo.StnMaster = StnMaster
        Else
            mUpdateStationList.Set()
        End If
    End Sub

    ''' <summary>
    ''' ConnectionStatus is raised on every call, even if the logged-on state did not change.
    ''' </summary>
    Private Sub OnClientConnectionChanged(StnMaster As StationMaster, IsLoggedOn As Boolean)
        Dim stnInfo As StationInfo

        stnInfo = LookupStationByName(StnMaster.Name)
        If stnInfo IsNot Nothing Then
            stnInfo.StnMaster = StnMaster
            If IsLoggedOn Then
                stnInfo.StationLoggedOn()
            Else
                stnInfo.StationLoggedOff()
            End If
            RaiseEvent StationChanged(StationEventType.ConnectionStatus, stnInfo)
        Else
            mUpdateStationList.Set()
        End If
    End Sub

End Class
