' Declares a WCF client contract with one SOAP operation that takes five strings and returns a
' string, offered as a blocking call and as a Task-returning call. ConfigurationName links it to a
' configured endpoint.
Imports System.ServiceModel


Namespace FSE_EmiRo
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="urn:Sole", ConfigurationName:="FSE_EmiRo.solePort")>  _
    Public Interface solePort
        
        ''' <summary>
        ''' RPC style with SOAP encoding sends the five strings as parameters inside one operation
        ''' element. The empty Action sends an empty SOAPAction header.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(Style:=System.ServiceModel.OperationFormatStyle.Rpc, SupportFaults:=true, Use:=System.ServiceModel.OperationFormatUse.Encoded)>  _
        Function sendMessage(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String) As <System.ServiceModel.MessageParameterAttribute(Name:="sendMessageReturn")> String
        
        ''' <summary>
        ''' This method uses the same empty Action as the blocking method, so WCF treats the pair as
        ''' one operation. Its Task yields the string read from the sendMessageReturn element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="", ReplyAction:="*")>  _
        Function sendMessageAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String) As <System.ServiceModel.MessageParameterAttribute(Name:="sendMessageReturn")> System.Threading.Tasks.Task(Of String)
    End Interface
    
End Namespace
