' Declares a WCF client contract for a document service with four operations: retrieve, add, query
' and update. Each operation is offered as a blocking method and as a Task-returning method. The
' documentURI returned by addDocument has the same type that retrieveDocument takes, so a stored
' document can be fetched again with it. Each blocking method declares the SOAPFaultException
' fault, which lets server errors arrive as typed faults rather than generic ones.
Imports System.ServiceModel


Namespace FSE_Telbelia
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", ConfigurationName:="FSE_Telbelia.IDocument")>  _
    Public Interface IDocument
        
        ''' <summary>
        ''' XmlSerializer handles the messages and faults. A server fault whose detail matches
        ''' SOAPFaultException surfaces to the caller as FaultException(Of SOAPFaultException),
        ''' carrying the detail object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/retrieveDocument", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.FaultContractAttribute(GetType(Global.TortaRix.FSE_Telbelia.SOAPFaultException), Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/retrieveDocument", Name:="SOAPFaultException")>  _
        Function retrieveDocument(ByVal documentURI As Global.TortaRix.FSE_Telbelia.documentURI, ByVal patientId As String) As <System.ServiceModel.MessageParameterAttribute(Name:="document")> Global.TortaRix.FSE_Telbelia.documentRetrieve
        
        ''' <summary>
        ''' Uses the same Action as retrieveDocument, so WCF treats the pair as one operation. The
        ''' Task completes with the documentRetrieve.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/retrieveDocument", ReplyAction:="*")>  _
        Function retrieveDocumentAsync(ByVal documentURI As Global.TortaRix.FSE_Telbelia.documentURI, ByVal patientId As String) As <System.ServiceModel.MessageParameterAttribute(Name:="document")> System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.documentRetrieve)
        
        ''' <summary>
        ''' The fault contract here uses the addDocument action, so faults for this call are matched
        ''' against that action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/addDocument", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.FaultContractAttribute(GetType(Global.TortaRix.FSE_Telbelia.SOAPFaultException), Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/addDocument", Name:="SOAPFaultException")>  _
        Function addDocument(ByVal document As Global.TortaRix.FSE_Telbelia.document, ByVal repositoryDocumentURI As Global.TortaRix.FSE_Telbelia.repositoryDocumentURI, ByVal idPAI As String) As <System.ServiceModel.MessageParameterAttribute(Name:="documentURI")> Global.TortaRix.FSE_Telbelia.documentURI
        
        ''' <summary>
        ''' Uses the same Action as addDocument, so WCF treats the pair as one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/addDocument", ReplyAction:="*")>  _
        Function addDocumentAsync(ByVal document As Global.TortaRix.FSE_Telbelia.document, ByVal repositoryDocumentURI As Global.TortaRix.FSE_Telbelia.repositoryDocumentURI, ByVal idPAI As String) As <System.ServiceModel.MessageParameterAttribute(Name:="documentURI")> System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.documentURI)
        
        ''' <summary>
        ''' Unlike retrieve and add, query takes a single request object and returns a response
        ''' object rather than separate parameters. The reply part is named "documents".
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/queryDocument", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.FaultContractAttribute(GetType(Global.TortaRix.FSE_Telbelia.SOAPFaultException), Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/queryDocument", Name:="SOAPFaultException")>  _
        Function queryDocument(ByVal request As Global.TortaRix.FSE_Telbelia.queryDocument) As <System.ServiceModel.MessageParameterAttribute(Name:="documents")> Global.TortaRix.FSE_Telbelia.queryDocumentResponse
        
        ''' <summary>
        ''' Uses the same Action as queryDocument, so WCF treats the pair as one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/queryDocument", ReplyAction:="*")>  _
        Function queryDocumentAsync(ByVal request As Global.TortaRix.FSE_Telbelia.queryDocument) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.queryDocumentResponse)
        
        ''' <summary>
        ''' Update also takes one updateDocument request object and returns an
        ''' updateDocumentResponse. Its fault is typed as SOAPFaultException like the other
        ''' operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/updateDocument", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.FaultContractAttribute(GetType(Global.TortaRix.FSE_Telbelia.SOAPFaultException), Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/updateDocument", Name:="SOAPFaultException")>  _
        Function updateDocument(ByVal request As Global.TortaRix.FSE_Telbelia.updateDocument) As Global.TortaRix.FSE_Telbelia.updateDocumentResponse
        
        ''' <summary>
        ''' Uses the same Action as updateDocument, so WCF treats the pair as one operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/updateDocument", ReplyAction:="*")>  _
        Function updateDocumentAsync(ByVal request As Global.TortaRix.FSE_Telbelia.updateDocument) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.updateDocumentResponse)
    End Interface
    
End Namespace
