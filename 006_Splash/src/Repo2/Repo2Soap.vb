' Declares the SOAP contract that a WCF client channel or ClientBase proxy implements to call the
' Repo2 service. Each of the twelve operations takes one request message object and returns one
' response message object, so a caller builds the request, calls the method, and reads the result
' from the response. The interface holds no state and sets no call order of its own. Option Strict
' Off permits implicit narrowing conversions and late binding in this file.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ServiceModel

Namespace Repo2
    
    ''' <summary>
    ''' ConfigurationName must match the contract attribute of an endpoint in the client
    ''' configuration, or a proxy built from configuration will not find its endpoint; because no
    ''' Namespace is given, the contract uses the WCF default namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Repo2.Repo2Soap")>  _
    Public Interface Repo2Soap
        
        ''' <summary>
        ''' The Action string becomes the SOAP action header sent with the request, and ReplyAction
        ''' "*" leaves the response untied to a specific action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Check", ReplyAction:="*")>  _
        Function Check(ByVal request As CheckRequest) As CheckResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Products", ReplyAction:="*")>  _
        Function Products(ByVal request As ProductsRequest) As ProductsResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Versions", ReplyAction:="*")>  _
        Function Versions(ByVal request As VersionsRequest) As VersionsResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/LastVersionB", ReplyAction:="*")>  _
        Function LastVersionB(ByVal request As LastVersionBRequest) As LastVersionBResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/VersionNeeds", ReplyAction:="*")>  _
        Function VersionNeeds(ByVal request As VersionNeedsRequest) As VersionNeedsResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/StoreError", ReplyAction:="*")>  _
        Function StoreError(ByVal request As StoreErrorRequest) As StoreErrorResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Store", ReplyAction:="*")>  _
        Function Store(ByVal request As StoreRequest) As StoreResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Merge", ReplyAction:="*")>  _
        Function Merge(ByVal request As MergeRequest) As MergeResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/VerifyVersion", ReplyAction:="*")>  _
        Function VerifyVersion(ByVal request As VerifyVersionRequest) As VerifyVersionResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Delete", ReplyAction:="*")>  _
        Function Delete(ByVal request As DeleteRequest) As DeleteResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Fetch", ReplyAction:="*")>  _
        Function Fetch(ByVal request As FetchRequest) As FetchResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/FetchChunk", ReplyAction:="*")>  _
        Function FetchChunk(ByVal request As FetchChunkRequest) As FetchChunkResponse
    End Interface
    
End Namespace
