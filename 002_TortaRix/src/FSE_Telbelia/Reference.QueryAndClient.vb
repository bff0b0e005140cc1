' Defines the data classes and the client for a document service reached over a service channel,
' with query, update, retrieve and add operations. The data classes implement
' INotifyPropertyChanged and are read and written by XmlSerializer. documentInfo nests metadata
' entries, each holding value items, and samlAssertion entries, each holding attribute items. The
' message-contract classes wrap operation arguments into request and reply bodies. DocumentClient
' either forwards those messages to its channel unchanged or builds them from plain arguments and
' unwraps the reply. Option Strict Off lets implicit narrowing conversions and late binding
' compile anywhere in this file.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.ServiceModel
Imports System.Threading.Tasks
Imports System.Xml.Serialization

Namespace FSE_Telbelia
    
    ''' <summary>
    ''' A plain data item with three ordered string elements. XmlTypeAttribute puts it in the
    ''' service's schema namespace, so the serializer matches elements by that namespace and not the
    ''' default one.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Public Class [value]
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private idField As String
        
        Private codeField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Order fixes this element's place in the XML sequence: id, then code, then description.
        ''' XmlSerializer requires Order on every element member once any member uses it, so a new
        ''' property here needs its own Order value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property id() As String
            Get
                Return Me.idField
            End Get
            Set
                ' The field is assigned before the event is raised, so a handler that reads the
                ' property sees the new value. The event fires on every set, even when the value
                ' does not change.
                Me.idField = value
                Me.RaisePropertyChanged("id")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property code() As String
            Get
                Return Me.codeField
            End Get
            Set
                Me.codeField = value
                Me.RaisePropertyChanged("code")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
                Me.RaisePropertyChanged("description")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' All setters of this class share this method. The name passed must match the property
        ''' name exactly, or listeners that filter by name will miss the change.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes one document returned by a query: its URI, a type string, a list of metadata
    ''' entries and a list of assertions, written in that order.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Public Class documentInfo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private documentURIField As documentURI
        
        Private documentTypeField As String
        
        ''' <summary>
        ''' These are arrays, so the setter replaces the whole array. Changing one element in place
        ''' raises no PropertyChanged event.
        ''' </summary>
        Private metadataField() As metadata
        
        Private assertionsField() As samlAssertion
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property documentURI() As documentURI
            Get
                Return Me.documentURIField
            End Get
            Set
                Me.documentURIField = value
                Me.RaisePropertyChanged("documentURI")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property documentType() As String
            Get
                Return Me.documentTypeField
            End Get
            Set
                Me.documentTypeField = value
                Me.RaisePropertyChanged("documentType")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlElementAttribute on an array writes each item as a repeated sibling element named
        ''' metadata directly under documentInfo, with no wrapper element. A Nothing array writes no
        ''' elements.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("metadata", Order:=2)>  _
        Public Property metadata() As metadata()
            Get
                Return Me.metadataField
            End Get
            Set
                Me.metadataField = value
                Me.RaisePropertyChanged("metadata")
            End Set
        End Property
        
        ''' <summary>
        ''' Uses the same flat layout as metadata: each samlAssertion becomes its own assertions
        ''' element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("assertions", Order:=3)>  _
        Public Property assertions() As samlAssertion()
            Get
                Return Me.assertionsField
            End Get
            Set
                Me.assertionsField = value
                Me.RaisePropertyChanged("assertions")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One metadata entry: an id string followed by zero or more value items.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Public Class metadata
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private idField As String
        
        Private valuesField() As value
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("id")
            End Set
        End Property
        
        ''' <summary>
        ''' Each value item is written as a separate values element. Inside the setter, the implicit
        ''' value parameter is the assigned array, not the class named value.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("values", Order:=1)>  _
        Public Property values() As value()
            Get
                Return Me.valuesField
            End Get
            Set
                Me.valuesField = value
                Me.RaisePropertyChanged("values")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' An assertion record identified by id. Its attribute list is nested inside an
    ''' attributeStatement wrapper element.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Public Class samlAssertion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private idField As String
        
        Private attributeStatementField() As attribute
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("id")
            End Set
        End Property
        
        ''' <summary>
        ''' Unlike the flat arrays in documentInfo and metadata, XmlArrayAttribute writes one
        ''' attributeStatement wrapper element with the items as its children. IsNullable false
        ''' skips a Nothing item in the array instead of writing it as a nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=1),  _
         System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public Property attributeStatement() As attribute()
            Get
                Return Me.attributeStatementField
            End Get
            Set
                Me.attributeStatementField = value
                Me.RaisePropertyChanged("attributeStatement")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Name and type strings for one attribute of an assertion, with name written first.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Public Class attribute
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private nameField As String
        
        Private typeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
                Me.RaisePropertyChanged("name")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property type() As String
            Get
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
                Me.RaisePropertyChanged("type")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Request message for the query operation. IsWrapped makes the body a single queryDocument
    ''' element that holds the query member. EditorBrowsable Advanced hides the type from ordinary
    ''' editor member lists.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="queryDocument", WrapperNamespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", IsWrapped:=true)>  _
    Public Class queryDocument
        
        ''' <summary>
        ''' As the only body member, query is the whole payload inside the wrapper.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=0)>  _
        Public query As adHocQuery
        
        ''' <summary>
        ''' The parameterless constructor lets callers fill query afterwards, as
        ''' DocumentClient.queryDocument does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal query As adHocQuery)
            MyBase.New
            Me.query = query
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply message for the query. Its wrapper holds a documents array, which
    ''' DocumentClient.queryDocument unwraps and returns.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="queryDocumentResponse", WrapperNamespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", IsWrapped:=true)>  _
    Public Class queryDocumentResponse
        
        ''' <summary>
        ''' IsNullable false on the items skips Nothing entries when writing, so the documents
        ''' element lists only actual documentInfo items.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=0),  _
         System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)>  _
        Public documents() As documentInfo
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal documents() As documentInfo)
            MyBase.New
            Me.documents = documents
        End Sub
    End Class
    
    ''' <summary>
    ''' Request for the update operation. Its three body members are written in Order 0 to 2:
    ''' documentURI, document, then repositoryDocumentURI.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="updateDocument", WrapperNamespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", IsWrapped:=true)>  _
    Public Class updateDocument
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=0)>  _
        Public documentURI As documentURI
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=1)>  _
        Public document As document
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=2)>  _
        Public repositoryDocumentURI As repositoryDocumentURI
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Assigns the three members directly. Passing Nothing for any of them leaves that member
        ''' empty in the request.
        ''' </summary>
        Public Sub New(ByVal documentURI As documentURI, ByVal document As document, ByVal repositoryDocumentURI As repositoryDocumentURI)
            MyBase.New
            Me.documentURI = documentURI
            Me.document = document
            Me.repositoryDocumentURI = repositoryDocumentURI
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to the update. It carries one documentURI, which the Sub overload of
    ''' DocumentClient.updateDocument copies back into the caller's variable.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="updateDocumentResponse", WrapperNamespace:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", IsWrapped:=true)>  _
    Public Class updateDocumentResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/", Order:=0)>  _
        Public documentURI As documentURI
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal documentURI As documentURI)
            MyBase.New
            Me.documentURI = documentURI
        End Sub
    End Class
    
    ''' <summary>
    ''' ClientBase creates and holds the channel for IDocument. Each operation either passes its
    ''' arguments to that channel as they are or builds the request message first. One instance owns
    ''' one channel, so close or dispose it after use, as with any ClientBase.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class DocumentClient
        Inherits System.ServiceModel.ClientBase(Of IDocument)
        Implements IDocument
        
        ''' <summary>
        ''' The constructors only choose where the binding and address come from. The options are
        ''' the default or a named endpoint configuration, that configuration with a replacement
        ''' address, or a binding and address given in code with no configuration entry.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Passes the URI and patient id straight to the channel. A fault or communication error
        ''' from the service surfaces here as an exception.
        ''' </summary>
        Public Function retrieveDocument(ByVal documentURI As documentURI, ByVal patientId As String) As documentRetrieve Implements IDocument.retrieveDocument
            Return MyBase.Channel.retrieveDocument(documentURI, patientId)
        End Function
        
        ''' <summary>
        ''' Returns the channel's task without awaiting it, so errors appear only when the caller
        ''' awaits the task.
        ''' </summary>
        Public Function retrieveDocumentAsync(ByVal documentURI As documentURI, ByVal patientId As String) As System.Threading.Tasks.Task(Of documentRetrieve) Implements IDocument.retrieveDocumentAsync
            Return MyBase.Channel.retrieveDocumentAsync(documentURI, patientId)
        End Function
        
        ''' <summary>
        ''' Forwards the document, repository URI and idPAI unchanged, and returns the documentURI
        ''' from the service's reply.
        ''' </summary>
        Public Function addDocument(ByVal document As document, ByVal repositoryDocumentURI As repositoryDocumentURI, ByVal idPAI As String) As documentURI Implements IDocument.addDocument
            Return MyBase.Channel.addDocument(document, repositoryDocumentURI, idPAI)
        End Function
        
        Public Function addDocumentAsync(ByVal document As document, ByVal repositoryDocumentURI As repositoryDocumentURI, ByVal idPAI As String) As System.Threading.Tasks.Task(Of documentURI) Implements IDocument.addDocumentAsync
            Return MyBase.Channel.addDocumentAsync(document, repositoryDocumentURI, idPAI)
        End Function
        
        ''' <summary>
        ''' Implements IDocument.queryDocument under another name, which leaves the public name
        ''' queryDocument free for the overload that takes an adHocQuery. It sends the wrapped
        ''' message exactly as given.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function FSE_Telbelia_IDocument_queryDocument(ByVal request As Global.TortaRix.FSE_Telbelia.queryDocument) As Global.TortaRix.FSE_Telbelia.queryDocumentResponse Implements Global.TortaRix.FSE_Telbelia.IDocument.queryDocument
            Return MyBase.Channel.queryDocument(request)
        End Function
        
        ''' <summary>
        ''' Builds the wrapper message, sends it and unwraps the reply. The call goes through
        ''' CType(Me, IDocument) because the message-based implementation is reachable only through
        ''' its interface name. For example, a query that matches two documents returns the
        ''' two-element array taken from retVal.documents.
        ''' </summary>
        Public Function queryDocument(ByVal query As adHocQuery) As documentInfo()
            Dim inValue As Global.TortaRix.FSE_Telbelia.queryDocument = New Global.TortaRix.FSE_Telbelia.queryDocument()
            inValue.query = query
            Dim retVal As Global.TortaRix.FSE_Telbelia.queryDocumentResponse = CType(Me,IDocument).queryDocument(inValue)
            ' Only the documents array is returned; the rest of the response wrapper is discarded.
            Return retVal.documents
        End Function
        
        ''' <summary>
        ''' Async counterpart of the renamed message method. It hands back the channel's task
        ''' unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function FSE_Telbelia_IDocument_queryDocumentAsync(ByVal request As Global.TortaRix.FSE_Telbelia.queryDocument) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.queryDocumentResponse) Implements Global.TortaRix.FSE_Telbelia.IDocument.queryDocumentAsync
            Return MyBase.Channel.queryDocumentAsync(request)
        End Function
        
        ''' <summary>
        ''' Wraps the query like the synchronous overload. Unlike that overload, it returns a task
        ''' of the whole queryDocumentResponse, so callers must read documents from the awaited
        ''' result themselves.
        ''' </summary>
        Public Function queryDocumentAsync(ByVal query As adHocQuery) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.queryDocumentResponse)
            Dim inValue As Global.TortaRix.FSE_Telbelia.queryDocument = New Global.TortaRix.FSE_Telbelia.queryDocument()
            inValue.query = query
            Return CType(Me,IDocument).queryDocumentAsync(inValue)
        End Function
        
        ''' <summary>
        ''' The message-based update keeps the public name updateDocument, and the Sub below
        ''' overloads it by parameter list. A call with one updateDocument argument picks this
        ''' Function; a call with three arguments picks the Sub.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function updateDocument(ByVal request As Global.TortaRix.FSE_Telbelia.updateDocument) As Global.TortaRix.FSE_Telbelia.updateDocumentResponse Implements Global.TortaRix.FSE_Telbelia.IDocument.updateDocument
            Return MyBase.Channel.updateDocument(request)
        End Function
        
        ''' <summary>
        ''' documentURI is ByRef: it is sent in the request and then overwritten with the URI from
        ''' the reply. For example, if the caller's variable holds URI A and the reply carries URI
        ''' B, the variable holds B after the call.
        ''' </summary>
        Public Sub updateDocument(ByRef documentURI As documentURI, ByVal document As document, ByVal repositoryDocumentURI As repositoryDocumentURI)
            Dim inValue As Global.TortaRix.FSE_Telbelia.updateDocument = New Global.TortaRix.FSE_Telbelia.updateDocument()
            inValue.documentURI = documentURI
            inValue.document = document
            inValue.repositoryDocumentURI = repositoryDocumentURI
            Dim retVal As Global.TortaRix.FSE_Telbelia.updateDocumentResponse = CType(Me,IDocument).updateDocument(inValue)
            ' This assignment runs only after the call returns, so if the service call throws, the
            ' caller's variable keeps its original URI.
            documentURI = retVal.documentURI
        End Sub
        
        ''' <summary>
        ''' Update has only a message-based async form. Callers build the updateDocument request
        ''' themselves and read documentURI from the awaited updateDocumentResponse.
        ''' </summary>
        Public Function updateDocumentAsync(ByVal request As Global.TortaRix.FSE_Telbelia.updateDocument) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_Telbelia.updateDocumentResponse) Implements Global.TortaRix.FSE_Telbelia.IDocument.updateDocumentAsync
            Return MyBase.Channel.updateDocumentAsync(request)
        End Function
    End Class
End Namespace
