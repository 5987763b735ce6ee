Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace AlreLorWS
    ' The SOAP message wrappers the registration client sends and receives.
    <MessageContract(IsWrapped:=False)>
    Public Class CheckOrderRequest
        ''' <summary>
        ''' With IsWrapped set to False, this member is the SOAP body element itself, so its Name
        ''' "CheckOrder" and the tempuri namespace form the request element the service matches on.
        ''' </summary>
        <MessageBodyMember(Name:="CheckOrder", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckOrderRequestBody
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class CheckOrderResponseBody
        ''' <summary>
        ''' EmitDefaultValue False leaves the element out when CheckOrderResult is Nothing, and a
        ''' reply without the element reads back as Nothing.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)> Public CheckOrderResult As String
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class CheckOrderResponse
        ''' <summary>
        ''' The element name has to equal the service's reply element, "CheckOrderResponse", for the
        ''' serializer to bind the reply into Body.
        ''' </summary>
        <MessageBodyMember(Name:="CheckOrderResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As CheckOrderResponseBody
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UninstallRequest
        <MessageBodyMember(Name:="Uninstall", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UninstallRequestBody
    End Class

    <DataContract([Namespace]:="http://tempuri.org/")>
    Public Class UninstallResponseBody
        ''' <summary>
        ''' The same rule as CheckOrderResult applies: if the Uninstall reply has no result element,
        ''' UninstallResult stays Nothing.
        ''' </summary>
        <DataMember(EmitDefaultValue:=False, Order:=0)> Public UninstallResult As String
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UninstallResponse
        <MessageBodyMember(Name:="UninstallResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UninstallResponseBody
    End Class
End Namespace
