' SqlServerStandIn: a stand-in for Microsoft SQL Server that speaks just the TDS that Mono's
' SqlClient uses and runs each statement on SQLite. This file: command line, settings, listener.
Module Program
    Private Const Usage As String = "usage: SqlServerStandIn <sqlite-db-file> [--schema <file.sql>]"

    Function Main(args As String()) As Integer
        Dim settingsFile = Path.Combine(AppContext.BaseDirectory, "SqlServerStandIn.settings")
        If Not File.Exists(settingsFile) Then
            Console.Error.WriteLine("settings file not found: " & settingsFile)
            Return 2
        End If
        Dim settings = ReadSettings(settingsFile)
        Dim dbFile As String = Nothing, schemaFile As String = Nothing
        Dim i = 0
        While i < args.Length
            Dim isOption = args(i).StartsWith("--")
            If isOption AndAlso i + 1 >= args.Length Then
                Console.Error.WriteLine(Usage)
                Return 2
            End If
            Select Case args(i)
                Case "--schema" : schemaFile = args(i + 1)
                Case Else
                    If isOption OrElse dbFile IsNot Nothing Then
                        Console.Error.WriteLine(Usage)
                        Return 2
                    End If
                    dbFile = args(i)
            End Select
            i += If(isOption, 2, 1)
        End While
        If dbFile Is Nothing Then
            Console.Error.WriteLine(Usage)
            Return 2
        End If
        For Each key In {"port", "user", "password"}
            If Not settings.ContainsKey(key) Then
                Console.Error.WriteLine("missing '" & key & "' in " & settingsFile)
                Return 2
            End If
        Next

        Dim database As SqliteBackend
        Try
            database = New SqliteBackend(dbFile, schemaFile)
        Catch ex As Exception
            Console.Error.WriteLine("cannot open or create " & dbFile & ": " & ex.Message)
            Return 1
        End Try

        Dim port = CInt(settings("port"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        ' A restart must not wait for the last run's connections to leave TIME_WAIT.
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        Try
            listener.Start()
        Catch ex As SocketException
            Console.Error.WriteLine("cannot listen on 127.0.0.1:" & port & ": " & ex.Message)
            Return 1
        End Try
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Do
            Dim client = listener.AcceptTcpClient()
            ' Every connection is checked against the one user and password pair from the settings
            ' file, whereas SQL Server keeps any number of logins.
            Dim session As New ClientSession(client, settings("user"), settings("password"), database)
            Dim thread As New Thread(AddressOf session.Run) With {.IsBackground = True}
            thread.Start()
        Loop
    End Function

    ' key=value lines; lines starting with # are comments.
    Private Function ReadSettings(settingsPath As String) As Dictionary(Of String, String)
        Dim settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each line In File.ReadAllLines(settingsPath)
            Dim equals = line.IndexOf("="c)
            If line.TrimStart().StartsWith("#") OrElse equals < 0 Then Continue For
            settings(line.Substring(0, equals).Trim()) = line.Substring(equals + 1).Trim()
        Next
        Return settings
    End Function
End Module
