Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Linq
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json
Imports System.Xml.Serialization


Partial Public Class TortaRix

    ''' <summary>
    ''' Every header value, the section codes and the specimen display come from the first element
    ''' only, so an empty list throws when it is indexed, and all elements are taken to belong to
    ''' that one section. The function has no declared return type, so callers receive the XElement
    ''' as Object.
    ''' </summary>
    Private Function ex_cda_component(esami As List(Of cdaEsame))

        ' The table rows and the observation list use the same filter, referenceRangeHighValue <>
        ' "*", so row n of the table and observation n describe the same element; change both
        ' filters together. An element whose high value is exactly "*" appears nowhere in the body
        ' except as the header row when it is first. A Nothing high value is not equal to "*" in
        ' VB string comparison, so such elements are kept. The range cell is written as "low -
        ' high", e.g. "3.5 - 5.0". In a VB XML literal, an attribute whose embedded value is
        ' Nothing is left out rather than written empty. The specimen code is always "BLD"; only
        ' its displayName varies. The xsi prefix is declared on the value element itself, so
        ' xsi:type="IVL_PQ" resolves without a declaration higher up. The LINQ queries inside the
        ' literal are enumerated while the XElement is built, so later changes to the list do not
        ' alter the returned element.
        Return <component>
                <structuredBody>
                       <!-- sezione di tipo 1 -->
                       <component>
                           <section>
                               <code code=<%= esami.Item(0).sectionCode %> codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName=<%= esami.Item(0).sectionCodeDisplay %>>
                                   <translation code="CH04" codeSystem="2.16.840.1.113883.2.9.2.50120.6.1" codeSystemName="Laboratorio" codeSystemVersion="1.0"/>
                               </code>
                               <component>
                                   <section>
                                       <code code="EU" codeSystem="2.16.840.1.113883.2.9.2.50120.6.1" codeSystemName="Laboratorio" codeSystemVersion="1.0" displayName=<%= esami.Item(0).sectionCodeDisplay %>/>
                                       <title><%= esami.Item(0).subSectionTitle %></title>
                                       <text>
                                           <table border="1" width="100%">
                                               <thead>
                                                   <tr>
                                                       <th><%= esami.Item(0).observationCodeDisplay %></th>
                                                       <th><%= esami.Item(0).observationValue %></th>
                                                       <th><%= esami.Item(0).observationValueUnit %></th>
                                                       <th><%= esami.Item(0).referenceRangeLowValue %></th>
                                                   </tr>
                                               </thead>
                                               <tbody>
                                                   <%= From es In esami
                                                       Where es.referenceRangeHighValue <> "*"
                                                       Select <tr>
                                                                  <th><%= es.observationCodeDisplay %></th>
                                                                  <td><%= es.observationValue %></td>
                                                                  <td><%= es.observationValueUnit %></td>
                                                                  <td><%= es.referenceRangeLowValue %> - <%= es.referenceRangeHighValue %></td>
                                                              </tr> %>
                                               </tbody>
                                           </table>
                                       </text>
                                       <entry typeCode="DRIV">
                                           <act classCode="ACT" moodCode="EVN">
                                               <code code="EU" codeSystem="2.16.840.1.113883.2.9.2.50120.6.1" codeSystemVersion="1.0" displayName=<%= esami.Item(0).sectionCodeDisplay %>/>
                                               <statusCode code="completed"/>
                                               <specimen typeCode="SPC">
                                                   <specimenRole classCode="SPEC">
                                                       <specimenPlayingEntity>
                                                           <code code="BLD" codeSystem="2.16.840.1.113883.5.129" codeSystemName="SpecimenType" displayName=<%= esami.Item(0).SpecimenCodeDisplay %>/>
                                                       </specimenPlayingEntity>
                                                   </specimenRole>
                                               </specimen>
                                               <entryRelationship typeCode="COMP">
                                                   <organizer classCode="BATTERY" moodCode="EVN">
                                                       <code code="EU" codeSystem="2.16.840.1.113883.2.9.2.50120.6.1" codeSystemName="Laboratorio" codeSystemVersion="1.0"/>
                                                       <statusCode code="completed"/>
                                                       <!-- lista observation -->
                                                       <%= From es In esami
                                                           Where es.referenceRangeHighValue <> "*"
                                                           Select <component>
                                                                      <!-- OBS n. x -->
                                                                      <observation classCode="OBS" moodCode="EVN">
                                                                          <code code="EF11" codeSystem="2.16.840.1.113883.2.9.2.50120.6.1" codeSystemName="Laboratorio" codeSystemVersion="1.0" displayName=<%= es.observationCodeDisplay %>>
                                                                              <translation code=<%= es.observationCodeLoinc %> codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" codeSystemVersion="2.19"/>
                                                                          </code>
                                                                          <statusCode code="completed"/>
                                                                          <effectiveTime value=<%= es.observationEffectiveTime %>/>
                                                                          <referenceRange>
                                                                              <observationRange>
                                                                                  <value xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xsi:type="IVL_PQ">
                                                                                      <low value=<%= es.referenceRangeLowValue %> unit=<%= es.observationValueUnit %>/>
                                                                                      <high value=<%= es.referenceRangeHighValue %> unit=<%= es.observationValueUnit %>/>
                                                                                  </value>
                                                                                  <interpretationCode code=<%= es.interpretationCodeCode %> codeSystem="2.16.840.1.113883.5.83"/>
                                                                              </observationRange>
                                                                          </referenceRange>
                                                                      </observation>
                                                                  </component> %>
                                                   </organizer>
                                               </entryRelationship>
                                           </act>
                                       </entry>
                                   </section>
                               </component>
                           </section>
                       </component>
                </structuredBody>
            </component>
    End Function

End Class



    'classe che contiene l'oggetto esame estratto dalla RecepATOR
    Public Class cdaEsame
        ''' <summary>
        ''' This is written as the section code attribute under the LOINC code system, taken from
        ''' the first element of the list only.
        ''' </summary>
        Public sectionCode As String 'mappa la sotto-sezione accredia corrispondente DM 20/7/2012
        Public sectionCodeReg As String 'mappa la sotto-sezione accredia corrispondente regionale
        Public sectionCodeNaz As String 'mappa la sotto-sezione accredia corrispondente naz
        Public sectionCodeLoinc As String 'mappa la sotto-sezione accredia corrispondente naz
        Public sectionCodeName As String 'mappa la sotto-sezione accredia corrispondente DM 20/7/2012
        Public sectionCodeDisplay As String 'mappa la sotto-sezione accredia corrispondente DM 20/7/2012
        Public sectionCodeDisplayLoinc As String 'mappa la sotto-sezione accredia corrispondente DM 20/7/2012
        ''' <summary>
        ''' It is declared without a type, so it holds Object.
        ''' </summary>
        Public narrativeTableRow
        Public observationValueType As String 'mappa il campo OBX-2, Tipo Dato (CE, NM, DT, TX, CX)
        Public subSectionCode As String 'mappa la sotto-sezione accredia secondo recepATOR
        Public subSectionCodeDisplay As String 'mappa la sotto-sezione accredia secondo recepATOR
        Public subSectionTitle As String 'mappa la sotto-sezione accredia secondo recepATOR
        Public textComment As String
        Public textCommentMult As String
        Public observationCode As String 'mappa il codice locale se di dimensioni minori o uguali a 7, il codice GAAz diversamente
        Public observationCodeDisplay As String 'mappa il nome
        Public observationCodeName As String 'mappa il codice locale se di dimensioni minori o uguali a 7, il codice GAAz diversamente
        Public observationCodeLoinc As String
        Public StatusCode As String
        ''' <summary>
        ''' This is written unchanged as the effectiveTime value attribute, with no check on its
        ''' format.
        ''' </summary>
        Public observationEffectiveTime As String
        Public observationValue As String 'mappa il risultato parametro
        Public observationValueUnit As String 'mappa il risultato unità di misura
        Public renderMultimedia As String

        Public observationMedia As String 'mappa il multimedia (pdf, jpeg)
        Public observationMediaType As String 'mappa il campo OBX-2, Tipo Dato (CE, NM, DT, ST, TX, CX)
        Public observationMediaReference As String 'mappa il campo OBX-5 Observation value che contiene il multimedia
        Public observationMediaID As String 'mappa il campo OBX-5 Observation value che contiene il multimedia
        ''' <summary>
        ''' Low and high are written as plain strings both in the table cell and in the IVL_PQ
        ''' low/high value attributes, paired with observationValueUnit.
        ''' </summary>
        Public referenceRangeLowValue As String 'mappa il campo OBX-7 Riferimento minimo testuale
        Public referenceRangeHighValue As String 'mappa il campo OBX-7 Riferimento massimo  testuale
        Public interpretationCodeCode As String

        Public txtCeppo As String
        Public SpecimenCode As String
        Public SpecimenCodeDisplay As String

        'informazioni Particolari utili per la configurazione per le sotto-sezioni specifiche come Microrganismi + Antibiotico Test, ... + Microscopia, ... etc..
        Public microNote As String 'campo OBX-3 vales "MicroNote"
        Public antibioticCode As String 'campo OBX-3 vales es. "3902-3" 'codice dell'antibiott
        Public antibioticCodeDisplay As String 'campo OBX-5 valore dell'antibiotico
        Public RSIResult As String 'campo OBX-3="52475-4" 'risultato RSI
        Public MICValue As String 'campo OBX-3="6920-4" 'risultato MIC
        Public antibioticNote As String 'campo OBX-3 vales "57149-9" 'nota su antibioticoTest
        Public Batterio As Boolean

        Public BatterioIdentificato As String 'mappa il campo OBX-5 Batterio identificato al campo 1-i
        Public BatterioIdentificatoLoinc As String 'mappa il campo OBX-5 Batterio identificato al codice 29768.9
        Public BatterioNumColonie As String 'mappa il campo OBX-5 Numero di colonia
        Public BatterioAntibiotico As String 'mappa il campo OBX-5 valore dell'antibiotico
        Public BatterioAntibioticoLoinc As String 'mappa il campo OBX-5 valore dell'antibiotico
        Public BatterioNote As String
        Public MethodCode As String
        Public MethodDisplay As String

        Public Rip As String
        Public RipTot As String
        Public NrPrelievi As String
        Public DatePrelievi As String
        Public renderLine As String 'non vuoto: la riga non va nel referto (né tabella né observation)

    End Class


    ''' <summary>
    ''' This is a plain holder passed to SecurityBehavior.datiAss. Every field, including notBefore
    ''' and NotOnOrAfter, is a String, so no format is checked here.
    ''' </summary>
    Public Class DatiAssertion
        Public addAssertions As Boolean
        Public appCreated As String
        Public appNome As String
        Public appProduttore As String
        Public appVersione As String
        Public appNonce As String
        Public appDigest As String
        Public opCodiceFiscale As String
        Public opCodStruttura As String
        Public opRuolo As String
        Public patientId As String
        Public organization As String
        Public subjectorganization As String
        Public organizationId As String
        Public subjectId As String
        Public action As String
        Public locality As String
        Public confindentiality As String
        Public consent As String
        Public notBefore As String
        Public NotOnOrAfter As String
        Public permission As String
        Public practicesettingcode As String
        Public administrativerequest As String
        Public healthcarefacilitytypecode As String
    End Class

    Public Class BasicAuthenticationInspector
        Implements IClientMessageInspector

        ''' <summary>
        ''' This is an empty string when no credentials were given; BeforeSendRequest tests it
        ''' against "".
        ''' </summary>
        Private _authorization As String
        Private _cert As X509Certificate2
        Private m_LastRequestXML As String
        Public Property LastRequestXML() As String
            Get
                Return m_LastRequestXML
            End Get
            Private Set(value As String)
                m_LastRequestXML = value
            End Set
        End Property

        Private m_LastResponseXML As String
        Public Property LastResponseXML() As String
            Get
                Return m_LastResponseXML
            End Get
            Private Set(value As String)
                m_LastResponseXML = value
            End Set
        End Property

        Public Sub New(username As String, password As String, cert As X509Certificate2)
            If Not String.IsNullOrEmpty(username) AndAlso Not String.IsNullOrEmpty(password) Then
                ' The value is "Basic " plus the Base64 of the UTF-8 bytes of "username:password",
                ' e.g. "a" and "b" give "Basic YTpi". A colon inside the username would be
                ' indistinguishable from the separator.
                Me._authorization = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(String.Format("{0}:{1}", username, password)))
            Else
                Me._authorization = ""
            End If

            _cert = cert
        End Sub

        Public Sub AfterReceiveReply(ByRef reply As System.ServiceModel.Channels.Message, correlationState As Object) Implements System.ServiceModel.Dispatcher.IClientMessageInspector.AfterReceiveReply
            ' Only the latest reply is kept, and it is replaced on every call.
            LastResponseXML = reply.ToString()
        End Sub

        Public Function BeforeSendRequest(ByRef messaggio As System.ServiceModel.Channels.Message, channel As System.ServiceModel.IClientChannel) As Object Implements System.ServiceModel.Dispatcher.IClientMessageInspector.BeforeSendRequest
            Dim req As New HttpRequestMessageProperty()

            ' The header is sent only when both username and password were non-empty. With an
            ' empty pair no HttpRequestMessageProperty is attached at all.
            If _authorization <> "" Then
                req.Headers.Add("Authorization", Me._authorization)

                ' This property is a transport property, not part of the SOAP envelope. The
                ' Authorization header therefore never shows up in LastRequestXML.
                messaggio.Properties.Add(HttpRequestMessageProperty.Name, req)
            End If


            ' The request is captured after the header is attached, once per call. Each call
            ' overwrites the previous value.
            LastRequestXML = messaggio.ToString()

            ' Whatever is returned here is handed back as correlationState to AfterReceiveReply,
            ' which ignores it.
            Return messaggio
        End Function

    End Class

    Public Class BasicAuthenticationBehavior
        Implements IEndpointBehavior

        Private _inspector As BasicAuthenticationInspector

        Private ReadOnly _username As String
        Private ReadOnly _password As String
        Private ReadOnly _cert As X509Certificate2

        ''' <summary>
        ''' This is readable only after ApplyClientBehavior has run; see the note there.
        ''' </summary>
        Public ReadOnly Property LastRequestXML() As String
            Get
                Return _inspector.LastRequestXML
            End Get
        End Property

        Public ReadOnly Property LastResponseXML() As String
            Get
                Return _inspector.LastResponseXML
            End Get
        End Property

        Public Sub New(username As String, password As String, cert As X509Certificate2)
            _username = username
            _password = password
            _cert = cert

        End Sub


        Public Sub AddBindingParameters(endpoint As ServiceEndpoint, bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) Implements System.ServiceModel.Description.IEndpointBehavior.AddBindingParameters
            'Nothing to do here
        End Sub

        Public Sub ApplyClientBehavior(endpoint As ServiceEndpoint, clientRuntime As ClientRuntime) Implements System.ServiceModel.Description.IEndpointBehavior.ApplyClientBehavior
            ' A new inspector is created each time the behaviour is applied, and the properties
            ' below read whichever one was created last. Until this has run, _inspector is
            ' Nothing and both properties throw NullReferenceException.
            _inspector = New BasicAuthenticationInspector(_username, _password, _cert)
            clientRuntime.MessageInspectors.Add(_inspector)
        End Sub

        Public Sub ApplyDispatchBehavior(endpoint As ServiceEndpoint, endpointDispatcher As EndpointDispatcher) Implements System.ServiceModel.Description.IEndpointBehavior.ApplyDispatchBehavior
            'Nothing to do here
        End Sub

        Public Sub Validate(endpoint As ServiceEndpoint) Implements System.ServiceModel.Description.IEndpointBehavior.Validate
            'Nothing to do here
        End Sub

    End Class


    Public Class SecurityBehavior
        Implements IEndpointBehavior

        ''' <summary>
        ''' These are public fields with no validation. They are read once, in ApplyClientBehavior.
        ''' </summary>
        Public CertCN As String
        Public PinCNS As String
        Public datiAss As DatiAssertion

        Private securityInspector As SecurityInspector

        Public ReadOnly Property LastRequestXML() As String
            Get
                Return securityInspector.LastRequestXML
            End Get
        End Property

        Public ReadOnly Property LastResponseXML() As String
            Get
                Return securityInspector.LastResponseXML
            End Get
        End Property

        Public Sub New()
            ' Unlike BasicAuthenticationBehavior, the inspector exists from construction, so
            ' LastRequestXML and LastResponseXML can be read before the channel is opened without
            ' a null reference.
            Me.securityInspector = New SecurityInspector()
        End Sub

        Public Sub AddBindingParameters(endpoint As ServiceEndpoint, bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) Implements System.ServiceModel.Description.IEndpointBehavior.AddBindingParameters
            'Nothing to do here
        End Sub

        Public Sub ApplyClientBehavior(endpoint As ServiceEndpoint, clientRuntime As ClientRuntime) Implements System.ServiceModel.Description.IEndpointBehavior.ApplyClientBehavior
            ' CertCN, PinCNS and datiAss are passed to the inspector only here, when the behaviour
            ' is applied to the client runtime. They must therefore be set before that point, and
            ' later reassignments of these fields are not seen by the inspector. Applying the
            ' behaviour twice adds the same inspector instance twice.
            securityInspector.CertCN = CertCN
            securityInspector.PinCNS = PinCNS
            securityInspector.datiAss = datiAss
            clientRuntime.MessageInspectors.Add(Me.securityInspector)
        End Sub

        Public Sub ApplyDispatchBehavior(endpoint As ServiceEndpoint, endpointDispatcher As EndpointDispatcher) Implements System.ServiceModel.Description.IEndpointBehavior.ApplyDispatchBehavior
            'Nothing to do here
        End Sub

        Public Sub Validate(endpoint As ServiceEndpoint) Implements System.ServiceModel.Description.IEndpointBehavior.Validate
            'Nothing to do here
        End Sub

    End Class
