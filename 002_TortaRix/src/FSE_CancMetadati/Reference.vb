Option Strict Off
Option Explicit On

Imports System.ServiceModel

Namespace FSE_CancMetadati

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://cancellazionemetadatirichiesta.xsd.fse.ini.finanze.it")>  _
    Public Class CancellazioneMetadatiRichiesta
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' These backing fields hold the request data; XmlSerializer reads and writes them through
        ''' the public properties, in the XmlElement Order sequence 0 to 10.
        ''' </summary>
        Private identificativoUtenteField As String

        Private pinCodeField As String

        Private identificativoOrganizzazioneField As String

        Private strutturaUtenteField As String

        Private ruoloUtenteField As String

        Private contestoOperativoField As String

        Private identificativoAssistitoField As String

        Private identificativoDocumentoField As String()

        Private identificativoApplicativoRichiedenteField As String

        Private fornitoreApplicativoRichiedenteField As String

        Private versioneApplicativoRichiedenteField As String

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property IdentificativoUtente() As String
            Get
                Return Me.identificativoUtenteField
            End Get
            Set(ByVal value As String)
                ' Each setter stores the value and then raises PropertyChanged with the property's
                ' name, even when the new value equals the old one.
                Me.identificativoUtenteField = value
                ' The name passed must match the property exactly, or listeners bound to it by
                ' name will not refresh.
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
                ' The XML element name follows the property name, so this one is written as
                ' lowercase "pinCode".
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
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)> _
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
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)> _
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
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)> _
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
        <System.Xml.Serialization.XmlElementAttribute("IdentificativoDocumento", Order:=7)> _
        Public Property IdentificativoDocumento() As String()
            Get
                ' Each array entry becomes its own repeated IdentificativoDocumento element with
                ' no wrapper element around them; a Nothing array writes no element at all.
                Return Me.identificativoDocumentoField
            End Get
            Set(ByVal value As String())
                Me.identificativoDocumentoField = value
                Me.RaisePropertyChanged("IdentificativoDocumento")
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)> _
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
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)> _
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
        <System.Xml.Serialization.XmlElementAttribute(Order:=10)> _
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
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so setting properties needs no
            ' listener.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://cancellazionemetadatiricevuta.xsd.fse.ini.finanze.it")>  _
    Public Class CancellazioneMetadatiRicevuta
        Inherits Object
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class cancellazioneMetadatiRequest

        ''' <summary>
        ''' The message is unwrapped, so the SOAP body holds the CancellazioneMetadatiRichiesta
        ''' element itself, in the request schema's namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://cancellazionemetadatirichiesta.xsd.fse.ini.finanze.it", Order:=0)>  _
        Public CancellazioneMetadatiRichiesta As Global.TortaRix.FSE_CancMetadati.CancellazioneMetadatiRichiesta
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class cancellazioneMetadatiResponse

        ''' <summary>
        ''' The reply is unwrapped the same way: its body is the CancellazioneMetadatiRicevuta
        ''' element, whose class declares no members, so no data inside it is read back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://cancellazionemetadatiricevuta.xsd.fse.ini.finanze.it", Order:=0)>  _
        Public CancellazioneMetadatiRicevuta As Global.TortaRix.FSE_CancMetadati.CancellazioneMetadatiRicevuta
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class cancellazioneMetadatiPTClient
        Inherits System.ServiceModel.ClientBase(Of Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiPT)
        Implements Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiPT

        ''' <summary>
        ''' Both the binding and the endpoint address must be given; ClientBase builds the channel
        ''' from them.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function FSE_CancMetadati_cancellazioneMetadatiPT_cancellazioneMetadati(ByVal request As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiRequest) As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiResponse Implements Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiPT.cancellazioneMetadati
            ' This explicit interface member forwards the wrapped request straight to the channel.
            Return MyBase.Channel.cancellazioneMetadati(request)
        End Function

        ''' <summary>
        ''' Wraps the caller's request object in the message contract, sends it and returns only the
        ''' inner receipt. Faults from the service surface as exceptions thrown by the channel call.
        ''' </summary>
        Public Function cancellazioneMetadati(ByVal CancellazioneMetadatiRichiesta As Global.TortaRix.FSE_CancMetadati.CancellazioneMetadatiRichiesta) As Global.TortaRix.FSE_CancMetadati.CancellazioneMetadatiRicevuta
            Dim inValue As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiRequest = New Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiRequest()
            inValue.CancellazioneMetadatiRichiesta = CancellazioneMetadatiRichiesta
            ' The cast to the contract interface is needed to reach the explicitly implemented
            ' member above, which cannot be called by its interface name on the class itself.
            Dim retVal As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiResponse = CType(Me,Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiPT).cancellazioneMetadati(inValue)
            Return retVal.CancellazioneMetadatiRicevuta
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function FSE_CancMetadati_cancellazioneMetadatiPT_cancellazioneMetadatiAsync(ByVal request As Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiRequest) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiResponse) Implements Global.TortaRix.FSE_CancMetadati.cancellazioneMetadatiPT.cancellazioneMetadatiAsync
            ' The async form takes and returns the message wrappers, so the caller unwraps
            ' CancellazioneMetadatiRicevuta from the completed task.
            Return MyBase.Channel.cancellazioneMetadatiAsync(request)
        End Function
    End Class
End Namespace
