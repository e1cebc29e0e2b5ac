' Defines the WCF client contract for a resource SOAP service with two operations, each wrapping
' its parameters in a request message and its result in a response message; the explicit contract
' Namespace replaces the WCF default and must match the one the service publishes.
Option Strict Off
Option Explicit On

Imports System.ServiceModel


Namespace ResourceService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://galbedex.com/", ConfigurationName:="ResourceService.ResourcesSoap")>  _
    Public Interface ResourcesSoap
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://galbedex.com/GetAvailablePackages", ReplyAction:="*")>  _
        Function GetAvailablePackages(ByVal request As GetAvailablePackagesRequest) As GetAvailablePackagesResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://galbedex.com/GetPackageChunk", ReplyAction:="*")>  _
        Function GetPackageChunk(ByVal request As GetPackageChunkRequest) As GetPackageChunkResponse
    End Interface
    
End Namespace
