' Defines two WCF message contracts for a document service: one carries a document with its URI
' and repository URI for an update, and the other carries an ad hoc query. Each class's public
' fields are sent as child elements of a wrapper named after the operation, in the namespace and
' order that the attributes give.
Namespace FSE_Telbelia
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="updateDocument", WrapperNamespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", IsWrapped:=true)>  _
Public Class updateDocumentRequest
    
    ''' <summary>
    ''' Orders 0, 1 and 2 fix the sequence of the three body elements inside the updateDocument
    ''' wrapper, so renumbering them changes the XML on the wire.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=0)>  _
    Public documentURI As documentURI
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=1)>  _
    Public document As document
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=2)>  _
    Public repositoryDocumentURI As repositoryDocumentURI
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Sets all three body parts at once without checking them, so a Nothing argument leaves that
    ''' part empty.
    ''' </summary>
    Public Sub New(ByVal documentURI As documentURI, ByVal document As document, ByVal repositoryDocumentURI As repositoryDocumentURI)
        MyBase.New
        Me.documentURI = documentURI
        Me.document = document
        Me.repositoryDocumentURI = repositoryDocumentURI
    End Sub
End Class

<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.ServiceModel.MessageContractAttribute(WrapperName:="queryDocument", WrapperNamespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", IsWrapped:=true)>  _
Public Class queryDocumentRequest
    
    <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=0)>  _
    Public query As adHocQuery
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Wraps the given query as the request's only body part.
    ''' </summary>
    Public Sub New(ByVal query As adHocQuery)
        MyBase.New
        Me.query = query
    End Sub
End Class
End Namespace
