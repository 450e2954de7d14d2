Imports System.Runtime.Serialization

Namespace RenleTro.GalaxyTrack.Sydarel.Core

    ''' <summary>
    ''' None must stay 0: IsError compares against it and ErrorState starts with it; the other
    ''' members follow in order from Unknown = 1.
    ''' </summary>
    Public Enum ErrorCode
        None = 0
        Unknown
        UnknownStation
        StationInfoNotFound
        DBReadFail
        DBUpdateFail
        LicenseNonMatching
        OrderInfoNotFound
        TagInfoNotFound
    End Enum

    ''' <summary>
    ''' frmMain drops a station's row for Removed and refreshes or adds the row for every other
    ''' member.
    ''' </summary>
    Public Enum StationEventType
        Added
        Changed
        Removed
        StatusChanged
        ConnectionStatus
    End Enum

    ''' <summary>
    ''' CoreUICallbackHandler raises its events with these shapes, and frmMain re-posts a callback
    ''' to the UI thread through them.
    ''' </summary>
    Public Delegate Sub StationChangedDelegate(EventType As StationEventType, StnInfo As StationInfo)
    Public Delegate Sub ServiceStateChangedDelegate(state As ServiceStatus)

    ''' <summary>
    ''' An error code with its message; ErrorCode.None means no error.
    ''' </summary>
    <DataContract()>
    Public Class ErrorState

        ''' <summary>
        ''' These defaults make a new ErrorState report IsError False and ToString "OK".
        ''' </summary>
        <DataMember()> Public Property ErrCode As ErrorCode = ErrorCode.None
        <DataMember()> Public Property ErrMsg As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The derived classes' code-and-message constructors all end here, so SetError is the one
        ''' place both values are set.
        ''' </summary>
        Public Sub New(code As ErrorCode, msg As String)
            SetError(code, msg)
        End Sub

        Public ReadOnly Property IsError As Boolean
            Get
                ' Only the code counts: a message with ErrorCode.None is still not an error.
                Return ErrCode <> ErrorCode.None
            End Get
        End Property

        Public Sub SetError(code As ErrorCode, msg As String)
            ErrCode = code
            ErrMsg = msg
        End Sub

        Public Sub ClearError()
            SetError(ErrorCode.None, "")
        End Sub

        Public Overrides Function ToString() As String
            ' For example DBReadFail with message "timeout" gives "DBReadFail: timeout".
            Return If(IsError, ErrCode.ToString() & ": " & ErrMsg, "OK")
        End Function

    End Class

    <DataContract()>
    Public Class CoreResponse
        Inherits ErrorState

        ''' <summary>
        ''' No constructor sets CurrentTime, so it stays at the default DateTime until the sender
        ''' assigns it.
        ''' </summary>
        <DataMember()> Public Property CurrentTime As DateTime

        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

    End Class

    <DataContract()>
    Public Class CoreAuthResponse
        Inherits CoreResponse

        ''' <summary>
        ''' Like CurrentTime, AuthToken and StationName stay Nothing unless assigned.
        ''' </summary>
        <DataMember()> Public Property AuthToken As String
        <DataMember()> Public Property StationName As String

        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

    End Class

    <DataContract()>
    Public Class CoreOrderResponse
        Inherits CoreResponse

        ''' <summary>
        ''' This initializer runs only when the object is built in code; DataContractSerializer does
        ''' not run it, so a received Order is whatever was sent.
        ''' </summary>
        <DataMember()> Public Property Order As SydarelOrder = New SydarelOrder()
        ''' <summary>
        ''' Nothing ties RFID_Count to Order.ItemList.Count; the sender sets it.
        ''' </summary>
        <DataMember()> Public Property RFID_Count As Integer

        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

    End Class

    <DataContract()>
    Public Class OrderExistsResponse
        Inherits CoreResponse

        <DataMember()> Public Property OrderExists As Boolean

        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

    End Class

    <DataContract()>
    Public Class OrderDeletedResponse
        Inherits CoreResponse

        <DataMember()> Public Property OrderDeleted As Boolean

        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

    End Class

    <DataContract()>
    Public Class TagInfoResponse
        Inherits CoreResponse

        ''' <summary>
        ''' Unlike Order, TagList starts as Nothing, so a response made only from a code and message
        ''' carries no list.
        ''' </summary>
        <DataMember()> Public Property TagList As List(Of TagInfo)

        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

    End Class

    ''' <summary>
    ''' What a station sends to be activated: the key it was registered with and its software version.
    ''' </summary>
    <DataContract()>
    Public Class ActivationToken

        <DataMember()> Public Property Key As String
        <DataMember()> Public Property SoftwareVersion As String

        Public Overrides Function ToString() As String
            ' Gives only Key; SoftwareVersion is left out.
            Return Key
        End Function

    End Class

    ''' <summary>
    ''' A StationMaster row.
    ''' </summary>
    <DataContract()>
    Public Class StationMaster
        Inherits ErrorState

        ''' <summary>
        ''' Name is the station's identity: frmMain keys its rows by it and frmStation makes it
        ''' read-only when editing.
        ''' </summary>
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property Description As String
        <DataMember()> Public Property CreationDate As DateTime
        <DataMember()> Public Property ActivationKey As String
        <DataMember()> Public Property IPAddress As String
        <DataMember()> Public Property AuthToken As String
        <DataMember()> Public Property AuthTimestamp As DateTime
        <DataMember()> Public Property LicenseKey As String
        <DataMember()> Public Property SoftwareVersion As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Gives a station carrying an error code, with every row field left at its default.
        ''' </summary>
        Public Sub New(code As ErrorCode, msg As String)
            MyBase.New(code, msg)
        End Sub

        Public Overrides Function ToString() As String
            ' For example Name "Pack1" with no IPAddress gives "Pack1 ()".
            Return String.Format("{0} ({1})", Name, IPAddress)
        End Function

    End Class

    <DataContract()>
    Public Class StationStatus

        <DataMember()> Public Property IsOnLine As Boolean
        <DataMember()> Public Property IsEnabled As Boolean
        <DataMember()> Public Property IsRunning As Boolean

        ''' <summary>
        ''' Copies the values into this instance, so anyone holding it sees the change; other itself
        ''' is not kept.
        ''' </summary>
        Public Sub Copy(other As StationStatus)
            IsOnLine = other.IsOnLine
            IsEnabled = other.IsEnabled
            IsRunning = other.IsRunning
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("OnLine={0} Enabled={1} Running={2}", IsOnLine, IsEnabled, IsRunning)
        End Function

    End Class

    ''' <summary>
    ''' A status change of one station. The changes are found when the event is made, so the old
    ''' status may be overwritten afterwards.
    ''' </summary>
    Public Class StationStatusEvent

        Public ReadOnly Property StnMaster As StationMaster
        Public ReadOnly Property NewStatus As StationStatus
        Public ReadOnly Property IsOnLineChanged As Boolean
        Public ReadOnly Property IsEnabledChanged As Boolean
        Public ReadOnly Property IsRunningChanged As Boolean

        ''' <summary>
        ''' The three flags are fixed here, while NewStatus is held by reference; for example old
        ''' IsOnLine False and new True give IsOnLineChanged True and AnyStateChanges True.
        ''' </summary>
        Public Sub New(stnMaster As StationMaster, oldStatus As StationStatus, newStatus As StationStatus)
            Me.StnMaster = stnMaster
            Me.NewStatus = newStatus
            IsOnLineChanged = oldStatus.IsOnLine <> newStatus.IsOnLine
            IsEnabledChanged = oldStatus.IsEnabled <> newStatus.IsEnabled
            IsRunningChanged = oldStatus.IsRunning <> newStatus.IsRunning
        End Sub

        Public Function AnyStateChanges() As Boolean
            Return IsOnLineChanged OrElse IsEnabledChanged OrElse IsRunningChanged
        End Function

    End Class

    ''' <summary>
    ''' A station as Core watches it: its row, its live status and its last transaction.
    ''' </summary>
    <DataContract()>
    Public Class StationInfo

        <DataMember()> Public Property StnMaster As StationMaster
        ''' <summary>
        ''' A new station starts with every status flag False.
        ''' </summary>
        <DataMember()> Public Property StnStatus As StationStatus = New StationStatus()
        ''' <summary>
        ''' Set at creation even with no transaction yet; frmMain shows the time only once
        ''' LastTransaction is non-empty.
        ''' </summary>
        <DataMember()> Public Property LastTxTime As DateTime = DateTime.Now
        <DataMember()> Public Property LastTransaction As String

        Public Sub New(stnMaster As StationMaster)
            Me.StnMaster = stnMaster
        End Sub

        ''' <summary>
        ''' No DataMember, so this is not sent; a receiver reads StnStatus.IsOnLine.
        ''' </summary>
        Public ReadOnly Property IsOnLine As Boolean
            Get
                Return StnStatus.IsOnLine
            End Get
        End Property

        ''' <summary>
        ''' Text and time are set together, so after this call LastTxTime is this transaction's
        ''' local time.
        ''' </summary>
        Public Sub LogTransaction(transaction As String)
            LastTransaction = transaction
            LastTxTime = DateTime.Now
        End Sub

        Public Sub StationLoggedOn()
            ' Only IsOnLine changes; IsEnabled and IsRunning keep their values.
            StnStatus.IsOnLine = True
            LogTransaction("Log On")
        End Sub

        Public Sub StationLoggedOff()
            StnStatus.IsOnLine = False
            LogTransaction("Log Off")
        End Sub

    End Class

    <DataContract()>
    Public Class ServiceStatus

        ''' <summary>
        ''' Unknown is 0, so a ServiceStatus made with only a name starts as Unknown with an empty
        ''' ErrMsg.
        ''' </summary>
        Public Enum ServiceState
            Unknown
            Ok
            Fail
        End Enum

        <DataMember()> Public Property ServiceName As String
        <DataMember()> Public Property State As ServiceState
        ''' <summary>
        ''' frmMain appends ErrMsg to the status text only when it is non-empty.
        ''' </summary>
        <DataMember()> Public Property ErrMsg As String = ""

        Public Sub New(name As String)
            ServiceName = name
        End Sub

        Public Sub New(name As String, state As ServiceState, errMsg As String)
            ServiceName = name
            SetState(state, errMsg)
        End Sub

        ''' <summary>
        ''' State and message are set together, so a state change also replaces the previous
        ''' message; passing "" clears it.
        ''' </summary>
        Public Sub SetState(state As ServiceState, errMsg As String)
            Me.State = state
            Me.ErrMsg = errMsg
        End Sub

    End Class

    ''' <summary>
    ''' The values of an SGTIN-96 EPC.
    ''' </summary>
    <DataContract()>
    Public Class SGTIN96

        ''' <summary>
        ''' The class holds already decoded values and checks no ranges, nor that PartitionValue
        ''' fits CompanyPrefix's length.
        ''' </summary>
        <DataMember()> Public Property FilterValue As Integer
        <DataMember()> Public Property PartitionValue As Integer
        ''' <summary>
        ''' Long holds the widest SGTIN-96 fields: a company prefix of up to 40 bits and a 38-bit
        ''' serial number.
        ''' </summary>
        <DataMember()> Public Property CompanyPrefix As Long
        <DataMember()> Public Property ItemReference As Long
        <DataMember()> Public Property SerialNumber As Long

    End Class

    ''' <summary>
    ''' One tag a station read while packing an order.
    ''' </summary>
    <DataContract()>
    Public Class TagObservation

        <DataMember()> Public Property ItemNumber As String
        <DataMember()> Public Property EPCData As String
        <DataMember()> Public Property TagTID As String
        <DataMember()> Public Property StationName As String
        ''' <summary>
        ''' No initializer: SGTIN96Tag is Nothing unless the sender fills it.
        ''' </summary>
        <DataMember()> Public Property SGTIN96Tag As SGTIN96

    End Class

    ''' <summary>
    ''' A packed order as a station reports it: the customer order (container) number and its tags.
    ''' </summary>
    <DataContract()>
    Public Class GalaxyOrder

        ''' <summary>
        ''' Decimal holds the customer order number; TagInfo uses the same type for it.
        ''' </summary>
        <DataMember()> Public Property CustOrderNumber As Decimal
        ''' <summary>
        ''' Starts empty when built in code; as with Order, a received list is whatever was sent.
        ''' </summary>
        <DataMember()> Public Property ItemList As List(Of TagObservation) = New List(Of TagObservation)

    End Class

    <DataContract()>
    Public Class SydarelItem

        <DataMember()> Public Property ItemNumber As String
        <DataMember()> Public Property Description As String
        ''' <summary>
        ''' GetItem and ContainsItem look items up by this value.
        ''' </summary>
        <DataMember()> Public Property ItemUPC As ULong
        <DataMember()> Public Property PickQty As Double
        <DataMember()> Public Property SequenceNumber As Integer
        <DataMember()> Public Property RFStatus As Char
        <DataMember()> Public Property RFIDFlag As Char
        <DataMember()> Public Property UserID As String

    End Class

    <DataContract()>
    Public Class SydarelOrder

        <DataMember()> Public Property OrderNumber As String
        <DataMember()> Public Property CustomerName As String
        <DataMember()> Public Property CustomerNumber As Integer
        <DataMember()> Public Property PickDate As Date
        <DataMember()> Public Property PickListNumber As Integer
        <DataMember()> Public Property ItemList As List(Of SydarelItem) = New List(Of SydarelItem)

        Public Function ContainsItem(itemUPC As ULong) As Boolean
            ' Searches ItemList through GetItem, so the list is scanned on each call.
            Return GetItem(itemUPC) IsNot Nothing
        End Function

        Public Function GetItem(itemUPC As ULong) As SydarelItem
            ' Find returns the first match or Nothing; with duplicate UPCs GetItem never returns
            ' the later items.
            Return ItemList.Find(Function(item) item.ItemUPC = itemUPC)
        End Function

    End Class

    ''' <summary>
    ''' Where a tag was logged: the order, pick list and item, and the station that read it.
    ''' </summary>
    <DataContract()>
    Public Class TagInfo

        <DataMember()> Public Property CustOrderNumber As Decimal
        ''' <summary>
        ''' A Long here, while SydarelOrder.PickListNumber is an Integer.
        ''' </summary>
        <DataMember()> Public Property PickListNumber As Long
        <DataMember()> Public Property ItemNumber As String
        <DataMember()> Public Property EPCData As String
        <DataMember()> Public Property TagTID As String
        <DataMember()> Public Property StationName As String

    End Class

End Namespace
