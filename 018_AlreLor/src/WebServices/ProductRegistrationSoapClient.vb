Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace WebServices
    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckOrderRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)> Public ProductId As String
        <DataMember(EmitDefaultValue:=False, Order:=1)> Public Version As String
        <DataMember(EmitDefaultValue:=False, Order:=2)> Public OrderId As String
        <DataMember(EmitDefaultValue:=False, Order:=3)> Public LicenseCode As String
        <DataMember(EmitDefaultValue:=False, Order:=4)> Public UserName As String
        <DataMember(EmitDefaultValue:=False, Order:=5)> Public CompanyName As String
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckOrderResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)> Public CheckOrderResult As String
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class CheckOrderResponse
        <MessageBodyMember(Name:="CheckOrderResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckOrderResponseBody
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class UninstallRequestBody
        <DataMember(EmitDefaultValue:=False, Order:=0)> Public ProductId As String
        <DataMember(EmitDefaultValue:=False, Order:=1)> Public Version As String
        <DataMember(EmitDefaultValue:=False, Order:=2)> Public OrderId As String
        <DataMember(EmitDefaultValue:=False, Order:=3)> Public LicenseCode As String
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UninstallRequest
        <MessageBodyMember(Name:="Uninstall", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UninstallRequestBody
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class UninstallResponseBody
        <DataMember(EmitDefaultValue:=False, Order:=0)> Public UninstallResult As String
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UninstallResponse
        <MessageBodyMember(Name:="UninstallResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UninstallResponseBody
    End Class

    ''' <summary>
    ''' Client of the product registration SOAP service.
    ''' </summary>
    Public Class ProductRegistrationSoapClient
        Inherits ClientBase(Of ProductRegistrationSoap)
        Implements ProductRegistrationSoap

        Public Sub New(binding As Channels.Binding, remoteAddress As EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        Private Function CheckOrder(request As CheckOrderRequest) As CheckOrderResponse Implements ProductRegistrationSoap.CheckOrder
            Return Channel.CheckOrder(request)
        End Function

        Private Function CheckOrderAsync(request As CheckOrderRequest) As Task(Of CheckOrderResponse) Implements ProductRegistrationSoap.CheckOrderAsync
            Return Channel.CheckOrderAsync(request)
        End Function

        Private Function Uninstall(request As UninstallRequest) As UninstallResponse Implements ProductRegistrationSoap.Uninstall
            Return Channel.Uninstall(request)
        End Function

        Private Function UninstallAsync(request As UninstallRequest) As Task(Of UninstallResponse) Implements ProductRegistrationSoap.UninstallAsync
            Return Channel.UninstallAsync(request)
        End Function

        Public Function CheckOrder(ProductId As String, Version As String, OrderId As String, LicenseCode As String, UserName As String, CompanyName As String) As String
            Dim body As New CheckOrderRequestBody With {.ProductId = ProductId, .Version = Version, .OrderId = OrderId, .LicenseCode = LicenseCode, .UserName = UserName, .CompanyName = CompanyName}
            Return CheckOrder(New CheckOrderRequest(body)).Body.CheckOrderResult
        End Function

        Public Function Uninstall(ProductId As String, Version As String, OrderId As String, LicenseCode As String) As String
            Dim body As New UninstallRequestBody With {.ProductId = ProductId, .Version = Version, .OrderId = OrderId, .LicenseCode = LicenseCode}
            Return Uninstall(New UninstallRequest With {.Body = body}).Body.UninstallResult
        End Function
    End Class
End Namespace
