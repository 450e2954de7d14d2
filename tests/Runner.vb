Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.ServiceModel
Imports RenleTro.GalaxyTrack.Sydarel.Core

''' <summary>
''' Starts the SQL Server and order-services stand-ins and Core (under mono-service, as the README
''' does), runs every Public Shared Sub of the test modules in order and prints the tally.
''' </summary>
Module Runner

    Friend RepoRoot As String
    Friend WorkDir As String
    Friend EventLogDir As String
    ''' <summary>
    ''' Enlist=false: under Mono every netTcp channel leaves an open ambient transaction on the
    ''' thread that opened it, which SqlClient would otherwise join and never end. No pooling, as
    ''' the tests restart the SQL Server stand-in.
    ''' </summary>
    Friend Const CoreConnection As String = "Data Source=127.0.0.1;Initial Catalog=GalaxyTrack;User ID=sydarel;Password=sydarel-pw;Enlist=false;Pooling=false"
    Friend Const StationUrl As String = "http://127.0.0.1:8733/GalaxyTrack/CoreService"
    ''' <summary>The station every test may use; its token is written straight into the database.</summary>
    Friend Const Station As String = "STN-01"

    Private mSqlServer As Process
    Private mOrderServices As Process

    Function Main() As Integer
        ' The forms are made on this thread, which also waits on the stations' calls. Under Mono,
        ' such a call may post part of its answer to the forms' synchronization context, which
        ' the waiting thread never runs, and time out; so none is installed.
        WindowsFormsSynchronizationContext.AutoInstall = False
        RepoRoot = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(RepoRoot, "Directory.Build.props"))
            RepoRoot = Path.GetDirectoryName(RepoRoot.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        WorkDir = Path.Combine(Path.GetTempPath(), "galaxytrack-tests-" & Process.GetCurrentProcess().Id)
        EventLogDir = Path.Combine(WorkDir, "eventlog")
        Directory.CreateDirectory(WorkDir)

        Dim passed, failed As Integer
        Try
            StartSqlServer()
            Sql("INSERT INTO StationMaster (Name, Description, ActivationKey, LicenseKey) VALUES (@n, @d, @a, @l)", "@n", Station, "@d", "Packing line 1", "@a", "ACT-01", "@l", "LIC-01")
            mOrderServices = StartStandIn("OrderServicesStandIn", "")
            StartCore()
            OpenMonitor()
            For Each testModule As Type In {GetType(StationTests), GetType(StationManagerTests), GetType(CoreUITests), GetType(ServiceTests), GetType(MainWindowTests)}
                For Each test As MethodInfo In testModule.GetMethods(BindingFlags.Public Or BindingFlags.Static).OrderBy(Function(m) m.MetadataToken)
                    Try
                        test.Invoke(Nothing, Nothing)
                        passed += 1
                        Console.WriteLine("PASS " & test.Name)
                    Catch ex As TargetInvocationException
                        failed += 1
                        Console.WriteLine("FAIL " & test.Name & ": " & ex.InnerException.ToString())
                    End Try
                Next
            Next
        Finally
            StopCore()
            For Each standIn As Process In {mSqlServer, mOrderServices}
                If standIn IsNot Nothing AndAlso Not standIn.HasExited Then standIn.Kill()
            Next
        End Try
        Console.WriteLine("{0} passed, {1} failed", passed, failed)
        Return If(failed = 0, 0, 1)
    End Function

#Region "Processes"
    Friend Sub StartSqlServer()
        mSqlServer = StartStandIn("SqlServerStandIn", String.Format("""{0}"" --schema ""{1}""",
            Path.Combine(WorkDir, "GalaxyTrack.db"), Path.Combine(RepoRoot, "001_RenroVoSydarelCore", "src", "Database", "GalaxyTrack.sql")))
    End Sub

    Friend Sub StopSqlServer()
        mSqlServer.Kill()
        mSqlServer.WaitForExit()
    End Sub

    Private Function StartStandIn(name As String, args As String) As Process
        Dim info As New ProcessStartInfo("dotnet", String.Format("""{0}"" {1}", Path.Combine(RepoRoot, "stubs", name, "bin", "Debug", "net10.0", name & ".dll"), args))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Dim standIn As Process = Process.Start(info)
        Dim line As String = standIn.StandardOutput.ReadLine()
        If line Is Nothing OrElse Not line.StartsWith("listening") Then Throw New Exception(name & " did not start")
        Return standIn
    End Function

    Private ReadOnly Property CoreLock As String
        Get
            Return Path.Combine(WorkDir, "core.lock")
        End Get
    End Property

    ''' <summary>Starts Core under mono-service and waits until its station service answers.</summary>
    Friend Sub StartCore()
        Dim info As New ProcessStartInfo("mono-service", String.Format("-l:""{0}"" -d:""{1}"" RenroVoSydarelCore.exe", CoreLock, CoreDir))
        info.UseShellExecute = False
        info.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & EventLogDir
        Process.Start(info).WaitForExit()
        WaitFor(Function()
                    Try
                        Return StationService().GetVersion() <> ""
                    Catch ex As CommunicationException
                        Return False
                    Catch ex As TimeoutException
                        ' Under Mono a request that meets the host while it opens may go unanswered.
                        Return False
                    End Try
                End Function, 90, "Core answers")
    End Sub

    ''' <summary>Sends SIGTERM, as the README's stop command does, and waits for the process to end.</summary>
    Friend Sub StopCore()
        If Not File.Exists(CoreLock) Then Return
        Dim pid As Integer = CInt(File.ReadAllText(CoreLock).Trim())
        Process.Start("kill", "-TERM " & pid).WaitForExit()
        WaitFor(Function() Not Directory.Exists("/proc/" & pid), 60, "Core stops")
        File.Delete(CoreLock)
    End Sub

    Friend ReadOnly Property CoreDir As String
        Get
            Return Path.Combine(RepoRoot, "001_RenroVoSydarelCore", "src", "bin", "Debug", "net48")
        End Get
    End Property
#End Region

#Region "Helpers"
    ''' <summary>
    ''' One CoreUI session for the whole run, as frmMain keeps one: it takes Core's callbacks (see
    ''' GalaxyTrackCoreUISvc on why such a session is not ended while Core runs).
    ''' </summary>
    Friend Monitor As CoreUIClient
    Private ReadOnly mHeard As New List(Of String)

    Private Sub OpenMonitor()
        Dim handler As New CoreUICallbackHandler()
        AddHandler handler.StationChanged, Sub(eventType, stnInfo) Hear(String.Format("{0} {1} {2}", eventType, stnInfo.StnMaster.Name, stnInfo.StnStatus.IsRunning))
        AddHandler handler.DatabaseConnectionStateChanged, Sub(state) Hear("Database " & state.State.ToString())
        Monitor = New CoreUIClient(New InstanceContext(handler), "netPipe_CoreUI")
        Monitor.GetAllStations()
    End Sub

    Private Sub Hear(callback As String)
        SyncLock mHeard
            mHeard.Add(callback)
        End SyncLock
    End Sub

    ''' <summary>Whether the monitor session has been called back with this, e.g. "Database Fail".</summary>
    Friend Function Heard(callback As String) As Boolean
        SyncLock mHeard
            Return mHeard.Contains(callback)
        End SyncLock
    End Function

    Friend Function CoreStations() As List(Of String)
        Return Monitor.GetAllStations().Select(Function(s) s.StnMaster.Name).ToList()
    End Function

    ''' <summary>
    ''' A station's client: basicHttp's SOAP 1.1 over HTTP, without keep-alive, as under Mono a kept
    ''' connection to a Core that has since restarted waits out the whole timeout.
    ''' </summary>
    Friend Function StationService() As ICoreService
        Dim binding As New Channels.CustomBinding(New Channels.TextMessageEncodingBindingElement(Channels.MessageVersion.Soap11, Text.Encoding.UTF8),
                                                  New Channels.HttpTransportBindingElement() With {.KeepAliveEnabled = False})
        binding.SendTimeout = TimeSpan.FromSeconds(30)
        Return New ChannelFactory(Of ICoreService)(binding, StationUrl).CreateChannel()
    End Function

    ''' <summary>Runs a statement on the stand-in; values follow their names: "@a", 1, "@b", 2.</summary>
    Friend Function Sql(statement As String, ParamArray namesAndValues() As Object) As Object
        Using conn As New SqlConnection(CoreConnection)
            conn.Open()
            Using cmd As New SqlCommand(statement, conn)
                For i As Integer = 0 To namesAndValues.Length - 1 Step 2
                    cmd.Parameters.AddWithValue(CStr(namesAndValues(i)), namesAndValues(i + 1))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Gives the test station a fresh token, as a successful AuthenticateStation would.</summary>
    Friend Function LogOnStation() As String
        Dim token As String = Guid.NewGuid().ToString()
        Sql("UPDATE StationMaster SET AuthToken = @t WHERE Name = @n", "@t", token, "@n", Station)
        Return token
    End Function

    Friend Function EventLogText() As String
        Dim folder As String = Path.Combine(EventLogDir, "GalaxyTrack")
        If Not Directory.Exists(folder) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(folder, "*.log").OrderBy(Function(f) CInt(Path.GetFileNameWithoutExtension(f))).Select(Function(f) File.ReadAllText(f)))
    End Function

    Friend Sub Check(condition As Boolean, what As String)
        If Not condition Then Throw New Exception("not so: " & what)
    End Sub

    Friend Sub AreEqual(expected As Object, actual As Object, what As String)
        If Not Object.Equals(expected, actual) Then Throw New Exception(String.Format("{0}: expected {1}, got {2}", what, expected, actual))
    End Sub

    Friend Sub WaitFor(condition As Func(Of Boolean), seconds As Integer, what As String)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > deadline Then Throw New TimeoutException("timed out waiting: " & what)
            Threading.Thread.Sleep(200)
        Loop
    End Sub
#End Region

End Module
