' Defines the SOAP messages and a WCF client for a resource service with two operations: listing
' available packages and downloading a package piece by piece. Each operation has three layers. A
' data-contract body class holds the parameters or result in a fixed element order. A
' message-contract class puts that body directly into the SOAP body. A client method fills the
' body, sends it and unwraps the single result. ResourcesSoapClient shares one ClientBase channel
' across both operations and adds a Dispose that aborts a faulted channel instead of closing it.
Imports System.Runtime.Serialization
Imports System.ServiceModel
Imports System.ComponentModel


Namespace ResourceService
    
    ''' <summary>
    ''' The explicit DataContract Name keeps the XML element name apart from the .NET class name, so
    ''' renaming the class leaves the message unchanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAvailablePackagesRequestBody", [Namespace]:="http://vendor.example/")>  _
    Public Class GetAvailablePackagesRequestBody
        
        ''' <summary>
        ''' With EmitDefaultValue false, a strLanguage of Nothing is left out of the message
        ''' entirely rather than sent as a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public strLanguage As String
        
        ''' <summary>
        ''' Also omitted when Nothing; the value is sent exactly as the caller supplies it.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public strLicencesEncrypted As String
        
        ''' <summary>
        ''' No EmitDefaultValue setting, so the Single is always written, even when it is 0. Order 2
        ''' places it after the two strings.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public sngVersion As Single
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Fills all three fields at once; the generated client below sets them one by one instead.
        ''' </summary>
        Public Sub New(ByVal strLanguage As String, ByVal strLicencesEncrypted As String, ByVal sngVersion As Single)
            MyBase.New
            Me.strLanguage = strLanguage
            Me.strLicencesEncrypted = strLicencesEncrypted
            Me.sngVersion = sngVersion
        End Sub
    End Class
    
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetPackageChunkRequestBody", [Namespace]:="http://vendor.example/")>  _
    Public Class GetPackageChunkRequestBody
        
        ''' <summary>
        ''' Order values 0 to 5 fix the element sequence the serializer writes and expects, so
        ''' changing any of them changes the message.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public strFilename As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public strExtension As String
        
        ''' <summary>
        ''' A Guid is a value type and EmitDefaultValue is left at its default, so the element is
        ''' always present.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
        Public strID As System.Guid
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public sngVersion As Single
        
        ''' <summary>
        ''' The start and length are always sent, even when they are 0, and the client passes them
        ''' through from its caller unchanged.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
        Public intStart As Integer
        
        <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
        Public intLength As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets all six fields in declaration order, which matches their serialization Order
        ''' values.
        ''' </summary>
        Public Sub New(ByVal strFilename As String, ByVal strExtension As String, ByVal strID As System.Guid, ByVal sngVersion As Single, ByVal intStart As Integer, ByVal intLength As Integer)
            MyBase.New
            Me.strFilename = strFilename
            Me.strExtension = strExtension
            Me.strID = strID
            Me.sngVersion = sngVersion
            Me.intStart = intStart
            Me.intLength = intLength
        End Sub
    End Class
    
    
    ''' <summary>
    ''' IsWrapped false means no wrapper element for the operation; the Body member itself becomes
    ''' the child of the SOAP body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetAvailablePackagesRequest
        
        ''' <summary>
        ''' Name sets the element written into the SOAP body, and Order 0 makes it the only body
        ''' part.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAvailablePackages", [Namespace]:="http://galbedex.com/", Order:=0)>  _
        Public Body As GetAvailablePackagesRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetAvailablePackagesRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Also unwrapped, so the reply's body element is read straight into Body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetAvailablePackagesResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetAvailablePackagesResponse", [Namespace]:="http://galbedex.com/", Order:=0)>  _
        Public Body As GetAvailablePackagesResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetAvailablePackagesResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' A single string result; if the element is absent from the reply, the field stays Nothing and
    ''' the client returns Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetAvailablePackagesResponseBody", [Namespace]:="http://vendor.example/")>  _
    Public Class GetAvailablePackagesResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetAvailablePackagesResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetAvailablePackagesResult As String)
            MyBase.New
            Me.GetAvailablePackagesResult = GetAvailablePackagesResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Same unwrapped shape as GetAvailablePackagesRequest, carrying the six chunk parameters.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetPackageChunkRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPackageChunk", [Namespace]:="http://galbedex.com/", Order:=0)>  _
        Public Body As GetPackageChunkRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetPackageChunkRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries the chunk bytes back as the single body part.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetPackageChunkResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPackageChunkResponse", [Namespace]:="http://galbedex.com/", Order:=0)>  _
        Public Body As GetPackageChunkResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As GetPackageChunkResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="GetPackageChunkResponseBody", [Namespace]:="http://vendor.example/")>  _
    Public Class GetPackageChunkResponseBody
        
        ''' <summary>
        ''' The byte array travels as base64 text inside the XML, so on the wire it grows by about a
        ''' third. It stays Nothing if the element is missing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetPackageChunkResult As Byte()
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal GetPackageChunkResult As Byte())
            MyBase.New
            Me.GetPackageChunkResult = GetPackageChunkResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Implementing IDisposable again here makes Using blocks on this class call the Dispose below
    ''' instead of the base class's.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ResourcesSoapClient
        Inherits System.ServiceModel.ClientBase(Of ResourcesSoap)
        Implements ResourcesSoap, System.IDisposable
        
        ''' <summary>
        ''' Uses the single configured endpoint for the ResourcesSoap contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Works with no configuration; the binding's quotas limit how large a chunk can come back.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Sends the request object as-is; channel errors reach the caller as exceptions.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetAvailablePackages(ByVal request As GetAvailablePackagesRequest) As GetAvailablePackagesResponse Implements ResourcesSoap.GetAvailablePackages
            Return MyBase.Channel.GetAvailablePackages(request)
        End Function
        
        ''' <summary>
        ''' Builds the body from the three values and returns the result string, which is Nothing if
        ''' the reply omitted it.
        ''' </summary>
        Function GetAvailablePackages(ByVal strLanguage As String, ByVal strLicencesEncrypted As String, ByVal sngVersion As Single) As String
            Dim inValue As GetAvailablePackagesRequest = New GetAvailablePackagesRequest()
            inValue.Body = New GetAvailablePackagesRequestBody()
            inValue.Body.strLanguage = strLanguage
            inValue.Body.strLicencesEncrypted = strLicencesEncrypted
            inValue.Body.sngVersion = sngVersion
            Dim retVal As GetAvailablePackagesResponse = CType(Me,ResourcesSoap).GetAvailablePackages(inValue)
            Return retVal.Body.GetAvailablePackagesResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetPackageChunk(ByVal request As GetPackageChunkRequest) As GetPackageChunkResponse Implements ResourcesSoap.GetPackageChunk
            Return MyBase.Channel.GetPackageChunk(request)
        End Function
        
        ''' <summary>
        ''' Sends the six values as one request and returns the raw bytes. The client doesn't check
        ''' that the returned length matches intLength.
        ''' </summary>
        Function GetPackageChunk(ByVal strFilename As String, ByVal strExtension As String, ByVal strID As System.Guid, ByVal sngVersion As Single, ByVal intStart As Integer, ByVal intLength As Integer) As Byte()
            Dim inValue As GetPackageChunkRequest = New GetPackageChunkRequest()
            inValue.Body = New GetPackageChunkRequestBody()
            inValue.Body.strFilename = strFilename
            inValue.Body.strExtension = strExtension
            inValue.Body.strID = strID
            inValue.Body.sngVersion = sngVersion
            inValue.Body.intStart = intStart
            inValue.Body.intLength = intLength
            Dim retVal As GetPackageChunkResponse = CType(Me,ResourcesSoap).GetPackageChunk(inValue)
            Return retVal.Body.GetPackageChunkResult
        End Function
        
        ''' <summary>
        ''' Close throws on a Faulted channel, so a faulted client is aborted instead. A client that
        ''' is already Closed is left alone, so a second Dispose call does nothing.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            If State = System.ServiceModel.CommunicationState.Faulted Then
                Abort()
                Return
            End If
            If State <> System.ServiceModel.CommunicationState.Closed Then
                Close()
            End If
        End Sub
        
    End Class
    
End Namespace
