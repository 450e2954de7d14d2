' Defines two serializable data contracts, one carrying per-call context values and one carrying
' fault details, that a service client exchanges as XML. Each class keeps its values in private
' fields and exposes them through DataMember properties. Those properties, not the fields, are
' what DataContractSerializer reads and writes. Every property setter stores a new value and then
' raises PropertyChanged, so bound listeners see each replacement. ExtensionData holds any XML
' elements the contract does not declare, so that a read-modify-write round trip does not drop
' them.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace ServiceReference1
    <DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     DataContract(Name:="CallContext", [Namespace]:="http://schemas.microsoft.com/dynamics/2010/01/datacontracts")> _
    <System.SerializableAttribute()> _
    Partial Public Class CallContext
        Inherits Object

        Implements IExtensibleDataObject, INotifyPropertyChanged

        ''' <summary>
        ''' Holds undeclared elements captured during deserialization. NonSerialized keeps it out of
        ''' binary (Serializable) formatting, so only the data contract path fills or writes it.
        ''' </summary>
        <NonSerialized()> _
        Private extensionDataField As ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets binary deserialization of a stream that lacks this field succeed,
        ''' leaving the field Nothing instead of failing.
        ''' </summary>
        <OptionalField()> _
        Private CompanyField As String

        <OptionalField()> _
        Private LanguageField As String

        <OptionalField()> _
        Private LogonAsUserField As String

        <OptionalField()> _
        Private MessageIdField As String

        <OptionalField()> _
        Private PartitionKeyField As String

        ''' <summary>
        ''' Whole-dictionary value; the serializer writes it as a sequence of key/value items.
        ''' </summary>
        <OptionalField()> _
        Private PropertyBagField As Dictionary(Of String, String)

        <Global.System.ComponentModel.BrowsableAttribute(false)> _
        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' The attribute sits on the property, so the XML member is named Company rather than after
        ''' the backing field.
        ''' </summary>
        <DataMember()> _
        Public Property Company() As String
            Get
                Return Me.CompanyField
            End Get
            Set
                ' Comparison is by reference. Assigning the same instance, or Nothing over
                ' Nothing, raises no event. An equal string held in a different instance is still
                ' stored and still raises PropertyChanged.
                If (Object.ReferenceEquals(Me.CompanyField, value) <> True) Then
                    Me.CompanyField = value
                    Me.RaisePropertyChanged("Company")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property Language() As String
            Get
                Return Me.LanguageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LanguageField, value) <> True) Then
                    Me.LanguageField = value
                    Me.RaisePropertyChanged("Language")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property LogonAsUser() As String
            Get
                Return Me.LogonAsUserField
            End Get
            Set
                If (Object.ReferenceEquals(Me.LogonAsUserField, value) <> True) Then
                    Me.LogonAsUserField = value
                    Me.RaisePropertyChanged("LogonAsUser")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property MessageId() As String
            Get
                Return Me.MessageIdField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MessageIdField, value) <> True) Then
                    Me.MessageIdField = value
                    Me.RaisePropertyChanged("MessageId")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property PartitionKey() As String
            Get
                Return Me.PartitionKeyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.PartitionKeyField, value) <> True) Then
                    Me.PartitionKeyField = value
                    Me.RaisePropertyChanged("PartitionKey")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property PropertyBag() As Dictionary(Of String, String)
            Get
                Return Me.PropertyBagField
            End Get
            Set
                ' Only replacing the dictionary is detected; adding or changing entries in the
                ' existing instance raises no PropertyChanged.
                If (Object.ReferenceEquals(Me.PropertyBagField, value) <> True) Then
                    Me.PropertyBagField = value
                    Me.RaisePropertyChanged("PropertyBag")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raised by every property setter after the new value is stored, with the property's name
        ''' as the argument.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setters work without listeners.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    <DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     DataContract(Name:="AifFault", [Namespace]:="http://schemas.microsoft.com/dynamics/2008/01/documents/Fault"), _
     System.SerializableAttribute()> _
    Partial Public Class AifFault
        Inherits Object

        Implements IExtensibleDataObject, INotifyPropertyChanged

        ''' <summary>
        ''' Same round-trip store as in CallContext; excluded from binary serialization.
        ''' </summary>
        <NonSerialized()> _
        Private extensionDataField As ExtensionDataObject

        <OptionalField()> _
        Private CustomDetailXmlField As String

        ''' <summary>
        ''' Replacing the array raises PropertyChanged, but changing its elements in place does not.
        ''' </summary>
        <OptionalField()> _
        Private FaultMessageListArrayField() As FaultMessageList

        <OptionalField()> _
        Private InfologMessageListField() As InfologMessage

        <OptionalField()> _
        Private StackTraceField As String

        ''' <summary>
        ''' Value-type field that stays 0 when the incoming XML omits it.
        ''' </summary>
        <OptionalField()> _
        Private XppExceptionTypeField As Integer

        <Global.System.ComponentModel.BrowsableAttribute(false)> _
        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property

        <DataMember()> _
        Public Property CustomDetailXml() As String
            Get
                Return Me.CustomDetailXmlField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CustomDetailXmlField, value) <> True) Then
                    Me.CustomDetailXmlField = value
                    Me.RaisePropertyChanged("CustomDetailXml")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property FaultMessageListArray() As FaultMessageList()
            Get
                Return Me.FaultMessageListArrayField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FaultMessageListArrayField, value) <> True) Then
                    Me.FaultMessageListArrayField = value
                    Me.RaisePropertyChanged("FaultMessageListArray")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property InfologMessageList() As InfologMessage()
            Get
                Return Me.InfologMessageListField
            End Get
            Set
                If (Object.ReferenceEquals(Me.InfologMessageListField, value) <> True) Then
                    Me.InfologMessageListField = value
                    Me.RaisePropertyChanged("InfologMessageList")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property StackTrace() As String
            Get
                Return Me.StackTraceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.StackTraceField, value) <> True) Then
                    Me.StackTraceField = value
                    Me.RaisePropertyChanged("StackTrace")
                End If
            End Set
        End Property

        <DataMember()> _
        Public Property XppExceptionType() As Integer
            Get
                Return Me.XppExceptionTypeField
            End Get
            Set
                ' Unlike the reference-type members, this compares by value. Assigning 3 when the
                ' field already holds 3 raises no event.
                If (Me.XppExceptionTypeField.Equals(value) <> True) Then
                    Me.XppExceptionTypeField = value
                    Me.RaisePropertyChanged("XppExceptionType")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Shared by every setter in this class; listeners get the sender and the property name
        ''' only, not the old value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
