' Declares the WCF client contract for one remote document-search operation, offered as a blocking
' call and as a Task-returning call. Clients send a ricercaDocumentiRequest and get back a
' ricercaDocumentiResponse, and ConfigurationName links the contract to a configured endpoint.
Imports System.ServiceModel


Namespace FSE_RicercaDocumenti
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://ricercadocumenti.wsdl.fse.ini.finanze.it", ConfigurationName:="FSE_RicercaDocumenti.ricercaDocumentiPT")>  _
    Public Interface ricercaDocumentiPT
        
        ''' <summary>
        ''' XmlSerializerFormat makes WCF serialize the messages and SOAP faults with XmlSerializer.
        ''' ReplyAction "*" accepts any reply action header.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ricercadocumenti.wsdl.fse.ini.finanze.it/RicercaDocumenti", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ricercaDocumenti(ByVal request As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiRequest) As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiResponse
        
        ''' <summary>
        ''' This method uses the same Action as the blocking method, so WCF treats the pair as one
        ''' operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ricercadocumenti.wsdl.fse.ini.finanze.it/RicercaDocumenti", ReplyAction:="*")>  _
        Function ricercaDocumentiAsync(ByVal request As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiRequest) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiResponse)
    End Interface
    
End Namespace
