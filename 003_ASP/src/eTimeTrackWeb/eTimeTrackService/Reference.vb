' Calls the WebAPIService SOAP operations from client code over SOAP/HTTP, with the endpoint
' address read from application settings. Each operation has three pieces. A blocking method sends
' its arguments through Invoke, returns results(0) and writes results(1) back into its ByRef
' parameter. An async pair starts the call through InvokeAsync with a callback created on first
' use. A completion handler wraps the response in a matching CompletedEventArgs object and raises
' the operation's event. Url and UseDefaultCredentials work together so that default Windows
' credentials are used only for local addresses unless the caller chose otherwise.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace eTimeTrackWeb.eTimeTrackService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebAPIServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class WebAPIService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for AddEmployee, created on the first AddEmployeeAsync call and
        ''' reused afterwards. It routes the finished call to OnAddEmployeeOperationCompleted.
        ''' </summary>
        Private AddEmployeeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for AddEmployeeByCompanyShortName, filled on its first async call.
        ''' </summary>
        Private AddEmployeeByCompanyShortNameOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Callback for DeleteUser async calls, created lazily like the others.
        ''' </summary>
        Private DeleteUserOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetTransactionsLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private BlockUnblockUserOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetCommandStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AddMultipleEmployeesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DeleteMultipleEmployeesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnrollUserFPOperationCompleted As System.Threading.SendOrPostCallback
        
        Private EnrollUserFaceOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by the caller or by the constructor.
        ''' The Url setter may turn default credentials off only when the choice was not explicit.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the address from settings, then turns default credentials on for a local address
        ''' while leaving the flag False so a later Url change can undo it. For any other address
        ''' the flag is set True, which stops the Url setter from changing credentials.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.My.MySettings.Default.eTimeTrackWeb_eTimeTrackService_WebAPIService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that leaving a local address can also drop default credentials.
        ''' The getter passes straight through to the base value.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Example: moving from a localhost address on port 8080 to a remote host, when the
                ' caller never set UseDefaultCredentials, turns default credentials off. If the
                ' caller did set them, their choice stands.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment, even of the current value, marks the
        ''' choice as explicit. Later Url changes then leave it alone.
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
        ''' Raised from OnAddEmployeeOperationCompleted when AddEmployeeAsync finishes, and only if
        ''' a handler is attached.
        ''' </summary>
        Public Event AddEmployeeCompleted As AddEmployeeCompletedEventHandler
        
        Public Event AddEmployeeByCompanyShortNameCompleted As AddEmployeeByCompanyShortNameCompletedEventHandler
        
        Public Event DeleteUserCompleted As DeleteUserCompletedEventHandler
        
        Public Event GetTransactionsLogCompleted As GetTransactionsLogCompletedEventHandler
        
        Public Event BlockUnblockUserCompleted As BlockUnblockUserCompletedEventHandler
        
        Public Event GetCommandStatusCompleted As GetCommandStatusCompletedEventHandler
        
        Public Event AddMultipleEmployeesCompleted As AddMultipleEmployeesCompletedEventHandler
        
        Public Event DeleteMultipleEmployeesCompleted As DeleteMultipleEmployeesCompletedEventHandler
        
        Public Event EnrollUserFPCompleted As EnrollUserFPCompletedEventHandler
        
        Public Event EnrollUserFaceCompleted As EnrollUserFaceCompletedEventHandler
        
        ''' <summary>
        ''' Blocks until the response arrives. Seven values are sent; CommandId is not in the
        ''' request and is read back from results(1) as a nullable integer. results(0) is the
        ''' service's status text, such as "success".
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AddEmployee", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddEmployee(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef CommandId As System.Nullable(Of Integer)) As String
            Dim results() As Object = Me.Invoke("AddEmployee", New Object() {APIKey, EmployeeCode, EmployeeName, CardNumber, SerialNumber, UserName, UserPassword})
            CommandId = CType(results(1),System.Nullable(Of Integer))
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Overload without userState that forwards Nothing, so concurrent AddEmployee calls
        ''' started this way cannot be told apart in the completed event.
        ''' </summary>
        Public Overloads Sub AddEmployeeAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String)
            Me.AddEmployeeAsync(APIKey, EmployeeCode, EmployeeName, CardNumber, SerialNumber, UserName, UserPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the callback once for this proxy instance, then starts the call. The outcome
        ''' arrives through AddEmployeeCompleted. The operation is named by the string
        ''' "AddEmployee", which must match the server method.
        ''' </summary>
        Public Overloads Sub AddEmployeeAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal userState As Object)
            If (Me.AddEmployeeOperationCompleted Is Nothing) Then
                Me.AddEmployeeOperationCompleted = AddressOf Me.OnAddEmployeeOperationCompleted
            End If
            Me.InvokeAsync("AddEmployee", New Object() {APIKey, EmployeeCode, EmployeeName, CardNumber, SerialNumber, UserName, UserPassword}, Me.AddEmployeeOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the async call ends and does nothing without a handler. Passes results, error,
        ''' cancel flag and userState to the event args, whose getters throw rather than return
        ''' values when the call failed.
        ''' </summary>
        Private Sub OnAddEmployeeOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddEmployeeCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AddEmployeeCompleted(Me, New AddEmployeeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Nine request values in the server's order, with GroupId and CompanyCode between
        ''' CardNumber and SerialNumber. CommandId is again output only.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AddEmployeeByCompanyShortName", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddEmployeeByCompanyShortName(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal GroupId As String, ByVal CompanyCode As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef CommandId As System.Nullable(Of Integer)) As String
            Dim results() As Object = Me.Invoke("AddEmployeeByCompanyShortName", New Object() {APIKey, EmployeeCode, EmployeeName, CardNumber, GroupId, CompanyCode, SerialNumber, UserName, UserPassword})
            CommandId = CType(results(1),System.Nullable(Of Integer))
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards to the full overload with a Nothing userState.
        ''' </summary>
        Public Overloads Sub AddEmployeeByCompanyShortNameAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal GroupId As String, ByVal CompanyCode As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String)
            Me.AddEmployeeByCompanyShortNameAsync(APIKey, EmployeeCode, EmployeeName, CardNumber, GroupId, CompanyCode, SerialNumber, UserName, UserPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback set-up as AddEmployeeAsync, keyed to this operation's own field.
        ''' </summary>
        Public Overloads Sub AddEmployeeByCompanyShortNameAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal CardNumber As String, ByVal GroupId As String, ByVal CompanyCode As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal userState As Object)
            If (Me.AddEmployeeByCompanyShortNameOperationCompleted Is Nothing) Then
                Me.AddEmployeeByCompanyShortNameOperationCompleted = AddressOf Me.OnAddEmployeeByCompanyShortNameOperationCompleted
            End If
            Me.InvokeAsync("AddEmployeeByCompanyShortName", New Object() {APIKey, EmployeeCode, EmployeeName, CardNumber, GroupId, CompanyCode, SerialNumber, UserName, UserPassword}, Me.AddEmployeeByCompanyShortNameOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises AddEmployeeByCompanyShortNameCompleted with the response array when a handler is
        ''' attached.
        ''' </summary>
        Private Sub OnAddEmployeeByCompanyShortNameOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddEmployeeByCompanyShortNameCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AddEmployeeByCompanyShortNameCompleted(Me, New AddEmployeeByCompanyShortNameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' CommandId is a String here and, unlike in AddEmployee, is also part of the request, so
        ''' the caller's value is sent and then replaced with results(1).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DeleteUser", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteUser(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByRef CommandId As String) As String
            Dim results() As Object = Me.Invoke("DeleteUser", New Object() {APIKey, EmployeeCode, SerialNumber, UserName, UserPassword, CommandId})
            CommandId = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The async forms take CommandId by value; the updated id is available only from
        ''' DeleteUserCompletedEventArgs.CommandId.
        ''' </summary>
        Public Overloads Sub DeleteUserAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandId As String)
            Me.DeleteUserAsync(APIKey, EmployeeCode, SerialNumber, UserName, UserPassword, CommandId, Nothing)
        End Sub
        
        ''' <summary>
        ''' Includes CommandId in the request array, matching the blocking call.
        ''' </summary>
        Public Overloads Sub DeleteUserAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandId As String, ByVal userState As Object)
            If (Me.DeleteUserOperationCompleted Is Nothing) Then
                Me.DeleteUserOperationCompleted = AddressOf Me.OnDeleteUserOperationCompleted
            End If
            Me.InvokeAsync("DeleteUser", New Object() {APIKey, EmployeeCode, SerialNumber, UserName, UserPassword, CommandId}, Me.DeleteUserOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises DeleteUserCompleted; the id reaches handlers as a String in the event args.
        ''' </summary>
        Private Sub OnDeleteUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.DeleteUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DeleteUserCompleted(Me, New DeleteUserCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' strDataList is sent and returned. After a successful query results(1) holds the
        ''' tab-separated log lines and results(0) the count message.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetTransactionsLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTransactionsLog(ByVal FromDateTime As String, ByVal ToDateTime As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByRef strDataList As String) As String
            Dim results() As Object = Me.Invoke("GetTransactionsLog", New Object() {FromDateTime, ToDateTime, SerialNumber, UserName, UserPassword, strDataList})
            strDataList = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The data list is passed by value here; the returned lines are read from
        ''' GetTransactionsLogCompletedEventArgs.strDataList.
        ''' </summary>
        Public Overloads Sub GetTransactionsLogAsync(ByVal FromDateTime As String, ByVal ToDateTime As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal strDataList As String)
            Me.GetTransactionsLogAsync(FromDateTime, ToDateTime, SerialNumber, UserName, UserPassword, strDataList, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the log query without blocking and uses the same lazily created callback as the
        ''' other operations.
        ''' </summary>
        Public Overloads Sub GetTransactionsLogAsync(ByVal FromDateTime As String, ByVal ToDateTime As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal strDataList As String, ByVal userState As Object)
            If (Me.GetTransactionsLogOperationCompleted Is Nothing) Then
                Me.GetTransactionsLogOperationCompleted = AddressOf Me.OnGetTransactionsLogOperationCompleted
            End If
            Me.InvokeAsync("GetTransactionsLog", New Object() {FromDateTime, ToDateTime, SerialNumber, UserName, UserPassword, strDataList}, Me.GetTransactionsLogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetTransactionsLogCompleted with both the count text and the log lines.
        ''' </summary>
        Private Sub OnGetTransactionsLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetTransactionsLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetTransactionsLogCompleted(Me, New GetTransactionsLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' IsBlock is sent as a Boolean in fifth position, and CommandId is sent and returned as a
        ''' String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/BlockUnblockUser", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BlockUnblockUser(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal SerialNumber As String, ByVal IsBlock As Boolean, ByVal UserName As String, ByVal UserPassword As String, ByRef CommandId As String) As String
            Dim results() As Object = Me.Invoke("BlockUnblockUser", New Object() {APIKey, EmployeeCode, EmployeeName, SerialNumber, IsBlock, UserName, UserPassword, CommandId})
            CommandId = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub BlockUnblockUserAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal SerialNumber As String, ByVal IsBlock As Boolean, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandId As String)
            Me.BlockUnblockUserAsync(APIKey, EmployeeCode, EmployeeName, SerialNumber, IsBlock, UserName, UserPassword, CommandId, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the same eight values as the blocking call.
        ''' </summary>
        Public Overloads Sub BlockUnblockUserAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal EmployeeName As String, ByVal SerialNumber As String, ByVal IsBlock As Boolean, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandId As String, ByVal userState As Object)
            If (Me.BlockUnblockUserOperationCompleted Is Nothing) Then
                Me.BlockUnblockUserOperationCompleted = AddressOf Me.OnBlockUnblockUserOperationCompleted
            End If
            Me.InvokeAsync("BlockUnblockUser", New Object() {APIKey, EmployeeCode, EmployeeName, SerialNumber, IsBlock, UserName, UserPassword, CommandId}, Me.BlockUnblockUserOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises BlockUnblockUserCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnBlockUnblockUserOperationCompleted(ByVal arg As Object)
            If (Not (Me.BlockUnblockUserCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent BlockUnblockUserCompleted(Me, New BlockUnblockUserCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Here CommandId is both the lookup key and a returned value, typed as a nullable integer.
        ''' A Nothing value is sent as an element marked nil because of IsNullable.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetCommandStatus", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCommandStatus(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef CommandId As System.Nullable(Of Integer), ByVal UserName As String, ByVal UserPassword As String) As String
            Dim results() As Object = Me.Invoke("GetCommandStatus", New Object() {CommandId, UserName, UserPassword})
            CommandId = CType(results(1),System.Nullable(Of Integer))
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The id is passed by value; the returned id comes back in
        ''' GetCommandStatusCompletedEventArgs.CommandId.
        ''' </summary>
        Public Overloads Sub GetCommandStatusAsync(ByVal CommandId As System.Nullable(Of Integer), ByVal UserName As String, ByVal UserPassword As String)
            Me.GetCommandStatusAsync(CommandId, UserName, UserPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the status lookup, creating this operation's callback on first use.
        ''' </summary>
        Public Overloads Sub GetCommandStatusAsync(ByVal CommandId As System.Nullable(Of Integer), ByVal UserName As String, ByVal UserPassword As String, ByVal userState As Object)
            If (Me.GetCommandStatusOperationCompleted Is Nothing) Then
                Me.GetCommandStatusOperationCompleted = AddressOf Me.OnGetCommandStatusOperationCompleted
            End If
            Me.InvokeAsync("GetCommandStatus", New Object() {CommandId, UserName, UserPassword}, Me.GetCommandStatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetCommandStatusCompleted; its Result is the status text or a message such as
        ''' "Command Id Not Exists".
        ''' </summary>
        Private Sub OnGetCommandStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetCommandStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetCommandStatusCompleted(Me, New GetCommandStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The JSON text is sent as a plain string. CommandIds is sent and comes back as the
        ''' comma-terminated list of queued ids.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AddMultipleEmployees", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddMultipleEmployees(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByRef CommandIds As String) As String
            Dim results() As Object = Me.Invoke("AddMultipleEmployees", New Object() {APIKey, EmployeesDataInJsonFormat, SerialNumber, UserName, UserPassword, CommandIds})
            CommandIds = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub AddMultipleEmployeesAsync(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandIds As String)
            Me.AddMultipleEmployeesAsync(APIKey, EmployeesDataInJsonFormat, SerialNumber, UserName, UserPassword, CommandIds, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the JSON and the current CommandIds value; the server clears that value before
        ''' filling it.
        ''' </summary>
        Public Overloads Sub AddMultipleEmployeesAsync(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandIds As String, ByVal userState As Object)
            If (Me.AddMultipleEmployeesOperationCompleted Is Nothing) Then
                Me.AddMultipleEmployeesOperationCompleted = AddressOf Me.OnAddMultipleEmployeesOperationCompleted
            End If
            Me.InvokeAsync("AddMultipleEmployees", New Object() {APIKey, EmployeesDataInJsonFormat, SerialNumber, UserName, UserPassword, CommandIds}, Me.AddMultipleEmployeesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises AddMultipleEmployeesCompleted with the id list and status text.
        ''' </summary>
        Private Sub OnAddMultipleEmployeesOperationCompleted(ByVal arg As Object)
            If (Not (Me.AddMultipleEmployeesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AddMultipleEmployeesCompleted(Me, New AddMultipleEmployeesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same parameter layout as AddMultipleEmployees; the returned CommandIds lists the delete
        ''' commands.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/DeleteMultipleEmployees", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeleteMultipleEmployees(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByRef CommandIds As String) As String
            Dim results() As Object = Me.Invoke("DeleteMultipleEmployees", New Object() {APIKey, EmployeesDataInJsonFormat, SerialNumber, UserName, UserPassword, CommandIds})
            CommandIds = CType(results(1),String)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub DeleteMultipleEmployeesAsync(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandIds As String)
            Me.DeleteMultipleEmployeesAsync(APIKey, EmployeesDataInJsonFormat, SerialNumber, UserName, UserPassword, CommandIds, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the bulk delete asynchronously with its own callback field.
        ''' </summary>
        Public Overloads Sub DeleteMultipleEmployeesAsync(ByVal APIKey As String, ByVal EmployeesDataInJsonFormat As String, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal CommandIds As String, ByVal userState As Object)
            If (Me.DeleteMultipleEmployeesOperationCompleted Is Nothing) Then
                Me.DeleteMultipleEmployeesOperationCompleted = AddressOf Me.OnDeleteMultipleEmployeesOperationCompleted
            End If
            Me.InvokeAsync("DeleteMultipleEmployees", New Object() {APIKey, EmployeesDataInJsonFormat, SerialNumber, UserName, UserPassword, CommandIds}, Me.DeleteMultipleEmployeesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises DeleteMultipleEmployeesCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnDeleteMultipleEmployeesOperationCompleted(ByVal arg As Object)
            If (Not (Me.DeleteMultipleEmployeesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DeleteMultipleEmployeesCompleted(Me, New DeleteMultipleEmployeesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' FingerIndexNumber and isOverWrite are sent as an integer and a Boolean. CommandId is
        ''' output only, as in AddEmployee.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EnrollUserFP", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnrollUserFP(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal FingerIndexNumber As Integer, ByVal isOverWrite As Boolean, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef CommandId As System.Nullable(Of Integer)) As String
            Dim results() As Object = Me.Invoke("EnrollUserFP", New Object() {APIKey, EmployeeCode, FingerIndexNumber, isOverWrite, SerialNumber, UserName, UserPassword})
            CommandId = CType(results(1),System.Nullable(Of Integer))
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub EnrollUserFPAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal FingerIndexNumber As Integer, ByVal isOverWrite As Boolean, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String)
            Me.EnrollUserFPAsync(APIKey, EmployeeCode, FingerIndexNumber, isOverWrite, SerialNumber, UserName, UserPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the same seven values as the blocking call.
        ''' </summary>
        Public Overloads Sub EnrollUserFPAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal FingerIndexNumber As Integer, ByVal isOverWrite As Boolean, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal userState As Object)
            If (Me.EnrollUserFPOperationCompleted Is Nothing) Then
                Me.EnrollUserFPOperationCompleted = AddressOf Me.OnEnrollUserFPOperationCompleted
            End If
            Me.InvokeAsync("EnrollUserFP", New Object() {APIKey, EmployeeCode, FingerIndexNumber, isOverWrite, SerialNumber, UserName, UserPassword}, Me.EnrollUserFPOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises EnrollUserFPCompleted with the new command id.
        ''' </summary>
        Private Sub OnEnrollUserFPOperationCompleted(ByVal arg As Object)
            If (Not (Me.EnrollUserFPCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnrollUserFPCompleted(Me, New EnrollUserFPCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Six request values with no finger index; CommandId is output only.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EnrollUserFace", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function EnrollUserFace(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal isOverWrite As Boolean, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByRef CommandId As System.Nullable(Of Integer)) As String
            Dim results() As Object = Me.Invoke("EnrollUserFace", New Object() {APIKey, EmployeeCode, isOverWrite, SerialNumber, UserName, UserPassword})
            CommandId = CType(results(1),System.Nullable(Of Integer))
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards with a Nothing userState.
        ''' </summary>
        Public Overloads Sub EnrollUserFaceAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal isOverWrite As Boolean, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String)
            Me.EnrollUserFaceAsync(APIKey, EmployeeCode, isOverWrite, SerialNumber, UserName, UserPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the face enrolment asynchronously.
        ''' </summary>
        Public Overloads Sub EnrollUserFaceAsync(ByVal APIKey As String, ByVal EmployeeCode As String, ByVal isOverWrite As Boolean, ByVal SerialNumber As String, ByVal UserName As String, ByVal UserPassword As String, ByVal userState As Object)
            If (Me.EnrollUserFaceOperationCompleted Is Nothing) Then
                Me.EnrollUserFaceOperationCompleted = AddressOf Me.OnEnrollUserFaceOperationCompleted
            End If
            Me.InvokeAsync("EnrollUserFace", New Object() {APIKey, EmployeeCode, isOverWrite, SerialNumber, UserName, UserPassword}, Me.EnrollUserFaceOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises EnrollUserFaceCompleted when a handler is attached.
        ''' </summary>
        Private Sub OnEnrollUserFaceOperationCompleted(ByVal arg As Object)
            If (Not (Me.EnrollUserFaceCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent EnrollUserFaceCompleted(Me, New EnrollUserFaceCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels a pending async call matched by userState. Its completed event then reports
        ''' Cancelled, and the result getters throw.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws for a relative or malformed address, so such a setting makes the
            ' constructor or the Url setter raise.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Handler signature for AddEmployeeCompleted; sender is the proxy that ran the call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub AddEmployeeCompletedEventHandler(ByVal sender As Object, ByVal e As AddEmployeeCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AddEmployeeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw response array: index 0 holds the return string, index 1 the ByRef output.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only the proxy in this assembly builds these args. Error, cancel state and
        ''' userState go to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary throws when the call failed or was cancelled. Check Error or
        ''' Cancelled first when an exception is unwanted.
        ''' </summary>
        Public ReadOnly Property CommandId() As System.Nullable(Of Integer)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Nullable(Of Integer))
            End Get
        End Property
        
        ''' <summary>
        ''' The service's status text; the same throw rule applies.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for AddEmployeeByCompanyShortNameCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub AddEmployeeByCompanyShortNameCompletedEventHandler(ByVal sender As Object, ByVal e As AddEmployeeByCompanyShortNameCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AddEmployeeByCompanyShortNameCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the status text at index 0 and the nullable command id at index 1.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The id of the last command queued by the server, 0 on early returns.
        ''' </summary>
        Public ReadOnly Property CommandId() As System.Nullable(Of Integer)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Nullable(Of Integer))
            End Get
        End Property
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for DeleteUserCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub DeleteUserCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteUserCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DeleteUserCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Returned as a String because the server declares this parameter as String.
        ''' </summary>
        Public ReadOnly Property CommandId() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for GetTransactionsLogCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub GetTransactionsLogCompletedEventHandler(ByVal sender As Object, ByVal e As GetTransactionsLogCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetTransactionsLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The tab-separated log lines, one per punch. When no rows were found the server returns
        ''' the value it was sent.
        ''' </summary>
        Public ReadOnly Property strDataList() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        ''' <summary>
        ''' "Logs Count:" plus a number on success, otherwise an error text or an empty string.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for BlockUnblockUserCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub BlockUnblockUserCompletedEventHandler(ByVal sender As Object, ByVal e As BlockUnblockUserCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class BlockUnblockUserCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The master device's command id, as a String.
        ''' </summary>
        Public ReadOnly Property CommandId() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for GetCommandStatusCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub GetCommandStatusCompletedEventHandler(ByVal sender As Object, ByVal e As GetCommandStatusCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetCommandStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The id echoed back by the server after the lookup, typed as a nullable integer.
        ''' </summary>
        Public ReadOnly Property CommandId() As System.Nullable(Of Integer)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Nullable(Of Integer))
            End Get
        End Property
        
        ''' <summary>
        ''' The stored status text or a message such as "failure".
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for AddMultipleEmployeesCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub AddMultipleEmployeesCompletedEventHandler(ByVal sender As Object, ByVal e As AddMultipleEmployeesCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class AddMultipleEmployeesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Comma-terminated list of every queued id, for example "15,16,".
        ''' </summary>
        Public ReadOnly Property CommandIds() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for DeleteMultipleEmployeesCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub DeleteMultipleEmployeesCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteMultipleEmployeesCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DeleteMultipleEmployeesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Ids of the queued delete commands, each followed by a comma.
        ''' </summary>
        Public ReadOnly Property CommandIds() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for EnrollUserFPCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub EnrollUserFPCompletedEventHandler(ByVal sender As Object, ByVal e As EnrollUserFPCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class EnrollUserFPCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Id of the single enrol command, 0 when none was queued.
        ''' </summary>
        Public ReadOnly Property CommandId() As System.Nullable(Of Integer)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Nullable(Of Integer))
            End Get
        End Property
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for EnrollUserFaceCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929")>  _
    Public Delegate Sub EnrollUserFaceCompletedEventHandler(ByVal sender As Object, ByVal e As EnrollUserFaceCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class EnrollUserFaceCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Id of the face enrol command, 0 when none was queued.
        ''' </summary>
        Public ReadOnly Property CommandId() As System.Nullable(Of Integer)
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),System.Nullable(Of Integer))
            End Get
        End Property
        
        ''' <summary>
        ''' "success", "failure", "Error" or an authorisation message from the server.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
