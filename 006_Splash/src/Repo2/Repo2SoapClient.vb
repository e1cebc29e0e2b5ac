' Wraps a SOAP repository service as a WCF client, with every remote operation appearing twice.
' One method takes a request object, satisfies the Repo2Soap interface and forwards it over the
' ClientBase channel. The other takes plain parameters, fills a request body, calls the first
' through the interface and unwraps one result field. All calls on an instance share the one
' channel that ClientBase manages. The operations with no result (StoreError, Merge, Delete) still
' wait for the reply message and then drop it.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Repo2
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, so a breakpoint inside one
    ''' is the only way to stop there.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class Repo2SoapClient
        Inherits System.ServiceModel.ClientBase(Of Repo2Soap)
        Implements Repo2Soap
        
        ''' <summary>
        ''' Takes the endpoint for the Repo2Soap contract from the application configuration; WCF
        ''' throws if no endpoint, or more than one, matches that contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the named endpoint element from configuration, and that element supplies both
        ''' binding and address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the configured binding but uses this address string in place of the configured
        ''' one.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string form, but the EndpointAddress can also carry identity and headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration at all, so message size quotas come only from this binding, which
        ''' matters for the byte-array operations Store, Fetch and FetchChunk.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Sends the request object unchanged; faults, timeouts and communication errors from the
        ''' channel reach the caller as exceptions, with no handling here.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Check(ByVal request As CheckRequest) As CheckResponse Implements Repo2Soap.Check
            Return MyBase.Channel.Check(request)
        End Function
        
        ''' <summary>
        ''' Builds a CheckRequest carrying the two strings, sends it through the request-typed
        ''' method above and returns the Boolean from the response body.
        ''' </summary>
        Function Check(ByVal strSoftware As String, ByVal strFile As String) As Boolean
            Dim inValue As CheckRequest = New CheckRequest()
            inValue.Body = New CheckRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strFile = strFile
            ' The cast goes through the interface mapping; it keeps every helper on the same
            ' route, including Products, whose implementing method has a different name.
            Dim retVal As CheckResponse = CType(Me,Repo2Soap).Check(inValue)
            ' If the reply arrives without a body, Body is Nothing and this line throws
            ' NullReferenceException instead of returning False.
            Return retVal.Body.CheckResult
        End Function
        
        ''' <summary>
        ''' The implementing method is named Repo2_Repo2Soap_Products, so the name Products is left
        ''' free for the string overload; only a cast to Repo2Soap or this full name reaches it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Repo2_Repo2Soap_Products(ByVal request As ProductsRequest) As ProductsResponse Implements Repo2Soap.Products
            Return MyBase.Channel.Products(request)
        End Function
        
        ''' <summary>
        ''' Returns the ArrayOfString from the response as delivered, with no conversion to a .NET
        ''' array.
        ''' </summary>
        Function Products(ByVal strSoftware As String) As ArrayOfString
            Dim inValue As ProductsRequest = New ProductsRequest()
            inValue.Body = New ProductsRequestBody()
            inValue.Body.strSoftware = strSoftware
            Dim retVal As ProductsResponse = CType(Me,Repo2Soap).Products(inValue)
            Return retVal.Body.ProductsResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Versions(ByVal request As VersionsRequest) As VersionsResponse Implements Repo2Soap.Versions
            Return MyBase.Channel.Versions(request)
        End Function
        
        ''' <summary>
        ''' Same pattern as Products, with strProduct added to the body.
        ''' </summary>
        Function Versions(ByVal strSoftware As String, ByVal strProduct As String) As ArrayOfString
            Dim inValue As VersionsRequest = New VersionsRequest()
            inValue.Body = New VersionsRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strProduct = strProduct
            Dim retVal As VersionsResponse = CType(Me,Repo2Soap).Versions(inValue)
            Return retVal.Body.VersionsResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function LastVersionB(ByVal request As LastVersionBRequest) As LastVersionBResponse Implements Repo2Soap.LastVersionB
            Return MyBase.Channel.LastVersionB(request)
        End Function
        
        ''' <summary>
        ''' Packs all eight arguments into one request body. bolSupport and intNetVersion are value
        ''' types, so the caller can't leave them unset, and False or 0 travel as real values.
        ''' </summary>
        Function LastVersionB(ByVal strSoftware As String, ByVal strProduct As String, ByVal strExistingVersion As String, ByVal strLicenceName As String, ByVal bolSupport As Boolean, ByVal strLanguage As String, ByVal intNetVersion As Integer, ByVal strMachineID As String) As String
            Dim inValue As LastVersionBRequest = New LastVersionBRequest()
            inValue.Body = New LastVersionBRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strProduct = strProduct
            inValue.Body.strExistingVersion = strExistingVersion
            inValue.Body.strLicenceName = strLicenceName
            inValue.Body.bolSupport = bolSupport
            inValue.Body.strLanguage = strLanguage
            inValue.Body.intNetVersion = intNetVersion
            inValue.Body.strMachineID = strMachineID
            Dim retVal As LastVersionBResponse = CType(Me,Repo2Soap).LastVersionB(inValue)
            Return retVal.Body.LastVersionBResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function VersionNeeds(ByVal request As VersionNeedsRequest) As VersionNeedsResponse Implements Repo2Soap.VersionNeeds
            Return MyBase.Channel.VersionNeeds(request)
        End Function
        
        ''' <summary>
        ''' Sends software, product and version together and returns the list from the response
        ''' unchanged.
        ''' </summary>
        Function VersionNeeds(ByVal strSoftware As String, ByVal strProduct As String, ByVal strVersion As String) As ArrayOfString
            Dim inValue As VersionNeedsRequest = New VersionNeedsRequest()
            inValue.Body = New VersionNeedsRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strProduct = strProduct
            inValue.Body.strVersion = strVersion
            Dim retVal As VersionNeedsResponse = CType(Me,Repo2Soap).VersionNeeds(inValue)
            Return retVal.Body.VersionNeedsResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function StoreError(ByVal request As StoreErrorRequest) As StoreErrorResponse Implements Repo2Soap.StoreError
            Return MyBase.Channel.StoreError(request)
        End Function
        
        ''' <summary>
        ''' The reply has no result field, so the only sign of success is that no exception was
        ''' thrown.
        ''' </summary>
        Sub StoreError(ByVal strSoftware As String, ByVal aData() As Byte)
            Dim inValue As StoreErrorRequest = New StoreErrorRequest()
            inValue.Body = New StoreErrorRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.aData = aData
            CType(Me,Repo2Soap).StoreError(inValue)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Store(ByVal request As StoreRequest) As StoreResponse Implements Repo2Soap.Store
            Return MyBase.Channel.Store(request)
        End Function
        
        ''' <summary>
        ''' Sends the file name and bytes together and returns the Boolean from the response body.
        ''' </summary>
        Function Store(ByVal strSoftware As String, ByVal strFile As String, ByVal aData() As Byte) As Boolean
            Dim inValue As StoreRequest = New StoreRequest()
            inValue.Body = New StoreRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strFile = strFile
            inValue.Body.aData = aData
            Dim retVal As StoreResponse = CType(Me,Repo2Soap).Store(inValue)
            Return retVal.Body.StoreResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Merge(ByVal request As MergeRequest) As MergeResponse Implements Repo2Soap.Merge
            Return MyBase.Channel.Merge(request)
        End Function
        
        ''' <summary>
        ''' Like StoreError, the reply is discarded, so failure shows up only as an exception.
        ''' </summary>
        Sub Merge(ByVal strSoftware As String, ByVal strFile As String)
            Dim inValue As MergeRequest = New MergeRequest()
            inValue.Body = New MergeRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strFile = strFile
            CType(Me,Repo2Soap).Merge(inValue)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function VerifyVersion(ByVal request As VerifyVersionRequest) As VerifyVersionResponse Implements Repo2Soap.VerifyVersion
            Return MyBase.Channel.VerifyVersion(request)
        End Function
        
        ''' <summary>
        ''' bolChecksum is passed through as given; the string result is returned exactly as the
        ''' service sent it.
        ''' </summary>
        Function VerifyVersion(ByVal strSoftware As String, ByVal strProduct As String, ByVal strVersion As String, ByVal bolChecksum As Boolean) As String
            Dim inValue As VerifyVersionRequest = New VerifyVersionRequest()
            inValue.Body = New VerifyVersionRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strProduct = strProduct
            inValue.Body.strVersion = strVersion
            inValue.Body.bolChecksum = bolChecksum
            Dim retVal As VerifyVersionResponse = CType(Me,Repo2Soap).VerifyVersion(inValue)
            Return retVal.Body.VerifyVersionResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Delete(ByVal request As DeleteRequest) As DeleteResponse Implements Repo2Soap.Delete
            Return MyBase.Channel.Delete(request)
        End Function
        
        ''' <summary>
        ''' Returns nothing, so the caller cannot tell from the return value whether anything was
        ''' removed.
        ''' </summary>
        Sub Delete(ByVal strSoftware As String, ByVal strFile As String)
            Dim inValue As DeleteRequest = New DeleteRequest()
            inValue.Body = New DeleteRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strFile = strFile
            CType(Me,Repo2Soap).Delete(inValue)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function Fetch(ByVal request As FetchRequest) As FetchResponse Implements Repo2Soap.Fetch
            Return MyBase.Channel.Fetch(request)
        End Function
        
        ''' <summary>
        ''' Fetches the whole file in one message, so its size is bounded by the binding's
        ''' received-message quota; FetchChunk below asks for a range instead.
        ''' </summary>
        Function Fetch(ByVal strSoftware As String, ByVal strFile As String) As Byte()
            Dim inValue As FetchRequest = New FetchRequest()
            inValue.Body = New FetchRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strFile = strFile
            Dim retVal As FetchResponse = CType(Me,Repo2Soap).Fetch(inValue)
            Return retVal.Body.FetchResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function FetchChunk(ByVal request As FetchChunkRequest) As FetchChunkResponse Implements Repo2Soap.FetchChunk
            Return MyBase.Channel.FetchChunk(request)
        End Function
        
        ''' <summary>
        ''' intStart and intLength go to the service unchanged, with no range check here. For
        ''' example, reading a 10000-byte file in 4096-byte pieces takes starts 0, 4096 and 8192,
        ''' and the last piece covers 1808 bytes.
        ''' </summary>
        Function FetchChunk(ByVal strSoftware As String, ByVal strFile As String, ByVal intStart As Integer, ByVal intLength As Integer) As Byte()
            Dim inValue As FetchChunkRequest = New FetchChunkRequest()
            inValue.Body = New FetchChunkRequestBody()
            inValue.Body.strSoftware = strSoftware
            inValue.Body.strFile = strFile
            inValue.Body.intStart = intStart
            inValue.Body.intLength = intLength
            Dim retVal As FetchChunkResponse = CType(Me,Repo2Soap).FetchChunk(inValue)
            Return retVal.Body.FetchChunkResult
        End Function
    End Class
End Namespace
