Option Strict On
Option Explicit On


Namespace ServiceReference1
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="FaultMessageList", [Namespace]:="http://schemas.microsoft.com/dynamics/2008/01/documents/Fault")>  _
    Public Class FaultMessageList
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' FaultMessageList carries the ERP fault details. Members the contract does not declare
        ''' are stored here when a message is read and written back when it is sent again.
        ''' NonSerialized keeps this field out of the binary serialization that
        ''' SerializableAttribute enables.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets a binary stream that lacks this field still deserialize, leaving the
        ''' field Nothing. Every data field in these three classes is marked the same way.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DocumentField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private DocumentOperationField As String
        
        ''' <summary>
        ''' Without a value from the message this stays Nothing rather than an empty array, so
        ''' callers must treat Nothing and a zero-length array as two separate cases before they
        ''' loop over the entries.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FaultMessageArrayField() As FaultMessage
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private FieldField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ServiceField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ServiceOperationField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ServiceOperationParameterField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private XPathField As String
        
        ''' <summary>
        ''' XmlLine and XmlPosition are kept as strings, so any arithmetic on them needs a parse
        ''' first, for example Integer.TryParse("12", n) gives 12, and a missing value leaves
        ''' Nothing, which must be checked before parsing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private XmlLineField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private XmlPositionField As String
        
        ''' <summary>
        ''' Hidden from property grids, because it holds unknown members from the wire rather than a
        ''' value to edit.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                ' The getter hands back the stored object itself. When the next message is
                ' written, the serializer writes back whatever members that object still holds.
                Return Me.extensionDataField
            End Get
            Set
                ' DataContractSerializer assigns this while reading unknown members and reads it
                ' while writing. Setting it to Nothing drops those members from the next outgoing
                ' message.
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Name given, the wire element is named after the property, so renaming the
        ''' property changes the contract. With no Order given, DataContractSerializer writes the
        ''' members alphabetically.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Document() As String
            Get
                ' Returns Nothing when the property was never set or the incoming message had no
                ' Document element.
                Return Me.DocumentField
            End Get
            Set
                ' This compares references. Assigning an equal but distinct string still raises
                ' PropertyChanged; only the same instance, or Nothing over Nothing, is skipped.
                ' The other string setters behave the same way.
                If (Object.ReferenceEquals(Me.DocumentField, value) <> true) Then
                    ' The field is updated before the event is raised, so a handler that reads
                    ' Document inside PropertyChanged already sees the new value. Reversing these
                    ' two lines would show handlers the old value.
                    Me.DocumentField = value
                    Me.RaisePropertyChanged("Document")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property DocumentOperation() As String
            Get
                ' Like every getter here, this returns the field directly, with no copying or
                ' validation.
                Return Me.DocumentOperationField
            End Get
            Set
                If (Object.ReferenceEquals(Me.DocumentOperationField, value) <> true) Then
                    Me.DocumentOperationField = value
                    Me.RaisePropertyChanged("DocumentOperation")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' DataContractSerializer orders members by ordinal string comparison, so uppercase letters
        ''' sort before lowercase. That puts FaultMessageArray before Field, and XPath before
        ''' XmlLine because "P" sorts before "m". The declaration order in this class matches that
        ''' wire order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property FaultMessageArray() As FaultMessage()
            Get
                ' The array itself is returned, not a copy, so writing to an element through this
                ' reference changes this object's data without raising PropertyChanged.
                Return Me.FaultMessageArrayField
            End Get
            Set
                ' Only replacing the whole array raises the event; changing its elements in place
                ' does not.
                If (Object.ReferenceEquals(Me.FaultMessageArrayField, value) <> true) Then
                    ' A caller that still holds the previous array keeps it unchanged. Only this
                    ' object switches to the new one.
                    Me.FaultMessageArrayField = value
                    Me.RaisePropertyChanged("FaultMessageArray")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Field() As String
            Get
                Return Me.FieldField
            End Get
            Set
                If (Object.ReferenceEquals(Me.FieldField, value) <> true) Then
                    Me.FieldField = value
                    Me.RaisePropertyChanged("Field")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Service() As String
            Get
                Return Me.ServiceField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ServiceField, value) <> true) Then
                    Me.ServiceField = value
                    Me.RaisePropertyChanged("Service")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ServiceOperation() As String
            Get
                Return Me.ServiceOperationField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ServiceOperationField, value) <> true) Then
                    Me.ServiceOperationField = value
                    Me.RaisePropertyChanged("ServiceOperation")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ServiceOperationParameter() As String
            Get
                Return Me.ServiceOperationParameterField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ServiceOperationParameterField, value) <> true) Then
                    Me.ServiceOperationParameterField = value
                    Me.RaisePropertyChanged("ServiceOperationParameter")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property XPath() As String
            Get
                Return Me.XPathField
            End Get
            Set
                If (Object.ReferenceEquals(Me.XPathField, value) <> true) Then
                    Me.XPathField = value
                    Me.RaisePropertyChanged("XPath")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property XmlLine() As String
            Get
                Return Me.XmlLineField
            End Get
            Set
                If (Object.ReferenceEquals(Me.XmlLineField, value) <> true) Then
                    Me.XmlLineField = value
                    Me.RaisePropertyChanged("XmlLine")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property XmlPosition() As String
            Get
                Return Me.XmlPositionField
            End Get
            Set
                If (Object.ReferenceEquals(Me.XmlPositionField, value) <> true) Then
                    Me.XmlPositionField = value
                    Me.RaisePropertyChanged("XmlPosition")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Each instance has its own subscriber list. A handler added here hears only about changes
        ''' to this object, not about changes inside the FaultMessage entries of its array.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The name passed must match the property name exactly, because listeners such as data
        ''' binding match on that string. A misspelled name raises an event for a property that does
        ''' not exist. For example, changing Document from one string instance to another raises
        ''' this once with "Document".
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' With no subscribers RaiseEvent does nothing, so the setters work without listeners.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="InfologMessage", [Namespace]:="http://schemas.datacontract.org/2004/07/Microsoft.Dynamics.AX.Framework.Se"& _ 
        "rvices")>  _
    Public Class InfologMessage
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' InfologMessage is one ERP information entry, a type and its text. As in
        ''' FaultMessageList, unknown wire members are kept here.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' When the message omits the type, this field keeps the enum's zero value.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InfologMessageTypeField As InfologMessageType
        
        ''' <summary>
        ''' Message here belongs to InfologMessage and is separate from FaultMessage.Message. The
        ''' two classes share no base type, so each holds its own copy.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MessageField As String
        
        ''' <summary>
        ''' ExtensionData carries no DataMember attribute, so it never appears as a named element on
        ''' the wire. Unknown members round-trip only through IExtensibleDataObject.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property InfologMessageType() As InfologMessageType
            Get
                ' Before any assignment, and when the type was absent from the message, this
                ' returns the zero value described on the field.
                Return Me.InfologMessageTypeField
            End Get
            Set
                ' Enums are compared by value, unlike the strings, so assigning the same type
                ' again raises nothing.
                If (Me.InfologMessageTypeField.Equals(value) <> true) Then
                    ' As in the string setters, the field is written before the event, so handlers
                    ' see the new type.
                    Me.InfologMessageTypeField = value
                    Me.RaisePropertyChanged("InfologMessageType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Message() As String
            Get
                Return Me.MessageField
            End Get
            Set
                ' Assigning Nothing while the field is already Nothing raises no event. Assigning
                ' "" over Nothing does raise one, because the empty string and Nothing are
                ' different references.
                If (Object.ReferenceEquals(Me.MessageField, value) <> true) Then
                    Me.MessageField = value
                    Me.RaisePropertyChanged("Message")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' InfologMessage, FaultMessage and FaultMessageList each declare their own copy of this
        ''' method and event. A change to how notifications are raised has to be made in each class
        ''' separately.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="FaultMessage", [Namespace]:="http://schemas.microsoft.com/dynamics/2008/01/documents/Fault")>  _
    Public Class FaultMessage
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' FaultMessage is one entry of FaultMessageList.FaultMessageArray, a code and a message,
        ''' both optional strings.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' Code is text, not a number, so compare it as a string.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CodeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private MessageField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' By ordinal order, Code is written before Message on the wire. Renaming either property
        ''' would change both the element name and possibly this order.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Code() As String
            Get
                Return Me.CodeField
            End Get
            Set
                ' Two separately built strings with the same text, such as New String("7"c, 1)
                ' assigned twice, raise two events. Reassigning the same variable raises only the
                ' first time.
                If (Object.ReferenceEquals(Me.CodeField, value) <> true) Then
                    Me.CodeField = value
                    Me.RaisePropertyChanged("Code")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' This is the text paired with Code in one entry. Code and Message are set independently,
        ''' so an entry may carry either one without the other.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Message() As String
            Get
                Return Me.MessageField
            End Get
            Set
                If (Object.ReferenceEquals(Me.MessageField, value) <> true) Then
                    Me.MessageField = value
                    Me.RaisePropertyChanged("Message")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Being Protected, this can also be called from a derived class to announce a change that
        ''' does not go through one of the setters above.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' A new PropertyChangedEventArgs is created on each call, so handlers never share
            ' argument objects between notifications.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
