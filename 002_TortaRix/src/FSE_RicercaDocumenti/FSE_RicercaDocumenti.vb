' Data classes that XmlSerializer maps to and from a document search request and its supporting
' records. RicercaDocumentiRichiesta is the request root: its Order attributes fix the sequence of
' its child elements from 0 to 22. Its ElencoCFAssistito property nests cfAssistitoType items, and
' its OpzioniRequest property holds opzioniType values. erroreType and eventCodeListType are
' separate records that the request does not reference here. In every class, each setter stores
' the value and then raises PropertyChanged with the property's name, so bound listeners see each
' change. Option Strict Off lets callers assign values through implicit narrowing or late binding.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace FSE_RicercaDocumenti

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://ricercadocumentirichiesta.xsd.fse.ini.finanze.it")>  _
    Public Class RicercaDocumentiRichiesta
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Every field is a String or an array, so the serializer writes the text exactly as it was
        ''' set and reads it back unchanged. A Nothing string produces no element at all, and an
        ''' empty string produces an empty element. Because one member uses Order, every serialized
        ''' member must carry one, and moving a number moves that element in the output.
        ''' </summary>
        Private identificativoUtenteField As String

        ''' <summary>
        ''' The property over this field starts with a lowercase letter. The element name is taken
        ''' from the property name, so the XML element is written as pinCode with exactly that
        ''' casing.
        ''' </summary>
        Private pinCodeField As String

        Private identificativoOrganizzazioneField As String

        Private descrizioneOrganizzazioneField As String

        Private strutturaUtenteField As String

        Private ruoloUtenteField As String

        Private contestoOperativoField As String

        ''' <summary>
        ''' TipoDocumento holds a single value. TipologiaDocumento further down is the repeatable
        ''' list.
        ''' </summary>
        Private tipoDocumentoField As String

        Private identificativoAssistitoField As String

        Private presaInCaricoField As String

        Private tipoAttivitaField As String

        ''' <summary>
        ''' When this array is Nothing, the whole ElencoCFAssistito wrapper element is left out of
        ''' the output. When it is an empty array, an empty wrapper element is written.
        ''' </summary>
        Private elencoCFAssistitoField() As cfAssistitoType

        Private identificativoAssistitoDocField As String

        Private statoDocumentoField As String

        ''' <summary>
        ''' This array is flattened. Each entry becomes its own TipologiaDocumento element with no
        ''' wrapper element around the group. For example, {"A","B"} writes two sibling
        ''' TipologiaDocumento elements at position 14 in the sequence.
        ''' </summary>
        Private tipologiaDocumentoField() As String

        ''' <summary>
        ''' The search range bounds are kept as plain strings rather than dates. No date formatting
        ''' happens during serialization, so the caller's text for DataRicercaDA and DataRicercaA
        ''' goes out as given.
        ''' </summary>
        Private dataRicercaDAField As String

        Private dataRicercaAField As String

        ''' <summary>
        ''' Like TipologiaDocumento, this array is written as repeated IdentificativoDocumento
        ''' elements with no wrapper.
        ''' </summary>
        Private identificativoDocumentoField() As String

        Private identificativoApplicativoRichiedenteField As String

        Private fornitoreApplicativoRichiedenteField As String

        Private versioneApplicativoRichiedenteField As String

        Private opzioniRispostaField As String

        ''' <summary>
        ''' Each opzioniType entry is written as a separate OpzioniRequest element. This is the last
        ''' element of the request, at Order 22.
        ''' </summary>
        Private opzioniRequestField() As opzioniType

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property IdentificativoUtente() As String
            Get
                ' The element name comes from the property name because the attribute gives none.
                ' Renaming this property renames the XML element it reads and writes.
                Return Me.identificativoUtenteField
            End Get
            Set(ByVal value As String)
                ' The field is assigned before the event is raised, so a handler that reads the
                ' property back gets the new value.
                Me.identificativoUtenteField = value
                ' The literal must match the property name exactly. Listeners that filter by name
                ' stop reacting if the property is renamed and this string is not.
                Me.RaisePropertyChanged("IdentificativoUtente")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property pinCode() As String
            Get
                Return Me.pinCodeField
            End Get
            Set(ByVal value As String)
                Me.pinCodeField = value
                ' The notification name keeps the lowercase spelling of the property, matching the
                ' rule used by every other setter.
                Me.RaisePropertyChanged("pinCode")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
        Public Property IdentificativoOrganizzazione() As String
            Get
                Return Me.identificativoOrganizzazioneField
            End Get
            Set(ByVal value As String)
                Me.identificativoOrganizzazioneField = value
                Me.RaisePropertyChanged("IdentificativoOrganizzazione")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
        Public Property DescrizioneOrganizzazione() As String
            Get
                Return Me.descrizioneOrganizzazioneField
            End Get
            Set(ByVal value As String)
                Me.descrizioneOrganizzazioneField = value
                Me.RaisePropertyChanged("DescrizioneOrganizzazione")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> _
        Public Property StrutturaUtente() As String
            Get
                Return Me.strutturaUtenteField
            End Get
            Set(ByVal value As String)
                Me.strutturaUtenteField = value
                Me.RaisePropertyChanged("StrutturaUtente")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)> _
        Public Property RuoloUtente() As String
            Get
                Return Me.ruoloUtenteField
            End Get
            Set(ByVal value As String)
                Me.ruoloUtenteField = value
                Me.RaisePropertyChanged("RuoloUtente")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)> _
        Public Property ContestoOperativo() As String
            Get
                Return Me.contestoOperativoField
            End Get
            Set(ByVal value As String)
                Me.contestoOperativoField = value
                Me.RaisePropertyChanged("ContestoOperativo")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)> _
        Public Property TipoDocumento() As String
            Get
                Return Me.tipoDocumentoField
            End Get
            Set(ByVal value As String)
                Me.tipoDocumentoField = value
                Me.RaisePropertyChanged("TipoDocumento")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)> _
        Public Property IdentificativoAssistito() As String
            Get
                Return Me.identificativoAssistitoField
            End Get
            Set(ByVal value As String)
                Me.identificativoAssistitoField = value
                Me.RaisePropertyChanged("IdentificativoAssistito")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)> _
        Public Property PresaInCarico() As String
            Get
                Return Me.presaInCaricoField
            End Get
            Set(ByVal value As String)
                Me.presaInCaricoField = value
                Me.RaisePropertyChanged("PresaInCarico")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=10)> _
        Public Property TipoAttivita() As String
            Get
                Return Me.tipoAttivitaField
            End Get
            Set(ByVal value As String)
                Me.tipoAttivitaField = value
                Me.RaisePropertyChanged("TipoAttivita")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=11),  _
         System.Xml.Serialization.XmlArrayItemAttribute("CFAssistito", Namespace:="http://tipodatiricercadocumenti.xsd.fse.ini.finanze.it", IsNullable:=false)>  _
        Public Property ElencoCFAssistito() As cfAssistitoType()
            Get
                ' The getter returns the stored array itself, not a copy. Changes a caller makes
                ' to its items alter this request directly.
                Return Me.elencoCFAssistitoField
            End Get
            Set(ByVal value As cfAssistitoType())
                ' Only replacing the whole array raises PropertyChanged. Changing or adding items
                ' inside the existing array sends no notification.
                Me.elencoCFAssistitoField = value
                Me.RaisePropertyChanged("ElencoCFAssistito")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=12)> _
        Public Property IdentificativoAssistitoDoc() As String
            Get
                Return Me.identificativoAssistitoDocField
            End Get
            Set(ByVal value As String)
                Me.identificativoAssistitoDocField = value
                Me.RaisePropertyChanged("IdentificativoAssistitoDoc")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=13)> _
        Public Property StatoDocumento() As String
            Get
                Return Me.statoDocumentoField
            End Get
            Set(ByVal value As String)
                Me.statoDocumentoField = value
                Me.RaisePropertyChanged("StatoDocumento")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("TipologiaDocumento", Order:=14)> _
        Public Property TipologiaDocumento() As String()
            Get
                ' The element name is set explicitly in the attribute. Renaming this property
                ' would not change the XML element name, unlike the properties that give no name.
                Return Me.tipologiaDocumentoField
            End Get
            Set(ByVal value As String())
                Me.tipologiaDocumentoField = value
                Me.RaisePropertyChanged("TipologiaDocumento")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=15)> _
        Public Property DataRicercaDA() As String
            Get
                ' The serializer checks neither the format nor the order of the two bounds.
                ' DataRicercaDA can be set later than DataRicercaA and will still be written.
                Return Me.dataRicercaDAField
            End Get
            Set(ByVal value As String)
                Me.dataRicercaDAField = value
                Me.RaisePropertyChanged("DataRicercaDA")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=16)> _
        Public Property DataRicercaA() As String
            Get
                Return Me.dataRicercaAField
            End Get
            Set(ByVal value As String)
                Me.dataRicercaAField = value
                Me.RaisePropertyChanged("DataRicercaA")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("IdentificativoDocumento", Order:=17)> _
        Public Property IdentificativoDocumento() As String()
            Get
                ' The array is returned by reference, the same as TipologiaDocumento.
                Return Me.identificativoDocumentoField
            End Get
            Set(ByVal value As String())
                Me.identificativoDocumentoField = value
                Me.RaisePropertyChanged("IdentificativoDocumento")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=18)> _
        Public Property IdentificativoApplicativoRichiedente() As String
            Get
                Return Me.identificativoApplicativoRichiedenteField
            End Get
            Set(ByVal value As String)
                Me.identificativoApplicativoRichiedenteField = value
                Me.RaisePropertyChanged("IdentificativoApplicativoRichiedente")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=19)> _
        Public Property FornitoreApplicativoRichiedente() As String
            Get
                Return Me.fornitoreApplicativoRichiedenteField
            End Get
            Set(ByVal value As String)
                Me.fornitoreApplicativoRichiedenteField = value
                Me.RaisePropertyChanged("FornitoreApplicativoRichiedente")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=20)> _
        Public Property VersioneApplicativoRichiedente() As String
            Get
                Return Me.versioneApplicativoRichiedenteField
            End Get
            Set(ByVal value As String)
                Me.versioneApplicativoRichiedenteField = value
                Me.RaisePropertyChanged("VersioneApplicativoRichiedente")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=21)> _
        Public Property OpzioniRisposta() As String
            Get
                Return Me.opzioniRispostaField
            End Get
            Set(ByVal value As String)
                Me.opzioniRispostaField = value
                Me.RaisePropertyChanged("OpzioniRisposta")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("OpzioniRequest", Order:=22)> _
        Public Property OpzioniRequest() As opzioniType()
            Get
                ' The getter returns the stored array itself, so edits made to its items are not
                ' announced through PropertyChanged.
                Return Me.opzioniRequestField
            End Get
            Set(ByVal value As opzioniType())
                ' Setting Nothing here removes every OpzioniRequest element from the next
                ' serialized output.
                Me.opzioniRequestField = value
                Me.RaisePropertyChanged("OpzioniRequest")
            End Set
        End Property

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' In VB, RaiseEvent does nothing when no handler is attached, so no Nothing check is
            ' needed. The event fires on every set, even when the new value equals the old one.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tipodatiricercadocumenti.xsd.fse.ini.finanze.it"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class cfAssistitoType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Each cfAssistitoType becomes one CFAssistito item inside the request's ElencoCFAssistito
        ''' wrapper. Its cf element is written first, at Order 0.
        ''' </summary>
        Private cfField As String

        ''' <summary>
        ''' Attivo is kept as text rather than Boolean, so whatever string is set is written as is,
        ''' with no true/false conversion.
        ''' </summary>
        Private attivoField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property cf() As String
            Get
                Return Me.cfField
            End Get
            Set(ByVal value As String)
                ' A plain assignment with no validation: any string, including Nothing or empty,
                ' is accepted.
                Me.cfField = value
                Me.RaisePropertyChanged("cf")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property attivo() As String
            Get
                Return Me.attivoField
            End Get
            Set(ByVal value As String)
                Me.attivoField = value
                ' The notification name is the lowercase property name, which matches how the
                ' property is declared.
                Me.RaisePropertyChanged("attivo")
            End Set
        End Property

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Each class declares its own event and raiser. A handler attached to a request does
            ' not receive changes made to the cfAssistitoType items inside it.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tipodatiricercadocumenti.xsd.fse.ini.finanze.it"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class erroreType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' These four fields hold one error record, written in the order codEsito, esito,
        ''' tipoErrore, fonte by their Order values 0 to 3.
        ''' </summary>
        Private codEsitoField As String

        Private esitoField As String

        Private tipoErroreField As String

        Private fonteField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property codEsito() As String
            Get
                ' The value is returned as stored. The outcome code is not interpreted anywhere in
                ' this class.
                Return Me.codEsitoField
            End Get
            Set(ByVal value As String)
                Me.codEsitoField = value
                Me.RaisePropertyChanged("codEsito")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property esito() As String
            Get
                Return Me.esitoField
            End Get
            Set(ByVal value As String)
                Me.esitoField = value
                Me.RaisePropertyChanged("esito")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
        Public Property tipoErrore() As String
            Get
                Return Me.tipoErroreField
            End Get
            Set(ByVal value As String)
                ' The value is stored as text. No fixed set of error kinds is checked when it is
                ' set.
                Me.tipoErroreField = value
                Me.RaisePropertyChanged("tipoErrore")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)> _
        Public Property fonte() As String
            Get
                Return Me.fonteField
            End Get
            Set(ByVal value As String)
                Me.fonteField = value
                Me.RaisePropertyChanged("fonte")
            End Set
        End Property

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' This raiser behaves like the request's: it fires on every assignment, and it does
            ' nothing when there are no subscribers.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tipodatiricercadocumenti.xsd.fse.ini.finanze.it"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class eventCodeListType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' The three fields of a code-list entry are written in the order valore, descrizione,
        ''' tipo.
        ''' </summary>
        Private valoreField As String

        Private descrizioneField As String

        Private tipoField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property valore() As String
            Get
                ' A Nothing valore leaves its element out of the output entirely, while the other
                ' two elements can still appear.
                Return Me.valoreField
            End Get
            Set(ByVal value As String)
                Me.valoreField = value
                Me.RaisePropertyChanged("valore")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property descrizione() As String
            Get
                Return Me.descrizioneField
            End Get
            Set(ByVal value As String)
                Me.descrizioneField = value
                Me.RaisePropertyChanged("descrizione")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)> _
        Public Property tipo() As String
            Get
                Return Me.tipoField
            End Get
            Set(ByVal value As String)
                Me.tipoField = value
                Me.RaisePropertyChanged("tipo")
            End Set
        End Property

        '''<remarks/>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The notification carries the lowercase property name passed in by each setter of
            ' this class.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
