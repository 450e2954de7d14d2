Imports RenleTro.GalaxyTrack.Sydarel.Core

''' <summary>
''' The station jobs, called as a packing station calls them: over basicHttp on Core's station service.
''' </summary>
Module StationTests

    ''' <summary>
    ''' The expected version is read from the Core assembly loaded into this test process and
    ''' compared with what the station service answers over HTTP.
    ''' </summary>
    Public Sub GetVersionAnswersCoreVersion()
        AreEqual(GetType(RenroVo.Sydarel.Core.SvcMain).Assembly.GetName().Version.ToString(), StationService().GetVersion(), "version")
    End Sub

    ''' <summary>
    ''' A key that matches no station gives StationInfoNotFound. ACT-01 is the activation key Runner
    ''' seeds for STN-01, together with a license key.
    ''' </summary>
    Public Sub AuthenticateStationRefusesUnknownKeyAndEveryLicense()
        Dim unknown As CoreAuthResponse = StationService().AuthenticateStation(New ActivationToken With {.Key = "NO-SUCH-KEY", .SoftwareVersion = "1.0"})
        AreEqual(ErrorCode.StationInfoNotFound, unknown.ErrCode, "unknown key")

        ' STN-01 holds a license key: the licensing stand-in refuses every license.
        Dim licensed As CoreAuthResponse = StationService().AuthenticateStation(New ActivationToken With {.Key = "ACT-01", .SoftwareVersion = "1.0"})
        ' A refused station must get no token, and the refusal must leave AuthTimestamp NULL.
        Check(licensed.IsError AndAlso String.IsNullOrEmpty(licensed.AuthToken), "a licensed station is refused")
        Check(Sql("SELECT AuthTimestamp FROM StationMaster WHERE Name = @n", "@n", Station) Is DBNull.Value, "no authorization saved")
    End Sub

    ''' <summary>
    ''' "not-a-token" matches no station's AuthToken, so three different calls must each answer with
    ''' the same StationInfoNotFound.
    ''' </summary>
    Public Sub CallsWithAWrongTokenGetTheStationError()
        Dim resp As CoreResponse = StationService().SetStationStatus("not-a-token", New StationStatus With {.IsEnabled = True})
        AreEqual(ErrorCode.StationInfoNotFound, resp.ErrCode, "SetStationStatus")
        AreEqual(ErrorCode.StationInfoNotFound, StationService().OrderExists("not-a-token", 5).ErrCode, "OrderExists")
        AreEqual(ErrorCode.StationInfoNotFound, StationService().GetOrderInformation("not-a-token", "1061000001").ErrCode, "GetOrderInformation")
    End Sub

    Public Sub SetStationStatusAnswersOk()
        Dim resp As CoreResponse = StationService().SetStationStatus(LogOnStation(), New StationStatus With {.IsEnabled = True, .IsRunning = True})
        Check(Not resp.IsError, "status accepted: " & resp.ToString())
        ' A minute of slack allows for the time taken between Core setting the value and this
        ' check.
        Check(resp.CurrentTime > DateTime.Now.AddMinutes(-1), "current time set")
    End Sub

    ''' <summary>
    ''' Order 4711 is put straight into GetTwoOrderHead and 4712 never is. The D suffix passes the
    ''' numbers as Decimal both to the SQL parameters and to the service calls.
    ''' </summary>
    Public Sub OrderExistsAndOrderDeleted()
        Dim token As String = LogOnStation()
        Sql("INSERT INTO GetTwoOrderHead (CustOrderNumber) VALUES (@o)", "@o", 4711D)
        Dim exists As OrderExistsResponse = StationService().OrderExists(token, 4711D)
        Check(Not exists.IsError AndAlso exists.OrderExists, "order 4711 exists")
        Check(Not StationService().OrderExists(token, 4712D).OrderExists, "order 4712 does not")

        Dim deleted As OrderDeletedResponse = StationService().OrderDeleted(token, 4711D)
        Check(Not deleted.IsError AndAlso deleted.OrderDeleted, "order 4711 deleted")
        AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM GetTwoOrderHead WHERE CustOrderNumber = @o", "@o", 4711D)), "rows left")
        ' A second delete finds no row and reports the database error.
        AreEqual(ErrorCode.DBUpdateFail, StationService().OrderDeleted(token, 4711D).ErrCode, "deleting again")
    End Sub

    ''' <summary>
    ''' One GetTwoRFIDList row is inserted and looked up by its TagTID. The answer must carry
    ''' exactly that row's order, pick list and item, while a TID with no row gives TagInfoNotFound.
    ''' </summary>
    Public Sub GetTagInfoFindsTagsAndReportsUnknownOnes()
        Dim token As String = LogOnStation()
        Sql("INSERT INTO GetTwoRFIDList (CustOrderNumber, PickListNumber, ItemNumber, EPCData, TagTID, OperatorID) VALUES (@o, @p, @i, @e, @t, @s)",
            "@o", 880001D, "@p", 12L, "@i", "ITEM-7", "@e", "3034257BF400B7800004CB2F", "@t", "E2003412B802011234567890", "@s", "STN-01")
        Dim found As TagInfoResponse = StationService().GetTagInfo(token, "E2003412B802011234567890")
        Check(Not found.IsError, "tag found: " & found.ToString())
        AreEqual(1, found.TagList.Count, "tags")
        AreEqual(880001D, found.TagList(0).CustOrderNumber, "order")
        AreEqual(12L, found.TagList(0).PickListNumber, "pick list")
        AreEqual("ITEM-7", found.TagList(0).ItemNumber, "item")
        AreEqual(ErrorCode.TagInfoNotFound, StationService().GetTagInfo(token, "E200UNKNOWN").ErrCode, "unknown tag")
    End Sub

    ''' <summary>
    ''' The first observation carries SGTIN-96 values and the second carries none. The test sets
    ''' neither SubSystem nor AddDateTime, so Core must fill both in.
    ''' </summary>
    Public Sub LogOrderFulfillmentReplacesTheOrdersRowsWithItsTags()
        Dim token As String = LogOnStation()
        ' The order's first fulfilment: no earlier rows to delete.
        Dim order As New GalaxyOrder With {.CustOrderNumber = 990001D}
        order.ItemList.Add(New TagObservation With {.ItemNumber = "ITEM-1", .EPCData = "3034257BF400B7800004CB2F", .TagTID = "TID-1", .StationName = Station,
                           .SGTIN96Tag = New SGTIN96 With {.FilterValue = 1, .PartitionValue = 5, .CompanyPrefix = 614141, .ItemReference = 812345, .SerialNumber = 6789}})
        order.ItemList.Add(New TagObservation With {.ItemNumber = "ITEM-2", .EPCData = "E2801160", .TagTID = "TID-2", .StationName = Station})
        Dim resp As CoreResponse = StationService().LogOrderFulfillment(token, order)
        Check(Not resp.IsError, "fulfilment logged: " & resp.ToString())
        AreEqual(2, CInt(Sql("SELECT COUNT(*) FROM GetOneBox WHERE CustNumC = @o", "@o", 990001D)), "rows of the order")
        ' SerNum takes the SGTIN-96 SerialNumber, here 6789, and the rows are found by their
        ' TagTID.
        AreEqual(6789L, Sql("SELECT SerNum FROM GetOneBox WHERE TagTID = @t", "@t", "TID-1"), "serial number")
        AreEqual("GTrack", Sql("SELECT SubSystem FROM GetOneBox WHERE TagTID = @t", "@t", "TID-2"), "subsystem")
        Check(Sql("SELECT AddDateTime FROM GetOneBox WHERE TagTID = @t", "@t", "TID-2") IsNot DBNull.Value, "add time")
        Check(Sql("SELECT SerNum FROM GetOneBox WHERE TagTID = @t", "@t", "TID-2") Is DBNull.Value, "no SGTIN values")

        ' Logged again, its two earlier rows are replaced.
        Check(Not StationService().LogOrderFulfillment(token, order).IsError, "second fulfilment")
        ' Logging the same order again leaves 2 rows, not 4, since its earlier rows are replaced.
        AreEqual(2, CInt(Sql("SELECT COUNT(*) FROM GetOneBox WHERE CustNumC = @o", "@o", 990001D)), "rows after the second")
    End Sub

    Public Sub GetOrderInformationFromGetRFIDCount()
        Dim resp As CoreOrderResponse = StationService().GetOrderInformation(LogOnStation(), "1061000001")
        Check(Not resp.IsError, "answered: " & resp.ToString())
        AreEqual(12, resp.RFID_Count, "count")
        AreEqual("1061000001", resp.Order.OrderNumber, "order")
        AreEqual("999", resp.Order.ItemList(0).ItemNumber, "item")
        AreEqual(12.0, resp.Order.ItemList(0).PickQty, "pick quantity")

        AreEqual(ErrorCode.OrderInfoNotFound, StationService().GetOrderInformation(LogOnStation(), "1061999999").ErrCode, "unknown container")
    End Sub

    Public Sub GetOrderInformationFromD365()
        ' Each LogOnStation writes a fresh token over the last one, so every call here is made
        ' with the current one.
        Dim resp As CoreOrderResponse = StationService().GetOrderInformation(LogOnStation(), "2000000002")
        Check(Not resp.IsError, "answered: " & resp.ToString())
        AreEqual(25, resp.RFID_Count, "count")
        AreEqual(25.0, resp.Order.ItemList(0).PickQty, "pick quantity")

        ' An unknown table keeps failing until the retries run out.
        Dim unknown As CoreOrderResponse = StationService().GetOrderInformation(LogOnStation(), "2999999999")
        Check(Not unknown.IsError, "answered")
        ' The call still answers without error; only RFID_Count, -2, shows that the lookup never
        ' succeeded.
        AreEqual(-2, unknown.RFID_Count, "count after the retries")
    End Sub

    ''' <summary>
    ''' After StationLogOff, the column is NULL and the old token is refused just like an unknown
    ''' one.
    ''' </summary>
    Public Sub StationLogOffClearsTheToken()
        Dim token As String = LogOnStation()
        StationService().StationLogOff(token)
        Check(Sql("SELECT AuthToken FROM StationMaster WHERE Name = @n", "@n", Station) Is DBNull.Value, "token cleared")
        AreEqual(ErrorCode.StationInfoNotFound, StationService().SetStationStatus(token, New StationStatus()).ErrCode, "old token refused")
    End Sub

End Module
