' Serves the station-facing ICoreService contract over WCF and keeps station sessions in a SQL
' Server StationMaster table. A station first calls AuthenticateStation with its activation token.
' The returned GUID auth token is stored on the station's row, and the later operations that take
' a token look the station up by it before doing any work. Database work opens a fresh
' SqlConnection per call through TryOpenConnection, which also updates the shared database status
' and raises its change event. Shared events pass logons, status reports and transactions to
' in-process subscribers. The Friend Shared methods let the host manage station rows, test
' connection strings and reinitialize the database outside WCF.
Imports System.ServiceModel
Imports RenleTro.Logger
Imports RenleTro.GalaxyTrack.Sydarel
Imports RenleTro.GalaxyTrack.Sydarel.Core
Imports RenleTro.Data
Imports System.Data.SqlClient
Imports LogicNP.CryptoLicensing

''' <summary>
''' Implements ICoreService. Instances hold only the license validation key; the events and the
''' database status are Shared, so every instance the host creates reports to the same subscribers
''' and the same ServiceStatus.
''' </summary>
Public Class GalaxyTrackCoreSvc
    Implements ICoreService

    ''' <summary>
    ''' Validation key passed to CryptoLicense together with a station's stored license key in
    ''' AuthenticateStation; nothing else in this class reads it.
    ''' </summary>
    Private LicenseEncryptionKey As String = "<LICENSE_VALIDATION_KEY>"

    ''' <summary>
    ''' The four events are Shared, so handlers attached once receive raises from every service
    ''' instance. RaiseEvent is synchronous, so each handler runs on the thread serving the WCF
    ''' call, and a slow handler delays that call's response.
    ''' </summary>
    Public Shared Event ClientStatusUpdate As ClientStatusUpdatedDelegate
    Public Shared Event ClientTransactionReceived As ClientTransactionReceivedDelegate
    ''' <summary>
    ''' Raised with False by StationLogOff and by failed authentications that reached the database.
    ''' It is raised with True only when AuthenticateStation ends with no error on its response.
    ''' </summary>
    Public Shared Event ClientConnectionChanged As ClientConnectionChangeDelegate
    ''' <summary>
    ''' Raised only from UpdDBStatus, and only when the shared database state changes between Ok and
    ''' Fail.
    ''' </summary>
    Public Shared Event DBConnectionStateChange As ServiceStateChangedDelegate
    ''' <summary>
    ''' Shared health record for the database named in the configuration. TryOpenConnection updates
    ''' it after every open attempt against that catalog, so it reflects the most recent attempt by
    ''' any caller.
    ''' </summary>
    Private Shared _svcStatus As New ServiceStatus(TextResources.DBServiceName)


#Region "Public Methods"
    ''' <summary>
    ''' Ends a station's session. The auth token is resolved to its StationMaster row, the token and
    ''' session columns on that row are cleared, and subscribers are told the station went offline.
    ''' An unknown token or a failed lookup does nothing, and the client learns nothing either way
    ''' because the method returns no value.
    ''' </summary>
    Public Sub StationLogOff(ByVal AuthToken As String) Implements ICoreService.StationLogOff
        Dim RemoteIP As String
        Try
            RemoteIP = GetClientAddress()

            Dim stnRecord As StationMaster = Nothing
            Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                If TryOpenConnection(conn) Then  'ensures DB connection is open
                    ' GetStationByToken returns a record in every path below, never Nothing. An
                    ' error record means the token matched no row or the query failed, and either
                    ' case skips the logoff.
                    stnRecord = GetStationByToken(conn, AuthToken)
                    If stnRecord IsNot Nothing AndAlso Not stnRecord.IsError Then
                        If Not ClearStationAuthorization(conn, stnRecord) Then
                            AppLogger.LogMsg(LogLevel.Warn, TextResources.ClearAuthFail, _
                                             stnRecord.ToString())
                        End If
                        ' Raised even when the database update failed, so subscribers drop the
                        ' station although its row may still hold the token; that failure is only
                        ' logged as a warning.
                        RaiseEvent ClientConnectionChanged(stnRecord, False)
                    End If
                End If
            End Using
        Catch ex As Exception
            ' Exceptions end the logoff without any sign to the client; only the log records them.
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Applies new database settings received as strings, saves the configuration and makes sure
    ''' the application folder exists. The properties are assigned one at a time, so a failure
    ''' partway through leaves the earlier ones changed in memory without Write having run.
    ''' </summary>
    Public Shared Sub UpdateDBConfig(ByVal DataSource As String, ByVal catalog As String, ByVal UID As String, ByVal pw As String, ByVal IntegratedSec As String)
        Try
            AppLogger.LogMsg(LogLevel.Info, TextResources.NewDBConfig)
            App.Configuration.SQLGalaxyTrackDataSource = DataSource
            App.Configuration.SQLGalaxyTrackInitialCatalog = catalog
            App.Configuration.SQLGalaxyTrackUser = UID
            App.Configuration.SQLGalaxyTrackPassword = pw
            ' CBool accepts text such as "True", "false" or a number. Any other text throws
            ' InvalidCastException, which reaches the catch after the first four settings are
            ' already assigned but before anything is saved.
            App.Configuration.SQLGalaxyTrackIntegratedSecurity = CBool(IntegratedSec)
            ' Persists all five settings together, and only after every assignment above has
            ' succeeded.
            App.Configuration.Write()
            ' Creates the application folder if it is missing; CreateDirectory also creates any
            ' missing parent folders.
            If Not System.IO.Directory.Exists(GlobalFunctions.GetAppFolder) Then
                System.IO.Directory.CreateDirectory(GlobalFunctions.GetAppFolder)
            End If

            AppLogger.LogMsg(LogLevel.Info, TextResources.NewDBConfigComplete)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Returns the version from the application's assembly info as a dotted string. It needs no
    ''' token and does not touch the database.
    ''' </summary>
    Public Function GetVersion() As String Implements ICoreService.GetVersion
        Return My.Application.Info.Version.ToString()
    End Function

    ''' <summary>
    ''' Exchanges a station's activation token for a fresh auth token. The row is found by
    ''' activation key, and its stored license must carry a machine code equal to that same key, or
    ''' be the development license key. Only then are a new GUID token, the client IP, the current
    ''' time and the client software version written back to the row. Every outcome is returned
    ''' through the response's error code rather than as an exception.
    ''' </summary>
    Public Function AuthenticateStation(ByVal ActToken As ActivationToken) As CoreAuthResponse Implements ICoreService.AuthenticateStation
        ' Starts as Unknown with a generic message, so an exception below returns an error unless
        ' a later step has already changed the response.
        Dim resp As New CoreAuthResponse(ErrorCode.Unknown, TextResources.GenericError)

        Try

            ' this routine checks to see if the station record exists with the 
            ' activation token ID. if the record or activation token ID does not
            ' exist, the station MUST be activated from the windows client

            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()
            Dim stnRecord As StationMaster
            Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                If TryOpenConnection(conn) Then  'ensures DB connection is open
                    ' An unmatched key yields StationInfoNotFound, and a query failure yields
                    ' DBUpdateFail with the exception text. The branch below forwards either one
                    ' to the client.
                    stnRecord = GetStationByActivationKey(conn, ActToken.Key)
                    If stnRecord.IsError Then
                        If stnRecord.ErrCode = ErrorCode.StationInfoNotFound Then
                            resp.SetError(ErrorCode.StationInfoNotFound, TextResources.NoStationRecord)
                            AppLogger.LogMsg(LogLevel.Error, TextResources.UnAuthStnUnknownKey, RemoteIP, ActToken)
                        Else
                            resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
                        End If
                    Else
                        Dim stnLicense As CryptoLicense

                        ' A row with an empty license key is answered as if no station existed,
                        ' and nothing is logged for it.
                        If String.IsNullOrEmpty(stnRecord.LicenseKey) Then  'this should not occur
                            resp.SetError(ErrorCode.StationInfoNotFound, TextResources.NoStationRecord)
                        Else
                            ' The license object is built from the stored license string and the
                            ' class's validation key. Its machine code string is what the
                            ' activation key is compared with next.
                            stnLicense = New CryptoLicense(stnRecord.LicenseKey, LicenseEncryptionKey)
                            ' Or does not short-circuit, so both comparisons are evaluated, and
                            ' either one passing authorizes the station. For example, a row found
                            ' by key K whose license machine code is not K is refused with
                            ' LicenseNonMatching, unless its stored license key equals
                            ' TextResources.DevLicenseKey.
                            If ActToken.Key = stnLicense.MachineCodeAsString Or stnRecord.LicenseKey = TextResources.DevLicenseKey Then   'stn. lic is OK
                                AppLogger.LogMsg(LogLevel.Info, TextResources.StnAuthorized, RemoteIP, ActToken, stnRecord.LicenseKey)
                                resp.ClearError()
                                ' Each successful call creates a new GUID that replaces the
                                ' station's previous token. Once the update below is saved, an
                                ' earlier token no longer matches in GetStationByToken.
                                resp.AuthToken = Guid.NewGuid.ToString
                                resp.StationName = stnRecord.Name
                                ' These values are set on the in-memory record first and then
                                ' written in one UPDATE by SetStationAuthorization, which matches
                                ' the row by Name.
                                stnRecord.AuthTimestamp = DateTime.Now
                                stnRecord.IPAddress = RemoteIP
                                stnRecord.AuthToken = resp.AuthToken
                                stnRecord.SoftwareVersion = ActToken.SoftwareVersion
                                ' If the update does not change exactly one row, the response
                                ' becomes DBUpdateFail, and the event below reports the station as
                                ' not logged on although a token was generated.
                                If Not SetStationAuthorization(conn, stnRecord) Then
                                    resp.SetError(ErrorCode.DBUpdateFail, TextResources.StationAuthFail)
                                End If
                            Else    ' non-matching lic or activation key  - record found
                                AppLogger.LogMsg(LogLevel.Error, TextResources.UnAuthStn, RemoteIP, ActToken, stnRecord.LicenseKey)
                                resp.SetError(ErrorCode.LicenseNonMatching, TextResources.NonMatchingLicense)
                            End If

                        End If
                    End If
                    ' Subscribers are told about every authentication attempt that reached the
                    ' database, failed ones included. The second argument is whether the station
                    ' was authenticated.
                    RaiseEvent ClientConnectionChanged(stnRecord, Not resp.IsError)
                Else
                    ' When the database cannot be opened there is no station record, so no
                    ' connection event is raised. TryOpenConnection has already logged the cause
                    ' and updated the shared status.
                    resp.SetError(ErrorCode.DBUpdateFail, TextResources.NoDBConnection)
                End If

            End Using
            sw.Stop()
            ' Timing is logged for every attempt that does not throw, whatever its outcome.
            AppLogger.LogMsg(LogLevel.Info, TextResources.AuthOperationTiming, RemoteIP, ActToken, sw.ElapsedMilliseconds.ToString())
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Relays a station's reported status to subscribers after checking its auth token; nothing is
    ''' stored in the database. The response also carries the service's current time.
    ''' </summary>
    Public Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
        Dim resp As New CoreResponse(ErrorCode.Unknown, TextResources.GenericError)

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()
            Dim stnRecord As StationMaster = Nothing

            ' Authorization is the only database work here, and it opens and disposes its own
            ' connection.
            If IsStationAuthorized(AuthToken, stnRecord) Then
                resp.ClearError()
                ' Subscribers receive the station's record and the status exactly as the client
                ' sent it.
                RaiseEvent ClientStatusUpdate(stnRecord, Status)
            Else
                ' IsStationAuthorized always leaves a non-null record whose error code explains
                ' the refusal, so ErrCode can be read here without a null test.
                resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
            End If
            sw.Stop()
            AppLogger.LogMsg(LogLevel.Info, TextResources.StatusUpdateOperationTiming,
                                 RemoteIP, Status.ToString(), resp.ToString, sw.ElapsedMilliseconds.ToString())
            ' CurrentTime is set only when nothing above threw; after an exception the response
            ' goes back without it.
            resp.CurrentTime = DateTime.Now
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try


        Return resp
    End Function

    ''' <summary>
    ''' Gets the RFID label count for a customer order from a web service and returns it wrapped in
    ''' a one-item order. Order numbers beginning with 1061 are sent to the Sydarel_GetRFIDCount web
    ''' service and answered synchronously. All other order numbers start CallD365.GetRFIDCountAsync
    ''' and poll CallD365.LastResult until it holds a final value or the pass limit is reached.
    ''' </summary>
    Public Function GetOrderInformation(ByVal AuthToken As String, ByVal CustomerOrderNo As String) As CoreOrderResponse Implements ICoreService.GetOrderInformation
        Dim resp As New CoreOrderResponse(ErrorCode.Unknown, TextResources.GenericError)
        Dim stnRecord As StationMaster = Nothing

        Dim orderInfo As SydarelOrder = Nothing
        Dim direct_item As SydarelItem = Nothing

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()

            Dim rfid_ok As Boolean = False
            Dim loop_count As Integer = 0

            ' Authentication uses its own short-lived connection; the RFID lookup below needs no
            ' database.
            If IsStationAuthorized(AuthToken, stnRecord) Then
                resp.ClearError()
                RaiseEvent ClientTransactionReceived(stnRecord, TextResources.GetOrderInfoCall)
            Else
                resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
            End If
            If Not resp.IsError Then
                '-1 starting 
                '-2 fail

                Dim RFID_Count As Integer = -2
                Try
                    ' The prefix of the caller's order number decides which service is asked. The
                    ' branch taken changes only where the count comes from, not the shape of the
                    ' response.
                    If CustomerOrderNo.StartsWith("1061") Then 'Test
                        Dim MyWebService As New Sydarel_GetRFIDCount.Sydarel_WebService()
                        ' The result is converted with CInt, so a non-numeric answer throws, and
                        ' the inner catch reports it as OrderInfoNotFound.
                        RFID_Count = CInt(MyWebService.GetRFIDCount(CustomerOrderNo))
                    Else
                        AppLogger.LogMsg(LogLevel.Info, "RFIDCount Check")
                        Dim myWebservice As New ServiceReference1.RFIDLabelsServiceClient

                        AppLogger.LogMsg(LogLevel.Info, "OrderNo: {0}", CustomerOrderNo)
                        ' Starts the background lookup that the loop below polls. The loop ends on
                        ' the first value other than -1 or -3, or once 20 passes have been
                        ' counted.
                        CallD365.GetRFIDCountAsync(CustomerOrderNo)

                        'Wait for Order to finsh searching in background
                        While rfid_ok = False
                            RFID_Count = CallD365.LastResult
                            'If RFID_Count = -1 then we keep waiting 
                            If RFID_Count = -1 Then
                                ' Each waiting pass sleeps 250 ms. With nothing but -1 readings
                                ' the loop gives up after 20 passes, about 5 seconds, and blocks
                                ' this WCF call the whole time.
                                Threading.Thread.Sleep(250)
                                loop_count += 1
                            Else
                                ' ok done, or restarting 
                                If RFID_Count = -3 Then
                                    'If Restart is needed
                                    CallD365.GetRFIDCountAsync(CustomerOrderNo)

                                    ' A restart counts toward the limit but does not sleep, so
                                    ' repeated -3 readings can use up the 20 passes almost
                                    ' immediately.
                                    loop_count += 1
                                Else
                                    'Looks like we got a result. 
                                    rfid_ok = True

                                End If

                            End If
                            ' Once 20 passes are counted, the count is forced to -2 and the
                            ' failure is logged. The caller still gets a normal, error-free
                            ' response whose count is -2.
                            If loop_count >= 20 Then
                                rfid_ok = True
                                RFID_Count = -2
                                AppLogger.LogMsg(LogLevel.Error, "RFIDCount Failed")

                            End If

                        End While
                        myWebservice.Close()


                    End If

                    ' On this path the response holds a synthetic order: the requested order
                    ' number and a single item numbered 999 whose PickQty is the count. A count of
                    ' 12, for example, gives one item with PickQty 12, and the same count is
                    ' copied to resp.RFID_Count.
                    direct_item = New SydarelItem()

                    direct_item.ItemNumber = "999"
                    direct_item.PickQty = RFID_Count
                    orderInfo = New SydarelOrder()
                    orderInfo.OrderNumber = CustomerOrderNo
                    orderInfo.ItemList.Add(direct_item)

                    resp.Order = orderInfo
                    resp.RFID_Count = RFID_Count
                    AppLogger.LogMsg(LogLevel.Info, TextResources.ItemOrderInfoPopulateOK, resp.Order.OrderNumber, direct_item.ItemNumber, RFID_Count.ToString)

                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, TextResources.ItemOrderInfoLogFail, resp.Order.OrderNumber, RFID_Count.ToString, ex.Message)
                    ' Any failure in the lookup, including a conversion or service error, turns
                    ' the response into OrderInfoNotFound with the requested order number in the
                    ' message.
                    resp.SetError(ErrorCode.OrderInfoNotFound, String.Format(TextResources.ItemOrderInfoNotFound, CustomerOrderNo.ToString))
                End Try


            End If
            sw.Stop()
            AppLogger.LogMsg(LogLevel.Info, TextResources.OrderInfoComplete, RemoteIP, resp.Order.OrderNumber, sw.ElapsedMilliseconds.ToString())
            resp.CurrentTime = DateTime.Now
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Records which tags a station read for an order. Earlier rows of the order in GetOneBox are
    ''' deleted first, then one row is inserted for each TagObservation. The writes are separate
    ''' commands with no transaction, so a failure partway through leaves the delete and the earlier
    ''' inserts in place.
    ''' </summary>
    Public Function LogOrderFulfillment(ByVal AuthToken As String, ByVal Order As GalaxyOrder) As CoreResponse Implements ICoreService.LogOrderFulfillment
        Dim resp As New CoreResponse(ErrorCode.Unknown, TextResources.GenericError)
        Dim stnRecord As StationMaster = Nothing
        Dim Success As Boolean = False

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()




            AppLogger.LogMsg(LogLevel.Info, TextResources.ItemOrderFulfillmentCall, "LogOrderFulfillment")
            ' A single connection is used for authentication, the delete and every insert, so the
            ' connection is opened only once per call.
            Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                SyncLock conn
                    ' This overload opens conn here because it is still closed at this point.
                    If IsStationAuthorized(conn, AuthToken, stnRecord) Then
                        resp.ClearError()
                        RaiseEvent ClientTransactionReceived(stnRecord, TextResources.LogOrderCall)
                        Try
                            ' DeleteOrderInfo returns True when the delete ran, whether it found no
                            ' earlier rows of the order, one or several.
                            Success = DeleteOrderInfo(conn, Order)
                        Catch ex As Exception
                            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
                        End Try
                        If Success Then
                            Try
                                ' Inserts stop at the first row that fails. With five observations
                                ' and a failure on the third, for example, rows one and two stay
                                ' written and the response reports OrderItemUpdateFail.
                                For Each tagobs As TagObservation In Order.ItemList
                                    Success = LogOrderItemFulfillment(conn, Order.CustOrderNumber, tagobs)
                                    ' One event is raised per observation after the authentication
                                    ' event, so an order with three tags produces four
                                    ' ClientTransactionReceived events carrying LogOrderCall.
                                    RaiseEvent ClientTransactionReceived(stnRecord, TextResources.LogOrderCall)

                                    If Not Success Then
                                        ' DBUpdateFail replaces the success state set after
                                        ' authentication, so the client sees the order as not
                                        ' fully logged.
                                        resp.SetError(ErrorCode.DBUpdateFail, TextResources.OrderItemUpdateFail)
                                        Exit For
                                    End If
                                Next
                                'not really OK saying we are when we have not passed all logging operations
                            Catch ex As Exception
                                AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
                            End Try
                        Else
                            ' A failed delete skips all inserts, so rows from an earlier
                            ' submission stay as they were.
                            resp.SetError(ErrorCode.DBUpdateFail, TextResources.OrderDeleteFail)
                        End If
                    Else
                        ' A refused token is answered with the record's error, and no delete or
                        ' insert runs.
                        resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
                    End If
                End SyncLock
            End Using
            sw.Stop()
            resp.CurrentTime = DateTime.Now
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Reports whether GetTwoOrderHead holds a row whose customer order number is the given
    ''' container ID. The query outcome and the answer travel separately. A failed query gives
    ''' DBUpdateFail, while a working query that finds no row gives a success response with
    ''' OrderExists False.
    ''' </summary>
    Public Function OrderExists(ByVal AuthToken As String, ByVal ContainerID As Decimal) As OrderExistsResponse Implements ICoreService.OrderExists
        Dim resp As New OrderExistsResponse(ErrorCode.Unknown, TextResources.GenericError)
        Dim stnRecord As StationMaster = Nothing
        Dim doesOrderExist As Boolean = False

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()

            If IsStationAuthorized(AuthToken, stnRecord) Then
                resp.ClearError()
                RaiseEvent ClientTransactionReceived(stnRecord, TextResources.OrderExistCall)
            Else
                resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
            End If
            If Not resp.IsError Then
                Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                    If TryOpenConnection(conn) Then  'ensures DB connection is open
                        ' The helper's return value only says the query ran; the yes-or-no answer
                        ' comes back through doesOrderExist.
                        If Not OrderExistsInGalaxyTrackDB(conn, ContainerID, doesOrderExist) Then
                            resp.SetError(ErrorCode.DBUpdateFail, TextResources.OrderExistsInDBFail)
                        Else
                            resp.OrderExists = doesOrderExist
                        End If
                    Else
                        resp.SetError(ErrorCode.DBUpdateFail, TextResources.NoDBConnection)
                    End If
                End Using
            End If
            sw.Stop()
            AppLogger.LogMsg(LogLevel.Info, TextResources.OrderExistCheckPerfTime, RemoteIP, ContainerID, _
                             sw.ElapsedMilliseconds.ToString())
            resp.CurrentTime = DateTime.Now
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Deletes the GetTwoOrderHead rows for a container ID and reports whether any were removed.
    ''' UpdateOrderDeleted succeeds only when at least one row goes. Asking to delete an order that
    ''' is not there therefore comes back as DBUpdateFail with the OrderExistsInDBFail message, not
    ''' as OrderDeleted False.
    ''' </summary>
    Public Function OrderDeleted(ByVal AuthToken As String, ByVal ContainerID As Decimal) As OrderDeletedResponse Implements ICoreService.OrderDeleted
        Dim resp As New OrderDeletedResponse(ErrorCode.Unknown, TextResources.GenericError)
        Dim stnRecord As StationMaster = Nothing
        Dim isDeleted As Boolean = False

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()

            If IsStationAuthorized(AuthToken, stnRecord) Then
                resp.ClearError()
                RaiseEvent ClientTransactionReceived(stnRecord, TextResources.OrderExistCall)
            Else
                resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
            End If
            If Not resp.IsError Then
                Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                    If TryOpenConnection(conn) Then  'ensures DB connection is open
                        ' UpdateOrderDeleted returns False both when the delete throws and when it
                        ' finds no row, so both cases end in this error branch.
                        If Not UpdateOrderDeleted(conn, ContainerID, isDeleted) Then
                            resp.SetError(ErrorCode.DBUpdateFail, TextResources.OrderExistsInDBFail)
                        Else
                            isDeleted = True
                            resp.OrderDeleted = isDeleted
                        End If
                    Else
                        resp.SetError(ErrorCode.DBUpdateFail, TextResources.NoDBConnection)
                    End If
                End Using
            End If
            sw.Stop()
            AppLogger.LogMsg(LogLevel.Info, TextResources.OrderExistCheckPerfTime, RemoteIP, ContainerID, _
                             sw.ElapsedMilliseconds.ToString())
            resp.CurrentTime = DateTime.Now
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

        Return resp
    End Function

    ''' <summary>
    ''' Lists every GetTwoRFIDList row whose TagTID equals the given value. An empty result is
    ''' reported as TagInfoNotFound with the TID in the message, and a query failure is reported as
    ''' DBUpdateFail.
    ''' </summary>
    Public Function GetTagInfo(ByVal AuthToken As String, ByVal TagTID As String) As TagInfoResponse Implements ICoreService.GetTagInfo
        Dim resp As New TagInfoResponse(ErrorCode.Unknown, TextResources.GenericError)
        Dim stnRecord As StationMaster = Nothing

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Dim RemoteIP As String = GetClientAddress()
            If IsStationAuthorized(AuthToken, stnRecord) Then
                resp.ClearError()
                RaiseEvent ClientTransactionReceived(stnRecord, TextResources.OrderExistCall)
            Else
                resp.SetError(stnRecord.ErrCode, stnRecord.ErrMsg)
            End If
            If Not resp.IsError Then
                Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                    If TryOpenConnection(conn) Then  'ensures DB connection is open
                        ' The helper fills resp.TagList through ByRef. On a query failure the list
                        ' may hold the rows read before the error, but the response is marked
                        ' DBUpdateFail.
                        If Not GetTagInfoFromGTrackDB(conn, TagTID, resp.TagList) Then
                            resp.SetError(ErrorCode.DBUpdateFail, TextResources.TagInfoFail)
                        Else
                            ' The helper always assigns a list, so in practice this branch is
                            ' reached only when the list is empty.
                            If resp.TagList Is Nothing OrElse resp.TagList.Count = 0 Then
                                resp.SetError(ErrorCode.TagInfoNotFound, String.Format(TextResources.TagInfoNoneError, TagTID))
                            Else
                                resp.ClearError()
                            End If
                        End If
                    Else
                        resp.SetError(ErrorCode.DBUpdateFail, TextResources.NoDBConnection)
                    End If
                End Using
            End If
            sw.Stop()
            AppLogger.LogMsg(LogLevel.Info, TextResources.TagInfoPerfTime, RemoteIP, TagTID, _
                             sw.ElapsedMilliseconds.ToString())
            resp.CurrentTime = DateTime.Now
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.ToString())
        End Try

        Return resp
    End Function
#End Region

#Region "Database Operations"
    ''' <summary>
    ''' Removes the previously logged fulfillment rows of an order
    ''' </summary>
    ''' <param name="DBConnection"></param>
    ''' <param name="PickOrder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DeleteOrderInfo(ByVal DBConnection As SqlConnection, ByVal PickOrder As GalaxyOrder) As Boolean
        Dim success As Boolean = False
        Try
            ' Runs on the caller's already-open connection and never opens or closes it; rows are
            ' matched on CustNumC against the order's CustOrderNumber.
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "DELETE FROM GetOneBox WHERE CustNumC = @" & TextResources.CustomerNumFName
                'tricky issue with params
                Dim pCustOrderNo As New SqlParameter("@" & TextResources.CustomerNumFName, SqlDbType.Decimal, 20)
                ' The parameter is declared Decimal with size 20 explicitly, so its SQL type does
                ' not depend on the value passed in.
                pCustOrderNo.Value = PickOrder.CustOrderNumber
                cmd.Parameters.Add(pCustOrderNo)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.ErrorNumberFName, 0))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.TransactionInfoFName, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.SubSystemFName, TextResources.GTrackSubsystem, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.IdddFName, Date.Now))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.AdddatetimeFName, Date.Now))
                ' ExecuteNonQuery returns the number of rows affected; an order may have none, one
                ' or several earlier rows, so any count is a success.
                success = cmd.ExecuteNonQuery >= 0
            End Using 'using cmd
        Catch ex As Exception
            ' Any SQL failure returns False, which LogOrderFulfillment turns into OrderDeleteFail
            ' without attempting the inserts.
            success = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.DeleteFail, ex.Message)
        End Try
        Return success

    End Function
    ''' <summary>
    ''' Inserts one GetOneBox row for a single tag read, linking it to the order number and to the
    ''' station name, which is stored as OperatorID. When tagobs.SGTIN96Tag is set, its filter,
    ''' partition, company prefix, item reference and serial number go into their own columns.
    ''' Returns True only when exactly one row is inserted; errors are logged and returned as False.
    ''' </summary>
    Private Function LogOrderItemFulfillment(ByVal DBConnection As SqlConnection, ByVal custordernumber As Decimal, ByVal tagobs As TagObservation) As Boolean
        ' A Boolean initialised to Nothing is False, so the entry log line always records False.
        Dim success As Boolean = Nothing
        AppLogger.LogMsg(LogLevel.Info, "Enter Pts. Area", "LogOrderItemFulfillment", success.ToString())
        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "INSERT into GetOneBox " _
                 & "(CustNumC, SubSystem, Iddd, ItemNumber, EpcData, TagTID, FilterVal, PartitionVal," _
                 & " CompanyPrefix, ItemRef, SerNum, OperatorID, AddDateTime) VALUES (@" & _
                  TextResources.CustomerNumFName & ",@" & TextResources.SubSystemFName & ",@" & TextResources.IdddFName & ",@" & TextResources.ItemNumberFName & ",@" & TextResources.EPCDataFName & ",@" & TextResources.TagTIDFName & _
                 ",@" & TextResources.FilterValFName & ",@" & TextResources.PartitionValFName & ",@" & TextResources.CompanyPrefixFName & ",@" & TextResources.ItemRefFName & ",@" & TextResources.SerialNumFName & _
                 ",@" & TextResources.OperatorIDFName & ",@" & TextResources.AdddatetimeFName & ")"

                ' Declared the same way as in DeleteOrderInfo, so the delete and the inserts bind
                ' the order number with the same Decimal type.
                Dim pCustOrderNo As New SqlParameter("@" & TextResources.CustomerNumFName, SqlDbType.Decimal, 20)
                pCustOrderNo.Value = custordernumber
                cmd.Parameters.Add(pCustOrderNo)
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.ErrorNumberFName, 0))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.SubSystemFName, TextResources.GTrackSubsystem, 50, True))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.IdddFName, Date.Now))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.AdddatetimeFName, Date.Now))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.ItemNumberFName, tagobs.ItemNumber, 50))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.EPCDataFName, tagobs.EPCData, 37))
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.TagTIDFName, tagobs.TagTID, 50))
                If tagobs.SGTIN96Tag IsNot Nothing Then
                    ' CUShort throws OverflowException for a numeric value outside 0 to 65535.
                    ' That exception reaches the catch below, and the row is not inserted.
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.FilterValFName, CUShort(tagobs.SGTIN96Tag.FilterValue)))
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.PartitionValFName, CUShort(tagobs.SGTIN96Tag.PartitionValue)))
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.CompanyPrefixFName, tagobs.SGTIN96Tag.CompanyPrefix))
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.ItemRefFName, tagobs.SGTIN96Tag.ItemReference))
                    cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.SerialNumFName, tagobs.SGTIN96Tag.SerialNumber))
                Else
                    ' The five SGTIN columns are bound as DBNull even without a decoded tag,
                    ' because the INSERT text always names them and every parameter it names must
                    ' be supplied.
                    cmd.Parameters.AddWithValue(TextResources.FilterValFName, DBNull.Value)
                    cmd.Parameters.AddWithValue(TextResources.PartitionValFName, DBNull.Value)
                    cmd.Parameters.AddWithValue(TextResources.CompanyPrefixFName, DBNull.Value)
                    cmd.Parameters.AddWithValue(TextResources.ItemRefFName, DBNull.Value)
                    cmd.Parameters.AddWithValue(TextResources.SerialNumFName, DBNull.Value)
                End If
                ' OperatorID stores the station name carried in the observation.
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.OperatorIDFName, tagobs.StationName, 50))
                ' An INSERT of one VALUES row affects exactly one row when it succeeds, so any
                ' other count is treated as failure.
                success = cmd.ExecuteNonQuery = 1

            End Using 'using cmd
        Catch ex As Exception
            success = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.ItemUpdateFail, ex.Message)
        End Try
        Return success
    End Function
    ''' <summary>
    ''' Overload for operations that need no connection afterwards: it creates a connection,
    ''' delegates to the overload below and disposes the connection before returning.
    ''' </summary>
    Private Function IsStationAuthorized(ByVal AuthToken As String, ByRef StationRecord As StationMaster) As Boolean
        StationRecord = New StationMaster(ErrorCode.Unknown, TextResources.GenericError)
        Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
            Return IsStationAuthorized(conn, AuthToken, StationRecord)
        End Using
    End Function

    ''' <summary>
    ''' Authorizes by token on the given connection, opening it first if needed. On return
    ''' StationRecord is never Nothing. It holds either the matched station with no error, or a
    ''' record whose ErrCode says why authorization failed.
    ''' </summary>
    Private Function IsStationAuthorized(ByVal DBConnection As SqlConnection, ByVal AuthToken As String, ByRef StationRecord As StationMaster) As Boolean
        StationRecord = New StationMaster(ErrorCode.Unknown, TextResources.GenericError)

        ' The State test comes first because SqlConnection.Open throws InvalidOperationException
        ' on a connection that is already open. A caller holding an open connection can therefore
        ' pass it in and have it reused.
        If DBConnection.State <> ConnectionState.Open AndAlso Not TryOpenConnection(DBConnection) Then
            StationRecord.SetError(ErrorCode.DBUpdateFail, TextResources.NoDBConnection)
            Return False
        End If

        ' A token is valid if a StationMaster row carries it in AuthToken; AuthTimestamp is not
        ' checked here.
        StationRecord = GetStationByToken(DBConnection, AuthToken)
        Return Not StationRecord.IsError
    End Function

    ''' <summary>
    ''' Reads the StationMaster row whose ActivationKey matches. The record starts in an error state
    ''' and is cleared only when a row is read. An empty result gives StationInfoNotFound, and an
    ''' exception gives DBUpdateFail with its message. If several rows share the key, only the first
    ''' one the reader returns is used.
    ''' </summary>
    Private Function GetStationByActivationKey(ByVal DBConnection As SqlConnection, ByVal ActKey As String) As StationMaster
        Dim stnRecord As New StationMaster(ErrorCode.UnknownStation, TextResources.NoStationRecord)

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "SELECT Name, Description, CreationDate, ActivationKey, IPAddress, AuthToken, " _
                    & "AuthTimestamp, LicenseKey, SoftwareVersion FROM StationMaster WHERE ActivationKey=@" & _
                    TextResources.ActivationKeyFName
                cmd.Parameters.AddWithValue(TextResources.ActivationKeyFName, ActKey)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read Then
                        stnRecord.ClearError()
                        stnRecord.Name = SqlConnectionManager.GetStringValue(dr(TextResources.NameFName))
                        stnRecord.Description = SqlConnectionManager.GetStringValue(dr(TextResources.DescriptionFName))
                        stnRecord.CreationDate = SqlConnectionManager.GetDateValue(dr(TextResources.CreationDateFName))
                        stnRecord.ActivationKey = SqlConnectionManager.GetStringValue(dr(TextResources.ActivationKeyFName))
                        stnRecord.IPAddress = SqlConnectionManager.GetStringValue(dr(TextResources.IPAddressFName))
                        stnRecord.AuthToken = SqlConnectionManager.GetStringValue(dr(TextResources.AuthTokenFName))
                        stnRecord.AuthTimestamp = SqlConnectionManager.GetDateValue(dr(TextResources.AuthTimestampFName))
                        stnRecord.LicenseKey = SqlConnectionManager.GetStringValue(dr(TextResources.LicenseKeyFName))
                        stnRecord.SoftwareVersion = SqlConnectionManager.GetStringValue(dr(TextResources.SoftwareVersionFName), , True)
                    Else
                        stnRecord.SetError(ErrorCode.StationInfoNotFound, TextResources.NoStationFound)
                    End If
                End Using
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.StationReadFail, ex)
            ' A query failure here reaches the client as DBUpdateFail with the exception message,
            ' while GetStationByToken keeps its initial error instead.
            stnRecord.SetError(ErrorCode.DBUpdateFail, ex.Message)
        End Try

        Return stnRecord
    End Function
    ''' <summary>
    ''' Resolves an auth token to its StationMaster row on an already-open connection. A match fills
    ''' a new record from the row, and no match gives StationInfoNotFound with the StnNotRegistered
    ''' message. If the query throws before a row is read, the initial UnknownStation record is
    ''' returned, so callers still treat the token as unauthorized.
    ''' </summary>
    Private Function GetStationByToken(ByVal DBConnection As SqlConnection, ByVal Token As String) As StationMaster
        Dim stnRecord As New StationMaster(ErrorCode.UnknownStation, TextResources.NoStationRecord)

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "SELECT Name, Description, CreationDate, ActivationKey, IPAddress, AuthToken, " _
                    & "AuthTimestamp, LicenseKey, SoftwareVersion FROM StationMaster WHERE AuthToken=@" & _
                    TextResources.AuthTokenFName
                cmd.Parameters.AddWithValue(TextResources.AuthTokenFName, Token)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read Then
                        stnRecord = New StationMaster()
                        stnRecord.Name = SqlConnectionManager.GetStringValue(dr(TextResources.NameFName))
                        stnRecord.Description = SqlConnectionManager.GetStringValue(dr(TextResources.DescriptionFName))
                        stnRecord.CreationDate = SqlConnectionManager.GetDateValue(dr(TextResources.CreationDateFName))
                        stnRecord.ActivationKey = SqlConnectionManager.GetStringValue(dr(TextResources.ActivationKeyFName))
                        stnRecord.IPAddress = SqlConnectionManager.GetStringValue(dr(TextResources.IPAddressFName))
                        stnRecord.AuthToken = SqlConnectionManager.GetStringValue(dr(TextResources.AuthTokenFName))
                        stnRecord.AuthTimestamp = SqlConnectionManager.GetDateValue(dr(TextResources.AuthTimestampFName))
                        stnRecord.LicenseKey = SqlConnectionManager.GetStringValue(dr(TextResources.LicenseKeyFName))
                        stnRecord.SoftwareVersion = SqlConnectionManager.GetStringValue(dr(TextResources.SoftwareVersionFName), , True)
                    Else
                        stnRecord = New StationMaster(ErrorCode.StationInfoNotFound, TextResources.StnNotRegistered)
                    End If
                End Using
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, TextResources.StationReadFail, ex)
        End Try

        Return stnRecord
    End Function

    ''' <summary>
    ''' Ends a station's session in the database, matched by Name. AuthToken and both session-start
    ''' columns become NULL, and AuthTimestamp is set to now. The caller's record is changed before
    ''' the UPDATE, so it shows the cleared token even when the UPDATE fails. Returns True only when
    ''' exactly one row is updated.
    ''' </summary>
    Private Shared Function ClearStationAuthorization(ByVal DBConnection As SqlConnection, ByRef SMRecord As StationMaster) As Boolean
        Dim RetVal As Boolean = False
        SMRecord.AuthToken = Nothing
        SMRecord.AuthTimestamp = DateTime.Now

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "UPDATE StationMaster SET AuthToken=NULL, AuthTimestamp=@" & _
                    TextResources.AuthTimestampFName & ", SessionStartCLRDT = NULL, SessionStartDBDT = NULL WHERE Name=@" & _
                    TextResources.NameFName
                cmd.Parameters.AddWithValue(TextResources.AuthTimestampFName, SMRecord.AuthTimestamp)
                cmd.Parameters.AddWithValue(TextResources.NameFName, SMRecord.Name)
                RetVal = cmd.ExecuteNonQuery = 1
            End Using
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.ClearAuthDBFail, SMRecord.ToString(), ex.Message)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Writes the IP, token, timestamp and software version prepared by AuthenticateStation to the
    ''' row with the station's Name. Returns True only when exactly one row changed, so a station
    ''' whose row has been deleted fails authentication at this step.
    ''' </summary>
    Private Function SetStationAuthorization(ByVal DBConnection As SqlConnection, ByVal StnRecord As StationMaster) As Boolean
        Dim RetVal As Boolean = False

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "UPDATE StationMaster SET IPAddress=@" & _
                    TextResources.IPAddressFName & ", AuthToken=@" & TextResources.AuthTokenFName & _
                    ", AuthTimestamp=@" & TextResources.AuthTimestampFName & _
                    ", SoftwareVersion=@" & TextResources.SoftwareVersionFName & _
                    " WHERE Name=@" & TextResources.NameFName
                cmd.Parameters.AddWithValue(TextResources.IPAddressFName, StnRecord.IPAddress)
                cmd.Parameters.AddWithValue(TextResources.AuthTokenFName, StnRecord.AuthToken)
                cmd.Parameters.AddWithValue(TextResources.AuthTimestampFName, StnRecord.AuthTimestamp)
                cmd.Parameters.AddWithValue(TextResources.SoftwareVersionFName, StnRecord.SoftwareVersion)
                cmd.Parameters.AddWithValue(TextResources.NameFName, StnRecord.Name)
                RetVal = cmd.ExecuteNonQuery = 1
            End Using
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.StationAuthSaveFail, ex.Message)
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Counts GetTwoOrderHead rows with the given order number. The return value says whether the
    ''' query ran, and the answer goes out through OrderExists: a count of 2 gives True, a count of
    ''' 0 gives False.
    ''' </summary>
    Private Function OrderExistsInGalaxyTrackDB(ByVal DBConnection As SqlConnection, ByVal ContainerID As Decimal, _
                                                ByRef OrderExists As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "SELECT COUNT(CustOrderNumber) FROM GetTwoOrderHead WHERE CustOrderNumber = @" & _
                    TextResources.CustomerNumFName
                Dim pkContainerID As New SqlParameter("@" & TextResources.CustomerNumFName, SqlDbType.Decimal, 20)
                pkContainerID.Value = ContainerID
                cmd.Parameters.Add(pkContainerID)
                ' COUNT always returns one scalar, so CDec receives a number here, and any count
                ' above zero means the order exists.
                Dim OrderCount As Decimal = CDec(cmd.ExecuteScalar)
                If OrderCount > 0 Then
                    OrderExists = True
                Else
                    OrderExists = False
                End If
                RetVal = True
            End Using
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.OrderExistsDBFail, ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Deletes every GetTwoOrderHead row with the given order number and reports success only when
    ''' at least one row was removed; OrderDeleted mirrors the return value. Deleting 3 rows gives
    ''' True, while deleting none gives False, the same result as a database error.
    ''' </summary>
    Private Function UpdateOrderDeleted(ByVal DBConnection As SqlConnection, ByVal ContainerID As Decimal, _
                                        ByRef OrderDeleted As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "DELETE FROM GetTwoOrderHead WHERE CustOrderNumber = @" & _
                    TextResources.CustomerNumFName
                Dim pkContainerID As New SqlParameter("@" & TextResources.CustomerNumFName, SqlDbType.Decimal, 20)
                pkContainerID.Value = ContainerID
                cmd.Parameters.Add(pkContainerID)
                RetVal = cmd.ExecuteNonQuery >= 1
                OrderDeleted = RetVal
            End Using
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.OrderExistsDBFail, ex)
        End Try
        Return RetVal
    End Function

    Private Function GetTagInfoFromGTrackDB(ByVal DBConnection As SqlConnection, ByVal TagTID As String, _
                            ByRef TagInfoList As List(Of TagInfo)) As Boolean
        Dim RetVal As Boolean = False
        ' The list is created before the query, so even on failure the caller receives a list,
        ' holding whatever rows were read before the error.
        TagInfoList = New List(Of TagInfo)

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "SELECT CustOrderNumber, PickListNumber, ItemNumber, EPCData, TagTID, " _
                        & "OperatorID " _
                        & "FROM GetTwoRFIDList WHERE  (GetTwoRFIDList.TagTID = @" & TextResources.TagTIDFName & ")"
                cmd.Parameters.AddWithValue(TextResources.TagTIDFName, TagTID)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' Each row becomes one TagInfo in reader order, so duplicate rows in the table
                    ' appear as separate entries.
                    While dr.Read
                        Dim oneTagInfo As New TagInfo()
                        oneTagInfo.CustOrderNumber = SqlConnectionManager.GetDecimalValue(dr(TextResources.CustomerNumFName))
                        oneTagInfo.PickListNumber = SqlConnectionManager.GetLongValue(dr(TextResources.PickListNumFName))
                        oneTagInfo.ItemNumber = SqlConnectionManager.GetStringValue(dr(TextResources.ItemNumberFName), , True)
                        oneTagInfo.EPCData = SqlConnectionManager.GetStringValue(dr(TextResources.EPCDataFName), , True)
                        oneTagInfo.TagTID = SqlConnectionManager.GetStringValue(dr(TextResources.TagTIDFName), , True)
                        oneTagInfo.StationName = SqlConnectionManager.GetStringValue(dr(TextResources.OperatorIDFName), , True)
                        TagInfoList.Add(oneTagInfo)
                    End While

                End Using
            End Using
            ' Reaching this point means the query ran. Zero rows still returns True, and
            ' GetTagInfo decides what an empty list means.
            RetVal = True
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.GetTagInfoDBFail, ex)
        End Try
        Return RetVal

    End Function
#Region "Order Info from GalaxyTrackDB"
    ''' <summary>
    ''' Builds a SydarelOrder from the open ('O' status) GetOneRFIDList rows selected by an item
    ''' number bound under the CustOrdNumFName parameter name. The order header comes from the first
    ''' row, and every row adds or merges an item. Order stays Nothing when no row matches while the
    ''' method still returns True, so callers must test Order as well as the return value.
    ''' </summary>
    Private Function GetOrderInfoForItem(ByVal DBConnection As SqlConnection, ByVal ItemNumber As String, _
                                         ByRef Order As SydarelOrder) As Boolean
        Dim RetVal As Boolean = False
        Order = Nothing

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "SELECT RFIDList.CustOrderNumber, PickDate, PickListNumber, Description, " _
                    & "ItemNumber, ItemUPC, PickQty, SequenceNumber, RFStatus, RFIDFlag, OperatorID " _
                    & "FROM GetOneRFIDList WHERE RFIDList.ItemNumber = @" & TextResources.CustOrdNumFName _
                    & " AND RFStatus = 'O'"
                cmd.Parameters.AddWithValue(TextResources.CustOrdNumFName, ItemNumber)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    Dim ThisItem As SydarelItem = Nothing
                    While dr.Read
                        ' Header fields come from the first row only; later rows contribute items
                        ' and nothing else.
                        If Order Is Nothing Then    'initialize a new order here if needed
                            Order = New SydarelOrder()
                            With Order
                                .CustomerName = SqlConnectionManager.GetStringValue(dr(TextResources.CustomerNameFName), , True)
                                .CustomerNumber = SqlConnectionManager.GetIntegerValue(dr(TextResources.CustomerNumFName))
                                .OrderNumber = SqlConnectionManager.GetStringValue(dr(TextResources.CustOrdNumFName), , True)
                                Try
                                    Dim pickdate As String = SqlConnectionManager.GetIntegerValue( _
                                        dr(TextResources.PickDateFName), 1180101).ToString
                                    ' The pick date integer is turned into text and its first
                                    ' character is skipped. Characters 1 to 2 plus 2000 give the
                                    ' year, 3 to 4 the month, and 5 to 6 the day. A shorter text
                                    ' or an impossible month or day throws, and the catch sets
                                    ' Date.MinValue instead.
                                    Dim pickYr As Integer = CInt(pickdate.Substring(1, 2)) + 2000
                                    Dim pickMnth As Integer = CInt(pickdate.Substring(3, 2))
                                    Dim pickDay As Integer = CInt(pickdate.Substring(5, 2))
                                    .PickDate = New Date(pickYr, pickMnth, pickDay)
                                Catch dex As Exception
                                    .PickDate = Date.MinValue
                                End Try

                                .PickListNumber = SqlConnectionManager.GetIntegerValue(dr(TextResources.PickListNumFName))
                            End With 'with Order
                        End If  'render new order object

                        ThisItem = New SydarelItem()
                        With ThisItem
                            .Description = SqlConnectionManager.GetStringValue(dr(TextResources.ItemDescFName), , True)
                            .ItemNumber = SqlConnectionManager.GetStringValue(dr(TextResources.ItemNumberFName), , True)
                            .ItemUPC = SqlConnectionManager.GetULongValue(dr(TextResources.ItemUPCFName))
                            .PickQty = SqlConnectionManager.GetDoubleValue(dr(TextResources.PickQtyFName))
                            .SequenceNumber = SqlConnectionManager.GetIntegerValue(dr(TextResources.SeqNumFName))
                            .RFStatus = SqlConnectionManager.GetCharValue(dr(TextResources.RFStatusFName), "O"c)
                            .RFIDFlag = SqlConnectionManager.GetCharValue(dr(TextResources.RFIDFlagFName), "N"c)
                            .UserID = SqlConnectionManager.GetStringValue(dr(TextResources.OperatorIDFName), , True)
                            ' Rows with the same UPC are merged into one item by adding their
                            ' PickQty. Two rows for the same UPC with 2 and 3, for example, leave
                            ' one item with 5 that keeps the description and other fields of the
                            ' first row.
                            If Order.ContainsItem(.ItemUPC) Then
                                Dim ExistingItem As SydarelItem = Order.GetItem(.ItemUPC)
                                ExistingItem.PickQty += .PickQty
                            Else
                                Order.ItemList.Add(ThisItem)
                            End If
                        End With    'with thisitem

                    End While   'read the data from the pick list

                End Using   'datareader

            End Using   'command
            RetVal = True

        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.GetOrdInfoDBFail, ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Builds the order the same way as GetOrderInfoForItem, but selects the open rows by customer
    ''' order number. The header comes from the first row, items are merged by UPC, and Order stays
    ''' Nothing when nothing matches.
    ''' </summary>
    Private Function GetOrderInfoForCustOrder(ByVal DBConnection As SqlConnection, ByVal CustOrderNum As String, _
                                         ByRef Order As SydarelOrder) As Boolean
        Dim RetVal As Boolean = False
        Order = Nothing

        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "SELECT Description, " _
                    & "ItemNumber, ItemUPC, PickQty, SequenceNumber, RFStatus, RFIDFlag, OperatorID " _
                    & "FROM GetOneRFIDList WHERE RFIDList.CustOrderNumber = @" & TextResources.CustOrdNumFName _
                    & " AND RFStatus = 'O'"
                cmd.Parameters.AddWithValue(TextResources.CustOrdNumFName, CustOrderNum)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    Dim ThisItem As SydarelItem = Nothing
                    While dr.Read
                        If Order Is Nothing Then    'initialize a new order here if needed
                            Order = New SydarelOrder()
                            With Order
                                .CustomerName = SqlConnectionManager.GetStringValue(dr(TextResources.CustomerNameFName), , True)
                                .CustomerNumber = SqlConnectionManager.GetIntegerValue(dr(TextResources.CustomerNumFName))
                                .OrderNumber = SqlConnectionManager.GetStringValue(dr(TextResources.CustOrdNumFName), , True)
                                Try
                                    Dim pickdate As String = SqlConnectionManager.GetIntegerValue( _
                                        dr(TextResources.PickDateFName), 1180101).ToString
                                    Dim pickYr As Integer = CInt(pickdate.Substring(1, 2)) + 2000
                                    Dim pickMnth As Integer = CInt(pickdate.Substring(3, 2))
                                    Dim pickDay As Integer = CInt(pickdate.Substring(5, 2))
                                    .PickDate = New Date(pickYr, pickMnth, pickDay)
                                Catch dex As Exception
                                    .PickDate = Date.MinValue
                                End Try
                                .PickListNumber = SqlConnectionManager.GetIntegerValue(dr(TextResources.PickListNumFName))
                            End With 'with Order
                        End If  'render new order object

                        ThisItem = New SydarelItem()
                        With ThisItem
                            .Description = SqlConnectionManager.GetStringValue(dr(TextResources.ItemDescFName), , True)
                            .ItemNumber = SqlConnectionManager.GetStringValue(dr(TextResources.ItemNumberFName), , True)
                            .ItemUPC = SqlConnectionManager.GetULongValue(dr(TextResources.ItemUPCFName))
                            .PickQty = SqlConnectionManager.GetDoubleValue(dr(TextResources.PickQtyFName))
                            .SequenceNumber = SqlConnectionManager.GetIntegerValue(dr(TextResources.SeqNumFName))
                            .RFStatus = SqlConnectionManager.GetCharValue(dr(TextResources.RFStatusFName), "O"c)
                            .RFIDFlag = SqlConnectionManager.GetCharValue(dr(TextResources.RFIDFlagFName), "N"c)
                            .UserID = SqlConnectionManager.GetStringValue(dr(TextResources.OperatorIDFName), , True)
                            If Order.ContainsItem(.ItemUPC) Then
                                Dim ExistingItem As SydarelItem = Order.GetItem(.ItemUPC)
                                ExistingItem.PickQty += .PickQty
                            Else
                                Order.ItemList.Add(ThisItem)
                            End If
                        End With    'with thisitem

                    End While   'read the data from the pick list

                End Using   'datareader

            End Using   'command
            RetVal = True

        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.GetOrdInfoDBFail, ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Marks one pick list of an order as fulfilled ('F') and records the operator. Returns True
    ''' only when exactly one GetOnePickList row matches both the order number and the pick list
    ''' number.
    ''' </summary>
    Private Function LogItemFulfillmentUpdate(ByVal DBConnection As SqlConnection, ByVal CustOrderNum As Integer, _
                                              ByVal PickListNumber As Integer, ByVal UserId As Char) As Boolean
        Dim RetVal As Boolean = False
        Try
            Using cmd As SqlCommand = DBConnection.CreateCommand
                cmd.CommandText = "UPDATE GetOnePickList SET RFStatus = 'F', OperatorID = @" & TextResources.OperatorIDFName _
                     & " WHERE CustOrderNumber = @" & TextResources.CustOrdNumFName & " AND PickListNumber = @" _
                     & TextResources.PickListNumFName


                ' The order number is sent as text of size 7, built from the Integer with
                ' ToString; 1234567, for example, is passed as "1234567".
                cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter(TextResources.CustOrdNumFName, CustOrderNum.ToString, 7))
                cmd.Parameters.AddWithValue(TextResources.PickListNumFName, PickListNumber)
                cmd.Parameters.AddWithValue(TextResources.OperatorIDFName, UserId)
                RetVal = cmd.ExecuteNonQuery = 1
            End Using
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.GetOrdInfoDBFail, ex)
        End Try
        Return RetVal
    End Function

#End Region
#End Region

#Region "Non-WCF Public Methods"
    ''' <summary>
    ''' Lets the host end a station's session outside WCF, on its own connection. Returns False when
    ''' the database cannot be opened or the update does not change exactly one row. The passed
    ''' record is updated in memory the same way ClearStationAuthorization does it.
    ''' </summary>
    Friend Shared Function ClearStationAuth(ByVal StnMaster As StationMaster) As Boolean
        Dim RetVal As Boolean = False
        Try
            Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                If TryOpenConnection(conn) Then  'ensures DB connection is open
                    RetVal = ClearStationAuthorization(conn, StnMaster)
                End If
            End Using
        Catch ex As Exception
            RetVal = False
            AppLogger.LogMsg(LogLevel.Error, TextResources.FailToAddStn, ex)
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Runs the command text in TextResources.DBInitCommand against the configured database.
    ''' Success means the command ran without error, and the affected row count is ignored. Failures
    ''' are logged at Fatal level.
    ''' </summary>
    Friend Shared Function RunMaintenanceCommand() As Boolean
        Dim RetVal As Boolean = False
        Try
            Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
                If TryOpenConnection(conn) Then  'ensures DB connection is open
                    ' The entire command comes from TextResources.DBInitCommand, and no parameters
                    ' are bound to it.
                    Using cmd As New SqlClient.SqlCommand(TextResources.DBInitCommand, conn)
                        cmd.ExecuteNonQuery()
                        RetVal = True
                    End Using
                End If
            End Using
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Fatal, TextResources.FailToReInitDB, ex)
            RetVal = False
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Fills Stations with every StationMaster row, ordered by Name. True means the query
    ''' completed, which includes the case where there are no stations.
    ''' </summary>
    Friend Shared Function LoadAllStations(ByRef Stations As List(Of StationMaster)) As Boolean
        Dim RetVal As Boolean = False
        ' Stations is replaced first, so after a failure the caller gets an empty or partial list
        ' rather than Nothing.
        Stations = New List(Of StationMaster)
        Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
            If TryOpenConnection(conn) Then  'ensures DB connection is open
                Try
                    Using cmd As New SqlCommand("SELECT Name, Description, CreationDate, " _
                        & "ActivationKey, IPAddress, AuthToken, " _
                        & "AuthTimestamp, LicenseKey, SoftwareVersion " _
                        & "FROM StationMaster ORDER BY Name", conn)
                        Using dr As SqlDataReader = cmd.ExecuteReader
                            While dr.Read
                                Dim stn As New StationMaster
                                stn.Name = SqlConnectionManager.GetStringValue(dr(TextResources.NameFName))
                                stn.Description = SqlConnectionManager.GetStringValue(dr(TextResources.DescriptionFName))
                                stn.CreationDate = SqlConnectionManager.GetDateValue(dr(TextResources.CreationDateFName))
                                stn.ActivationKey = SqlConnectionManager.GetStringValue(dr(TextResources.ActivationKeyFName))
                                stn.IPAddress = SqlConnectionManager.GetStringValue(dr(TextResources.IPAddressFName))
                                stn.AuthToken = SqlConnectionManager.GetStringValue(dr(TextResources.AuthTokenFName), , True)
                                stn.AuthTimestamp = SqlConnectionManager.GetDateValue(dr(TextResources.AuthTimestampFName))
                                stn.LicenseKey = SqlConnectionManager.GetStringValue(dr(TextResources.LicenseKeyFName))
                                stn.SoftwareVersion = SqlConnectionManager.GetStringValue(dr(TextResources.SoftwareVersionFName), , True)
                                Stations.Add(stn)
                            End While
                            ' Set only after the reader is drained, so an error on any row makes
                            ' the method return False even though earlier stations were already
                            ' added.
                            RetVal = True
                        End Using
                    End Using
                Catch ex As Exception
                    RetVal = False
                    AppLogger.LogMsg(LogLevel.Error, TextResources.FailToGetStninfo, ex.Message)
                End Try
            End If
        End Using   ' oconn

        Return RetVal
    End Function

    ''' <summary>
    ''' Saves the description, activation key, IP address and license key for the station with the
    ''' given Name. The Name itself, the token, the timestamps and the software version are left
    ''' unchanged. Returns True only when exactly one row matches.
    ''' </summary>
    Friend Shared Function UpdateStation(ByVal StnInfo As StationMaster) As Boolean
        Dim RetVal As Boolean = False
        Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
            If TryOpenConnection(conn) Then  'ensures DB connection is open
                Try
                    Using cmd As SqlCommand = conn.CreateCommand
                        cmd.CommandText = "UPDATE StationMaster SET Description=@Descrip, " _
                            & "ActivationKey=@ActKey, IPAddress=@IPExpr, LicenseKey=@Lic WHERE Name=@name"
                        cmd.Parameters.AddWithValue("@Descrip", StnInfo.Description)
                        cmd.Parameters.AddWithValue("@ActKey", StnInfo.ActivationKey)
                        cmd.Parameters.AddWithValue("@IPExpr", StnInfo.IPAddress)
                        cmd.Parameters.AddWithValue("@Lic", StnInfo.LicenseKey)
                        cmd.Parameters.AddWithValue("@name", StnInfo.Name)
                        RetVal = cmd.ExecuteNonQuery = 1
                    End Using
                Catch ex As Exception
                    RetVal = False
                    AppLogger.LogMsg(LogLevel.Error, TextResources.FailToUpdateStn, ex.Message)
                End Try

            End If
        End Using
        Return RetVal
    End Function

    ''' <summary>
    ''' Adds a station row with CreationDate taken from this machine's clock; the token, timestamp
    ''' and software version columns are left out of the INSERT. Returns the INSERT's result, or
    ''' False when the connection cannot be opened or the insert throws.
    ''' </summary>
    Friend Shared Function InsertStation(ByVal StnInfo As StationMaster) As Boolean
        Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
            If TryOpenConnection(conn) Then  'ensures DB connection is open
                Try
                    Using cmd As New SqlCommand("INSERT INTO StationMaster (Name, Description, CreationDate, " _
                        & "ActivationKey, IPAddress, LicenseKey) VALUES (@name, @Descrip, @CreDate, @ActKey, @IPExpr, @Lic)", conn)
                        cmd.Parameters.AddWithValue("@name", StnInfo.Name)
                        cmd.Parameters.AddWithValue("@Descrip", StnInfo.Description)
                        cmd.Parameters.AddWithValue("@CreDate", DateTime.Now)
                        cmd.Parameters.AddWithValue("@ActKey", StnInfo.ActivationKey)
                        cmd.Parameters.AddWithValue("@IPExpr", StnInfo.IPAddress)
                        cmd.Parameters.AddWithValue("@Lic", StnInfo.LicenseKey)
                        Return cmd.ExecuteNonQuery = 1
                    End Using
                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Error, TextResources.FailToAddStn, ex.Message)
                End Try
            End If
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Removes the station row with the given Name. Returns True only when exactly one row is
    ''' deleted, so an unknown name gives False and nothing is logged.
    ''' </summary>
    Friend Shared Function DeleteStation(ByVal StnName As String) As Boolean
        Dim RetVal As Boolean = False
        Using conn As New SqlConnection(GlobalFunctions.GetConnectionString)
            If TryOpenConnection(conn) Then  'ensures DB connection is open
                Try
                    Using cmd As New SqlCommand("DELETE FROM StationMaster WHERE Name=@name", conn)
                        cmd.Parameters.Add(New SqlParameter("@name", StnName))
                        RetVal = cmd.ExecuteNonQuery = 1
                    End Using
                Catch ex As Exception
                    RetVal = False
                    AppLogger.LogMsg(LogLevel.Error, TextResources.FailToDeleteStnInfo, ex.Message)
                End Try
            End If
        End Using
        Return RetVal
    End Function
#End Region


#Region "Service Monitoring"
    ''' <summary>
    ''' Opens and closes a connection with the given string to check that it works. If that string
    ''' names the configured catalog, the attempt also updates the shared database status, like any
    ''' other open.
    ''' </summary>
    Friend Shared Function TestConnectionString(ByVal DBConnString As String) As Boolean
        Dim RetVal As Boolean = False
        Using conn As New SqlConnection(DBConnString)
            RetVal = TryOpenConnection(conn)
        End Using
        Return RetVal
    End Function

    ''' <summary>
    ''' Records the outcome of an open attempt in the shared status. The message is overwritten
    ''' every time, but the event fires only when the state changes: two failures in a row raise one
    ''' Fail event, and the next success raises one Ok event.
    ''' </summary>
    Private Shared Sub UpdDBStatus(ByVal DBStatus As ServiceStatus, _
                                       ByVal DBConnectionGood As Boolean, _
                                       ByVal ErrMsg As String)
        Dim NewState As ServiceStatus.ServiceState = Nothing
        DBStatus.ErrMsg = ErrMsg

        If DBConnectionGood Then
            NewState = ServiceStatus.ServiceState.Ok
        Else
            NewState = ServiceStatus.ServiceState.Fail
        End If
        If DBStatus.State <> NewState Then
            DBStatus.State = NewState
            RaiseEvent DBConnectionStateChange(DBStatus)
        End If
    End Sub

    ''' <summary>
    ''' Opens the connection and reports whether it ended up Open, returning the exception text
    ''' through ErrMsg on failure. Every open attempt in this class passes through here, so this is
    ''' where the shared database status is kept current.
    ''' </summary>
    Friend Shared Function TryOpenConnection(ByVal DBConnection As SqlConnection, _
                                                 Optional ByRef ErrMsg As String = "") As Boolean
        Dim RetVal As Boolean = False
        Try
            DBConnection.Open()
            RetVal = DBConnection.State = ConnectionState.Open
        Catch ex As Exception
            RetVal = False
            ErrMsg = ex.Message
            AppLogger.LogMsg(LogLevel.Error, TextResources.ExceptionMsg, ex.Message)
        End Try
        ' Only attempts against the configured catalog affect the status. SqlConnection.Database
        ' gives the catalog from the connection string even when opening failed, so a failed open
        ' still reports Fail. When callers omit ErrMsg it stays empty on success, which clears the
        ' stored message.
        If DBConnection.Database = App.Configuration.SQLGalaxyTrackInitialCatalog Then
            UpdDBStatus(_svcStatus, RetVal, ErrMsg)
        End If

        Return RetVal
    End Function
#End Region

    ''' <summary>
    ''' Returns the caller's IP address from the current WCF operation's remote endpoint property,
    ''' so it only works while a service operation is running. Each operation above calls it inside
    ''' its try block.
    ''' </summary>
    Friend Shared Function GetClientAddress() As String

        Return TryCast(OperationContext.Current.IncomingMessageProperties(System.ServiceModel.Channels.RemoteEndpointMessageProperty.Name), _
            System.ServiceModel.Channels.RemoteEndpointMessageProperty).Address

    End Function


    ''' <summary>
    ''' Signature of ClientStatusUpdate: the station's record and the status the station reported.
    ''' </summary>
    Public Delegate Sub ClientStatusUpdatedDelegate(ByVal StnMaster As StationMaster, ByVal StnStatus As StationStatus)
    ''' <summary>
    ''' Signature of ClientTransactionReceived; TransactionType is a TextResources call label such
    ''' as LogOrderCall or GetOrderInfoCall.
    ''' </summary>
    Public Delegate Sub ClientTransactionReceivedDelegate(ByVal StnMaster As StationMaster, ByVal TransactionType As String)
    ''' <summary>
    ''' Signature of ClientConnectionChanged; IsLoggedOn is True only for a successful
    ''' authentication.
    ''' </summary>
    Public Delegate Sub ClientConnectionChangeDelegate(ByVal StnMaster As StationMaster, ByVal IsLoggedOn As Boolean)

End Class
