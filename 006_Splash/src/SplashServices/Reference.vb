Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ComponentModel

Namespace SplashServices
    
    ''' <summary>
    ''' Wire shape of the licence Store request. The namespace and Order must match the service's
    ''' schema.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="StoreRequestBody", [Namespace]:="http://services.vendor.example/")>  _
    Public Class StoreRequestBody
        
        ''' <summary>
        ''' Strings left as Nothing are omitted from the message rather than sent empty.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public strContact As String
        
        ''' <summary>
        ''' The Order values fix the element sequence as contact, creator, language, licence,
        ''' overwrite. Changing an Order number reorders the wire message even when the field
        ''' declarations stay in place.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public strCreator As String
        
        ''' <summary>
        ''' Third element. As with the other strings, a Nothing value drops the element instead of
        ''' sending an empty one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public strLanguage As String
        
        ''' <summary>
        ''' Fourth element, written just before the overwrite flag.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public strLicence As String
        
        ''' <summary>
        ''' Always sent, so False is an explicit value on the wire and never a missing one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public bolOverwrite As Boolean
        
        ''' <summary>
        ''' Leaves every string as Nothing and bolOverwrite as False. A body built this way
        ''' serialises to just one child element, bolOverwrite with the value false.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Me is needed on each assignment because every parameter has the same name as the field
        ''' it fills. Without it, each parameter would be assigned to itself.
        ''' </summary>
        Public Sub New(ByVal strContact As String, ByVal strCreator As String, ByVal strLanguage As String, ByVal strLicence As String, ByVal bolOverwrite As Boolean)
            MyBase.New
            Me.strContact = strContact
            Me.strCreator = strCreator
            Me.strLanguage = strLanguage
            Me.strLicence = strLicence
            Me.bolOverwrite = bolOverwrite
        End Sub
    End Class
    
    ''' <summary>
    ''' IsWrapped is false, so the SOAP body carries the Body member's element directly, with no
    ''' extra operation wrapper around it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetAllRequest
        
        ''' <summary>
        ''' The element name on the wire is GetAll, taken from this attribute rather than from the
        ''' type name. The data contract namespace on GetAllRequestBody governs only that element's
        ''' children.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAll", [Namespace]:="http://com.galbedex/", Order:=0)>  _
        Public Body As GetAllRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the reference it is given, so later changes to that body object show up in this
        ''' request.
        ''' </summary>
        Public Sub New(ByVal Body As GetAllRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Declares no data members, so the GetAll element is sent with no children.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAllRequestBody", [Namespace]:="http://services.vendor.example/")>  _
    Public Class GetAllRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Unwrapped, like the request. The reply body is read straight into the Body member below.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetAllResponse
        
        ''' <summary>
        ''' The incoming element must be named GetAllResponse in this namespace for it to bind to
        ''' Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAllResponse", [Namespace]:="http://com.galbedex/", Order:=0)>  _
        Public Body As GetAllResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetAllResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAllResponseBody", [Namespace]:="http://services.vendor.example/")>  _
    Public Class GetAllResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue is false. If the reply leaves this element out, the field stays
        ''' Nothing, and GetAll() then returns Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetAllResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetAllResult As String)
            MyBase.New
            Me.GetAllResult = GetAllResult
        End Sub
    End Class
    
    ''' <summary>
    ''' The Store operation's request message. Its single body part holds the five licence fields.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class StoreRequest
        
        ''' <summary>
        ''' Sent as the Store element. The field order inside it comes from the Order values on
        ''' StoreRequestBody.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Store", [Namespace]:="http://com.galbedex/", Order:=0)>  _
        Public Body As StoreRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As StoreRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for Store. It is unwrapped, so its body element maps straight onto Body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class StoreResponse
        
        ''' <summary>
        ''' Binds only to an element named StoreResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="StoreResponse", [Namespace]:="http://com.galbedex/", Order:=0)>  _
        Public Body As StoreResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As StoreResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds the single string the service returns for Store.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="StoreResponseBody", [Namespace]:="http://services.vendor.example/")>  _
    Public Class StoreResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the reply has no StoreResult element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public StoreResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal StoreResult As String)
            MyBase.New
            Me.StoreResult = StoreResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for Initialise. It carries only an empty body element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class InitialiseRequest
        
        ''' <summary>
        ''' The element name Initialise is what the service sees, whatever the type is called.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="Initialise", [Namespace]:="http://com.galbedex/", Order:=0)>  _
        Public Body As InitialiseRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As InitialiseRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Has no data members, so the request carries no data and only names the operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="InitialiseRequestBody", [Namespace]:="http://services.vendor.example/")>  _
    Public Class InitialiseRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for Initialise. It has the same one-member shape as the other responses.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class InitialiseResponse
        
        ''' <summary>
        ''' Binds only to an element named InitialiseResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="InitialiseResponse", [Namespace]:="http://com.galbedex/", Order:=0)>  _
        Public Body As InitialiseResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As InitialiseResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="InitialiseResponseBody", [Namespace]:="http://services.vendor.example/")>  _
    Public Class InitialiseResponseBody
        
        ''' <summary>
        ''' Left as Nothing when the reply omits it, and that Nothing reaches the caller of
        ''' Initialise().
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public InitialiseResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal InitialiseResult As String)
            MyBase.New
            Me.InitialiseResult = InitialiseResult
        End Sub
    End Class
    
    ''' <summary>
    ''' WCF client proxy for LicenceServiceSoap. IDisposable is re-implemented so that Using runs
    ''' the Dispose defined here.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class LicenceServiceSoapClient
        Inherits System.ServiceModel.ClientBase(Of LicenceServiceSoap)
        Implements LicenceServiceSoap, System.IDisposable
        
        ''' <summary>
        ''' Uses the default endpoint configured for the LicenceServiceSoap contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks a named endpoint from configuration, for when more than one is defined for this
        ''' contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's binding but replaces its address with this string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string form, but takes an EndpointAddress that is already built.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration entry, because the binding and address are both supplied in code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetAll(ByVal request As GetAllRequest) As GetAllResponse Implements LicenceServiceSoap.GetAll
            ' Channel is the proxy that ClientBase builds for the endpoint. The call blocks until
            ' the reply arrives, and a SOAP fault or timeout surfaces here as an exception.
            Return MyBase.Channel.GetAll(request)
        End Function
        
        ''' <summary>
        ''' Takes no arguments, and the request body is created empty.
        ''' </summary>
        Function GetAll() As String
            ' A new message and body are built for each call, so no request state is shared
            ' between calls.
            Dim inValue As GetAllRequest = New GetAllRequest()
            inValue.Body = New GetAllRequestBody()
            ' The cast to LicenceServiceSoap routes the call through the interface-implementing
            ' overload, which forwards it to the channel.
            Dim retVal As GetAllResponse = CType(Me,LicenceServiceSoap).GetAll(inValue)
            ' Unwraps the response so the caller gets only the result string.
            Return retVal.Body.GetAllResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Store(ByVal request As StoreRequest) As StoreResponse Implements LicenceServiceSoap.Store
            ' Forwards the full Store message unchanged.
            Return MyBase.Channel.Store(request)
        End Function
        
        ''' <summary>
        ''' Argument order matches the fields of StoreRequestBody. The result is the service's
        ''' string, returned as it arrives.
        ''' </summary>
        Function Store(ByVal strContact As String, ByVal strCreator As String, ByVal strLanguage As String, ByVal strLicence As String, ByVal bolOverwrite As Boolean) As String
            ' Each argument is copied into a fresh StoreRequestBody. For example, passing Nothing
            ' for strLanguage and False for bolOverwrite sends no language element and an explicit
            ' false for overwrite.
            Dim inValue As StoreRequest = New StoreRequest()
            inValue.Body = New StoreRequestBody()
            inValue.Body.strContact = strContact
            inValue.Body.strCreator = strCreator
            inValue.Body.strLanguage = strLanguage
            inValue.Body.strLicence = strLicence
            inValue.Body.bolOverwrite = bolOverwrite
            ' Goes through the same interface path as GetAll, so Store also reaches the service
            ' through the channel.
            Dim retVal As StoreResponse = CType(Me,LicenceServiceSoap).Store(inValue)
            ' Only the result string is kept. The rest of the response message is discarded.
            Return retVal.Body.StoreResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Initialise(ByVal request As InitialiseRequest) As InitialiseResponse Implements LicenceServiceSoap.Initialise
            ' Forwards the full Initialise message to the channel.
            Return MyBase.Channel.Initialise(request)
        End Function
        
        ''' <summary>
        ''' Takes no arguments. The result is returned exactly as the service sends it.
        ''' </summary>
        Function Initialise() As String
            ' Builds an empty request the same way GetAll() does.
            Dim inValue As InitialiseRequest = New InitialiseRequest()
            inValue.Body = New InitialiseRequestBody()
            ' Runs through the interface implementation to reach the channel.
            Dim retVal As InitialiseResponse = CType(Me,LicenceServiceSoap).Initialise(inValue)
            Return retVal.Body.InitialiseResult
        End Function
        
        ''' <summary>
        ''' Using calls this method at block exit. A second call finds the state Closed and does
        ''' nothing, because both Abort and Close leave the client Closed.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Close would throw on a faulted channel, so Abort is called and the method returns.
            If State = System.ServiceModel.CommunicationState.Faulted Then
                Abort()
                Return
            End If
            ' Skipped when already closed. Otherwise the channel is closed gracefully.
            If State <> System.ServiceModel.CommunicationState.Closed Then
                Close()
            End If
        End Sub
        
    End Class
    
End Namespace
