' Stand-in for the customer's D365 OAuth token service (POST /oauth2/token) and ClientInfo
' service (POST /clientinfo), as called by Core's CallD365.GetRFIDCountAsync.
Module D365Services
    Private ReadOnly IssuedTokens As New HashSet(Of String)

    ' CallD365 parses this reply by hand: access_token must be the last field (the body ends with "}).
    Sub Token(ctx As HttpListenerContext, body As String)
        Dim form = HttpUtility.ParseQueryString(body)
        If form("grant_type") <> "client_credentials" OrElse form("client_id") <> Settings("ClientInfoclientID") OrElse
           form("client_secret") <> Settings("ClientInfoSecret") OrElse form("resource") <> Settings("PMGTclientID") Then
            Reply(ctx, 401, "application/json; charset=utf-8", "{""error"":""invalid_client""}")
            Return
        End If
        Dim token = Convert.ToHexString(RandomNumberGenerator.GetBytes(32)).ToLowerInvariant()
        IssuedTokens.Add(token)
        Dim expiresOn = DateTimeOffset.UtcNow.ToUnixTimeSeconds() + 3599
        Reply(ctx, 200, "application/json; charset=utf-8", "{""token_type"":""Bearer"",""expires_in"":3599,""expires_on"":" &
              expiresOn & ",""access_token"":""" & token & """}")
    End Sub

    ' The body arrives as UTF-8 and declares so.
    Sub ClientInfo(ctx As HttpListenerContext, body As String)
        Dim auth = If(ctx.Request.Headers("Authorization"), "")
        If Not auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) OrElse Not IssuedTokens.Contains(auth.Substring(7).Trim()) Then
            Reply(ctx, 401, "text/plain; charset=utf-8", "missing or unknown bearer token")
            Return
        End If
        Dim table As String = Nothing
        Try
            table = XDocument.Parse(body).Root.Element(XName.Get("tableNumber", "http://crm-vendor.example/crm/clientinfo"))?.Value.Trim()
        Catch ex As Xml.XmlException
        End Try
        If table Is Nothing Then
            Reply(ctx, 400, "text/plain; charset=utf-8", "no tableNumber in the request")
        ElseIf Not Counts.ContainsKey(table) Then
            Reply(ctx, 404, "text/plain; charset=utf-8", "unknown table " & table)
        Else
            Reply(ctx, 200, "text/plain; charset=utf-8", Counts(table).ToString())
        End If
    End Sub
End Module
