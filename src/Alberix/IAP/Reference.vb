' Wraps a SOAP web service with four operations, SS, RL, VL and UL, each callable synchronously or
' asynchronously through the base class's Invoke and InvokeAsync. RL, VL and UL each take one
' argument object (RLArgs, VLArgs or ULArgs) that XmlSerializer writes into the tempuri namespace,
' while SS takes none. Each result comes back as an Object array whose first element is cast to
' the declared return type. Asynchronous calls finish in a private callback per operation, which
' wraps the outcome in an operation-specific event args class and raises the matching Completed
' event. The endpoint is read from application settings at construction. The Url and
' UseDefaultCredentials properties share a flag so that default credentials stay on only while the
' endpoint is a local server and no caller has chosen otherwise.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace Alberix.IAP
    ''' <summary>
    ''' The binding attribute ties this proxy to the IAPServiceSoap binding in the tempuri
    ''' namespace, and every method attribute below uses that same namespace for its request and
    ''' response.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="IAPServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class IAPService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks, one per operation. Each is created on the first asynchronous call
        ''' of its operation and reused for every later one.
        ''' </summary>
        Private SSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private VLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ULOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once credentials count as deliberately chosen: after any use of the
        ''' UseDefaultCredentials setter, or from construction when the endpoint is not local. While
        ''' False, the Url setter may switch default credentials off when moving from a local to a
        ''' remote endpoint.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            ' Order matters here: the URL is assigned first so the local check below sees the
            ' configured endpoint.
            MyBase.New
            ' With the built-in default setting, localhost on port 58083, the check below is True
            ' and default credentials get enabled.
            Me.Url = Global.Alberix.IAP.My.MySettings.Default.Alberix_IAP_Alberix_IAP_IAPService
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowing setter, which marks the choice as explicit, so
                ' the next line must reset the flag. Without the reset, a later move to a remote
                ' URL would keep default credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint is treated as already decided, and nothing in this class
                ' sets the flag back to False afterwards, so the Url setter never touches
                ' credentials on this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can also revoke default credentials
        ''' that were granted automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, credentials were
                ' enabled only automatically, and the new URL is not local. Moving from
                ' localhost:58083 to a remote host turns default credentials off, while moving
                ' between two local ports leaves them on. MyBase.Url is read here before it is
                ' overwritten below.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, bypassing the shadowing setter, so this
                    ' automatic change is not recorded as an explicit choice.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that a caller picked a value. After any
        ''' assignment here, the Url setter leaves credentials alone.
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
        
        '''<remarks/>
        Public Event SSCompleted As SSCompletedEventHandler
        
        '''<remarks/>
        Public Event RLCompleted As RLCompletedEventHandler
        
        '''<remarks/>
        Public Event VLCompleted As VLCompletedEventHandler
        
        '''<remarks/>
        Public Event ULCompleted As ULCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SS", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SS() As Boolean
            ' New Object(-1) {} is a zero-length argument array because SS takes no parameters.
            ' Invoke blocks until the reply arrives and throws on a SOAP fault or transport error,
            ' so in those cases nothing is returned.
            Dim results() As Object = Me.Invoke("SS", New Object(-1) {})
            ' The wrapped response carries a single return value, read from element 0.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SSAsync()
            ' Passes Nothing as the user state. Use the other overload to tag the call so its
            ' completion can be told apart or passed to CancelAsync.
            Me.SSAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SSAsync(ByVal userState As Object)
            ' The callback delegate is created lazily and cached in the field, so every call
            ' reuses the same instance.
            If (Me.SSOperationCompleted Is Nothing) Then
                Me.SSOperationCompleted = AddressOf Me.OnSSOperationCompleted
            End If
            ' Returns at once. When the call ends, whether it succeeded, failed or was cancelled,
            ' the base class calls the cached callback with an InvokeCompletedEventArgs that
            ' carries userState back.
            Me.InvokeAsync("SS", New Object(-1) {}, Me.SSOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs for each finished SS call. If no handler is attached to SSCompleted, the outcome,
        ''' including any error, is silently discarded.
        ''' </summary>
        Private Sub OnSSOperationCompleted(ByVal arg As Object)
            ' SSCompletedEvent is the event's hidden backing delegate, Nothing while no handler is
            ' subscribed.
            If (Not (Me.SSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Copies results, error, cancel flag and user state into an SSCompletedEventArgs,
                ' whose Result property rethrows the error instead of returning a value.
                RaiseEvent SSCompleted(Me, New SSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RL", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RL(ByVal args As RLArgs) As String()
            ' The RLArgs object is the only wrapped parameter, serialized under the element name
            ' args.
            Dim results() As Object = Me.Invoke("RL", New Object() {args})
            ' Element 0 holds the string array. The cast passes Nothing through, so callers should
            ' handle Nothing as well as an empty array.
            Return CType(results(0),String())
        End Function
        
        '''<remarks/>
        Public Overloads Sub RLAsync(ByVal args As RLArgs)
            Me.RLAsync(args, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RLAsync(ByVal args As RLArgs, ByVal userState As Object)
            ' Same lazy caching as SSAsync, with a separate callback field so RL completions raise
            ' only RLCompleted.
            If (Me.RLOperationCompleted Is Nothing) Then
                Me.RLOperationCompleted = AddressOf Me.OnRLOperationCompleted
            End If
            Me.InvokeAsync("RL", New Object() {args}, Me.RLOperationCompleted, userState)
        End Sub
        
        Private Sub OnRLOperationCompleted(ByVal arg As Object)
            If (Not (Me.RLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The string array reaches handlers through RLCompletedEventArgs.Result, which
                ' throws instead when Error is set or the call was cancelled.
                RaiseEvent RLCompleted(Me, New RLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/VL", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function VL(ByVal args As VLArgs) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("VL", New Object() {args})
            ' The DataSet is rebuilt on the client from the schema and data in the response, so it
            ' is a new object, separate from any server-side instance.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub VLAsync(ByVal args As VLArgs)
            Me.VLAsync(args, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub VLAsync(ByVal args As VLArgs, ByVal userState As Object)
            If (Me.VLOperationCompleted Is Nothing) Then
                Me.VLOperationCompleted = AddressOf Me.OnVLOperationCompleted
            End If
            ' Each pending call passes its own userState. That state comes back in VLCompleted and
            ' identifies the call for CancelAsync.
            Me.InvokeAsync("VL", New Object() {args}, Me.VLOperationCompleted, userState)
        End Sub
        
        Private Sub OnVLOperationCompleted(ByVal arg As Object)
            If (Not (Me.VLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' No handler means the DataSet or error from this call is dropped.
                RaiseEvent VLCompleted(Me, New VLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UL", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UL(ByVal args As ULArgs) As System.Data.DataSet
            ' Same request shape as VL but with a ULArgs argument, and the returned DataSet is
            ' likewise deserialized from the response.
            Dim results() As Object = Me.Invoke("UL", New Object() {args})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ULAsync(ByVal args As ULArgs)
            Me.ULAsync(args, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ULAsync(ByVal args As ULArgs, ByVal userState As Object)
            If (Me.ULOperationCompleted Is Nothing) Then
                Me.ULOperationCompleted = AddressOf Me.OnULOperationCompleted
            End If
            Me.InvokeAsync("UL", New Object() {args}, Me.ULOperationCompleted, userState)
        End Sub
        
        Private Sub OnULOperationCompleted(ByVal arg As Object)
            If (Not (Me.ULCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers should check Cancelled and Error before reading Result, since Result
                ' throws in both cases.
                RaiseEvent ULCompleted(Me, New ULCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Exposes the base cancellation. The pending call whose userState matches is
            ' abandoned, and its Completed event, if handled, reports Cancelled as True, so
            ' reading Result there throws.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A URL counts as local only when its host is the text localhost, in any letter case, and
        ''' its port is 1024 or higher. For example, localhost on port 58083 gives True, localhost
        ''' on port 80 gives False, and a numeric loopback address gives False because only the host
        ''' name text is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' A missing URL is reported as not local rather than parsed.
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, and that
            ' exception would surface from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port is either the explicit port or the scheme's default, so an http URL without a
            ' port uses 80 and fails this test.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class RLArgs
        
        ''' <summary>
        ''' Request body for RL. Its public properties become XML elements of the same names, and
        ''' the two Integer members are always written, as 0 when left unset.
        ''' </summary>
        Private companyField As String
        
        Private contributorIDField As Integer
        
        Private assemblyField As String
        
        Private keyField As String
        
        Private maxMachinesField As Integer
        
        '''<remarks/>
        Public Property Company() As String
            Get
                Return Me.companyField
            End Get
            Set
                Me.companyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ContributorID() As Integer
            Get
                Return Me.contributorIDField
            End Get
            Set
                Me.contributorIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Assembly() As String
            Get
                Return Me.assemblyField
            End Get
            Set
                Me.assemblyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Key() As String
            Get
                Return Me.keyField
            End Get
            Set
                Me.keyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MaxMachines() As Integer
            Get
                Return Me.maxMachinesField
            End Get
            Set
                Me.maxMachinesField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ULArgs
        
        ''' <summary>
        ''' Request body for UL. Every member is a String, so any member left as Nothing is left out
        ''' of the request rather than sent as an empty element.
        ''' </summary>
        Private ASSEMBLYField As String
        
        Private RELEASE_KEYField As String
        
        Private FILTERField As String
        
        Private KEYField As String
        
        Private CPU_IDField As String
        
        Private DISK_SERIALField As String
        
        Private MAC_ADDRESSField As String
        
        '''<remarks/>
        Public Property ASSEMBLY() As String
            Get
                Return Me.ASSEMBLYField
            End Get
            Set
                Me.ASSEMBLYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RELEASE_KEY() As String
            Get
                Return Me.RELEASE_KEYField
            End Get
            Set
                Me.RELEASE_KEYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property FILTER() As String
            Get
                Return Me.FILTERField
            End Get
            Set
                Me.FILTERField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property KEY() As String
            Get
                Return Me.KEYField
            End Get
            Set
                Me.KEYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CPU_ID() As String
            Get
                Return Me.CPU_IDField
            End Get
            Set
                Me.CPU_IDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DISK_SERIAL() As String
            Get
                Return Me.DISK_SERIALField
            End Get
            Set
                Me.DISK_SERIALField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MAC_ADDRESS() As String
            Get
                Return Me.MAC_ADDRESSField
            End Get
            Set
                Me.MAC_ADDRESSField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.5420"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class VLArgs
        
        ''' <summary>
        ''' Request body for VL. It carries the key, assembly, company and contributor values also
        ''' found in RLArgs and the CPU, disk and MAC identifiers also found in ULArgs, plus a
        ''' version string, two Boolean mode switches and free-text machine info.
        ''' </summary>
        Private KEYField As String
        
        Private ASSEMBLYField As String
        
        Private COMPANYField As String
        
        Private CONTRIBUTORIDField As Integer
        
        Private CPU_IDField As String
        
        Private DISK_SERIALField As String
        
        Private MAC_ADDRESSField As String
        
        Private ASSEMBLY_VERSIONField As String
        
        ''' <summary>
        ''' The two mode flags are independent Booleans, always written and False when unset;
        ''' nothing here stops both from being True or both False.
        ''' </summary>
        Private IAP_MODE_LICENSEField As Boolean
        
        Private IAP_MODE_UPDATEField As Boolean
        
        Private MACHINE_INFOField As String
        
        '''<remarks/>
        Public Property KEY() As String
            Get
                Return Me.KEYField
            End Get
            Set
                Me.KEYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ASSEMBLY() As String
            Get
                Return Me.ASSEMBLYField
            End Get
            Set
                Me.ASSEMBLYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property COMPANY() As String
            Get
                Return Me.COMPANYField
            End Get
            Set
                Me.COMPANYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CONTRIBUTORID() As Integer
            Get
                Return Me.CONTRIBUTORIDField
            End Get
            Set
                Me.CONTRIBUTORIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CPU_ID() As String
            Get
                Return Me.CPU_IDField
            End Get
            Set
                Me.CPU_IDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DISK_SERIAL() As String
            Get
                Return Me.DISK_SERIALField
            End Get
            Set
                Me.DISK_SERIALField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MAC_ADDRESS() As String
            Get
                Return Me.MAC_ADDRESSField
            End Get
            Set
                Me.MAC_ADDRESSField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ASSEMBLY_VERSION() As String
            Get
                Return Me.ASSEMBLY_VERSIONField
            End Get
            Set
                Me.ASSEMBLY_VERSIONField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IAP_MODE_LICENSE() As Boolean
            Get
                Return Me.IAP_MODE_LICENSEField
            End Get
            Set
                Me.IAP_MODE_LICENSEField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IAP_MODE_UPDATE() As Boolean
            Get
                Return Me.IAP_MODE_UPDATEField
            End Get
            Set
                Me.IAP_MODE_UPDATEField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property MACHINE_INFO() As String
            Get
                Return Me.MACHINE_INFOField
            End Get
            Set
                Me.MACHINE_INFOField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub SSCompletedEventHandler(ByVal sender As Object, ByVal e As SSCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values taken from InvokeCompletedEventArgs; element 0 holds the operation's
        ''' result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Declared Friend, so within this assembly the completion callback is the only creator.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary throws when the call failed or was cancelled, and it
                ' must come first because element 0 holds no usable value in those cases.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub RLCompletedEventHandler(ByVal sender As Object, ByVal e As RLCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                ' Same guard as the SS result. On success, element 0 is cast back to the string
                ' array from RL.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub VLCompletedEventHandler(ByVal sender As Object, ByVal e As VLCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class VLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Throws for errors and cancellation. On success, the DataSet from VL is returned
                ' as the same instance on every read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")>  _
    Public Delegate Sub ULCompletedEventHandler(ByVal sender As Object, ByVal e As ULCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ULCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                ' Same rule as for VL: check Error and Cancelled first if the handler must not
                ' throw.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
End Namespace
