' Defines the WCF client contract for a licence SOAP service with three operations that exchange
' request and response message objects; the contract holds no state and sets no call order.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ServiceModel

Namespace SplashServices


    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://com.galbedex/", ConfigurationName:="SplashServices.LicenceServiceSoap")>  _
    Public Interface LicenceServiceSoap
        
        ''' <summary>
        ''' Each Action is the contract namespace followed by the operation name, so changing the
        ''' namespace in the ServiceContractAttribute means changing every Action too.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://com.galbedex/GetAll", ReplyAction:="*")>  _
        Function GetAll(ByVal request As GetAllRequest) As GetAllResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://com.galbedex/Store", ReplyAction:="*")>  _
        Function Store(ByVal request As StoreRequest) As StoreResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://com.galbedex/Initialise", ReplyAction:="*")>  _
        Function Initialise(ByVal request As InitialiseRequest) As InitialiseResponse
    End Interface


    
End Namespace
