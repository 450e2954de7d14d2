Imports RenleTro.Logger

Namespace RenleTro.Threading

    ''' <summary>
    ''' A worker that runs ThreadMain on its own thread until ShutdownEvent is set.
    ''' </summary>
    Public MustInherit Class ThreadManager

        ''' <summary>
        ''' The event is manual-reset, so once Shutdown sets it, every wait on it returns at once
        ''' until Start resets it. ThreadMain learns of shutdown only through this event.
        ''' </summary>
        Private ReadOnly mShutdownEvent As New Global.System.Threading.ManualResetEvent(False)
        ''' <summary>
        ''' This is Nothing until Start, and WaitForShutdown then counts the worker as already
        ''' stopped. Each Start replaces it with a new thread.
        ''' </summary>
        Private mThread As Global.System.Threading.Thread

        Public MustOverride ReadOnly Property Name As String

        Protected MustOverride Sub ThreadMain()

        Protected ReadOnly Property ShutdownEvent As Global.System.Threading.ManualResetEvent
            Get
                Return mShutdownEvent
            End Get
        End Property

        Public Sub Start()
            ' The reset clears a Set left by an earlier Shutdown, so a restarted ThreadMain does
            ' not stop at once.
            mShutdownEvent.Reset()
            mThread = New Global.System.Threading.Thread(AddressOf Run)
            mThread.Name = Name
            ' As a background thread, it does not keep the process alive.
            mThread.IsBackground = True
            mThread.Start()
        End Sub

        Private Sub Run()
            Try
                ThreadMain()
            Catch ex As Exception
                ' The thread then ends and nothing restarts it.
                AppLogger.LogMsg(LogLevel.Fatal, "{0}: thread ended by an exception: {1}", Name, ex)
            End Try
        End Sub

        Public Sub Shutdown()
            mShutdownEvent.Set()
        End Sub

        ''' <summary>
        ''' Waits for the thread to end; -1 waits with no limit. True when it ended in time.
        ''' </summary>
        Public Function WaitForShutdown(timeoutMs As Integer) As Boolean
            If mThread Is Nothing Then Return True
            ' Join(-1) waits with no limit; Join(0) only checks whether the thread has already
            ' ended.
            Return mThread.Join(timeoutMs)
        End Function

        ''' <summary>
        ''' Every event is set before any wait, so the threads stop in parallel. Each wait gets the
        ''' full timeout, so three managers at 1000 ms can take up to 3000 ms.
        ''' </summary>
        Public Shared Function ShutdownThreads(timeoutMs As Integer, ParamArray managers() As ThreadManager) As Boolean
            For Each mgr As ThreadManager In managers
                mgr.Shutdown()
            Next
            Dim allStopped As Boolean = True
            For Each mgr As ThreadManager In managers
                ' WaitForShutdown is evaluated before AndAlso, so later managers are still waited
                ' on after one fails to stop.
                allStopped = mgr.WaitForShutdown(timeoutMs) AndAlso allStopped
            Next
            Return allStopped
        End Function

        Protected Sub LogMsg(level As LogLevel, msg As String, ParamArray params() As Object)
            ' The thread Name is prefixed, so Name "Poller" and msg "started" log "Poller:
            ' started".
            AppLogger.LogMsg(level, Name & ": " & msg, params)
        End Sub

        Protected Sub LogMsgUncond(level As LogLevel, msg As String, ParamArray params() As Object)
            ' This variant writes to every logger whatever its level.
            AppLogger.LogMsgUncond(level, Name & ": " & msg, params)
        End Sub

    End Class

End Namespace

Namespace RenleTro.Utility

    ''' <summary>
    ''' A queue whose readers wait for an item.
    ''' </summary>
    Public Class BlockingQueue(Of T)
    End Class

End Namespace
