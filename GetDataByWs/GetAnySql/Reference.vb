Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GetAnySql
    
    ''' <summary>
    ''' Acts as a SOAP client for a remote service. For each remote operation it offers a blocking
    ''' method, which calls Invoke with the operation name and an argument array and casts element 0
    ''' of the returned array, and an Async pair, which calls InvokeAsync with a per-operation
    ''' callback created on first use. When an async call finishes, that callback wraps the
    ''' InvokeCompletedEventArgs in the matching event-args class and raises the matching Completed
    ''' event. That class's Result getter rethrows any error or cancellation before casting the
    ''' payload. The constructor takes the endpoint from application settings, and the Url and
    ''' UseDefaultCredentials properties share the useDefaultCredentialsSetExplicitly flag, so
    ''' default credentials turned on automatically for a local endpoint are turned off again when
    ''' the Url moves elsewhere, unless the caller set them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback handed to InvokeAsync for HelloWorld. It stays Nothing until the first
        ''' HelloWorldAsync call creates it and is reused after that; the next five fields follow
        ''' the same pattern for their own operations.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SetConnectOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAllRecFromAnySqlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTableFromAnySqlOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetsecondaryDbOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMaxRecordToReturnOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor found a local endpoint and turned default credentials on
        ''' by itself. It becomes True when the constructor sees a non-local URL or when a caller
        ''' assigns UseDefaultCredentials, and from then on the Url setter leaves the credentials
        ''' alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowing Url setter below, not straight to the
            ' base property.
            Me.Url = Global.GetDataByWs.My.MySettings.Default.GetDataByWs_GetAnySql_Service
            ' Example: a URL on host localhost at port 8080 passes the test, so default
            ' credentials are switched on and the flag is left False; the same host on port 80
            ' fails the port check, so the flag becomes True and credentials stay as the base
            ' class set them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base Url so that changing endpoints can undo the automatic credential choice
        ''' made in the constructor.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current address is local, the credentials
                ' were chosen automatically, and the new address is not local. Example: moving
                ' from localhost:8080 to a remote host turns default credentials off, but the same
                ' move after a caller has assigned UseDefaultCredentials changes nothing.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False; going through the
                    ' shadowing setter would mark the value as caller-chosen.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The check above must read MyBase.Url before this line replaces it with the new
                ' address.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Hides the base property so that any assignment by a caller is recorded as explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once True, the Url setter never again resets the credentials on its own.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only for calls started through the matching Async method, and only when at least
        ''' one handler is attached; the other five events work the same way.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        Public Event SetConnectCompleted As SetConnectCompletedEventHandler
        
        Public Event GetAllRecFromAnySqlCompleted As GetAllRecFromAnySqlCompletedEventHandler
        
        Public Event GetTableFromAnySqlCompleted As GetTableFromAnySqlCompletedEventHandler
        
        Public Event GetsecondaryDbCompleted As GetsecondaryDbCompletedEventHandler
        
        Public Event GetMaxRecordToReturnCompleted As GetMaxRecordToReturnCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' New Object(-1) {} is a zero-length array, because the upper bound -1 gives no
            ' elements, so the operation is sent with no parameters; the return value comes back
            ' as element 0 of results.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub HelloWorldAsync()
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            ' The delegate is built once and reused, so repeated async calls do not allocate a new
            ' callback each time.
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' userState travels with the call and returns as UserState in the completed event
            ' args; CancelAsync uses the same object to pick out which pending call to cancel.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' HelloWorldCompletedEvent is the hidden backing field Visual Basic creates for the
            ' event; it is Nothing when no handler is attached, and then no event args are built
            ' at all.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                ' The callback receives a plain Object, which holds InvokeCompletedEventArgs
                ' carrying the results array, any error, the cancelled flag and the caller's
                ' state.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SetConnect", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetConnect(ByVal stDataBaseName As String, ByVal stUser As String, ByVal stPwd As String) As Boolean
            ' The array order must follow the operation's parameter order: database name, then
            ' user, then password.
            Dim results() As Object = Me.Invoke("SetConnect", New Object() {stDataBaseName, stUser, stPwd})
            ' Throws if the response has no usable Boolean in element 0, since CType cannot turn
            ' arbitrary objects into Boolean.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub SetConnectAsync(ByVal stDataBaseName As String, ByVal stUser As String, ByVal stPwd As String)
            Me.SetConnectAsync(stDataBaseName, stUser, stPwd, Nothing)
        End Sub
        
        Public Overloads Sub SetConnectAsync(ByVal stDataBaseName As String, ByVal stUser As String, ByVal stPwd As String, ByVal userState As Object)
            If (Me.SetConnectOperationCompleted Is Nothing) Then
                Me.SetConnectOperationCompleted = AddressOf Me.OnSetConnectOperationCompleted
            End If
            ' Same argument order as the blocking SetConnect; the completed event later exposes
            ' the Boolean through SetConnectCompletedEventArgs.Result.
            Me.InvokeAsync("SetConnect", New Object() {stDataBaseName, stUser, stPwd}, Me.SetConnectOperationCompleted, userState)
        End Sub
        
        Private Sub OnSetConnectOperationCompleted(ByVal arg As Object)
            If (Not (Me.SetConnectCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SetConnectCompleted(Me, New SetConnectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAllRecFromAnySql", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAllRecFromAnySql(ByVal SqlCmd As String) As System.Data.DataTable
            ' SqlCmd is passed unchanged as the only parameter; the reply's first element is cast
            ' to DataTable, and a Nothing element comes back as Nothing rather than an empty
            ' table.
            Dim results() As Object = Me.Invoke("GetAllRecFromAnySql", New Object() {SqlCmd})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        Public Overloads Sub GetAllRecFromAnySqlAsync(ByVal SqlCmd As String)
            Me.GetAllRecFromAnySqlAsync(SqlCmd, Nothing)
        End Sub
        
        Public Overloads Sub GetAllRecFromAnySqlAsync(ByVal SqlCmd As String, ByVal userState As Object)
            If (Me.GetAllRecFromAnySqlOperationCompleted Is Nothing) Then
                Me.GetAllRecFromAnySqlOperationCompleted = AddressOf Me.OnGetAllRecFromAnySqlOperationCompleted
            End If
            Me.InvokeAsync("GetAllRecFromAnySql", New Object() {SqlCmd}, Me.GetAllRecFromAnySqlOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAllRecFromAnySqlOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAllRecFromAnySqlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAllRecFromAnySqlCompleted(Me, New GetAllRecFromAnySqlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetTableFromAnySql", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTableFromAnySql(ByVal SqlCmd As String) As System.Data.DataTable
            ' On the client side this matches GetAllRecFromAnySql step for step; the two differ
            ' only in the SOAP action and operation name they send.
            Dim results() As Object = Me.Invoke("GetTableFromAnySql", New Object() {SqlCmd})
            Return CType(results(0),System.Data.DataTable)
        End Function
        
        Public Overloads Sub GetTableFromAnySqlAsync(ByVal SqlCmd As String)
            Me.GetTableFromAnySqlAsync(SqlCmd, Nothing)
        End Sub
        
        Public Overloads Sub GetTableFromAnySqlAsync(ByVal SqlCmd As String, ByVal userState As Object)
            If (Me.GetTableFromAnySqlOperationCompleted Is Nothing) Then
                Me.GetTableFromAnySqlOperationCompleted = AddressOf Me.OnGetTableFromAnySqlOperationCompleted
            End If
            ' Shares no state with the GetAllRecFromAnySql async path; each operation has its own
            ' callback field and event.
            Me.InvokeAsync("GetTableFromAnySql", New Object() {SqlCmd}, Me.GetTableFromAnySqlOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetTableFromAnySqlOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetTableFromAnySqlCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTableFromAnySqlCompleted(Me, New GetTableFromAnySqlCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetsecondaryDb", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetsecondaryDb() As String
            ' Sends no parameters and casts the reply's first element to String.
            Dim results() As Object = Me.Invoke("GetsecondaryDb", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetsecondaryDbAsync()
            Me.GetsecondaryDbAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetsecondaryDbAsync(ByVal userState As Object)
            If (Me.GetsecondaryDbOperationCompleted Is Nothing) Then
                Me.GetsecondaryDbOperationCompleted = AddressOf Me.OnGetsecondaryDbOperationCompleted
            End If
            Me.InvokeAsync("GetsecondaryDb", New Object(-1) {}, Me.GetsecondaryDbOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetsecondaryDbOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetsecondaryDbCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetsecondaryDbCompleted(Me, New GetsecondaryDbCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetMaxRecordToReturn", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMaxRecordToReturn() As Integer
            Dim results() As Object = Me.Invoke("GetMaxRecordToReturn", New Object(-1) {})
            ' If element 0 is Nothing, CType to Integer yields 0, so a missing value reads as zero
            ' instead of throwing.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub GetMaxRecordToReturnAsync()
            Me.GetMaxRecordToReturnAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetMaxRecordToReturnAsync(ByVal userState As Object)
            If (Me.GetMaxRecordToReturnOperationCompleted Is Nothing) Then
                Me.GetMaxRecordToReturnOperationCompleted = AddressOf Me.OnGetMaxRecordToReturnOperationCompleted
            End If
            Me.InvokeAsync("GetMaxRecordToReturn", New Object(-1) {}, Me.GetMaxRecordToReturnOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMaxRecordToReturnOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMaxRecordToReturnCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMaxRecordToReturnCompleted(Me, New GetMaxRecordToReturnCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Hides the base method but only forwards to it; cancellation matches the pending call
        ''' that was started with this same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or an empty string counts as not local, so a missing endpoint never turns on
            ' default credentials.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw UriFormatException,
            ' which reaches the caller of the constructor or of the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HelloWorldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw reply array from InvokeCompletedEventArgs; only element 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so outside code cannot build these args; error, cancellation and user state go
        ''' to the base AsyncCompletedEventArgs.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Callers must read Result only after checking Error and Cancelled, or be ready for an
        ''' exception.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' Throws TargetInvocationException wrapping Error when the call failed, or
                ' InvalidOperationException when it was cancelled, so the results array is never
                ' read in those cases.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SetConnectCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same pattern as the HelloWorld args, but the payload is the Boolean returned by
        ''' SetConnect.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' After a successful call, a Nothing element converts to False here instead of
                ' throwing.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetAllRecFromAnySqlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returns the DataTable from the reply of GetAllRecFromAnySql; the error and cancellation
        ''' checks come first, as in the other args classes.
        ''' </summary>
        Public ReadOnly Property Result() As System.Data.DataTable
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataTable)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetTableFromAnySqlCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Identical in shape to GetAllRecFromAnySqlCompletedEventArgs; only the event that carries
        ''' it differs.
        ''' </summary>
        Public ReadOnly Property Result() As System.Data.DataTable
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataTable)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetsecondaryDbCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Payload is the String returned by GetsecondaryDb.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMaxRecordToReturnCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Payload is the Integer returned by GetMaxRecordToReturn; a Nothing element reads as 0.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for HelloWorldCompleted; sender is the Service instance that raised the
    ''' event, since the proxy passes Me.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub HelloWorldCompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub SetConnectCompletedEventHandler(ByVal sender As Object, ByVal e As SetConnectCompletedEventArgs)
    
    ''' <summary>
    ''' Handler for GetAllRecFromAnySqlCompleted; e.Result gives the DataTable once the error and
    ''' cancellation checks pass.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub GetAllRecFromAnySqlCompletedEventHandler(ByVal sender As Object, ByVal e As GetAllRecFromAnySqlCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub GetTableFromAnySqlCompletedEventHandler(ByVal sender As Object, ByVal e As GetTableFromAnySqlCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub GetsecondaryDbCompletedEventHandler(ByVal sender As Object, ByVal e As GetsecondaryDbCompletedEventArgs)
    
    ''' <summary>
    ''' Handler for GetMaxRecordToReturnCompleted; e.Result gives the Integer, or throws if the call
    ''' failed or was cancelled.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub GetMaxRecordToReturnCompletedEventHandler(ByVal sender As Object, ByVal e As GetMaxRecordToReturnCompletedEventArgs)
    
End Namespace
