Option Strict Off
Option Explicit On

Imports System.ServiceModel

Namespace FSE_RicercaDocumenti

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://ricercadocumentiricevuta.xsd.fse.ini.finanze.it")>  _
    Public Class RicercaDocumentiRicevuta
        Inherits Object
    End Class

    '''<remarks/>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://tipodatiricercadocumenti.xsd.fse.ini.finanze.it"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class opzioniType
        Inherits Object
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ricercaDocumentiRequest

        ''' <summary>
        ''' With IsWrapped false, the request body is this element itself in the richiesta
        ''' namespace, with no operation wrapper around it; Order 0 makes it the first and here sole
        ''' body part.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://ricercadocumentirichiesta.xsd.fse.ini.finanze.it", Order:=0)>  _
        Public RicercaDocumentiRichiesta As Global.TortaRix.FSE_RicercaDocumenti.RicercaDocumentiRichiesta
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class ricercaDocumentiResponse

        ''' <summary>
        ''' The response is read the same unwrapped way, from the ricevuta namespace. If the reply
        ''' has no such element, this field stays Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://ricercadocumentiricevuta.xsd.fse.ini.finanze.it", Order:=0)>  _
        Public RicercaDocumentiRicevuta As Global.TortaRix.FSE_RicercaDocumenti.RicercaDocumentiRicevuta
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class ricercaDocumentiPTClient
        Inherits System.ServiceModel.ClientBase(Of Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiPT)
        Implements Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiPT

        ''' <summary>
        ''' Binding and address come from the caller, so this client needs no endpoint entry in
        ''' application configuration.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Explicit implementation of the message-contract operation under a separate name, hidden
        ''' from IntelliSense; ricercaDocumenti below reaches it through the interface.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function FSE_RicercaDocumenti_ricercaDocumentiPT_ricercaDocumenti(ByVal request As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiRequest) As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiResponse Implements Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiPT.ricercaDocumenti
            ' The base class creates and opens the channel on first access, so binding or
            ' connection errors appear on the first call, not in the constructor.
            Return MyBase.Channel.ricercaDocumenti(request)
        End Function

        ''' <summary>
        ''' Convenience form: the caller passes and receives the bare payloads, and the request and
        ''' response message objects stay internal to this method.
        ''' </summary>
        Public Function ricercaDocumenti(ByVal RicercaDocumentiRichiesta As Global.TortaRix.FSE_RicercaDocumenti.RicercaDocumentiRichiesta) As Global.TortaRix.FSE_RicercaDocumenti.RicercaDocumentiRicevuta
            Dim inValue As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiRequest = New Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiRequest()
            inValue.RicercaDocumentiRichiesta = RicercaDocumentiRichiesta
            ' The cast is needed because the interface operation is exposed under a different
            ' public name. Calling through ricercaDocumentiPT reaches the explicit method above
            ' and does not recurse here.
            Dim retVal As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiResponse = CType(Me,Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiPT).ricercaDocumenti(inValue)
            ' Returns Nothing when the reply carried no RicercaDocumentiRicevuta element.
            Return retVal.RicercaDocumentiRicevuta
        End Function

        ''' <summary>
        ''' The asynchronous call takes and returns whole message objects, so the caller builds
        ''' ricercaDocumentiRequest and reads RicercaDocumentiRicevuta from the completed task.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function FSE_RicercaDocumenti_ricercaDocumentiPT_ricercaDocumentiAsync(ByVal request As Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiRequest) As System.Threading.Tasks.Task(Of Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiResponse) Implements Global.TortaRix.FSE_RicercaDocumenti.ricercaDocumentiPT.ricercaDocumentiAsync
            ' The channel's task is returned unchanged, so service faults come from awaiting it.
            Return MyBase.Channel.ricercaDocumentiAsync(request)
        End Function
    End Class
End Namespace
