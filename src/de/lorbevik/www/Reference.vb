' Calls two remote SOAP operations, receiveNewEvents and receiveNewAppointments, which each return
' one string, either blocking or asynchronously with completion events. GDTService builds on
' SoapHttpClientProtocol, and whatever GDTRequestParameters object is assigned to
' GDTRequestParametersValue travels as a SOAP header with each call. The endpoint URL comes from
' application settings at construction. The Url and UseDefaultCredentials properties track whether
' credentials were set explicitly, so default credentials turned on automatically for a local
' endpoint are dropped when Url moves to another host. Asynchronous calls complete through a
' cached callback that raises a typed event, whose Result rethrows a failure.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace de.lorbevik.www
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GDTServiceSoap", [Namespace]:="http://microsoft.com/webservices/")>  _
    Public Class GDTService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Backs GDTRequestParametersValue, which both operations name in their
        ''' SoapHeaderAttribute, so the object here is serialized as the request header on every
        ''' call.
        ''' </summary>
        Private gDTRequestParametersValueField As GDTRequestParameters
        
        ''' <summary>
        ''' Created on the first receiveNewEventsAsync call and reused for later ones.
        ''' </summary>
        Private receiveNewEventsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private receiveNewAppointmentsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while the constructor's automatic choice of default credentials for a local
        ''' endpoint stands; any explicit assignment through UseDefaultCredentials sets it to true.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Goes through the overloaded Url setter, so the credential check in that setter runs
            ' even here.
            Me.Url = Global.CaltaRio.My.MySettings.Default.CaltaRio_de_lorbevik_www_GDTService
            ' A localhost endpoint on port 1024 or above gets the current Windows credentials
            ' without the caller asking for them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the previous line, because the UseDefaultCredentials setter has
                ' just set this flag to true; resetting it marks the credentials as automatic.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is true, so a later Url change never clears
                ' credentials here.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' The SoapHeaderAttribute on both operations refers to this property by its name as a
        ''' string, so renaming it breaks the header binding.
        ''' </summary>
        Public Property GDTRequestParametersValue() As GDTRequestParameters
            Get
                Return Me.gDTRequestParametersValueField
            End Get
            Set
                Me.gDTRequestParametersValueField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Overloads Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only if all three hold: the old URL is local, they were
                ' turned on automatically, and the new URL is not local. For example, moving from
                ' localhost port 8080 to a remote host drops them, but not if the caller had set
                ' them explicitly.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose the value.
        ''' </summary>
        Public Overloads Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event receiveNewEventsCompleted As receiveNewEventsCompletedEventHandler
        
        '''<remarks/>
        Public Event receiveNewAppointmentsCompleted As receiveNewAppointmentsCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("GDTRequestParametersValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://microsoft.com/webservices/receiveNewEvents", RequestNamespace:="http://microsoft.com/webservices/", ResponseNamespace:="http://microsoft.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function receiveNewEvents() As String
            ' The operation takes no arguments, so an empty array is passed; the first element of
            ' the returned array is the response string.
            Dim results() As Object = Me.Invoke("receiveNewEvents", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub receiveNewEventsAsync()
            Me.receiveNewEventsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub receiveNewEventsAsync(ByVal userState As Object)
            ' Lazily binds the completion handler once, so repeated calls share one delegate.
            If (Me.receiveNewEventsOperationCompleted Is Nothing) Then
                Me.receiveNewEventsOperationCompleted = AddressOf Me.OnreceiveNewEventsOperationCompleted
            End If
            Me.InvokeAsync("receiveNewEvents", New Object(-1) {}, Me.receiveNewEventsOperationCompleted, userState)
        End Sub
        
        Private Sub OnreceiveNewEventsOperationCompleted(ByVal arg As Object)
            ' receiveNewEventsCompletedEvent is the backing delegate VB creates for the event;
            ' with no subscriber, no event args are built and the result is discarded.
            If (Not (Me.receiveNewEventsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies results, error, cancel flag and user state from the base class args into
                ' the typed args, so handlers read Result instead of casting.
                RaiseEvent receiveNewEventsCompleted(Me, New receiveNewEventsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("GDTRequestParametersValue"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://microsoft.com/webservices/receiveNewAppointments", RequestNamespace:="http://microsoft.com/webservices/", ResponseNamespace:="http://microsoft.com/webservices/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function receiveNewAppointments(ByVal pGdtAgentVersion As String) As String
            ' The agent version string is sent as the operation's only parameter, in that
            ' position.
            Dim results() As Object = Me.Invoke("receiveNewAppointments", New Object() {pGdtAgentVersion})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub receiveNewAppointmentsAsync(ByVal pGdtAgentVersion As String)
            Me.receiveNewAppointmentsAsync(pGdtAgentVersion, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub receiveNewAppointmentsAsync(ByVal pGdtAgentVersion As String, ByVal userState As Object)
            If (Me.receiveNewAppointmentsOperationCompleted Is Nothing) Then
                ' Same lazy binding as for receiveNewEvents, with its own separate callback field.
                Me.receiveNewAppointmentsOperationCompleted = AddressOf Me.OnreceiveNewAppointmentsOperationCompleted
            End If
            Me.InvokeAsync("receiveNewAppointments", New Object() {pGdtAgentVersion}, Me.receiveNewAppointmentsOperationCompleted, userState)
        End Sub
        
        Private Sub OnreceiveNewAppointmentsOperationCompleted(ByVal arg As Object)
            ' Nothing is raised when no handler is attached to receiveNewAppointmentsCompleted.
            If (Not (Me.receiveNewAppointmentsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent receiveNewAppointmentsCompleted(Me, New receiveNewAppointmentsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call that was started with the same userState
            ' object.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or the empty string returns false before the Uri constructor runs, which
            ' would throw on those values.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes this constructor throw a UriFormatException, which
            ' reaches the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Only the literal host name localhost, in any case, counts as local. For example,
            ' localhost on port 80 gives false, and an IP loopback address gives false on any
            ' port.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://microsoft.com/webservices/"),  _
     System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://microsoft.com/webservices/", IsNullable:=false)>  _
    Public Class GDTRequestParameters
        Inherits System.Web.Services.Protocols.SoapHeader
        
        ''' <summary>
        ''' Each field backs one public property, and XmlSerializer writes every public property as
        ''' a child element of the header.
        ''' </summary>
        Private systemNameField As String
        
        Private usernameField As String
        
        Private passwordField As String
        
        ''' <summary>
        ''' Long defaults to 0 when not set, and that 0 is still sent, since a value type cannot be
        ''' left out as Nothing.
        ''' </summary>
        Private letzteTerminNrField As Long
        
        ''' <summary>
        ''' An unset Date stays at Date.MinValue and is serialized with that value.
        ''' </summary>
        Private syncStartDateTimeField As Date
        
        Private maxTermineProRequestField As Integer
        
        Private userDefinedTimeoutInSecondsField As Integer
        
        ''' <summary>
        ''' Like syncStartDateTime, this is sent as Date.MinValue unless it is assigned.
        ''' </summary>
        Private userDefinedLowerTimestampBoundField As Date
        
        ''' <summary>
        ''' XmlAnyAttribute collects attributes on the header element that match no property, so
        ''' they survive deserialization.
        ''' </summary>
        Private anyAttrField() As System.Xml.XmlAttribute
        
        '''<remarks/>
        Public Property systemName() As String
            Get
                Return Me.systemNameField
            End Get
            Set
                Me.systemNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property username() As String
            Get
                Return Me.usernameField
            End Get
            Set
                Me.usernameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property letzteTerminNr() As Long
            Get
                Return Me.letzteTerminNrField
            End Get
            Set
                Me.letzteTerminNrField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property syncStartDateTime() As Date
            Get
                Return Me.syncStartDateTimeField
            End Get
            Set
                Me.syncStartDateTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property maxTermineProRequest() As Integer
            Get
                Return Me.maxTermineProRequestField
            End Get
            Set
                Me.maxTermineProRequestField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userDefinedTimeoutInSeconds() As Integer
            Get
                Return Me.userDefinedTimeoutInSecondsField
            End Get
            Set
                Me.userDefinedTimeoutInSecondsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property userDefinedLowerTimestampBound() As Date
            Get
                Return Me.userDefinedLowerTimestampBoundField
            End Get
            Set
                Me.userDefinedLowerTimestampBoundField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAnyAttributeAttribute()>  _
        Public Property AnyAttr() As System.Xml.XmlAttribute()
            Get
                Return Me.anyAttrField
            End Get
            Set
                Me.anyAttrField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class receiveNewEventsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only this assembly builds these args, from the completion callback.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Throws the call's error, or signals cancellation, before results is read; on
                ' success the first element is the response string.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class receiveNewAppointmentsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Mirrors the events args class: it keeps the raw result array from the completed call.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Same check as for events, so reading Result after a failed call throws instead
                ' of returning Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub receiveNewEventsCompletedEventHandler(ByVal sender As Object, ByVal e As receiveNewEventsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub receiveNewAppointmentsCompletedEventHandler(ByVal sender As Object, ByVal e As receiveNewAppointmentsCompletedEventArgs)
    
End Namespace
