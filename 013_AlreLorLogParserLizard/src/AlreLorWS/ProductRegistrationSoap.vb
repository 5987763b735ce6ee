' Declares a WCF service contract with two request/response operations, each taking one message
' object and returning its matching response type.
Imports System.ServiceModel

Namespace AlreLorWS
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="AlreLorWS.ProductRegistrationSoap")>  _
    Public Interface ProductRegistrationSoap
        
        ''' <summary>
        ''' ReplyAction "*" lets WCF accept a reply whatever its action header, and the
        ''' ConfigurationName above picks the matching endpoint entry from the application
        ''' configuration.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CheckOrder", ReplyAction:="*")>  _
        Function CheckOrder(ByVal request As CheckOrderRequest) As CheckOrderResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Uninstall", ReplyAction:="*")>  _
        Function Uninstall(ByVal request As UninstallRequest) As UninstallResponse
    End Interface
    
End Namespace
