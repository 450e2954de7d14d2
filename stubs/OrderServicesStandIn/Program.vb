' Stand-in for the customer's D365 OAuth token + ClientInfo services and the customer's ASMX
' GetRFIDCount web service: start-up, settings file, data file and request routing.
Module Program
    Public Settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Counts As New Dictionary(Of String, Integer)

    Sub Main()
        For Each line In File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "settings.txt"))
            Dim eq = line.IndexOf("="c)
            If line.TrimStart().StartsWith("#") OrElse eq < 1 Then Continue For
            Settings(line.Substring(0, eq).Trim()) = line.Substring(eq + 1).Trim()
        Next
        For Each line In File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "containers.csv")).Skip(1)   ' first line is the header
            If line.Trim() = "" Then Continue For
            Dim parts = line.Split(","c)
            Counts(parts(0).Trim()) = Integer.Parse(parts(1).Trim())
        Next

        Dim prefix = "http://127.0.0.1:" & Integer.Parse(Settings("Port")) & "/"
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("listening on " & prefix)
        Do
            Dim ctx = listener.GetContext()   ' one request at a time
            Try
                Route(ctx)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
                Try
                    Reply(ctx, 500, "text/plain; charset=utf-8", "internal error")
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Route(ctx As HttpListenerContext)
        Dim body = New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd()
        Select Case ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath.ToLowerInvariant()
            Case "POST /oauth2/token" : D365Services.Token(ctx, body)
            Case "POST /clientinfo" : D365Services.ClientInfo(ctx, body)
            Case "POST /sydarel_webservice.asmx" : RfidCountWebService.GetRFIDCount(ctx, body)
            Case Else : Reply(ctx, 404, "text/plain; charset=utf-8", "not found")
        End Select
    End Sub

    Sub Reply(ctx As HttpListenerContext, status As Integer, contentType As String, body As String)
        Dim bytes = New UTF8Encoding(False).GetBytes(body)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & status)
    End Sub
End Module
