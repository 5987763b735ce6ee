' Declares a service contract with two operations, an order check and an uninstall. Each is
' offered as a blocking call and as a Task-returning call.
Namespace WebServices
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="WebServices.ProductRegistrationSoap")>  _
Public Interface ProductRegistrationSoap
	
	<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CheckOrder", ReplyAction:="*")>  _
	Function CheckOrder(ByVal request As CheckOrderRequest) As CheckOrderResponse
	
	''' <summary>
	''' The async variant uses the same Action as the blocking CheckOrder, so both map to one remote
	''' operation. A ReplyAction of an asterisk accepts any reply action.
	''' </summary>
	<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CheckOrder", ReplyAction:="*")>  _
	Function CheckOrderAsync(ByVal request As CheckOrderRequest) As System.Threading.Tasks.Task(Of CheckOrderResponse)
	
	<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Uninstall", ReplyAction:="*")>  _
	Function Uninstall(ByVal request As UninstallRequest) As UninstallResponse
	
	<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Uninstall", ReplyAction:="*")>  _
	Function UninstallAsync(ByVal request As UninstallRequest) As System.Threading.Tasks.Task(Of UninstallResponse)
	
End Interface
End Namespace
