Imports RenleTro.Logger
Imports System.Configuration.ConfigurationManager
Imports System.Threading.Tasks
Imports Westwind.Utilities

Friend Module CallD365
    ''' <summary>
    ''' Starts at the module load time, so the first call always requests a token.
    ''' </summary>
    Private Property accessTokenExpiresAt As Integer = ConvertToEpoch(Now)
    Private Property d365AccessToken As String
    Public Property LastResult As Integer = -1

    ''' <summary>
    ''' Seconds since 1 January 1970 (epoch seconds). A time outside the Integer range gives -1.
    ''' </summary>
    Private Function ConvertToEpoch(time As DateTime) As Integer
        Try
            Return CInt(time.Subtract(New DateTime(1970, 1, 1)).TotalSeconds)
        Catch ex As OverflowException
            Return -1
        End Try
    End Function

    Public Async Function GetRFIDCountAsync(ByVal TableNumber As String) As Task(Of Integer)
        Dim ReturnStatus As Integer

        Dim httpClient As New System.Net.Http.HttpClient

        Dim timeNow As Integer = ConvertToEpoch(Now)
        Dim EncryptionKey As Byte() = System.Text.Encoding.ASCII.GetBytes("ENCRYPTION_KEY_PLACEHOLDER_32B__")
        Dim ClientInfoAddress As String

        'get an access token if we expire in the next three seconds or we do not have one
        Try
            Dim httpContent As System.Net.Http.StringContent
            Dim httpResponse As System.Net.Http.HttpResponseMessage

            Dim st As String
            LastResult = -1
            Dim Authority As String = AppSettings(“Authority”)
            ClientInfoAddress = AppSettings(“ClientInfoAddress”)

            Dim ClientInfoclientID As String = AppSettings(“ClientInfoclientID”)
            Dim ClientInfoSecret As String = AppSettings(“ClientInfoSecret”)
            Dim pmgtclientID As String = AppSettings(“PMGTclientID”)

            ClientInfoclientID = Encryption.DecryptString(ClientInfoclientID, EncryptionKey, False)
            ClientInfoSecret = Encryption.DecryptString(ClientInfoSecret, EncryptionKey, False)
            pmgtclientID = Encryption.DecryptString(pmgtclientID, EncryptionKey, False)

            st = "client_id=" & ClientInfoclientID & "&client_secret=" & ClientInfoSecret & "&grant_type=client_credentials&resource=" & pmgtclientID
            ClientInfoAddress = Encryption.DecryptString(ClientInfoAddress, EncryptionKey, False)
            Authority = Encryption.DecryptString(Authority, EncryptionKey, False)

            AppLogger.LogMsg(LogLevel.Debug, “Is a New Bearer token needed”)

            ' Refresh when the token has expired or has fewer than 3 seconds left.
            If timeNow >= accessTokenExpiresAt Or accessTokenExpiresAt - timeNow < 3 Then
                httpContent = New System.Net.Http.StringContent(st, Text.Encoding.UTF8, “application/x-www-form-urlencoded”)
                httpResponse = Await httpClient.PostAsync(Authority, httpContent)

                Dim responseString As String = httpResponse.Content.ReadAsStringAsync().Result
                Dim StartToken As Integer = responseString.IndexOf("""access_token"":")
                ' 16 is the length of "access_token":" with its quotes, colon and the value's opening
                ' quote. The value runs to two characters before the end of the response, so
                ' access_token must be the last field.
                d365AccessToken = responseString.Substring(StartToken + 16,
                                                           responseString.Length - StartToken - 18)
                StartToken = responseString.IndexOf("""expires_in"":")
                ' Reads the value after "expires_in": up to the next comma or brace, quoted or not.
                Dim tokenDuration As String = responseString.Substring(StartToken + 13).Split(","c, "}"c)(0).Trim(" "c, """"c)
                StartToken = responseString.IndexOf("""expires_on"":")
                ' Reads the value, epoch seconds, after "expires_on": in the same way.
                accessTokenExpiresAt = CInt(responseString.Substring(StartToken + 13).Split(","c, "}"c)(0).Trim(" "c, """"c))
                ' Net effect is expiry = timeNow + expires_in, measured on the local clock.
                ' Example: timeNow 1000, expires_on 4700, expires_in 3599 gives offset 101 and
                ' expiry 4599.
                Dim adjustedTokenDuration As Integer = accessTokenExpiresAt - timeNow
                adjustedTokenDuration = CInt(adjustedTokenDuration - CDbl(tokenDuration))
                accessTokenExpiresAt = accessTokenExpiresAt - adjustedTokenDuration
            End If
        Catch exSendingWebRequest As Exception
            ' A token failure is only logged. The request below still runs with the cached token.
            AppLogger.LogMsg(LogLevel.Error, "Exception while requesting Bearer token: {0}", exSendingWebRequest.Message)
        End Try
        '
        'After getting a request token send the data needed to identify the dealer
        'Call ClientInfo, Get the data and pass back the site!!


        Try
            AppLogger.LogMsg(LogLevel.Debug, "Get the dealer site information from D365")
            Dim clientdata As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                        "<clientinfo xmlns=""http://crm-vendor.example/crm/clientinfo"">" &
                        "<tableNumber>" & TableNumber & "</tableNumber>" &
                        "</clientinfo>"
            Dim httpContent As New System.Net.Http.StringContent(clientdata, System.Text.Encoding.UTF8,
                                                                 "application/xml")
            httpClient.DefaultRequestHeaders.Authorization =
                New Net.Http.Headers.AuthenticationHeaderValue("Bearer", d365AccessToken)
            Dim httpResponse = Await httpClient.PostAsync(
                    ClientInfoAddress, httpContent)
            If (httpResponse.IsSuccessStatusCode) Then
                ' The success body must parse as an Integer. Otherwise the catch returns -3.
                ReturnStatus = Integer.Parse(httpResponse.Content.ReadAsStringAsync().Result)
            Else
                '
                'write the status code to the log
                '   pass back -3, so the caller asks again
                ReturnStatus = -3
                AppLogger.LogMsg(LogLevel.Error, "ClientInfo error: {0}",
                                         httpResponse.StatusCode)
            End If
        Catch exSendingWebRequest As Exception
            ReturnStatus = -3
            AppLogger.LogMsg(LogLevel.Error, "Exception while sending web request for clientInfo: {0}",
                                     exSendingWebRequest.Message)
        End Try
        httpClient.Dispose()
        LastResult = ReturnStatus
        Return ReturnStatus

    End Function


End Module
