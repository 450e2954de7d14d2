' SOAP client for a GetRFIDCount operation that sends a container id and returns a string. The
' constructor reads the endpoint URL from application settings. Url and UseDefaultCredentials are
' shadowed so that default credentials switched on for a local URL are switched off again when Url
' moves to a non-local address, unless credentials were set explicitly. The synchronous call goes
' through Invoke. The async path uses InvokeAsync with a cached callback that raises
' GetRFIDCountCompleted, and the event args' Result rethrows any failure.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Sydarel_GetRFIDCount
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Sydarel_WebServiceSoap", [Namespace]:="http://customer-ws.example/")>  _
    Public Class Sydarel_WebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Created on the first async call and reused for every later one.
        ''' </summary>
        Private GetRFIDCountOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' While False, the Url setter may turn default credentials off. It becomes True on any
        ''' explicit credentials set, or at construction when the URL is not local.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.GalaxyTrack_Sydarel_Core_Sydarel_GetRFIDCount_Sydarel_WebService
            ' For example, a localhost URL on port 8080 counts as local, so default credentials
            ' are enabled but the flag stays False; a later non-local Url then clears them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Set True for a non-local URL even though nothing was chosen, so the Url setter
                ' never changes credentials on this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, credentials were not
                ' set explicitly, and the new URL is not local. Moving from localhost:8080 to a
                ' remote host clears default credentials, while a remote-to-remote change leaves
                ' them alone.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any explicit assignment, even False, pins the value so that later Url changes no
                ' longer reset it.
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetRFIDCountCompleted As GetRFIDCountCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://customer-ws.example/GetRFIDCount", RequestNamespace:="http://customer-ws.example/", ResponseNamespace:="http://customer-ws.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetRFIDCount(ByVal Container_ID As String) As String
            ' Invoke takes the action and namespaces from the SoapDocumentMethod attribute, and
            ' results(0) holds the single return value. SOAP faults and transport errors are
            ' thrown to the caller.
            Dim results() As Object = Me.Invoke("GetRFIDCount", New Object() {Container_ID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetRFIDCountAsync(ByVal Container_ID As String)
            Me.GetRFIDCountAsync(Container_ID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetRFIDCountAsync(ByVal Container_ID As String, ByVal userState As Object)
            ' Caching the delegate means repeated async calls reuse one callback instead of
            ' allocating a new one each time.
            If (Me.GetRFIDCountOperationCompleted Is Nothing) Then
                Me.GetRFIDCountOperationCompleted = AddressOf Me.OnGetRFIDCountOperationCompleted
            End If
            ' userState lets the caller tell completions apart and pass it to CancelAsync; the
            ' one-argument overload sends Nothing.
            Me.InvokeAsync("GetRFIDCount", New Object() {Container_ID}, Me.GetRFIDCountOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetRFIDCountOperationCompleted(ByVal arg As Object)
            ' GetRFIDCountCompletedEvent is the backing field Visual Basic creates for the event;
            ' with no handlers attached, the completion is dropped.
            If (Not (Me.GetRFIDCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error, Cancelled and UserState are passed through unchanged, so a failed call is
                ' only reported when a handler reads Result.
                RaiseEvent GetRFIDCountCompleted(Me, New GetRFIDCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending call whose userState matches, through the base protocol.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing or empty URL is treated as not local, which keeps the Uri constructor
            ' below from seeing it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, and that exception
            ' reaches the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetRFIDCountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the service's return values; Result reads element 0 as the string answer.
        ''' </summary>
        Private results() As Object
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so the cast below runs only after a
                ' successful completion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
