Imports System.ServiceModel

Namespace WebServices
''' <summary>
''' Unwrapped message contract for a CheckOrder service call: the SOAP body holds only the Body
''' member, serialized as a CheckOrder element, and the attributes tell WCF how to map it.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
Public Class CheckOrderRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="CheckOrder", [Namespace]:="http://tempuri.org/", Order:=0)>  _
    Public Body As WebServices.CheckOrderRequestBody
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Convenience constructor that fills Body in one step.
    ''' </summary>
    Public Sub New(ByVal Body As WebServices.CheckOrderRequestBody)
        MyBase.New
        Me.Body = Body
    End Sub
End Class

End Namespace
