Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ServiceModel

Namespace SplashServices

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")> _
    Public Delegate Sub DeleteInvoiceCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteInvoiceCompletedEventArgs)

    ''' <summary>
    ''' ConfigurationName is the key the endpoint entry in the application configuration must use.
    ''' Changing Namespace changes the XML names the service expects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://com.galbedex/", ConfigurationName:="SplashServices.LicenceServiceSoap")>  _
    Public Interface LicenceServiceSoap
        
        ''' <summary>
        ''' Each Action must match the server's SOAP action exactly. ReplyAction "*" accepts a reply
        ''' whatever action it carries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://com.galbedex/GetAll", ReplyAction:="*")>  _
        Function GetAll(ByVal request As GetAllRequest) As GetAllResponse
        
        ''' <summary>
        ''' This Store belongs to this contract and its namespace, not to the Repo2 operation of the
        ''' same name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://com.galbedex/Store", ReplyAction:="*")>  _
        Function Store(ByVal request As StoreRequest) As StoreResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://com.galbedex/Initialise", ReplyAction:="*")>  _
        Function Initialise(ByVal request As InitialiseRequest) As InitialiseResponse
    End Interface

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")> _
    Public Delegate Sub MarkPaidCompletedEventHandler(ByVal sender As Object, ByVal e As MarkPaidCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")> _
    Public Delegate Sub SendLicenceCompletedEventHandler(ByVal sender As Object, ByVal e As SendLicenceCompletedEventArgs)
    
End Namespace
