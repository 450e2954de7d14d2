Imports System.ServiceModel

Namespace RenleTro.GalaxyTrack.Sydarel.Core

    ''' <summary>
    ''' What an RFID packing station calls on Core.
    ''' </summary>
    <ServiceContract()>
    Public Interface ICoreService

        ''' <summary>
        ''' GetVersion and AuthenticateStation are the only ICoreService operations without an
        ''' AuthToken argument. Every other operation takes the token as its first argument.
        ''' </summary>
        <OperationContract()>
        Function GetVersion() As String

        <OperationContract()>
        Function AuthenticateStation(ActToken As ActivationToken) As CoreAuthResponse

        ''' <summary>
        ''' StationLogOff is a Sub but is not marked IsOneWay, so WCF still runs it as
        ''' request-reply. The station's call waits until Core has finished it.
        ''' </summary>
        <OperationContract()>
        Sub StationLogOff(AuthToken As String)

        <OperationContract()>
        Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse

        ''' <summary>
        ''' GetOrderInformation looks an order up by the customer order number string. OrderExists
        ''' and OrderDeleted identify it by a Decimal ContainerID instead.
        ''' </summary>
        <OperationContract()>
        Function GetOrderInformation(AuthToken As String, CustomerOrderNo As String) As CoreOrderResponse

        <OperationContract()>
        Function LogOrderFulfillment(AuthToken As String, Order As GalaxyOrder) As CoreResponse

        <OperationContract()>
        Function OrderExists(AuthToken As String, ContainerID As Decimal) As OrderExistsResponse

        <OperationContract()>
        Function OrderDeleted(AuthToken As String, ContainerID As Decimal) As OrderDeletedResponse

        <OperationContract()>
        Function GetTagInfo(AuthToken As String, TagTID As String) As TagInfoResponse

    End Interface

    ''' <summary>
    ''' What the admin client (CoreUI) calls on Core. Core answers station and database changes
    ''' through the callback contract for as long as the client's session is open.
    ''' </summary>
    <ServiceContract(SessionMode:=SessionMode.Required, CallbackContract:=GetType(ICoreUICallback))>
    Public Interface ICoreUIService

        ''' <summary>
        ''' GetStationList returns StationMaster records, the type InsertStation and UpdateStation
        ''' take. GetAllStations returns StationInfo, the type the StationChanged callback carries.
        ''' </summary>
        <OperationContract()>
        Function GetStationList() As List(Of StationMaster)

        <OperationContract()>
        Function InsertStation(StnInfo As StationMaster) As Boolean

        <OperationContract()>
        Function UpdateStation(StnInfo As StationMaster) As Boolean

        ''' <summary>
        ''' Unlike insert and update, deletion identifies the station by its name alone.
        ''' </summary>
        <OperationContract()>
        Function DeleteStation(StnName As String) As Boolean

        ''' <summary>
        ''' All five connection values travel as strings, IntegratedSec included.
        ''' </summary>
        <OperationContract()>
        Sub UpdateDBConfig(DataSource As String, catalog As String, UID As String, pw As String, IntegratedSec As String)

        <OperationContract()>
        Function GetAllStations() As List(Of StationInfo)

        ''' <summary>
        ''' Returns a list of the same ServiceStatus type that DatabaseConnectionStateChanged later
        ''' pushes one at a time.
        ''' </summary>
        <OperationContract()>
        Function GetDatabaseStatus() As List(Of ServiceStatus)

    End Interface

    ''' <summary>
    ''' WCF takes this interface's operations from the CallbackContract setting on ICoreUIService. A
    ''' CoreUI client implements it to receive Core's calls over its open session.
    ''' </summary>
    Public Interface ICoreUICallback

        ''' <summary>
        ''' Being one-way, Core's call returns once the message is sent, without waiting for the
        ''' client to handle it.
        ''' </summary>
        <OperationContract(IsOneWay:=True)>
        Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo)

        <OperationContract(IsOneWay:=True)>
        Sub DatabaseConnectionStateChanged(state As ServiceStatus)

    End Interface

End Namespace
