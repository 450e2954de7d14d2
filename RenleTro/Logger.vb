Namespace RenleTro.Logger

    ''' <summary>
    ''' Severity of a log message. Several names stand for one level, as the callers use them.
    ''' </summary>
    Public Enum LogLevel
        Debug = 0
        Info = 1
        Message = Info
        Warn = 2
        Warning = Warn
        LogWarning = Warn
        [Error] = 3
        Exception = [Error]
        Fatal = 4
    End Enum

    ''' <summary>
    ''' Writes each message at or above its level to the event log named LogName, under Source.
    ''' </summary>
    Public Class WindowsEventLogLogger

        Public ReadOnly Property Level As LogLevel
        Public ReadOnly Property Source As String
        Public ReadOnly Property LogName As String

        Public Sub New(level As LogLevel, source As String, logName As String)
            Me.Level = level
            Me.Source = source
            Me.LogName = logName
        End Sub

        Public Sub Write(level As LogLevel, msg As String)
            Dim entryType As EventLogEntryType = EventLogEntryType.Information
            If level >= LogLevel.Error Then
                entryType = EventLogEntryType.Error
            ElseIf level = LogLevel.Warn Then
                entryType = EventLogEntryType.Warning
            End If
            Using log As New EventLog(LogName, ".", Source)
                log.WriteEntry(String.Format("{0}: {1}", level.ToString(), msg), entryType)
            End Using
        End Sub

    End Class

    ''' <summary>
    ''' The process-wide logger list. LogMsg writes to each logger whose level the message reaches;
    ''' LogMsgUncond writes to every logger.
    ''' </summary>
    Public NotInheritable Class AppLogger

        Private Shared ReadOnly mLoggers As New List(Of WindowsEventLogLogger)

        Public Shared Sub Clear()
            SyncLock mLoggers
                mLoggers.Clear()
            End SyncLock
        End Sub

        Public Shared Sub Add(logger As WindowsEventLogLogger)
            SyncLock mLoggers
                mLoggers.Add(logger)
            End SyncLock
        End Sub

        Public Shared Sub LogMsg(level As LogLevel, msg As String, ParamArray params() As Object)
            Write(level, False, msg, params)
        End Sub

        Public Shared Sub LogMsgUncond(level As LogLevel, msg As String, ParamArray args() As Object)
            Write(level, True, msg, args)
        End Sub

        ''' <summary>
        ''' The form that takes the values by name, as LogMsgUncond(level, msg, params:={...}).
        ''' </summary>
        Public Shared Sub LogMsgUncond(level As LogLevel, msg As String, params As IEnumerable(Of Object))
            Write(level, True, msg, params.ToArray())
        End Sub

        Private Shared Sub Write(level As LogLevel, always As Boolean, msg As String, params() As Object)
            Dim text As String = Nothing
            SyncLock mLoggers
                For Each logger As WindowsEventLogLogger In mLoggers
                    If always OrElse level >= logger.Level Then
                        If text Is Nothing Then text = Format(msg, params)
                        Try
                            logger.Write(level, text)
                        Catch ex As Exception
                            ' A full or missing log must not stop the caller.
                        End Try
                    End If
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' A message whose placeholders outnumber its values is written with the values appended.
        ''' </summary>
        Private Shared Function Format(msg As String, params() As Object) As String
            If params Is Nothing OrElse params.Length = 0 Then Return msg
            Try
                Return String.Format(msg, params)
            Catch ex As FormatException
                Return msg & " | " & String.Join(" | ", params)
            End Try
        End Function

    End Class

End Namespace
