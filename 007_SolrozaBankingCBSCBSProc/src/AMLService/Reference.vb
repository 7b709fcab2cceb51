' Wraps a remote SOAP service with ten operations, each taking one request string and returning
' one string. A caller uses either the blocking call, which returns the string directly, or the
' Async form. The Async form hands the request to InvokeAsync with a cached per-operation
' callback; that callback repackages the InvokeCompletedEventArgs into a typed event-args object
' and raises the matching Completed event. The Service class also keeps a flag saying whether
' UseDefaultCredentials was chosen by the caller. The Url setter reads that flag so that
' credentials switched on automatically for a localhost endpoint are dropped when the endpoint
' moves elsewhere. The event-args classes hold the raw result array and expose the string only
' after checking for failure or cancellation.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AMLService

    ''' <summary>
    ''' Each operation maps to a SOAP action of the same name through its SoapDocumentMethod
    ''' attribute, in literal, wrapped document style. The single strRequest argument therefore
    ''' travels as a child element inside an element named after the operation. Endpoint, timeout
    ''' and credential settings are inherited from SoapHttpClientProtocol.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each of the ten OperationCompleted fields starts as Nothing and is filled on the first
        ''' Async call of its operation. From then on, the same delegate is passed to InvokeAsync
        ''' for every later call. Keeping one delegate per operation sends every reply to its own
        ''' handler and event.
        ''' </summary>
        Private CheckNameOperationCompleted As System.Threading.SendOrPostCallback

        Private SuspiciousTransactionOperationCompleted As System.Threading.SendOrPostCallback

        Private CheckCustStatusOperationCompleted As System.Threading.SendOrPostCallback

        Private CreateCustomerOperationCompleted As System.Threading.SendOrPostCallback

        Private CreateAccountOperationCompleted As System.Threading.SendOrPostCallback

        Private GenerateTransactionOperationCompleted As System.Threading.SendOrPostCallback

        Private UpdateCustomerOperationCompleted As System.Threading.SendOrPostCallback

        Private UpdateAccountOperationCompleted As System.Threading.SendOrPostCallback

        Private RejectTransactionOperationCompleted As System.Threading.SendOrPostCallback

        Private LockeroperationOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False only when the constructor itself turned default credentials on for a local URL. It
        ''' becomes true when the constructor finds a non-local URL or when a caller assigns
        ''' UseDefaultCredentials through this class.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Reads the endpoint from application settings and assigns it through the shadowed Url
        ''' property, so the credential rules below apply from the start.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.Solroza.Banking.CBS.CBSProc.Settings.Default.iCBSBusiness_AMLService_Service
            ' Parses the configured URL; a string that is not an absolute URI makes the Uri
            ' constructor inside throw, so construction fails here.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the line above, because the shadowed UseDefaultCredentials
                ' setter has just set the flag to true. Clearing it marks the choice as automatic,
                ' which lets the Url setter reverse it later.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote endpoint leaves the base credentials untouched but marks them explicit,
                ' so later URL changes never alter them.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base Url so that moving from a local endpoint to a remote one turns default
        ''' credentials off, but only if they were turned on automatically. Example: a proxy built
        ''' for host localhost on port 8080 has UseDefaultCredentials true and the flag false;
        ''' setting Url to a remote host turns the credentials off. Had the caller assigned
        ''' UseDefaultCredentials, the flag would be true and the value kept.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' AndAlso short-circuits, so the new value is parsed only when the old URL was
                ' local and the credentials were automatic.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, so the explicit flag stays false. Nothing
                    ' turns the credentials back on if the URL later returns to localhost.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored only after the check, because the check reads the old URL from
                ' MyBase.Url.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property only to record that the caller chose the value, which stops
        ''' the Url setter from overriding it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Each Completed event fires at most once per matching Async call, whether that call
        ''' succeeded, failed or was cancelled. Handlers should check Error and Cancelled before
        ''' reading Result.
        ''' </summary>
        Public Event CheckNameCompleted As CheckNameCompletedEventHandler

        Public Event SuspiciousTransactionCompleted As SuspiciousTransactionCompletedEventHandler

        Public Event CheckCustStatusCompleted As CheckCustStatusCompletedEventHandler

        Public Event CreateCustomerCompleted As CreateCustomerCompletedEventHandler

        Public Event CreateAccountCompleted As CreateAccountCompletedEventHandler

        Public Event GenerateTransactionCompleted As GenerateTransactionCompletedEventHandler

        Public Event UpdateCustomerCompleted As UpdateCustomerCompletedEventHandler

        Public Event UpdateAccountCompleted As UpdateAccountCompletedEventHandler

        Public Event RejectTransactionCompleted As RejectTransactionCompletedEventHandler

        Public Event LockeroperationCompleted As LockeroperationCompletedEventHandler

        ''' <summary>
        ''' Blocks until the reply arrives, bounded by the inherited Timeout. Invoke serializes
        ''' strRequest and returns the reply's values as an array whose first entry is the result. A
        ''' SOAP fault surfaces as SoapException and a transport failure as WebException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckName", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckName(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("CheckName", New Object() {strRequest})
            ' If the reply carries a nil value, results(0) is Nothing and CType passes it through,
            ' so callers may receive Nothing instead of a string.
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Passes Nothing as user state, so this call cannot be singled out by CancelAsync or told
        ''' apart from others in the completed event.
        ''' </summary>
        Public Overloads Sub CheckNameAsync(ByVal strRequest As String)
            Me.CheckNameAsync(strRequest, Nothing)
        End Sub

        ''' <summary>
        ''' A non-null userState must be unique among calls still pending on this instance; the base
        ''' class rejects a duplicate with ArgumentException.
        ''' </summary>
        Public Overloads Sub CheckNameAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.CheckNameOperationCompleted Is Nothing) Then
                Me.CheckNameOperationCompleted = AddressOf Me.OnCheckNameOperationCompleted
            End If
            ' Returns at once. When the reply is processed, the callback is posted back through
            ' the synchronization context captured at the start of the call.
            Me.InvokeAsync("CheckName", New Object() {strRequest}, Me.CheckNameOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs once for each finished CheckNameAsync call, with the results, error, cancelled flag
        ''' and user state that InvokeAsync collected.
        ''' </summary>
        Private Sub OnCheckNameOperationCompleted(ByVal arg As Object)
            ' CheckNameCompletedEvent is the hidden delegate field that VB declares for the
            ' CheckNameCompleted event. Nothing means no subscribers, in which case the reply is
            ' dropped.
            If (Not (Me.CheckNameCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its callback an InvokeCompletedEventArgs, so this cast matches
                ' what the base class supplies.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckNameCompleted(Me, New CheckNameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Same one-string-in, one-string-out shape as CheckName. The proxy neither parses nor
        ''' checks the request or reply text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SuspiciousTransaction", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SuspiciousTransaction(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("SuspiciousTransaction", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub SuspiciousTransactionAsync(ByVal strRequest As String)
            Me.SuspiciousTransactionAsync(strRequest, Nothing)
        End Sub

        ''' <summary>
        ''' To run several SuspiciousTransaction calls in parallel and tell the replies apart, pass
        ''' a fresh object as userState for each one.
        ''' </summary>
        Public Overloads Sub SuspiciousTransactionAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.SuspiciousTransactionOperationCompleted Is Nothing) Then
                Me.SuspiciousTransactionOperationCompleted = AddressOf Me.OnSuspiciousTransactionOperationCompleted
            End If
            Me.InvokeAsync("SuspiciousTransaction", New Object() {strRequest}, Me.SuspiciousTransactionOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' A failed call still reaches this handler, with Error set and Results unusable. The event
        ''' args defer the failure until Result is read.
        ''' </summary>
        Private Sub OnSuspiciousTransactionOperationCompleted(ByVal arg As Object)
            If (Not (Me.SuspiciousTransactionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SuspiciousTransactionCompleted(Me, New SuspiciousTransactionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking lookup. Any structure inside strRequest is agreed between caller and service,
        ''' not enforced here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckCustStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckCustStatus(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("CheckCustStatus", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub CheckCustStatusAsync(ByVal strRequest As String)
            Me.CheckCustStatusAsync(strRequest, Nothing)
        End Sub

        ''' <summary>
        ''' The userState comes back unchanged in CheckCustStatusCompletedEventArgs.UserState,
        ''' letting a single handler match replies to requests.
        ''' </summary>
        Public Overloads Sub CheckCustStatusAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.CheckCustStatusOperationCompleted Is Nothing) Then
                Me.CheckCustStatusOperationCompleted = AddressOf Me.OnCheckCustStatusOperationCompleted
            End If
            Me.InvokeAsync("CheckCustStatus", New Object() {strRequest}, Me.CheckCustStatusOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Handlers attached after the call started still receive its result, because subscribers
        ''' are checked only when the reply is processed.
        ''' </summary>
        Private Sub OnCheckCustStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckCustStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckCustStatusCompleted(Me, New CheckCustStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends strRequest as given and returns the service's reply string. Exceptions from Invoke
        ''' reach the caller directly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CreateCustomer", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateCustomer(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("CreateCustomer", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub CreateCustomerAsync(ByVal strRequest As String)
            Me.CreateCustomerAsync(strRequest, Nothing)
        End Sub

        ''' <summary>
        ''' The cached callback is shared by every CreateCustomerAsync call on this instance, so one
        ''' handler receives all of their completions.
        ''' </summary>
        Public Overloads Sub CreateCustomerAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.CreateCustomerOperationCompleted Is Nothing) Then
                Me.CreateCustomerOperationCompleted = AddressOf Me.OnCreateCustomerOperationCompleted
            End If
            Me.InvokeAsync("CreateCustomer", New Object() {strRequest}, Me.CreateCustomerOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Wraps the reply in CreateCustomerCompletedEventArgs, whose Result rethrows any failure
        ''' that happened during the call.
        ''' </summary>
        Private Sub OnCreateCustomerOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateCustomerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateCustomerCompleted(Me, New CreateCustomerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking CreateAccount call; the first entry of the result array is the only value
        ''' returned.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CreateAccount", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateAccount(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("CreateAccount", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub CreateAccountAsync(ByVal strRequest As String)
            Me.CreateAccountAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub CreateAccountAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.CreateAccountOperationCompleted Is Nothing) Then
                Me.CreateAccountOperationCompleted = AddressOf Me.OnCreateAccountOperationCompleted
            End If
            Me.InvokeAsync("CreateAccount", New Object() {strRequest}, Me.CreateAccountOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Raises CreateAccountCompleted on the context captured when CreateAccountAsync was
        ''' called. With no such context, the handler runs on a worker thread.
        ''' </summary>
        Private Sub OnCreateAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateAccountCompleted(Me, New CreateAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking GenerateTransaction call with the same wrapped literal encoding as the other
        ''' operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GenerateTransaction", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerateTransaction(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("GenerateTransaction", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GenerateTransactionAsync(ByVal strRequest As String)
            Me.GenerateTransactionAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub GenerateTransactionAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.GenerateTransactionOperationCompleted Is Nothing) Then
                Me.GenerateTransactionOperationCompleted = AddressOf Me.OnGenerateTransactionOperationCompleted
            End If
            Me.InvokeAsync("GenerateTransaction", New Object() {strRequest}, Me.GenerateTransactionOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' The Results array passes to the event args untouched; conversion to String happens only
        ''' when a handler reads Result.
        ''' </summary>
        Private Sub OnGenerateTransactionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerateTransactionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerateTransactionCompleted(Me, New GenerateTransactionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking UpdateCustomer call. The request and reply strings are opaque to this proxy.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateCustomer", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateCustomer(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("UpdateCustomer", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub UpdateCustomerAsync(ByVal strRequest As String)
            Me.UpdateCustomerAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub UpdateCustomerAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.UpdateCustomerOperationCompleted Is Nothing) Then
                Me.UpdateCustomerOperationCompleted = AddressOf Me.OnUpdateCustomerOperationCompleted
            End If
            Me.InvokeAsync("UpdateCustomer", New Object() {strRequest}, Me.UpdateCustomerOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Like every handler in this class, it does nothing unless a subscriber exists when the
        ''' reply is processed.
        ''' </summary>
        Private Sub OnUpdateCustomerOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateCustomerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateCustomerCompleted(Me, New UpdateCustomerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking UpdateAccount call; the reply is cast from the first entry of the results
        ''' array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateAccount", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateAccount(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("UpdateAccount", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub UpdateAccountAsync(ByVal strRequest As String)
            Me.UpdateAccountAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub UpdateAccountAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.UpdateAccountOperationCompleted Is Nothing) Then
                Me.UpdateAccountOperationCompleted = AddressOf Me.OnUpdateAccountOperationCompleted
            End If
            Me.InvokeAsync("UpdateAccount", New Object() {strRequest}, Me.UpdateAccountOperationCompleted, userState)
        End Sub

        Private Sub OnUpdateAccountOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateAccountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateAccountCompleted(Me, New UpdateAccountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking RejectTransaction call; the SOAP action carries this method's name as written.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RejectTransaction", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RejectTransaction(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("RejectTransaction", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub RejectTransactionAsync(ByVal strRequest As String)
            Me.RejectTransactionAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub RejectTransactionAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.RejectTransactionOperationCompleted Is Nothing) Then
                Me.RejectTransactionOperationCompleted = AddressOf Me.OnRejectTransactionOperationCompleted
            End If
            Me.InvokeAsync("RejectTransaction", New Object() {strRequest}, Me.RejectTransactionOperationCompleted, userState)
        End Sub

        Private Sub OnRejectTransactionOperationCompleted(ByVal arg As Object)
            If (Not (Me.RejectTransactionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RejectTransactionCompleted(Me, New RejectTransactionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Blocking Lockeroperation call; the operation name keeps its lower-case o in the SOAP
        ''' action and request element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/Lockeroperation", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Lockeroperation(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("Lockeroperation", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub LockeroperationAsync(ByVal strRequest As String)
            Me.LockeroperationAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub LockeroperationAsync(ByVal strRequest As String, ByVal userState As Object)
            If (Me.LockeroperationOperationCompleted Is Nothing) Then
                Me.LockeroperationOperationCompleted = AddressOf Me.OnLockeroperationOperationCompleted
            End If
            Me.InvokeAsync("Lockeroperation", New Object() {strRequest}, Me.LockeroperationOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Last of the ten completion handlers. It follows the same guard, cast and wrap steps as
        ''' the others.
        ''' </summary>
        Private Sub OnLockeroperationOperationCompleted(ByVal arg As Object)
            If (Not (Me.LockeroperationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LockeroperationCompleted(Me, New LockeroperationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Forwards to the base CancelAsync, which cancels the pending call registered under this
        ''' userState. Calls started without a user state cannot be targeted this way.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' A URL counts as local only when its host equals localHost in any letter case and its
        ''' port is 1024 or above. Examples: host LOCALHOST on port 8080 gives True. Localhost with
        ''' no port gives False, since http defaults to port 80. A loopback IP address also gives
        ''' False, because only the host name text is compared. Nothing returns False without
        ''' parsing.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws UriFormatException. Nothing here catches it, so
            ' it reaches the Url setter or the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Completion data for CheckNameAsync: keeps the raw result array and exposes its first entry
    ''' as a string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The whole InvokeCompletedEventArgs.Results array; it may hold no usable reply when the
        ''' call failed or was cancelled.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion handler, creates
        ''' instances.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws TargetInvocationException wrapping Error if the call failed, or
                ' InvalidOperationException if it was cancelled. So results(0) is read only after
                ' success.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same structure as CheckNameCompletedEventArgs, carrying SuspiciousTransaction replies.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SuspiciousTransactionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Reading Result in a handler that ignores Error rethrows the failure on the
                ' handler's thread.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for CheckCustStatusAsync: the result array plus the base error, cancelled
    ''' and user-state values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckCustStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Each read of Result repeats this check and the cast; nothing is cached.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for CreateCustomerAsync, built only by OnCreateCustomerOperationCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateCustomerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for CreateAccountAsync; UserState is the object passed to
    ''' CreateAccountAsync, or Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CreateAccountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for GenerateTransactionAsync; only the first entry of the stored array is
    ''' exposed.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GenerateTransactionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Error and Cancelled can be read freely, but Result is reachable only when the
                ' GenerateTransaction call completed normally.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

End Namespace
