' Wraps a remote SOAP web service in a client class so callers can run sixteen service operations,
' either blocking or asynchronously. Every operation follows the same pattern. A blocking function
' packs its arguments into an object array, passes it by name to the base protocol's Invoke and
' returns element 0 of the reply. A pair of Async overloads passes the same array to InvokeAsync,
' along with a completion callback cached in a per-operation field. A private handler then turns
' the base class's completion arguments into that operation's Completed event. The endpoint is
' read from application settings in the constructor, and the shadowed Url and
' UseDefaultCredentials properties share one flag that decides whether Windows default credentials
' are dropped when the endpoint moves off a local high port.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace au.com.jalvonix
    
    ''' <summary>
    ''' The binding name and XML namespace given here must match the service's published
    ''' description, or the server will not recognise the SOAP actions below. DebuggerStepThrough
    ''' makes "step into" skip these members, so debugging lands in caller code instead of in the
    ''' plumbing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="bpssupportSoap", [Namespace]:="http://bpsws.jalvonix.com.au/")>  _
    Public Class bpssupport
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these callback fields stays Nothing until the first asynchronous call of its
        ''' operation creates the delegate. The same delegate is then reused for every later call on
        ''' this instance.
        ''' </summary>
        Private CheckConectionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidateSLAOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidatePBSLAOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ClientNumberOfLicenceOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ClientNumberOfDocTypesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ClientIsTerminalOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckSubscriptionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckClientOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PBCheckClientOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckFeatureOperationCompleted As System.Threading.SendOrPostCallback
        
        Private PubRecOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SuspendRecOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ExportStatsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FindExtraOperationCompleted As System.Threading.SendOrPostCallback
        
        Private FillExtraOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether credentials were chosen deliberately. It is False only while the
        ''' constructor's automatic choice for a local endpoint still stands; any assignment to
        ''' UseDefaultCredentials, or a non-local endpoint at construction, makes it True.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint comes from the project settings value, so changing the service address
        ''' needs no code change.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter. The base Url is still Nothing
            ' here, so the local check on the old value returns False and the setter only stores
            ' the value. A settings value that is not an absolute URI makes the Uri parse in
            ' IsLocalFileSystemWebService throw from this constructor.
            Me.Url = My.MySettings.Default.pbWrapper_au_com_jalvonix_bpssupport
            ' For a local endpoint on a high port, the process's default Windows credentials are
            ' sent automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' This line must come after the previous one. The shadowed setter just forced the
                ' flag to True, and resetting it to False marks the choice as automatic, so a
                ' later switch to a remote Url can undo it.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any other endpoint the flag is True from the start, so the Url setter will
                ' never change credentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that a change of endpoint can also reconsider the credentials;
        ''' reads pass straight through.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three tests must hold. Worked example: the old host is localhost on port
                ' 8080, the flag is False, and the new host is remote on port 443, so default
                ' credentials are switched off. Had the caller set UseDefaultCredentials
                ' themselves, the flag would be True and their choice would be kept.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly, not the shadowed one, so the flag
                    ' stays False and a later move back to a local Url is judged the same way.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The old Url is tested before it is replaced here; assigning first would make
                ' both checks look at the new value.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed only so that any explicit assignment can be recorded in the flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' This runs even when the new value equals the old one, so after any assignment
                ' the Url setter never changes credentials again.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event fires once per completed asynchronous call of the matching operation,
        ''' carrying the result or the error, a cancel flag and the caller's userState. It fires
        ''' only if a handler is attached when the call finishes.
        ''' </summary>
        Public Event CheckConectionCompleted As CheckConectionCompletedEventHandler
        
        Public Event CheckVersionCompleted As CheckVersionCompletedEventHandler
        
        Public Event ValidateSLACompleted As ValidateSLACompletedEventHandler
        
        Public Event ValidatePBSLACompleted As ValidatePBSLACompletedEventHandler
        
        Public Event ClientNumberOfLicenceCompleted As ClientNumberOfLicenceCompletedEventHandler
        
        Public Event ClientNumberOfDocTypesCompleted As ClientNumberOfDocTypesCompletedEventHandler
        
        Public Event ClientIsTerminalCompleted As ClientIsTerminalCompletedEventHandler
        
        Public Event CheckSubscriptionCompleted As CheckSubscriptionCompletedEventHandler
        
        Public Event CheckClientCompleted As CheckClientCompletedEventHandler
        
        Public Event PBCheckClientCompleted As PBCheckClientCompletedEventHandler
        
        Public Event CheckFeatureCompleted As CheckFeatureCompletedEventHandler
        
        Public Event PubRecCompleted As PubRecCompletedEventHandler
        
        Public Event SuspendRecCompleted As SuspendRecCompletedEventHandler
        
        Public Event ExportStatsCompleted As ExportStatsCompletedEventHandler
        
        Public Event FindExtraCompleted As FindExtraCompletedEventHandler
        
        Public Event FillExtraCompleted As FillExtraCompletedEventHandler
        
        ''' <summary>
        ''' Literal use with Wrapped parameters means the arguments travel as child elements named
        ''' after the VB parameter names, inside an element named after the method. Renaming a
        ''' parameter here therefore changes the XML that is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/CheckConection", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckConection(ByVal sToServer As String) As Boolean
            ' Invoke finds this method's SOAP settings by the name string, so it must match the
            ' function name exactly. It blocks until the reply arrives and throws SoapException on
            ' a server fault or WebException on a transport failure.
            Dim results() As Object = Me.Invoke("CheckConection", New Object() {sToServer})
            ' Element 0 holds the return value. This operation has no ByRef parameters, so the
            ' array carries nothing more.
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, which leaves no object to name this call when cancelling
        ''' it.
        ''' </summary>
        Public Overloads Sub CheckConectionAsync(ByVal sToServer As String)
            Me.CheckConectionAsync(sToServer, Nothing)
        End Sub
        
        Public Overloads Sub CheckConectionAsync(ByVal sToServer As String, ByVal userState As Object)
            ' The delegate is created on first use only; later calls reuse the cached field.
            If (Me.CheckConectionOperationCompleted Is Nothing) Then
                Me.CheckConectionOperationCompleted = AddressOf Me.OnCheckConectionOperationCompleted
            End If
            ' This returns at once. The base class later runs the callback through the
            ' SynchronizationContext captured at this call, which is the UI thread when called
            ' from a Windows Forms thread.
            Me.InvokeAsync("CheckConection", New Object() {sToServer}, Me.CheckConectionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when a CheckConection request started by the Async overloads finishes, whether it
        ''' succeeded, failed or was cancelled.
        ''' </summary>
        Private Sub OnCheckConectionOperationCompleted(ByVal arg As Object)
            ' CheckConectionCompletedEvent is the hidden delegate field VB declares for the event.
            ' Testing it skips building event arguments when nobody listens.
            If (Not (Me.CheckConectionCompletedEvent) Is Nothing) Then
                ' The base class always passes an InvokeCompletedEventArgs here, so this cast
                ' matches what InvokeAsync supplies.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The reply array, any exception, the cancel flag and the caller's userState are
                ' handed on unchanged for the event handler to inspect.
                RaiseEvent CheckConectionCompleted(Me, New CheckConectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as CheckConection: one string sent, a Boolean returned.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/CheckVersion", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckVersion(ByVal AppName As String) As Boolean
            Dim results() As Object = Me.Invoke("CheckVersion", New Object() {AppName})
            ' A failed call never reaches this line because Invoke throws first, so a False return
            ' always comes from the server's reply.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CheckVersionAsync(ByVal AppName As String)
            Me.CheckVersionAsync(AppName, Nothing)
        End Sub
        
        ''' <summary>
        ''' A caller-supplied userState is echoed back in the Completed event and can be passed to
        ''' CancelAsync to cancel this particular call.
        ''' </summary>
        Public Overloads Sub CheckVersionAsync(ByVal AppName As String, ByVal userState As Object)
            If (Me.CheckVersionOperationCompleted Is Nothing) Then
                Me.CheckVersionOperationCompleted = AddressOf Me.OnCheckVersionOperationCompleted
            End If
            Me.InvokeAsync("CheckVersion", New Object() {AppName}, Me.CheckVersionOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckVersionOperationCompleted(ByVal arg As Object)
            ' Handlers attached after the call finished are not called; the check happens at
            ' completion time.
            If (Not (Me.CheckVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckVersionCompleted(Me, New CheckVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends five strings and returns the server's string reply unchanged. Interpreting the
        ''' text is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/ValidateSLA", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidateSLA(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String) As String
            ' Invoke pairs array items with this method's parameters by position, so the array
            ' order must follow the parameter list exactly.
            Dim results() As Object = Me.Invoke("ValidateSLA", New Object() {appName, RegName, RegEmail, licNumber, LastUser})
            ' If the reply element is absent, the XML deserializer yields Nothing, so callers
            ' should allow for a Nothing string.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ValidateSLAAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String)
            Me.ValidateSLAAsync(appName, RegName, RegEmail, licNumber, LastUser, Nothing)
        End Sub
        
        ''' <summary>
        ''' All five values are copied into a new array at call time; later changes to the caller's
        ''' variables do not affect the request.
        ''' </summary>
        Public Overloads Sub ValidateSLAAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal userState As Object)
            If (Me.ValidateSLAOperationCompleted Is Nothing) Then
                Me.ValidateSLAOperationCompleted = AddressOf Me.OnValidateSLAOperationCompleted
            End If
            Me.InvokeAsync("ValidateSLA", New Object() {appName, RegName, RegEmail, licNumber, LastUser}, Me.ValidateSLAOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidateSLAOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidateSLACompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidateSLACompleted(Me, New ValidateSLACompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same five values as ValidateSLA plus UniqueId as a sixth, under its own SOAP
        ''' action, so the server handles it as a separate operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/ValidatePBSLA", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidatePBSLA(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal UniqueId As String) As String
            ' UniqueId is last in the array, matching its position in the parameter list.
            Dim results() As Object = Me.Invoke("ValidatePBSLA", New Object() {appName, RegName, RegEmail, licNumber, LastUser, UniqueId})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub ValidatePBSLAAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal UniqueId As String)
            Me.ValidatePBSLAAsync(appName, RegName, RegEmail, licNumber, LastUser, UniqueId, Nothing)
        End Sub
        
        Public Overloads Sub ValidatePBSLAAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal UniqueId As String, ByVal userState As Object)
            If (Me.ValidatePBSLAOperationCompleted Is Nothing) Then
                Me.ValidatePBSLAOperationCompleted = AddressOf Me.OnValidatePBSLAOperationCompleted
            End If
            ' The asynchronous path sends the same six-item array as the blocking call.
            Me.InvokeAsync("ValidatePBSLA", New Object() {appName, RegName, RegEmail, licNumber, LastUser, UniqueId}, Me.ValidatePBSLAOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidatePBSLAOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidatePBSLACompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event arguments receive the raw reply array; the string result sits at index
                ' 0 of it.
                RaiseEvent ValidatePBSLACompleted(Me, New ValidatePBSLACompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same five inputs as ValidateSLA but returns an Integer count from the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/ClientNumberOfLicence", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ClientNumberOfLicence(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String) As Integer
            Dim results() As Object = Me.Invoke("ClientNumberOfLicence", New Object() {appName, RegName, RegEmail, licNumber, LastUser})
            ' The deserializer has already produced an Integer, so CType only unboxes it. A fault
            ' throws before this line, so 0 here is a genuine server answer.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ClientNumberOfLicenceAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String)
            Me.ClientNumberOfLicenceAsync(appName, RegName, RegEmail, licNumber, LastUser, Nothing)
        End Sub
        
        Public Overloads Sub ClientNumberOfLicenceAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal userState As Object)
            If (Me.ClientNumberOfLicenceOperationCompleted Is Nothing) Then
                Me.ClientNumberOfLicenceOperationCompleted = AddressOf Me.OnClientNumberOfLicenceOperationCompleted
            End If
            ' Once started, the call's outcome, including errors, arrives only through
            ' ClientNumberOfLicenceCompleted; nothing is thrown to this caller.
            Me.InvokeAsync("ClientNumberOfLicence", New Object() {appName, RegName, RegEmail, licNumber, LastUser}, Me.ClientNumberOfLicenceOperationCompleted, userState)
        End Sub
        
        Private Sub OnClientNumberOfLicenceOperationCompleted(ByVal arg As Object)
            If (Not (Me.ClientNumberOfLicenceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ClientNumberOfLicenceCompleted(Me, New ClientNumberOfLicenceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same inputs and Integer result as ClientNumberOfLicence, sent under a different action.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/ClientNumberOfDocTypes", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ClientNumberOfDocTypes(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String) As Integer
            Dim results() As Object = Me.Invoke("ClientNumberOfDocTypes", New Object() {appName, RegName, RegEmail, licNumber, LastUser})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub ClientNumberOfDocTypesAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String)
            Me.ClientNumberOfDocTypesAsync(appName, RegName, RegEmail, licNumber, LastUser, Nothing)
        End Sub
        
        Public Overloads Sub ClientNumberOfDocTypesAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal userState As Object)
            If (Me.ClientNumberOfDocTypesOperationCompleted Is Nothing) Then
                Me.ClientNumberOfDocTypesOperationCompleted = AddressOf Me.OnClientNumberOfDocTypesOperationCompleted
            End If
            ' Reuses the cached callback field, so repeated calls share one delegate instance.
            Me.InvokeAsync("ClientNumberOfDocTypes", New Object() {appName, RegName, RegEmail, licNumber, LastUser}, Me.ClientNumberOfDocTypesOperationCompleted, userState)
        End Sub
        
        Private Sub OnClientNumberOfDocTypesOperationCompleted(ByVal arg As Object)
            If (Not (Me.ClientNumberOfDocTypesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ClientNumberOfDocTypesCompleted(Me, New ClientNumberOfDocTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same five inputs, answered with a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/ClientIsTerminal", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ClientIsTerminal(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String) As Boolean
            Dim results() As Object = Me.Invoke("ClientIsTerminal", New Object() {appName, RegName, RegEmail, licNumber, LastUser})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ClientIsTerminalAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String)
            Me.ClientIsTerminalAsync(appName, RegName, RegEmail, licNumber, LastUser, Nothing)
        End Sub
        
        Public Overloads Sub ClientIsTerminalAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal LastUser As String, ByVal userState As Object)
            If (Me.ClientIsTerminalOperationCompleted Is Nothing) Then
                Me.ClientIsTerminalOperationCompleted = AddressOf Me.OnClientIsTerminalOperationCompleted
            End If
            ' The server's Boolean reaches listeners only through ClientIsTerminalCompleted.
            Me.InvokeAsync("ClientIsTerminal", New Object() {appName, RegName, RegEmail, licNumber, LastUser}, Me.ClientIsTerminalOperationCompleted, userState)
        End Sub
        
        Private Sub OnClientIsTerminalOperationCompleted(ByVal arg As Object)
            If (Not (Me.ClientIsTerminalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ClientIsTerminalCompleted(Me, New ClientIsTerminalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends only three strings, with no licence number or user, and receives an Integer.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/CheckSubscription", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckSubscription(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String) As Integer
            Dim results() As Object = Me.Invoke("CheckSubscription", New Object() {appName, RegName, RegEmail})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub CheckSubscriptionAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String)
            Me.CheckSubscriptionAsync(appName, RegName, RegEmail, Nothing)
        End Sub
        
        Public Overloads Sub CheckSubscriptionAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal userState As Object)
            If (Me.CheckSubscriptionOperationCompleted Is Nothing) Then
                Me.CheckSubscriptionOperationCompleted = AddressOf Me.OnCheckSubscriptionOperationCompleted
            End If
            ' A three-item array here must stay in step with the three parameters of the blocking
            ' CheckSubscription.
            Me.InvokeAsync("CheckSubscription", New Object() {appName, RegName, RegEmail}, Me.CheckSubscriptionOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckSubscriptionOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckSubscriptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckSubscriptionCompleted(Me, New CheckSubscriptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same three inputs as CheckSubscription, but answered with a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/CheckClient", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckClient(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String) As Boolean
            Dim results() As Object = Me.Invoke("CheckClient", New Object() {appName, RegName, RegEmail})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CheckClientAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String)
            Me.CheckClientAsync(appName, RegName, RegEmail, Nothing)
        End Sub
        
        Public Overloads Sub CheckClientAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal userState As Object)
            If (Me.CheckClientOperationCompleted Is Nothing) Then
                Me.CheckClientOperationCompleted = AddressOf Me.OnCheckClientOperationCompleted
            End If
            ' The userState given here comes back unchanged in CheckClientCompleted.
            Me.InvokeAsync("CheckClient", New Object() {appName, RegName, RegEmail}, Me.CheckClientOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckClientOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckClientCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckClientCompleted(Me, New CheckClientCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The fourth parameter is named LicenceNumber, not licNumber as in ValidateSLA, so the XML
        ''' element sent differs even though the value may be the same.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/PBCheckClient", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PBCheckClient(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String) As Boolean
            ' Four items, in parameter order.
            Dim results() As Object = Me.Invoke("PBCheckClient", New Object() {appName, RegName, RegEmail, LicenceNumber})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub PBCheckClientAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String)
            Me.PBCheckClientAsync(appName, RegName, RegEmail, LicenceNumber, Nothing)
        End Sub
        
        Public Overloads Sub PBCheckClientAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal userState As Object)
            If (Me.PBCheckClientOperationCompleted Is Nothing) Then
                Me.PBCheckClientOperationCompleted = AddressOf Me.OnPBCheckClientOperationCompleted
            End If
            Me.InvokeAsync("PBCheckClient", New Object() {appName, RegName, RegEmail, LicenceNumber}, Me.PBCheckClientOperationCompleted, userState)
        End Sub
        
        Private Sub OnPBCheckClientOperationCompleted(ByVal arg As Object)
            If (Not (Me.PBCheckClientCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PBCheckClientCompleted(Me, New PBCheckClientCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same four inputs as PBCheckClient, answered with a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/CheckFeature", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckFeature(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String) As String
            Dim results() As Object = Me.Invoke("CheckFeature", New Object() {appName, RegName, RegEmail, LicenceNumber})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub CheckFeatureAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String)
            Me.CheckFeatureAsync(appName, RegName, RegEmail, LicenceNumber, Nothing)
        End Sub
        
        Public Overloads Sub CheckFeatureAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal userState As Object)
            If (Me.CheckFeatureOperationCompleted Is Nothing) Then
                Me.CheckFeatureOperationCompleted = AddressOf Me.OnCheckFeatureOperationCompleted
            End If
            ' The string reply reaches handlers only through CheckFeatureCompleted.
            Me.InvokeAsync("CheckFeature", New Object() {appName, RegName, RegEmail, LicenceNumber}, Me.CheckFeatureOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckFeatureOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckFeatureCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckFeatureCompleted(Me, New CheckFeatureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The widest string operation, with eleven arguments. inIsTerminal is the only non-string
        ''' among them, and the first two arguments travel in the SOAP body like the rest.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/PubRec", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PubRec(ByVal uname As String, ByVal upw As String, ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal NOL As String, ByVal inNumOfDocType As String, ByVal inIsTerminal As Boolean, ByVal inType As String, ByVal inVersion As String) As String
            ' The Boolean is boxed into the object array alongside the strings; the serializer
            ' writes each item according to its declared parameter type.
            Dim results() As Object = Me.Invoke("PubRec", New Object() {uname, upw, appName, RegName, RegEmail, licNumber, NOL, inNumOfDocType, inIsTerminal, inType, inVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub PubRecAsync(ByVal uname As String, ByVal upw As String, ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal NOL As String, ByVal inNumOfDocType As String, ByVal inIsTerminal As Boolean, ByVal inType As String, ByVal inVersion As String)
            Me.PubRecAsync(uname, upw, appName, RegName, RegEmail, licNumber, NOL, inNumOfDocType, inIsTerminal, inType, inVersion, Nothing)
        End Sub
        
        Public Overloads Sub PubRecAsync(ByVal uname As String, ByVal upw As String, ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal licNumber As String, ByVal NOL As String, ByVal inNumOfDocType As String, ByVal inIsTerminal As Boolean, ByVal inType As String, ByVal inVersion As String, ByVal userState As Object)
            If (Me.PubRecOperationCompleted Is Nothing) Then
                Me.PubRecOperationCompleted = AddressOf Me.OnPubRecOperationCompleted
            End If
            ' The async form sends the same eleven items in the same order.
            Me.InvokeAsync("PubRec", New Object() {uname, upw, appName, RegName, RegEmail, licNumber, NOL, inNumOfDocType, inIsTerminal, inType, inVersion}, Me.PubRecOperationCompleted, userState)
        End Sub
        
        Private Sub OnPubRecOperationCompleted(ByVal arg As Object)
            If (Not (Me.PubRecCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent PubRecCompleted(Me, New PubRecCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Declared to return Object, so the caller gets whatever value the deserializer built for
        ''' the reply and must test its type before use.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/SuspendRec", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SuspendRec(ByVal uname As String, ByVal upw As String, ByVal UniqueId As String) As Object
            Dim results() As Object = Me.Invoke("SuspendRec", New Object() {uname, upw, UniqueId})
            ' CType to Object performs no conversion; the element is passed on as-is.
            Return CType(results(0),Object)
        End Function
        
        Public Overloads Sub SuspendRecAsync(ByVal uname As String, ByVal upw As String, ByVal UniqueId As String)
            Me.SuspendRecAsync(uname, upw, UniqueId, Nothing)
        End Sub
        
        Public Overloads Sub SuspendRecAsync(ByVal uname As String, ByVal upw As String, ByVal UniqueId As String, ByVal userState As Object)
            If (Me.SuspendRecOperationCompleted Is Nothing) Then
                Me.SuspendRecOperationCompleted = AddressOf Me.OnSuspendRecOperationCompleted
            End If
            ' The three inputs here mirror the blocking SuspendRec.
            Me.InvokeAsync("SuspendRec", New Object() {uname, upw, UniqueId}, Me.SuspendRecOperationCompleted, userState)
        End Sub
        
        Private Sub OnSuspendRecOperationCompleted(ByVal arg As Object)
            If (Not (Me.SuspendRecCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SuspendRecCompleted(Me, New SuspendRecCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends fifteen values: six Integers (inFiled, inUnfiled, inDays, inTotalContact,
        ''' inTodayFiled, inTodayUnfiled) and nine strings. The dates and the speed go as strings,
        ''' so their format is whatever the caller builds.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/ExportStats", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExportStats(ByVal inMachine As String, ByVal inUser As String, ByVal inDocType As String, ByVal inFiled As Integer, ByVal inUnfiled As Integer, ByVal inDays As Integer, ByVal inLastUpdated As String, ByVal inTotalContact As Integer, ByVal inTodayFiled As Integer, ByVal inTodayUnfiled As Integer, ByVal inCompany As String, ByVal inProduct As String, ByVal inVersion As String, ByVal inInstallDate As String, ByVal inSpeedPerDoc As String) As Boolean
            ' The array interleaves strings and boxed Integers in exactly the parameter order;
            ' swapping two Integers would send each value under the wrong element name without any
            ' error.
            Dim results() As Object = Me.Invoke("ExportStats", New Object() {inMachine, inUser, inDocType, inFiled, inUnfiled, inDays, inLastUpdated, inTotalContact, inTodayFiled, inTodayUnfiled, inCompany, inProduct, inVersion, inInstallDate, inSpeedPerDoc})
            ' True or False comes from the server; a transport or SOAP failure throws instead of
            ' returning False.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ExportStatsAsync(ByVal inMachine As String, ByVal inUser As String, ByVal inDocType As String, ByVal inFiled As Integer, ByVal inUnfiled As Integer, ByVal inDays As Integer, ByVal inLastUpdated As String, ByVal inTotalContact As Integer, ByVal inTodayFiled As Integer, ByVal inTodayUnfiled As Integer, ByVal inCompany As String, ByVal inProduct As String, ByVal inVersion As String, ByVal inInstallDate As String, ByVal inSpeedPerDoc As String)
            Me.ExportStatsAsync(inMachine, inUser, inDocType, inFiled, inUnfiled, inDays, inLastUpdated, inTotalContact, inTodayFiled, inTodayUnfiled, inCompany, inProduct, inVersion, inInstallDate, inSpeedPerDoc, Nothing)
        End Sub
        
        Public Overloads Sub ExportStatsAsync(ByVal inMachine As String, ByVal inUser As String, ByVal inDocType As String, ByVal inFiled As Integer, ByVal inUnfiled As Integer, ByVal inDays As Integer, ByVal inLastUpdated As String, ByVal inTotalContact As Integer, ByVal inTodayFiled As Integer, ByVal inTodayUnfiled As Integer, ByVal inCompany As String, ByVal inProduct As String, ByVal inVersion As String, ByVal inInstallDate As String, ByVal inSpeedPerDoc As String, ByVal userState As Object)
            If (Me.ExportStatsOperationCompleted Is Nothing) Then
                Me.ExportStatsOperationCompleted = AddressOf Me.OnExportStatsOperationCompleted
            End If
            ' The async call carries the same fifteen-item array.
            Me.InvokeAsync("ExportStats", New Object() {inMachine, inUser, inDocType, inFiled, inUnfiled, inDays, inLastUpdated, inTotalContact, inTodayFiled, inTodayUnfiled, inCompany, inProduct, inVersion, inInstallDate, inSpeedPerDoc}, Me.ExportStatsOperationCompleted, userState)
        End Sub
        
        Private Sub OnExportStatsOperationCompleted(ByVal arg As Object)
            If (Not (Me.ExportStatsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ExportStatsCompleted(Me, New ExportStatsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the four identifying values plus inExtraField and returns the server's string
        ''' reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/FindExtra", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function FindExtra(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal inExtraField As String) As String
            Dim results() As Object = Me.Invoke("FindExtra", New Object() {appName, RegName, RegEmail, LicenceNumber, inExtraField})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub FindExtraAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal inExtraField As String)
            Me.FindExtraAsync(appName, RegName, RegEmail, LicenceNumber, inExtraField, Nothing)
        End Sub
        
        Public Overloads Sub FindExtraAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal inExtraField As String, ByVal userState As Object)
            If (Me.FindExtraOperationCompleted Is Nothing) Then
                Me.FindExtraOperationCompleted = AddressOf Me.OnFindExtraOperationCompleted
            End If
            ' The five-item array matches the blocking FindExtra.
            Me.InvokeAsync("FindExtra", New Object() {appName, RegName, RegEmail, LicenceNumber, inExtraField}, Me.FindExtraOperationCompleted, userState)
        End Sub
        
        Private Sub OnFindExtraOperationCompleted(ByVal arg As Object)
            If (Not (Me.FindExtraCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent FindExtraCompleted(Me, New FindExtraCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns nothing to the caller, but a server fault or transport error still throws from
        ''' Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bpsws.jalvonix.com.au/FillExtra", RequestNamespace:="http://bpsws.jalvonix.com.au/", ResponseNamespace:="http://bpsws.jalvonix.com.au/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub FillExtra(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal inExtraField As String, ByVal inExtrasValue As String)
            ' The reply array is discarded because the operation defines no return value.
            Me.Invoke("FillExtra", New Object() {appName, RegName, RegEmail, LicenceNumber, inExtraField, inExtrasValue})
        End Sub
        
        Public Overloads Sub FillExtraAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal inExtraField As String, ByVal inExtrasValue As String)
            Me.FillExtraAsync(appName, RegName, RegEmail, LicenceNumber, inExtraField, inExtrasValue, Nothing)
        End Sub
        
        Public Overloads Sub FillExtraAsync(ByVal appName As String, ByVal RegName As String, ByVal RegEmail As String, ByVal LicenceNumber As String, ByVal inExtraField As String, ByVal inExtrasValue As String, ByVal userState As Object)
            If (Me.FillExtraOperationCompleted Is Nothing) Then
                Me.FillExtraOperationCompleted = AddressOf Me.OnFillExtraOperationCompleted
            End If
            ' The inExtrasValue argument is the sixth and last item, as in the blocking call.
            Me.InvokeAsync("FillExtra", New Object() {appName, RegName, RegEmail, LicenceNumber, inExtraField, inExtrasValue}, Me.FillExtraOperationCompleted, userState)
        End Sub
        
        Private Sub OnFillExtraOperationCompleted(ByVal arg As Object)
            If (Not (Me.FillExtraCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' With no result to carry, plain AsyncCompletedEventArgs are raised, so handlers
                ' see only the error, the cancel flag and the userState.
                RaiseEvent FillExtraCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Makes the base cancellation public. Pass the same userState object given to an Async
        ''' overload to cancel that call; its Completed event then reports Cancelled as True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a Url whose host is localhost and whose port is 1024 or above. The
        ''' constructor and the Url setter use this test to decide about default credentials.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, or the String.Empty instance, counts as not local and skips parsing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws UriFormatException for relative or malformed text, and
            ' that exception reaches whoever set the Url.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' The host is compared case-insensitively as text, so a loopback IP address does not
            ' count. Examples: localhost on port 8080 gives True, LOCALHOST on port 5000 gives
            ' True, and localhost on the default port 80 gives False.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
