' Defines the XML message shapes that XmlSerializer reads and writes for a document service. These
' shapes are retrieved documents with their bytes and names, locators that pair a document ID with
' node names, and an ad hoc query carrying dates, types, a patient identifier, locators and custom
' criteria. Every class maps its properties to elements of one XML namespace, and the Order values
' fix the element sequence on the wire. Each setter stores the new value first and then raises
' PropertyChanged through the class's own RaisePropertyChanged, so a handler reading the property
' sees the new value. Classes only compose by reference (adHocQuery holds patientIdentifier,
' documentURI and criteria instances) and share no state.
Option Strict On
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace FSE_Telbelia
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class documentRetrieve
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Raw bytes of the main document, written as base64 text inside one element; when this is
        ''' Nothing, XmlSerializer writes no element at all.
        ''' </summary>
        Private documentField() As Byte
        
        Private documentNameField As String
        
        Private statusField As String
        
        ''' <summary>
        ''' Jagged array where each inner byte array becomes its own binaryDocument element, so
        ''' several attachments travel side by side with no wrapper element.
        ''' </summary>
        Private binaryDocumentField()() As Byte
        
        Private binaryNameField As String
        
        Private mimeTypeField As String
        
        ''' <summary>
        ''' Once any member uses Order, XmlSerializer requires Order on every serialized element
        ''' member of the class, so a new property here must get the next number (6) or
        ''' serialization setup throws.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Order:=0)>  _
        Public Property document() As Byte()
            Get
                ' Returns the stored array reference itself, so changing its bytes in place
                ' changes this object without raising PropertyChanged; only assigning a new array
                ' notifies.
                Return Me.documentField
            End Get
            Set
                ' Stored before raising, so handlers read the new value; there is no equality
                ' check, so assigning the same value again still raises the event.
                Me.documentField = value
                Me.RaisePropertyChanged("document")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property documentName() As String
            Get
                Return Me.documentNameField
            End Get
            Set
                Me.documentNameField = value
                Me.RaisePropertyChanged("documentName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' Because the attribute sits on an array, elements repeat flat, e.g. inner arrays of 3 and
        ''' 5 bytes produce two sibling binaryDocument elements holding 4 and 8 base64 characters
        ''' (the second padded with "=").
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("binaryDocument", DataType:="base64Binary", Order:=3)>  _
        Public Property binaryDocument() As Byte()()
            Get
                Return Me.binaryDocumentField
            End Get
            Set
                Me.binaryDocumentField = value
                Me.RaisePropertyChanged("binaryDocument")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property binaryName() As String
            Get
                Return Me.binaryNameField
            End Get
            Set
                Me.binaryNameField = value
                Me.RaisePropertyChanged("binaryName")
            End Set
        End Property
        
        ''' <summary>
        ''' Highest Order in this class, so mimeType is always written last and must come last when
        ''' read.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property mimeType() As String
            Get
                Return Me.mimeTypeField
            End Get
            Set
                Me.mimeTypeField = value
                Me.RaisePropertyChanged("mimeType")
            End Set
        End Property
        
        ''' <summary>
        ''' With no subscribers, RaiseEvent does nothing, so setters work the same whether or not
        ''' anything is bound.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The string passed must match the property name exactly for data binding to refresh the
        ''' right member; Protected lets derived classes or other partial parts raise it too.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class documentURI
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Read and written as plain text with no format check; Nothing omits the element.
        ''' </summary>
        Private documentIDField As String
        
        ''' <summary>
        ''' Follows documentID on the wire because of Order 1; the pair is what
        ''' adHocQuery.documentURIs carries per entry.
        ''' </summary>
        Private regionalNodeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property documentID() As String
            Get
                Return Me.documentIDField
            End Get
            Set
                Me.documentIDField = value
                Me.RaisePropertyChanged("documentID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property regionalNode() As String
            Get
                Return Me.regionalNodeField
            End Get
            Set
                Me.regionalNodeField = value
                Me.RaisePropertyChanged("regionalNode")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class document
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Same layout as documentRetrieve up to binaryName, but this class has no mimeType member,
        ''' so a MIME type received for this shape has no property to land in.
        ''' </summary>
        Private document1Field() As Byte
        
        Private documentNameField As String
        
        Private statusField As String
        
        Private binaryDocumentField()() As Byte
        
        Private binaryNameField As String
        
        ''' <summary>
        ''' The element is still named "document" on the wire even though the property is document1,
        ''' so renaming the property never changes the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("document", DataType:="base64Binary", Order:=0)>  _
        Public Property document1() As Byte()
            Get
                Return Me.document1Field
            End Get
            Set
                Me.document1Field = value
                ' Notifies with the property name document1, not the element name, because
                ' bindings track CLR property names.
                Me.RaisePropertyChanged("document1")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property documentName() As String
            Get
                Return Me.documentNameField
            End Get
            Set
                Me.documentNameField = value
                Me.RaisePropertyChanged("documentName")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property status() As String
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' Same flattened repetition as in documentRetrieve: one binaryDocument element per inner
        ''' array.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("binaryDocument", DataType:="base64Binary", Order:=3)>  _
        Public Property binaryDocument() As Byte()()
            Get
                Return Me.binaryDocumentField
            End Get
            Set
                Me.binaryDocumentField = value
                Me.RaisePropertyChanged("binaryDocument")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property binaryName() As String
            Get
                Return Me.binaryNameField
            End Get
            Set
                Me.binaryNameField = value
                Me.RaisePropertyChanged("binaryName")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class repositoryDocumentURI
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Unlike documentURI, this locator has three parts, and localNode at Order 1 pushes
        ''' regionalNode to Order 2.
        ''' </summary>
        Private documentIDField As String
        
        Private localNodeField As String
        
        Private regionalNodeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property documentID() As String
            Get
                Return Me.documentIDField
            End Get
            Set
                Me.documentIDField = value
                Me.RaisePropertyChanged("documentID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property localNode() As String
            Get
                Return Me.localNodeField
            End Get
            Set
                Me.localNodeField = value
                Me.RaisePropertyChanged("localNode")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property regionalNode() As String
            Get
                Return Me.regionalNodeField
            End Get
            Set
                Me.regionalNodeField = value
                Me.RaisePropertyChanged("regionalNode")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class adHocQuery
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Date is a value type and cannot be Nothing, so an unset value stays Date.MinValue; the
        ''' matching Specified flag decides whether the element is sent.
        ''' </summary>
        Private dateFromField As Date
        
        ''' <summary>
        ''' XmlSerializer writes dateFrom only when this is True and sets it to True when dateFrom
        ''' is read from input; e.g. setting dateFrom alone leaves it False and the date is silently
        ''' left out of the request.
        ''' </summary>
        Private dateFromFieldSpecified As Boolean
        
        Private dateToField As Date
        
        Private dateToFieldSpecified As Boolean
        
        ''' <summary>
        ''' Each string becomes its own documentTypes element in sequence; Nothing or an empty array
        ''' writes none.
        ''' </summary>
        Private documentTypesField() As String
        
        ''' <summary>
        ''' A single nested element; when Nothing, no patientId element is written and the root and
        ''' extension values are absent from the query.
        ''' </summary>
        Private patientIdField As patientIdentifier
        
        Private documentStatusField As String
        
        Private documentURIsField() As documentURI
        
        Private customCriteriaField() As criteria
        
        ''' <summary>
        ''' Setting this property does not flip dateFromSpecified, so callers must set both for the
        ''' date to appear in the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property dateFrom() As Date
            Get
                Return Me.dateFromField
            End Get
            Set
                Me.dateFromField = value
                Me.RaisePropertyChanged("dateFrom")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML; XmlSerializer still finds it by the name
        ''' pattern of the member name plus Specified.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dateFromSpecified() As Boolean
            Get
                Return Me.dateFromFieldSpecified
            End Get
            Set
                Me.dateFromFieldSpecified = value
                Me.RaisePropertyChanged("dateFromSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Independent of dateFrom: either bound can be sent alone, and nothing here checks that
        ''' dateTo falls after dateFrom.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property dateTo() As Date
            Get
                Return Me.dateToField
            End Get
            Set
                Me.dateToField = value
                Me.RaisePropertyChanged("dateTo")
            End Set
        End Property
        
        ''' <summary>
        ''' Same rule as dateFromSpecified: False means dateTo is omitted whatever date it holds.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property dateToSpecified() As Boolean
            Get
                Return Me.dateToFieldSpecified
            End Get
            Set
                Me.dateToFieldSpecified = value
                Me.RaisePropertyChanged("dateToSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute("documentTypes", Order:=2)>  _
        Public Property documentTypes() As String()
            Get
                Return Me.documentTypesField
            End Get
            Set
                Me.documentTypesField = value
                Me.RaisePropertyChanged("documentTypes")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property patientId() As patientIdentifier
            Get
                Return Me.patientIdField
            End Get
            Set
                Me.patientIdField = value
                Me.RaisePropertyChanged("patientId")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property documentStatus() As String
            Get
                Return Me.documentStatusField
            End Get
            Set
                Me.documentStatusField = value
                Me.RaisePropertyChanged("documentStatus")
            End Set
        End Property
        
        ''' <summary>
        ''' Each documentURI is written as its own documentURIs element carrying documentID then
        ''' regionalNode.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("documentURIs", Order:=5)>  _
        Public Property documentURIs() As documentURI()
            Get
                Return Me.documentURIsField
            End Get
            Set
                Me.documentURIsField = value
                Me.RaisePropertyChanged("documentURIs")
            End Set
        End Property
        
        ''' <summary>
        ''' Each criteria entry is written as a customCriteria element whose children follow the
        ''' criteria class's own Order (id, then value).
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("customCriteria", Order:=6)>  _
        Public Property customCriteria() As criteria()
            Get
                Return Me.customCriteriaField
            End Get
            Set
                Me.customCriteriaField = value
                Me.RaisePropertyChanged("customCriteria")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class patientIdentifier
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Sent first, before extension, as required by Order 0; neither part is validated or
        ''' required here.
        ''' </summary>
        Private rootField As String
        
        Private extensionField As String
        
        ''' <summary>
        ''' Plain string element; Nothing omits it, while an empty string writes an empty element,
        ''' so the two cases differ on the wire.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property root() As String
            Get
                Return Me.rootField
            End Get
            Set
                Me.rootField = value
                Me.RaisePropertyChanged("root")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property extension() As String
            Get
                Return Me.extensionField
            End Get
            Set
                Me.extensionField = value
                Me.RaisePropertyChanged("extension")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9221.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/")>  _
    Partial Public Class criteria
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Free-form string key with no validation; it is written before value because of Order 0.
        ''' </summary>
        Private idField As String
        
        Private valueField As value
        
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
        ''' The property and its type share the name value, so inside the setter below the word
        ''' value means the incoming parameter, not the type.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property value() As value
            Get
                Return Me.valueField
            End Get
            Set
                ' Assigns the setter's implicit parameter; the nested object is stored by
                ' reference, so later edits to it raise no event here.
                Me.valueField = value
                Me.RaisePropertyChanged("value")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Same pattern as the other classes: each setter passes its own property name, including
        ''' "value" for the nested object.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
