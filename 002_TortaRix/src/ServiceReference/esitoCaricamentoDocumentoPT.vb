' Declares the WCF client contract for one remote operation that reports a document-loading
' outcome, offered as a blocking call and as a Task-returning call. Clients send an
' esitoCaricamentoDocumentoRequest and get back an esitoCaricamentoDocumentoResponse, and
' ConfigurationName links the contract to a configured endpoint.
Imports System.ServiceModel


Namespace ServiceReference
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://esitocaricamentodocumento.wsdl.fse.ini.finanze.it", ConfigurationName:="ServiceReference.esitoCaricamentoDocumentoPT")>  _
    Public Interface esitoCaricamentoDocumentoPT
        
        ''' <summary>
        ''' The Action is split across two lines and joined with &amp;, which still forms one
        ''' constant string. The server matches on the whole string, so an edit to either piece
        ''' changes the action it receives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://esitocaricamentodocumento.wsdl.fse.ini.finanze.it/EsitoCaricamentoDocum"& _ 
            "ento", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function esitoCaricamentoDocumento(ByVal request As Global.TortaRix.ServiceReference.esitoCaricamentoDocumentoRequest) As Global.TortaRix.ServiceReference.esitoCaricamentoDocumentoResponse
        
        ''' <summary>
        ''' This method must keep the same joined Action as the blocking method, so that WCF treats
        ''' the pair as one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://esitocaricamentodocumento.wsdl.fse.ini.finanze.it/EsitoCaricamentoDocum"& _ 
            "ento", ReplyAction:="*")>  _
        Function esitoCaricamentoDocumentoAsync(ByVal request As Global.TortaRix.ServiceReference.esitoCaricamentoDocumentoRequest) As System.Threading.Tasks.Task(Of Global.TortaRix.ServiceReference.esitoCaricamentoDocumentoResponse)
    End Interface
    
End Namespace
