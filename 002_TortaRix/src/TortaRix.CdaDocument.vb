' Builds an HL7 CDA laboratory report as XML and saves it to disk, from fields that the rest of
' this user control fills in beforehand. cda_CreaReferto drives the work. It asks cda_headers or
' cda2_headers, chosen by its flag, for the ClinicalDocument root with the header elements already
' added. It then appends patient, author, custodian and a body built by grouping m_Esami by
' section code, saves the tree to m_cda_FilePath, and returns "" or the exception message. The two
' header builders read the same shared m_cda_ and m_root fields but decide their variant from
' different ones, and cda2_headers also writes m_cda_confidentialityDisplay. The remaining members
' build a fixed sample multimedia section, open a test form and forward focus loss to a helper.
Option Explicit On
Option Strict On


Imports FirmaXadesNet
Imports FirmaXadesNet.Signature.Parameters

Imports System.Net.Http

Imports System.Xml.Linq

Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.Xml


Imports Eu.Dedalus.X1V1Gateway

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

Imports System.Security.Cryptography.X509Certificates
' The report's elements are HL7 v3 ones.
Imports <xmlns="urn:hl7-org:v3">


Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Creates the root ClinicalDocument and adds the header children in a fixed order, all in the
    ''' urn:hl7-org:v3 namespace, and returns it for the caller to extend. Whether m_cda_custodian
    ''' equals "80" decides three things: an extra templateId, a translation under code, and a
    ''' translation under confidentialityCode. Any other value leaves all three out. effectiveTime
    ''' and confidentialityCode may be Nothing, in which case only their attribute is dropped and
    ''' the element itself is still written.
    ''' </summary>
    Private Function cda2_headers(effectiveTime As String, confidentialityCode As String) As XElement
        ' The shared display name follows the code passed in. "V" gives "Very restricted", and any
        ' other value, Nothing included, gives "Normal". The field is overwritten on every call
        ' and read further down for the confidentialityCode displayName.
        m_cda_confidentialityDisplay = "Normal"
        If confidentialityCode = "V" Then m_cda_confidentialityDisplay = "Very restricted"

        Dim id_code As String
        Dim lang_code As String
        Dim setId As String

        ' With custodian "80", the id root and the setId root are the same fixed value. Otherwise
        ' both are built from m_cda_Regione, so a region of "120" gives
        ' "2.16.840.1.113883.2.9.2.120.4.4" for each. Both branches set the same language code.
        If m_cda_custodian = "80" Then
            id_code = "2.16.840.1.113883.2.9.2.80.3.1.4.4"
            setId = id_code
            lang_code = "It-IT"
        Else
            id_code = "2.16.840.1.113883.2.9.2." & m_cda_Regione & ".4.4"
            setId = "2.16.840.1.113883.2.9.2." & m_cda_Regione & ".4.4"
            lang_code = "It-IT"
        End If
        Dim clinicalDocument As XElement

        clinicalDocument = New XElement(XName.Get("ClinicalDocument", "urn:hl7-org:v3"))
        ' An xmlns attribute with no namespace is a default-namespace declaration. It equals the
        ' element's own namespace, so the root is saved without a prefix. The next two attributes,
        ' in the xmlns namespace, declare the mif and xsi prefixes, and xsi is then used by
        ' schemaLocation.
        clinicalDocument.Add(New XAttribute(XName.Get("xmlns", ""), "urn:hl7-org:v3"))
        clinicalDocument.Add(New XAttribute(XName.Get("mif", "http://www.w3.org/2000/xmlns/"), "urn:hl7-org:v3/mif"))
        clinicalDocument.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        clinicalDocument.Add(New XAttribute(XName.Get("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance"), "urn:hl7-org:v3 CDA.xsd"))

        ' .INT.CDA2 header

        clinicalDocument.Add(New XElement(XName.Get("realmCode", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "IT")))

        clinicalDocument.Add(New XElement(XName.Get("typeId", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.1.3"), New XAttribute(XName.Get("extension", ""), "POCD_HD000040")))

        clinicalDocument.Add(New XElement(XName.Get("templateId", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.10.1.1"), New XAttribute(XName.Get("extension", ""), "1.1")))

        ' LINQ to XML ignores an Add of Nothing, so for any custodian other than "80" the root
        ' keeps a single templateId.
        clinicalDocument.Add(If(m_cda_custodian <> "80",
        Nothing,
        New XElement(XName.Get("templateId", "urn:hl7-org:v3"),
                New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.2.80.3.1.10.1"),
                New XAttribute(XName.Get("extension", ""), "2018.05"))))

        ' The extension attribute taken from m_rootId is left out when that field is Nothing,
        ' giving an id with a root alone. setId below follows the same rule with the same value.
        clinicalDocument.Add(New XElement(XName.Get("id", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), id_code), If(m_rootId Is Nothing, Nothing, New XAttribute(XName.Get("extension", ""), m_rootId))))

        ' Both branches write the same LOINC code and display name. Only the "80" branch nests a
        ' SOLE document-type translation carrying a qualifier whose name is PR and whose value is
        ' PN.
        clinicalDocument.Add(If(m_cda_custodian <> "80",
        New XElement(XName.Get("code", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "11502-2"),
                                            New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"),
                                            New XAttribute(XName.Get("codeSystemName", ""), "LOINC"), New XAttribute(XName.Get("displayName", ""), "Referto di Laboratorio")),
        New XElement(XName.Get("code", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "11502-2"),
                                            New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"),
                                            New XAttribute(XName.Get("codeSystemName", ""), "LOINC"),
                                            New XAttribute(XName.Get("displayName", ""), "Referto di Laboratorio"),
                                              New XElement(XName.Get("translation", "urn:hl7-org:v3"),
                                                    New XAttribute(XName.Get("code", ""), "LAB"),
                                                    New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.2"),
                                                    New XAttribute(XName.Get("codeSystemName", ""), "Tipologie documento SOLE"),
                                                    New XAttribute(XName.Get("displayName", ""), "Rapporto di Medicina di Laboratorio"),
                                                    New XElement(XName.Get("qualifier", "urn:hl7-org:v3"),
                                                            New XElement(XName.Get("name", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "PR"),
                                                                                                New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.1"),
                                                                                                New XAttribute(XName.Get("codeSystemName", ""), "SOLE"),
                                                                                                New XAttribute(XName.Get("displayName", ""), "Priorita' Referto")),
                                                            New XElement(XName.Get("value", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "PN"),
                                                                                                New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.1"),
                                                                                                New XAttribute(XName.Get("codeSystemName", ""), "SOLE"),
                                                                                                New XAttribute(XName.Get("displayName", ""), "Priorita Normale")))))))

        clinicalDocument.Add(New XElement(XName.Get("title", "urn:hl7-org:v3"), "Referto di Laboratorio"))

        ' The value is written as received, with no format check. cda_CreaReferto passes TodayTime
        ' here.
        clinicalDocument.Add(New XElement(XName.Get("effectiveTime", "urn:hl7-org:v3"), If(effectiveTime Is Nothing, Nothing, New XAttribute(XName.Get("value", ""), effectiveTime))))

        ' displayName reads the field set at the top of the method, so it tracks the code passed
        ' in. The AN translation is added only when the custodian is "80".
        clinicalDocument.Add(New XElement(XName.Get("confidentialityCode", "urn:hl7-org:v3"), If(confidentialityCode Is Nothing, Nothing, New XAttribute(XName.Get("code", ""), confidentialityCode)), New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.25"), New XAttribute(XName.Get("codeSystemName", ""), "HL7 Confidentiality"),
                New XAttribute(XName.Get("displayName", ""), m_cda_confidentialityDisplay),
                                    If(m_cda_custodian <> "80",
                                        Nothing,
                                        New XElement(XName.Get("translation", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "AN"),
                                                                                    New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.1"),
                                                                                    New XAttribute(XName.Get("codeSystemName", ""), "SOLE"),
                                                                                    New XAttribute(XName.Get("displayName", ""), "Accesso Normale")))))

        ' .INT.Inf. del paziente
        clinicalDocument.Add(New XElement(XName.Get("languageCode", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), lang_code)))
        ' assigningAuthorityName is optional too and is dropped when m_rootAuthorityName is
        ' Nothing, independently of the extension.
        clinicalDocument.Add(New XElement(XName.Get("setId", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), setId), If(m_rootId Is Nothing, Nothing, New XAttribute(XName.Get("extension", ""), m_rootId)), If(m_rootAuthorityName Is Nothing, Nothing, New XAttribute(XName.Get("assigningAuthorityName", ""), m_rootAuthorityName))))
        ' This layout always writes version 1, and cda_headers always writes 2.
        clinicalDocument.Add(New XElement(XName.Get("versionNumber", "urn:hl7-org:v3"), New XAttribute(XName.Get("value", ""), "1")))

        Return clinicalDocument
    End Function

    ''' <summary>
    ''' Writes the same elements in the same order as cda2_headers, with these differences. The "80"
    ''' variant is chosen by m_cda_Regione rather than m_cda_custodian. The code element also
    ''' carries codeSystemVersion "2.19". The confidentiality displayName is fixed at "Normal"
    ''' whatever code is passed. This method neither reads nor writes m_cda_confidentialityDisplay.
    ''' </summary>
    Private Function cda_headers(effectiveTime As String, confidentialityCode As String) As XElement
        Dim id_code As String
        Dim lang_code As String

        Dim setId As String

        ' For region "80" the ids and language match the custodian-"80" case of cda2_headers.
        ' Otherwise the id root embeds m_cda_custodian, so custodian "050" gives
        ' "2.16.840.1.113883.2.9.2.050.4.4". The setId root is a constant that depends on neither
        ' field, so here id and setId differ. The language code also becomes "ita-IT" instead of
        ' "It-IT".
        If m_cda_Regione = "80" Then
            id_code = "2.16.840.1.113883.2.9.2.80.3.1.4.4"
            setId = id_code
            lang_code = "It-IT"
        Else
            id_code = "2.16.840.1.113883.2.9.2." & m_cda_custodian & ".4.4"
            setId = "2.16.840.1.113883.2.9.2.50120.4.4"
            lang_code = "ita-IT"
        End If
        Dim clinicalDocument As XElement
        clinicalDocument = New XElement(XName.Get("ClinicalDocument", "urn:hl7-org:v3"))
        clinicalDocument.Add(New XAttribute(XName.Get("xmlns", ""), "urn:hl7-org:v3"))
        clinicalDocument.Add(New XAttribute(XName.Get("mif", "http://www.w3.org/2000/xmlns/"), "urn:hl7-org:v3/mif"))
        clinicalDocument.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        clinicalDocument.Add(New XAttribute(XName.Get("schemaLocation", "http://www.w3.org/2001/XMLSchema-instance"), "urn:hl7-org:v3 CDA.xsd"))

        ' .INT.CDA2 header

        clinicalDocument.Add(New XElement(XName.Get("realmCode", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "IT")))

        clinicalDocument.Add(New XElement(XName.Get("typeId", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.1.3"), New XAttribute(XName.Get("extension", ""), "POCD_HD000040")))

        clinicalDocument.Add(New XElement(XName.Get("templateId", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.10.1.1"), New XAttribute(XName.Get("extension", ""), "1.1")))

        ' As in cda2_headers, adding Nothing adds nothing, so the second templateId appears only
        ' for region "80".
        clinicalDocument.Add(If(m_cda_Regione <> "80",
        Nothing,
        New XElement(XName.Get("templateId", "urn:hl7-org:v3"),
                New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.2.80.3.1.10.1"),
                New XAttribute(XName.Get("extension", ""), "2018.05"))))


        ' The extension is omitted when m_rootId is Nothing. setId below shares this value and
        ' rule.
        clinicalDocument.Add(New XElement(XName.Get("id", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), id_code), If(m_rootId Is Nothing, Nothing, New XAttribute(XName.Get("extension", ""), m_rootId))))

        ' Unlike cda2_headers, both branches include codeSystemVersion. The SOLE translation and
        ' its priority qualifier are nested only for region "80".
        clinicalDocument.Add(If(m_cda_Regione <> "80",
        New XElement(XName.Get("code", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "11502-2"),
                                            New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"),
                                            New XAttribute(XName.Get("codeSystemName", ""), "LOINC"),
                                            New XAttribute(XName.Get("codeSystemVersion", ""), "2.19"),
                                            New XAttribute(XName.Get("displayName", ""), "Referto di Laboratorio")),
         New XElement(XName.Get("code", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "11502-2"),
                                            New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"),
                                            New XAttribute(XName.Get("codeSystemName", ""), "LOINC"),
                                            New XAttribute(XName.Get("codeSystemVersion", ""), "2.19"),
                                            New XAttribute(XName.Get("displayName", ""), "Referto di Laboratorio"),
                                              New XElement(XName.Get("translation", "urn:hl7-org:v3"),
                                                    New XAttribute(XName.Get("code", ""), "LAB"),
                                                    New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.2"),
                                                    New XAttribute(XName.Get("codeSystemName", ""), "Tipologie documento SOLE"),
                                                    New XAttribute(XName.Get("displayName", ""), "Rapporto di Medicina di Laboratorio"),
                                                    New XElement(XName.Get("qualifier", "urn:hl7-org:v3"),
                                                            New XElement(XName.Get("name", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "PR"),
                                                                                                New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.1"),
                                                                                                New XAttribute(XName.Get("codeSystemName", ""), "SOLE"),
                                                                                                New XAttribute(XName.Get("displayName", ""), "Priorita' Referto")),
                                                            New XElement(XName.Get("value", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "PN"),
                                                                                                New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.1"),
                                                                                                New XAttribute(XName.Get("codeSystemName", ""), "SOLE"),
                                                                                                New XAttribute(XName.Get("displayName", ""), "Priorita Normale")))))))

        clinicalDocument.Add(New XElement(XName.Get("title", "urn:hl7-org:v3"), "Referto di Laboratorio"))

        clinicalDocument.Add(New XElement(XName.Get("effectiveTime", "urn:hl7-org:v3"), If(effectiveTime Is Nothing, Nothing, New XAttribute(XName.Get("value", ""), effectiveTime))))

        ' displayName stays "Normal" even when the confidentialityCode passed is "V", because this
        ' method ignores m_cda_confidentialityDisplay.
        clinicalDocument.Add(New XElement(XName.Get("confidentialityCode", "urn:hl7-org:v3"), If(confidentialityCode Is Nothing, Nothing, New XAttribute(XName.Get("code", ""), confidentialityCode)), New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.25"), New XAttribute(XName.Get("codeSystemName", ""), "HL7 Confidentiality"),
                New XAttribute(XName.Get("displayName", ""), "Normal"),
                                    If(m_cda_Regione <> "80",
                                        Nothing,
                                        New XElement(XName.Get("translation", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), "AN"),
                                                                                    New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.80.3.1.6.1"),
                                                                                    New XAttribute(XName.Get("codeSystemName", ""), "SOLE"),
                                                                                    New XAttribute(XName.Get("displayName", ""), "Accesso Normale")))))

        ' .INT.Inf. del paziente
        clinicalDocument.Add(New XElement(XName.Get("languageCode", "urn:hl7-org:v3"), New XAttribute(XName.Get("code", ""), lang_code)))
        clinicalDocument.Add(New XElement(XName.Get("setId", "urn:hl7-org:v3"), New XAttribute(XName.Get("root", ""), setId), If(m_rootId Is Nothing, Nothing, New XAttribute(XName.Get("extension", ""), m_rootId)), If(m_rootAuthorityName Is Nothing, Nothing, New XAttribute(XName.Get("assigningAuthorityName", ""), m_rootAuthorityName))))
        ' This layout always writes version 2.
        clinicalDocument.Add(New XElement(XName.Get("versionNumber", "urn:hl7-org:v3"), New XAttribute(XName.Get("value", ""), "2")))
        Return clinicalDocument
    End Function

    ''' <summary>
    ''' Builds the lab report the host described (FSE_FieldValue, EsamiCount and the exams) and writes
    ''' it to cdaFilePath: the header of the cda_ layout, or of the cda2_ one when cda2 is True, then
    ''' patient, author and custodian, then the body with one section per sectionCode over the exams
    ''' in the order they were entered. Returns "" when the file is written, else what went wrong.
    ''' </summary>
    Public Function cda_CreaReferto(cda2 As Boolean) As String
        ' Every step, from building the header to saving, runs inside the Try. Any exception
        ' therefore becomes the returned message instead of reaching the caller. A Nothing
        ' m_cda_Author or author telecom list would raise such an exception while the literals
        ' below are built, before Save is reached.
        Try
            ' The flag selects both the header layout here and the section builder further down,
            ' so each document uses one layout throughout. Both headers receive TodayTime as
            ' effectiveTime. In the birth date conversion, "25/03/1980" gives Mid(7,4) "1980",
            ' Mid(4,2) "03" and Mid(1,2) "25", hence "19800325". This relies on two-digit day and
            ' month at fixed positions. One telecom element is written per entry of the author's
            ' telecommunication list.
            Dim doc As XElement = If(cda2, cda2_headers(TodayTime, m_cda_confidentialityCode), cda_headers(TodayTime, m_cda_confidentialityCode))
            ' The birth date comes as dd/MM/yyyy and goes out as yyyyMMdd.
            doc.Add(<recordTarget>
                        <patientRole>
                            <id root="2.16.840.1.113883.2.9.4.3.2" extension=<%= m_cda_PatientId %> assigningAuthorityName="MEF"/>
                            <addr>
                                <streetAddressLine><%= m_cda_PatientAddress %></streetAddressLine>
                                <city><%= m_cda_PatientCity %></city>
                                <county><%= m_cda_PatientProvince %></county>
                                <country><%= m_cda_PatientCountry %></country>
                                <postalCode><%= m_cda_PatientZipCode %></postalCode>
                            </addr>
                            <patient>
                                <name>
                                    <family><%= m_cda_PatientFamilyName %></family>
                                    <given><%= m_cda_PatientGivenName %></given>
                                </name>
                                <administrativeGenderCode code=<%= m_cda_PatientGender %> codeSystem="2.16.840.1.113883.5.1"/>
                                <birthTime value=<%= Mid(m_cda_PatientBirthDate, 7, 4) & Mid(m_cda_PatientBirthDate, 4, 2) & Mid(m_cda_PatientBirthDate, 1, 2) %>/>
                            </patient>
                        </patientRole>
                    </recordTarget>,
                    <author>
                        <time value=<%= m_cda_AuthorDateTime %>/>
                        <assignedAuthor>
                            <id root="2.16.840.1.113883.2.9.4.3.2" extension=<%= m_cda_Author.Id %> assigningAuthorityName="MEF"/>
                            <%= From tel In m_cda_Author.authorTelecommunication Select <telecom value=<%= tel %>/> %>
                            <assignedPerson>
                                <name>
                                    <family><%= m_cda_Author.FamilyName %></family>
                                    <given><%= m_cda_Author.GivenName %></given>
                                </name>
                            </assignedPerson>
                        </assignedAuthor>
                    </author>,
                    <custodian>
                        <assignedCustodian>
                            <representedCustodianOrganization>
                                <id root="2.16.840.1.113883.2.9.4.1.1" extension=<%= m_cda_custodian %>/>
                                <addr>
                                    <streetAddressLine><%= m_cda_custodianStreetName %></streetAddressLine>
                                    <city><%= m_cda_custodianCity %></city>
                                    <country><%= m_cda_custodianCountry %></country>
                                    <postalCode><%= m_cda_custodianPostalCode %></postalCode>
                                </addr>
                            </representedCustodianOrganization>
                        </assignedCustodian>
                    </custodian>,
                    <component>
                        <structuredBody>
                            <%= From es In m_Esami Group By es.sectionCode Into g = Group
                                Select If(cda2, cda2_Section(g.ToList()), cda_Section(g.ToList())) %>
                        </structuredBody>
                    </component>)
            ' The structuredBody just added has one section per distinct sectionCode. LINQ Group
            ' By yields groups in order of each code's first appearance and keeps the exams'
            ' original order inside each group. An empty m_Esami leaves an empty structuredBody.
            ' Save then writes the whole tree to m_cda_FilePath.
            doc.Save(m_cda_FilePath)
            ' Success is reported as the empty string, so callers test for "" instead of catching
            ' exceptions.
            Return ""
        Catch ex As Exception
            ' Only the exception's message is returned; its type and stack trace are not kept.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns a fixed sample section wrapped in a component element. Only the image reference
    ''' depends on the argument, and a Nothing filePath gives a reference element with no value
    ''' attribute. The return type is Object, so callers must cast it to XElement to use it as XML.
    ''' </summary>
    Public Function cda_esempioRenderMultimedia(filePath As String) As Object
        Dim component As XElement

        ' These names are built with an empty namespace through XName.Get, because the HL7 Imports
        ' applies only to XML literals. If this component were placed inside an HL7
        ' ClinicalDocument, LINQ to XML would write it with xmlns="" and it would sit outside the
        ' HL7 namespace.
        component = New XElement(XName.Get("component", ""))
        With component
            ' The renderMultiMedia referencedObject "MM1" matches the observationMedia ID "MM1"
            ' further down, which links the narrative text to the image entry. Changing either
            ' value requires changing the other.
            .Add(New XElement(XName.Get("section", ""),
                    New XElement(XName.Get("code", ""),
                            New XAttribute(XName.Get("code", ""), "ABCD"),
                            New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.2.50120.6.1"),
                            New XAttribute(XName.Get("codeSystemName", ""), "LOINC")),
                    New XElement(XName.Get("title", ""), "ESAME DELLA CUTE"),
                    New XElement(XName.Get("text", ""), "Eritema cutaneo, superficie palmare, dito indice sinistro." & vbLf & "                        ",
                            New XElement(XName.Get("renderMultiMedia", ""), New XAttribute(XName.Get("referencedObject", ""), "MM1"))),
                    New XElement(XName.Get("entry", ""),
                            New XElement(XName.Get("observationMedia", ""),
                                    New XAttribute(XName.Get("classCode", ""), "OBS"),
                                    New XAttribute(XName.Get("moodCode", ""), "EVN"),
                                    New XAttribute(XName.Get("ID", ""), "MM1"),
                                    New XElement(XName.Get("value", ""),
                                            New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"),
                                            New XAttribute(XName.Get("mediaType", ""), "image/jpeg"),
                                            New XElement(XName.Get("reference", ""),
                                                    If(filePath Is Nothing, Nothing, New XAttribute(XName.Get("value", ""), filePath))))))))
        End With

        Return component
    End Function

    ''' <summary>
    ''' Creates a new FrmFSE on each call and shows it modelessly, so the call returns at once while
    ''' the form stays open.
    ''' </summary>
    Public Sub FSE_ShowTest()
        Dim test As New FrmFSE()
        test.Show()
    End Sub

    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Runs on each LostFocus of the control through the Handles clause and passes the control to
    ''' ActiveXControlHelpers.HandleFocus, doing nothing else.
    ''' </summary>
    Private Sub UserControl_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

End Class
