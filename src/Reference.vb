' Client proxy for a SOAP web service with five operations, Add, Subtract, Bigger, Smaller and
' EqualTo, each taking two strings. Every operation has a blocking form that calls Invoke and
' unpacks element 0 of the reply. Each also has an Async form that calls InvokeAsync with a
' callback created on first use; that callback wraps the completion data in an operation-specific
' event-args object and raises the matching Completed event. The event-args classes expose Result,
' which rethrows a failure or cancellation before reading the reply. The proxy also records
' whether UseDefaultCredentials was chosen explicitly, so that moving the endpoint off a local
' address can switch default credentials off only when they were turned on automatically.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


''' <summary>
''' The binding attribute ties the proxy to the SOAP binding named HugeIntegerSoap, and the base
''' class supplies the Invoke, InvokeAsync and CancelAsync plumbing that every operation here routes
''' through.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="HugeIntegerSoap", [Namespace]:="http://www.brirador.com/")>  _
Public Class HugeInteger
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Completion callbacks, one per operation, each created on that operation's first Async call
    ''' and reused afterwards. Each one points at the matching On...OperationCompleted method.
    ''' </summary>
    Private AddOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SubtractOperationCompleted As System.Threading.SendOrPostCallback
    
    Private BiggerOperationCompleted As System.Threading.SendOrPostCallback
    
    Private SmallerOperationCompleted As System.Threading.SendOrPostCallback
    
    Private EqualToOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' True once the credential setting counts as decided, either by the caller or by the
    ''' constructor for a non-local endpoint. While it is false, the Url setter may switch default
    ''' credentials off.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    Public Sub New()
        MyBase.New
        ' The endpoint comes from application settings and is assigned through the shadowing Url
        ' setter below, not straight to the base property.
        Me.Url = Global.HugeIntegerForWindows.com.brirador.test.My.MySettings.Default.HugeIntegerForWindows_com_brirador_test_HugeInteger
        ' Only a localhost endpoint on port 1024 or above gets default credentials automatically.
        ' For example, localhost on port 8080 qualifies, but localhost on the default HTTP port 80
        ' does not.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            ' This goes through the shadowing setter, which sets the explicit flag to true. The
            ' next line must stay after it to reset the flag, or a later change to a remote
            ' Url would never switch credentials off.
            Me.UseDefaultCredentials = true
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' For any other endpoint the flag is set, so later Url changes never alter the
            ' credential setting.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    ''' <summary>
    ''' Shadows the base Url so that changing the endpoint can undo the automatic credential choice
    ''' made in the constructor.
    ''' </summary>
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            ' All three conditions must hold: the current endpoint is local, the caller has not
            ' set credentials, and the new endpoint is not local. Example: a proxy built on
            ' localhost port 8080 and then pointed at a remote host sees default credentials go
            ' from true to false. If the caller had set UseDefaultCredentials in between, they are
            ' left alone.
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' The base property is written directly because going through the shadowing
                ' property would mark the choice as explicit.
                MyBase.UseDefaultCredentials = false
            End If
            ' The check above must read MyBase.Url before this line replaces it.
            MyBase.Url = value
        End Set
    End Property
    
    ''' <summary>
    ''' Every assignment through this property, including the one in the constructor, marks the
    ''' choice as explicit.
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
    ''' Each Completed event is raised from that operation's completion callback. With no handler
    ''' attached, the result is dropped.
    ''' </summary>
    Public Event AddCompleted As AddCompletedEventHandler
    
    Public Event SubtractCompleted As SubtractCompletedEventHandler
    
    Public Event BiggerCompleted As BiggerCompletedEventHandler
    
    Public Event SmallerCompleted As SmallerCompletedEventHandler
    
    Public Event EqualToCompleted As EqualToCompletedEventHandler
    
    ''' <summary>
    ''' Document/literal wrapped style means the request body is one element named after the
    ''' operation, holding first and second as child elements in the service namespace.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.brirador.com/Add", RequestNamespace:="http://www.brirador.com/", ResponseNamespace:="http://www.brirador.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Add(ByVal first As String, ByVal second As String) As String
        ' Invoke blocks until the reply arrives and throws on a SOAP fault or transport error. The
        ' order of the argument array must match the operation's parameter order.
        Dim results() As Object = Me.Invoke("Add", New Object() {first, second})
        ' Index 0 of the reply array holds the operation's return value.
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Passes Nothing as user state, so completion handlers see Nothing in UserState for calls made
    ''' this way.
    ''' </summary>
    Public Overloads Sub AddAsync(ByVal first As String, ByVal second As String)
        Me.AddAsync(first, second, Nothing)
    End Sub
    
    Public Overloads Sub AddAsync(ByVal first As String, ByVal second As String, ByVal userState As Object)
        ' Creating the delegate lazily means one instance serves every Add call made on this
        ' proxy.
        If (Me.AddOperationCompleted Is Nothing) Then
            Me.AddOperationCompleted = AddressOf Me.OnAddOperationCompleted
        End If
        ' Returns at once. The completion later reaches OnAddOperationCompleted through the
        ' synchronization context that was current when the call started, so a Windows Forms
        ' caller receives it on its UI thread.
        Me.InvokeAsync("Add", New Object() {first, second}, Me.AddOperationCompleted, userState)
    End Sub
    
    Private Sub OnAddOperationCompleted(ByVal arg As Object)
        ' AddCompletedEvent is the hidden backing delegate of the AddCompleted event. Testing it
        ' avoids building event args when no handler is attached.
        If (Not (Me.AddCompletedEvent) Is Nothing) Then
            ' The argument arrives as Object because of the callback signature. Its Results,
            ' Error, Cancelled and UserState are forwarded unchanged.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent AddCompleted(Me, New AddCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same wire shape and Invoke/InvokeAsync pattern as Add, again with a string reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.brirador.com/Subtract", RequestNamespace:="http://www.brirador.com/", ResponseNamespace:="http://www.brirador.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Subtract(ByVal first As String, ByVal second As String) As String
        Dim results() As Object = Me.Invoke("Subtract", New Object() {first, second})
        Return CType(results(0),String)
    End Function
    
    Public Overloads Sub SubtractAsync(ByVal first As String, ByVal second As String)
        Me.SubtractAsync(first, second, Nothing)
    End Sub
    
    Public Overloads Sub SubtractAsync(ByVal first As String, ByVal second As String, ByVal userState As Object)
        If (Me.SubtractOperationCompleted Is Nothing) Then
            Me.SubtractOperationCompleted = AddressOf Me.OnSubtractOperationCompleted
        End If
        ' The completion goes to OnSubtractOperationCompleted, which raises SubtractCompleted.
        Me.InvokeAsync("Subtract", New Object() {first, second}, Me.SubtractOperationCompleted, userState)
    End Sub
    
    Private Sub OnSubtractOperationCompleted(ByVal arg As Object)
        ' SubtractCompletedEvent is the backing delegate of SubtractCompleted; it is Nothing while
        ' no handler is attached.
        If (Not (Me.SubtractCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SubtractCompleted(Me, New SubtractCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The comparison operations follow the same pattern as Add, except that the reply is a
    ''' Boolean.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.brirador.com/Bigger", RequestNamespace:="http://www.brirador.com/", ResponseNamespace:="http://www.brirador.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Bigger(ByVal first As String, ByVal second As String) As Boolean
        ' Returns the service's Boolean reply, which CType converts from Object.
        Dim results() As Object = Me.Invoke("Bigger", New Object() {first, second})
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub BiggerAsync(ByVal first As String, ByVal second As String)
        Me.BiggerAsync(first, second, Nothing)
    End Sub
    
    Public Overloads Sub BiggerAsync(ByVal first As String, ByVal second As String, ByVal userState As Object)
        If (Me.BiggerOperationCompleted Is Nothing) Then
            Me.BiggerOperationCompleted = AddressOf Me.OnBiggerOperationCompleted
        End If
        ' The completion is reported through BiggerCompleted, whose Result is a Boolean.
        Me.InvokeAsync("Bigger", New Object() {first, second}, Me.BiggerOperationCompleted, userState)
    End Sub
    
    Private Sub OnBiggerOperationCompleted(ByVal arg As Object)
        ' Handlers are only invoked if at least one is attached to BiggerCompleted.
        If (Not (Me.BiggerCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent BiggerCompleted(Me, New BiggerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same shape as Bigger, with its own SOAP action and a Boolean reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.brirador.com/Smaller", RequestNamespace:="http://www.brirador.com/", ResponseNamespace:="http://www.brirador.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function Smaller(ByVal first As String, ByVal second As String) As Boolean
        Dim results() As Object = Me.Invoke("Smaller", New Object() {first, second})
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub SmallerAsync(ByVal first As String, ByVal second As String)
        Me.SmallerAsync(first, second, Nothing)
    End Sub
    
    Public Overloads Sub SmallerAsync(ByVal first As String, ByVal second As String, ByVal userState As Object)
        If (Me.SmallerOperationCompleted Is Nothing) Then
            Me.SmallerOperationCompleted = AddressOf Me.OnSmallerOperationCompleted
        End If
        ' The completion goes to OnSmallerOperationCompleted, which raises SmallerCompleted.
        Me.InvokeAsync("Smaller", New Object() {first, second}, Me.SmallerOperationCompleted, userState)
    End Sub
    
    Private Sub OnSmallerOperationCompleted(ByVal arg As Object)
        If (Not (Me.SmallerCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent SmallerCompleted(Me, New SmallerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same shape as Bigger, with its own SOAP action and a Boolean reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.brirador.com/EqualTo", RequestNamespace:="http://www.brirador.com/", ResponseNamespace:="http://www.brirador.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function EqualTo(ByVal first As String, ByVal second As String) As Boolean
        Dim results() As Object = Me.Invoke("EqualTo", New Object() {first, second})
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub EqualToAsync(ByVal first As String, ByVal second As String)
        Me.EqualToAsync(first, second, Nothing)
    End Sub
    
    Public Overloads Sub EqualToAsync(ByVal first As String, ByVal second As String, ByVal userState As Object)
        If (Me.EqualToOperationCompleted Is Nothing) Then
            Me.EqualToOperationCompleted = AddressOf Me.OnEqualToOperationCompleted
        End If
        ' The completion goes to OnEqualToOperationCompleted, which raises EqualToCompleted.
        Me.InvokeAsync("EqualTo", New Object() {first, second}, Me.EqualToOperationCompleted, userState)
    End Sub
    
    Private Sub OnEqualToOperationCompleted(ByVal arg As Object)
        If (Not (Me.EqualToCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent EqualToCompleted(Me, New EqualToCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Cancels the pending Async call that was started with this same userState object. Its
    ''' Completed event then reports Cancelled as true, and reading Result throws.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
    
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A non-empty string that is not an absolute URI makes the Uri constructor throw. A bad
        ' settings value therefore fails in the proxy constructor or in the Url setter.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

''' <summary>
''' Carries the outcome of an asynchronous Add call to AddCompleted handlers. Error, Cancelled and
''' UserState come from the base class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class AddCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' The raw reply array taken from InvokeCompletedEventArgs; only index 0 is read.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend, so only code in this assembly can build one; in the shown code only
    ''' OnAddOperationCompleted does.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' Throws when the call failed, wrapping Error, or was cancelled. This way results(0)
            ' is only read for a completed reply.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

''' <summary>
''' Same as AddCompletedEventArgs, for SubtractCompleted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SubtractCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As String
        Get
            ' Rethrows the call's failure or cancellation before the reply is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

''' <summary>
''' Same as AddCompletedEventArgs, but Result converts the reply to Boolean.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class BiggerCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Boolean
        Get
            ' Rethrows the call's failure or cancellation before the reply is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Same as BiggerCompletedEventArgs, for SmallerCompleted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class SmallerCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Boolean
        Get
            ' Rethrows the call's failure or cancellation before the reply is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Same as BiggerCompletedEventArgs, for EqualToCompleted.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class EqualToCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    Public ReadOnly Property Result() As Boolean
        Get
            ' Rethrows the call's failure or cancellation before the reply is read.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

''' <summary>
''' Handler signatures for the five Completed events; sender is the proxy instance that raised the
''' event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378")>  _
Public Delegate Sub AddCompletedEventHandler(ByVal sender As Object, ByVal e As AddCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378")>  _
Public Delegate Sub SubtractCompletedEventHandler(ByVal sender As Object, ByVal e As SubtractCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378")>  _
Public Delegate Sub BiggerCompletedEventHandler(ByVal sender As Object, ByVal e As BiggerCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378")>  _
Public Delegate Sub SmallerCompletedEventHandler(ByVal sender As Object, ByVal e As SmallerCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1378")>  _
Public Delegate Sub EqualToCompletedEventHandler(ByVal sender As Object, ByVal e As EqualToCompletedEventArgs)
