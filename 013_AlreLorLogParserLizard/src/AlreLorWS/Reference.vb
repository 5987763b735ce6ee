' Defines the request bodies and a WCF client proxy for a product registration SOAP service with
' two operations: checking an order and uninstalling. The string-argument overloads of CheckOrder
' and Uninstall copy their arguments into a request body and wrap it in a request message. They
' then call the message-typed overload through the service contract, which hands the message to
' ClientBase's Channel, and return the single string found in the response body. The body classes
' are data contracts whose fields serialize in a fixed Order, and fields left as Nothing are
' omitted from the message.
Option Strict On
Option Explicit On


Namespace AlreLorWS
    
    ''' <summary>
    ''' Body of the CheckOrder request message. Because EmitDefaultValue is False, any field left as
    ''' Nothing is left out of the serialized body rather than written as an empty element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class CheckOrderRequestBody
        
        ''' <summary>
        ''' The Order values fix the element sequence on the wire (ProductId 0 through CompanyName
        ''' 5), so renumbering or inserting a field changes the XML the service receives.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ProductId As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Version As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public OrderId As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public LicenseCode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public UserName As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public CompanyName As String
        
        ''' <summary>
        ''' Leaves every field Nothing, so nothing is serialized until the fields are assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the six fields one to one; argument positions match the Order values.
        ''' </summary>
        Public Sub New(ProductId As String, Version As String, OrderId As String, LicenseCode As String, UserName As String, CompanyName As String)
            MyBase.New
            Me.ProductId = ProductId
            Me.Version = Version
            Me.OrderId = OrderId
            Me.LicenseCode = LicenseCode
            Me.UserName = UserName
            Me.CompanyName = CompanyName
        End Sub
    End Class
    
    ''' <summary>
    ''' Body of the Uninstall request: the same first four fields as the CheckOrder body, in the
    ''' same Order, without UserName or CompanyName.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UninstallRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public ProductId As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Version As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public OrderId As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public LicenseCode As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ProductId As String, Version As String, OrderId As String, LicenseCode As String)
            MyBase.New
            Me.ProductId = ProductId
            Me.Version = Version
            Me.OrderId = OrderId
            Me.LicenseCode = LicenseCode
        End Sub
    End Class
    
    ''' <summary>
    ''' Inheriting ClientBase over the contract supplies the Channel, and implementing the same
    ''' contract lets the string overloads reach the typed methods through a cast of Me.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ProductRegistrationSoapClient
        Inherits System.ServiceModel.ClientBase(Of AlreLor.LogParserLizard.AlreLorWS.ProductRegistrationSoap)
        Implements AlreLor.LogParserLizard.AlreLorWS.ProductRegistrationSoap
        
        ''' <summary>
        ''' Takes the endpoint for the contract from application configuration; the overloads below
        ''' choose a named endpoint, override its address, or supply binding and address in code.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(endpointConfigurationName As String, remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(endpointConfigurationName As String, remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(binding As System.ServiceModel.Channels.Binding, remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Hands the whole request message to the channel unchanged; service faults and
        ''' communication errors surface as exceptions from this call.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function CheckOrder(ByVal request As AlreLor.LogParserLizard.AlreLorWS.CheckOrderRequest) As AlreLor.LogParserLizard.AlreLorWS.CheckOrderResponse Implements AlreLor.LogParserLizard.AlreLorWS.ProductRegistrationSoap.CheckOrder
            Return MyBase.Channel.CheckOrder(request)
        End Function
        
        ''' <summary>
        ''' Packs six strings into a request body, sends it, and returns the response's
        ''' CheckOrderResult string; passing Nothing for an argument drops that element from the
        ''' message.
        ''' </summary>
        Public Function CheckOrder(ProductId As String, Version As String, OrderId As String, LicenseCode As String, UserName As String, CompanyName As String) As String
            Dim inValue As AlreLor.LogParserLizard.AlreLorWS.CheckOrderRequest = New AlreLor.LogParserLizard.AlreLorWS.CheckOrderRequest()
            inValue.Body = New AlreLor.LogParserLizard.AlreLorWS.CheckOrderRequestBody()
            inValue.Body.ProductId = ProductId
            inValue.Body.Version = Version
            inValue.Body.OrderId = OrderId
            inValue.Body.LicenseCode = LicenseCode
            inValue.Body.UserName = UserName
            inValue.Body.CompanyName = CompanyName
            ' The cast to the contract makes the call bind to the message-typed CheckOrder that
            ' implements the interface.
            Dim retVal As AlreLor.LogParserLizard.AlreLorWS.CheckOrderResponse = CType(Me,AlreLor.LogParserLizard.AlreLorWS.ProductRegistrationSoap).CheckOrder(inValue)
            Return retVal.Body.CheckOrderResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Uninstall(ByVal request As AlreLor.LogParserLizard.AlreLorWS.UninstallRequest) As AlreLor.LogParserLizard.AlreLorWS.UninstallResponse Implements AlreLor.LogParserLizard.AlreLorWS.ProductRegistrationSoap.Uninstall
            Return MyBase.Channel.Uninstall(request)
        End Function
        
        ''' <summary>
        ''' Same pattern as the string CheckOrder, with four fields, returning UninstallResult.
        ''' </summary>
        Public Function Uninstall(ProductId As String, Version As String, OrderId As String, LicenseCode As String) As String
            Dim inValue As AlreLor.LogParserLizard.AlreLorWS.UninstallRequest = New AlreLor.LogParserLizard.AlreLorWS.UninstallRequest()
            inValue.Body = New AlreLor.LogParserLizard.AlreLorWS.UninstallRequestBody()
            inValue.Body.ProductId = ProductId
            inValue.Body.Version = Version
            inValue.Body.OrderId = OrderId
            inValue.Body.LicenseCode = LicenseCode
            ' Goes through the contract-implementing Uninstall, which forwards to the channel.
            Dim retVal As AlreLor.LogParserLizard.AlreLorWS.UninstallResponse = CType(Me,AlreLor.LogParserLizard.AlreLorWS.ProductRegistrationSoap).Uninstall(inValue)
            Return retVal.Body.UninstallResult
        End Function
    End Class
End Namespace
