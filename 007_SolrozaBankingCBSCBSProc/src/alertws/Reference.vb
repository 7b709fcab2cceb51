' A SOAP client for an alerts web service, with four operations that each send one request string
' and get one string back. Each operation has two forms. The blocking form calls Invoke and
' returns element 0 of the reply array. The event-based form calls InvokeAsync with a cached
' callback, which wraps the outcome in that operation's own CompletedEventArgs class and raises
' the matching Completed event. The endpoint is read from the application's default settings when
' the client is built. The shadowed Url and UseDefaultCredentials properties share one flag, so
' default credentials switched on for a localhost endpoint are switched off again when Url moves
' to another host, unless the caller set them on purpose.
Namespace alertws

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="AlertsSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Alerts
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Holds the completion callback for one operation. It is created on the first async call
        ''' and then reused, so every async call of that operation passes the same delegate instance
        ''' to InvokeAsync.
        ''' </summary>
        Private GenerateAlertTypeOperationCompleted As System.Threading.SendOrPostCallback

        Private AlertGenerationOperationCompleted As System.Threading.SendOrPostCallback

        Private GetPopupMessagesOperationCompleted As System.Threading.SendOrPostCallback

        Private GetEmailAttachmentOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by a caller rather than switched on by
        ''' this class for a localhost endpoint. While it is false, the Url setter may turn default
        ''' credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter. That setter changes credentials only when the
            ' previous Url was local and the flag is false.
            Me.Url = Global.Solroza.Banking.CBS.CBSProc.Settings.Default.iCBSBusiness_alertws_Alerts
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The order matters here. Setting the shadowed property also sets the flag to
                ' true, so the next line has to clear it afterward to mark these credentials as
                ' automatic.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag counts as explicit. Later changes to Url will
                ' then never change UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to the base property directly, so the flag stays false.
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
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, including setting false. After that, Url
                ' changes no longer touch credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        Public Event GenerateAlertTypeCompleted As GenerateAlertTypeCompletedEventHandler

        Public Event AlertGenerationCompleted As AlertGenerationCompletedEventHandler

        Public Event GetPopupMessagesCompleted As GetPopupMessagesCompletedEventHandler

        Public Event GetEmailAttachmentCompleted As GetEmailAttachmentCompletedEventHandler

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GenerateAlertType", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerateAlertType(ByVal strRequest As String) As String
            ' Invoke blocks until the reply arrives and throws on a SOAP fault or transport error.
            ' The single return value is at index 0 of the array.
            Dim results() As Object = Me.Invoke("GenerateAlertType", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Passes Nothing as the user state. Only one such call can then be told apart for
        ''' cancellation.
        ''' </summary>
        Public Overloads Sub GenerateAlertTypeAsync(ByVal strRequest As String)
            Me.GenerateAlertTypeAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub GenerateAlertTypeAsync(ByVal strRequest As String, ByVal userState As Object)
            ' Builds the delegate lazily, so clients that only make blocking calls never allocate
            ' it.
            If (Me.GenerateAlertTypeOperationCompleted Is Nothing) Then
                Me.GenerateAlertTypeOperationCompleted = AddressOf Me.OnGenerateAlertTypeOperationCompleted
            End If
            ' Passes userState through unchanged. It comes back in the event args, and CancelAsync
            ' uses it to pick out this call.
            Me.InvokeAsync("GenerateAlertType", New Object() {strRequest}, Me.GenerateAlertTypeOperationCompleted, userState)
        End Sub

        Private Sub OnGenerateAlertTypeOperationCompleted(ByVal arg As Object)
            ' If no handler is subscribed, the result and any error are quietly dropped.
            If (Not (Me.GenerateAlertTypeCompletedEvent) Is Nothing) Then
                ' The base protocol passes an InvokeCompletedEventArgs boxed as Object. It carries
                ' the reply array, the error, the cancelled flag and the user state.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerateAlertTypeCompleted(Me, New GenerateAlertTypeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AlertGeneration", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AlertGeneration(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("AlertGeneration", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub AlertGenerationAsync(ByVal strRequest As String)
            Me.AlertGenerationAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub AlertGenerationAsync(ByVal strRequest As String, ByVal userState As Object)
            ' Same lazy caching as for GenerateAlertType, kept in this operation's own field.
            If (Me.AlertGenerationOperationCompleted Is Nothing) Then
                Me.AlertGenerationOperationCompleted = AddressOf Me.OnAlertGenerationOperationCompleted
            End If
            Me.InvokeAsync("AlertGeneration", New Object() {strRequest}, Me.AlertGenerationOperationCompleted, userState)
        End Sub

        Private Sub OnAlertGenerationOperationCompleted(ByVal arg As Object)
            ' The completion is lost unless AlertGenerationCompleted has a handler.
            If (Not (Me.AlertGenerationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AlertGenerationCompleted(Me, New AlertGenerationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetPopupMessages", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPopupMessages(ByVal strRequest As String) As String
            ' Blocking call. On failure the exception comes straight from Invoke, not from an
            ' event.
            Dim results() As Object = Me.Invoke("GetPopupMessages", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetPopupMessagesAsync(ByVal strRequest As String)
            Me.GetPopupMessagesAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub GetPopupMessagesAsync(ByVal strRequest As String, ByVal userState As Object)
            ' Same lazy caching of this operation's callback.
            If (Me.GetPopupMessagesOperationCompleted Is Nothing) Then
                Me.GetPopupMessagesOperationCompleted = AddressOf Me.OnGetPopupMessagesOperationCompleted
            End If
            Me.InvokeAsync("GetPopupMessages", New Object() {strRequest}, Me.GetPopupMessagesOperationCompleted, userState)
        End Sub

        Private Sub OnGetPopupMessagesOperationCompleted(ByVal arg As Object)
            ' The event is raised only when there is a subscriber. Otherwise the outcome is
            ' discarded.
            If (Not (Me.GetPopupMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetPopupMessagesCompleted(Me, New GetPopupMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetEmailAttachment", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEmailAttachment(ByVal strRequest As String) As String
            Dim results() As Object = Me.Invoke("GetEmailAttachment", New Object() {strRequest})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetEmailAttachmentAsync(ByVal strRequest As String)
            Me.GetEmailAttachmentAsync(strRequest, Nothing)
        End Sub

        Public Overloads Sub GetEmailAttachmentAsync(ByVal strRequest As String, ByVal userState As Object)
            ' Same lazy caching of this operation's callback.
            If (Me.GetEmailAttachmentOperationCompleted Is Nothing) Then
                Me.GetEmailAttachmentOperationCompleted = AddressOf Me.OnGetEmailAttachmentOperationCompleted
            End If
            Me.InvokeAsync("GetEmailAttachment", New Object() {strRequest}, Me.GetEmailAttachmentOperationCompleted, userState)
        End Sub

        Private Sub OnGetEmailAttachmentOperationCompleted(ByVal arg As Object)
            ' The event is raised only when there is a subscriber. Otherwise the outcome is
            ' discarded.
            If (Not (Me.GetEmailAttachmentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetEmailAttachmentCompleted(Me, New GetEmailAttachmentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Forwards to the base class. Only a pending async call started with this same userState
        ''' object is cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Treats an address as local only when its host is localhost and its port is 1024 or
        ''' higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing address is never local. The test against String.Empty compares references,
            ' not contents.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws on a relative or malformed string, so a bad Url fails
            ' here rather than returning false.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GenerateAlertTypeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array from the async call. Result reads element 0.
        ''' </summary>
        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' If the call failed or was cancelled, this throws before the array is read. A
                ' faulted call therefore never reaches the index.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AlertGenerationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Works the same way as GenerateAlertTypeCompletedEventArgs.Result. Reading it rethrows
        ''' the call's error or reports cancellation, and otherwise returns the string reply.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetPopupMessagesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' The base class checks the error and cancelled state before the reply string is returned.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetEmailAttachmentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' The base class checks the error and cancelled state before the string reply is read from
        ''' element 0.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
