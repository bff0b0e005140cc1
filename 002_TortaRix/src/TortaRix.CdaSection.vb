' Builds the body of an HL7 CDA lab report as VB XML literals: one section with a narrative table
' and coded entries from a list of cdaEsame records, plus microbiology cluster and note fragments.
' The first record of each list supplies the section-level values, while each record with an empty
' renderLine yields one table row and one observation. cda_Section drives the helpers: cda_Code
' for codes, cda_narrativeHeader and cda_narrative for the table, cda_observation or
' cda_ObservationComponent for the entries. Code system OIDs come from the shared fields
' m_cda_custodian and m_cda_Regione, and TodayTime supplies a missing time. Every method reads
' secId(0), so an empty list throws.
Imports System.Drawing.Printing
Imports System.Windows.Forms.ComboBox
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel


Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml

Imports FirmaXadesNet
Imports FirmaXadesNet.Upgraders
Imports FirmaXadesNet.Signature

Imports System.Security


Imports Newtonsoft
' The report's elements are HL7 v3 ones; xsi:type marks the data type of a value.
Imports <xmlns="urn:hl7-org:v3">
Imports <xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance">


Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Microbiology result as a CLUSTER organizer wrapped in an entryRelationship, built only from
    ''' the first record of the list, so any further records are ignored. With no As clause the
    ''' function returns Object, so callers get the XElement untyped.
    ''' </summary>
    Public Function cda2_Cluster(ByVal secId As List(Of cdaEsame))

        ' The same observationEffectiveTime is written at all four levels. The microorganism code
        ' appears twice, as the cluster's specimen entity and as the CE value of the LOINC 622-1
        ' identification observation. The susceptibility panel holds exactly one antibiotic
        ' observation; its value is the literal " R " and its interpretation code is R whatever
        ' the record holds, and only the antibiotic code and the method come from the record.
        Return _
            <entryRelationship typeCode="COMP" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance">
                <organizer moodCode="EVN" classCode="CLUSTER">
                    <statusCode code=<%= secId(0).StatusCode %>/>
                    <effectiveTime value=<%= secId(0).observationEffectiveTime %>/>
                    <specimen typeCode="SPC">
                        <specimenRole classCode="SPEC">
                            <specimenPlayingEntity classCode="MIC">
                                <code code=<%= secId(0).BatterioIdentificatoLoinc %> codeSystem="2.16.840.1.113883.2.9.99"
                                      codeSystemName="sistema di codifica"
                                      displayName=<%= secId(0).BatterioIdentificato %>/>
                            </specimenPlayingEntity>
                        </specimenRole>
                    </specimen>
                    <component typeCode="COMP">
                        <!--Observation per la ricerca colturale -->
                        <observation moodCode="EVN" classCode="OBS">
                            <code code="622-1" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC"
                                  displayName="Batteri, identificato"/>
                            <statusCode code="completed"/>
                            <effectiveTime value=<%= secId(0).observationEffectiveTime %>/>
                            <value xsi:type="CE" code=<%= secId(0).BatterioIdentificatoLoinc %> codeSystem="2.16.840.1.113883.2.9.99"
                                   codeSystemName="sistema di codifica "
                                   displayName=<%= secId(0).BatterioIdentificato %>/>
                            <specimen typeCode="SPC">
                                <specimenRole classCode="SPEC">
                                    <specimenPlayingEntity>
                                        <code code=<%= secId(0).SpecimenCode %>
                                              codeSystem="2.16.840.1.113883.5.129"
                                              codeSystemName="SpecimenType"
                                              displayName=<%= secId(0).SpecimenCodeDisplay %>/>
                                    </specimenPlayingEntity>
                                </specimenRole>
                            </specimen>
                        </observation>
                    </component>
                    <component typeCode="COMP">
                        <organizer moodCode="EVN" classCode="BATTERY">
                            <code code="29576-6" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC"
                                  displayName="Suscettibilità batterica, panel"/>
                            <statusCode code="completed"/>
                            <effectiveTime value=<%= secId(0).observationEffectiveTime %>/>
                            <component typeCode="COMP">
                                <!--Observation per la prova di resistenza alla AntibioticoX sul batterio isolato-->
                                <observation moodCode="EVN" classCode="OBS">
                                    <code code=<%= secId(0).BatterioAntibioticoLoinc %>
                                          codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC"
                                          displayName=<%= secId(0).BatterioAntibiotico %>/>
                                    <statusCode code="completed"/>
                                    <effectiveTime value=<%= secId(0).observationEffectiveTime %>/>
                                    <value xsi:type="ST"><%= " R " %></value>
                                    <interpretationCode code="R" codeSystem="2.16.840.1.113883.5.83"
                                                        codeSystemName="ObservationInterpretation"
                                                        displayName="R"/>
                                    <methodCode code=<%= secId(0).MethodCode %> codeSystem="2.16.840.1.113883.5.84"
                                                codeSystemName="ObservationMethod"
                                                displayName=<%= secId(0).MethodDisplay %>/>
                                </observation>
                            </component>
                        </organizer>
                    </component>
                </organizer>
            </entryRelationship>
    End Function

    ''' <summary>
    ''' Note act attached as subject (SUBJ) of an entry; the note's wording from the first record's
    ''' BatterioNote goes into the displayName of the LOINC 48767-8 code.
    ''' </summary>
    Public Function cda2_ClusterNote(ByVal secId As List(Of cdaEsame))
        ' The text carries only a reference to "#nota1", which resolves only if the narrative
        ' holds an element with that ID; the target is fixed, so every note built here points to
        ' the same anchor.
        Return _
            <entryRelationship typeCode="SUBJ">
                <act moodCode="EVN" classCode="ACT">
                    <code code="48767-8" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC"
                          displayName=<%= secId(0).BatterioNote %>/>
                    <text><%= <reference value="#nota1"/> %></text>
                </act>
            </entryRelationship>
    End Function


    ''' <summary>
    ''' One report section from the exams of one list. Records with a non-empty renderLine are left
    ''' out of the table rows and the observations, yet still count in the size test that chooses
    ''' between bare observations and a BATTERY organizer.
    ''' </summary>
    Public Function cda_Section(ByVal secId As List(Of cdaEsame))

        ' Lab code system OID: the first three characters of m_cda_custodian placed in a fixed
        ' prefix, e.g. custodian "120201" gives "2.16.840.1.113883.2.9.2.120.6.11". Substring
        ' throws if the custodian is shorter than three characters. cda_Code builds the same value
        ' again for each code it writes.
        Dim const_CodeSystem As String = "2.16.840.1.113883.2.9.2." & m_cda_custodian.Substring(0, 3) & ".6.11"
        ' Region "80" has its own fixed OID; any other region is placed in the prefix, e.g. "120"
        ' gives "2.16.840.1.113883.2.9.2.120.6.12".
        Dim const_CodeSystemReg As String = IIf(m_cda_Regione = "80", "2.16.840.1.113883.2.9.2.80.6.1.11", "2.16.840.1.113883.2.9.2." & m_cda_Regione & ".6.12")
        ' The name follows the same region test, so the pair stays consistent: SOLE catalogue for
        ' "80", tariff nomenclature otherwise.
        Dim const_CodeSystemRNaz As String = IIf(m_cda_Regione = "80", "Catalogo Unico SOLE", "Nomenclatore Tariffario")

        ' The section code is written three times through cda_Code: on the section, on the DRIV
        ' act and on the organizer. Missing times fall back to the first 12 characters of
        ' TodayTime, which must be at least that long. The count test uses every record: with 2
        ' records the entryRelationship holds two bare observations; with 3 records, one having a
        ' renderLine, it holds one organizer with two components. The organizer always writes
        ' statusCode, even empty, while the act omits an empty one; its specimen depends on
        ' SpecimenCodeDisplay, not SpecimenCode.
        Return _
            <component>
                <section>
                    <%= cda_Code(secId(0).sectionCode, secId(0).sectionCodeReg, secId(0).sectionCodeNaz, secId(0).sectionCodeDisplay, secId(0).sectionCodeLoinc, secId(0).sectionCodeDisplayLoinc) %>

                    <text>
                        <table border="1" width="100%">
                            <thead>
                                <tr>
                                    <th><%= secId(0).subSectionTitle %></th>
                                </tr>
                                <%= cda_narrativeHeader(secId) %>
                            </thead>

                            <tbody>
                                <%= From esami In secId Where esami.renderLine = "" Select cda_narrative(esami) %>
                            </tbody>
                        </table>
                    </text>

                    <%= If(secId(0).renderMultimedia = "", Nothing,
                           <renderMultiMedia referencedObject=<%= secId(0).renderMultimedia %>/>
                        ) %>

                    <entry typeCode="DRIV">
                        <act classCode="ACT" moodCode="EVN">
                            <%= cda_Code(secId(0).sectionCode, secId(0).sectionCodeReg, secId(0).sectionCodeNaz, secId(0).sectionCodeDisplay, secId(0).sectionCodeLoinc, secId(0).sectionCodeDisplayLoinc) %>
                        <%= If(secId(0).StatusCode = "", Nothing, <statusCode code=<%= secId(0).StatusCode %>/>) %>
                        <%= If(secId(0).observationEffectiveTime = "",
                               <effectiveTime value=<%= TodayTime.Substring(0, 12) %>/>,
                               <effectiveTime value=<%= secId(0).observationEffectiveTime %>/>) %>

                        <entryRelationship typeCode="COMP">
                            <%= If(secId.Count() <= 2,
                                   (From esami In secId Where esami.renderLine = "" Select cda_observation(esami)),
                                   <organizer classCode="BATTERY" moodCode="EVN">
                                       <%= cda_Code(secId(0).sectionCode, secId(0).sectionCodeReg, secId(0).sectionCodeNaz, secId(0).sectionCodeDisplay, secId(0).sectionCodeLoinc, secId(0).sectionCodeDisplayLoinc) %>

                                       <statusCode code=<%= secId(0).StatusCode %>/>
                                       <%= If(secId(0).observationEffectiveTime = "",
                                              <effectiveTime value=<%= TodayTime.Substring(0, 12) %>/>,
                                              <effectiveTime value=<%= secId(0).observationEffectiveTime %>/>) %>

                                       <%= If(secId(0).SpecimenCodeDisplay = "",
                                              Nothing,
                                              <specimen typeCode="SPC">
                                                  <specimenRole classCode="SPEC">
                                                      <specimenPlayingEntity>
                                                          <code code=<%= secId(0).SpecimenCode %>
                                                              codeSystem="2.16.840.1.113883.5.129" codeSystemName="SpecimenType"
                                                              displayName=<%= secId(0).SpecimenCodeDisplay %>/>
                                                      </specimenPlayingEntity>
                                                  </specimenRole>
                                              </specimen>
                                              ) %>

                                       <%= From esami In secId Where esami.renderLine = "" Select cda_ObservationComponent(esami) %>

                                   </organizer>
                                   ) %>

                        </entryRelationship>

                        </act>
                    </entry>

                </section>
            </component>


    End Function

    ''' <summary>
    ''' The code of a section or exam in the cda_ layout: the lab's own code, with a translation for
    ''' each regional, national and LOINC code given. OIDs and names as in cda_Section.
    ''' </summary>
    Private Function cda_Code(code As String, codeReg As String, codeNaz As String, display As String, loinc As String, displayLoinc As String) As XElement
        ' Translations follow in a fixed order, regional, national, LOINC, each only when its code
        ' is non-empty; e.g. codeReg "" and loinc "2345-7" give a code with one LOINC translation.
        ' The regional and national translations reuse the lab display, while the LOINC one takes
        ' displayLoinc. The regional OID and name follow the same region "80" test as cda_Section.
        Return <code code=<%= code %> codeSystem=<%= "2.16.840.1.113883.2.9.2." & m_cda_custodian.Substring(0, 3) & ".6.11" %>
                   codeSystemName="Codifica Interna Laboratorio" displayName=<%= display %>>
                   <%= If(codeReg = "", Nothing,
                          <translation code=<%= codeReg %>
                              codeSystem=<%= IIf(m_cda_Regione = "80", "2.16.840.1.113883.2.9.2.80.6.1.11", "2.16.840.1.113883.2.9.2." & m_cda_Regione & ".6.12") %>
                              codeSystemVersion="1.0" codeSystemName=<%= IIf(m_cda_Regione = "80", "Catalogo Unico SOLE", "Nomenclatore Tariffario") %>
                              displayName=<%= display %>/>) %>
                   <%= If(codeNaz = "", Nothing,
                          <translation code=<%= codeNaz %> codeSystem="2.16.840.1.113883.2.9.2.0.6.12" codeSystemVersion="1.0"
                              codeSystemName="Nomenclatore Nazionale" displayName=<%= display %>/>) %>
                   <%= If(loinc = "", Nothing,
                          <translation code=<%= loinc %> codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName=<%= displayLoinc %>/>) %>
               </code>
    End Function

    ''' <summary>
    ''' Header row of a section's table. Repeated exams (RipTot above 1) add the collection time column.
    ''' </summary>
    Private Function cda_narrativeHeader(ByVal secId As List(Of cdaEsame)) As XElement
        ' Val turns RipTot into a number, so "" or non-numeric text counts as 0 and drops the
        ' column. Only the first record decides here while cda_narrative decides per row, so the
        ' columns line up only when every record agrees with the first on whether RipTot exceeds
        ' 1.
        Return <tr>
                   <th>Esame</th>
                   <%= If(Val(secId(0).RipTot) > 1, <th>Prelievo</th>, Nothing) %>
                   <th>Risultato</th>
                   <th>Unità di misura</th>
                   <th>Valori di riferimento</th>
               </tr>
    End Function

    ''' <summary>
    ''' One row of the table per exam, in the columns of cda_narrativeHeader. The range cell is written
    ''' "low - high", e.g. "70 - 110", and left empty when neither bound is given.
    ''' </summary>
    Private Function cda_narrative(ByVal es As cdaEsame) As XElement
        ' The & binds before =, so the test is on the two bounds joined; a single bound still gets
        ' the separator, e.g. low "" and high "5" give " - 5".
        Return <tr>
                   <td><%= es.observationCodeDisplay %></td>
                   <%= If(Val(es.RipTot) > 1, <td><%= es.observationEffectiveTime %></td>, Nothing) %>
                   <td><%= es.observationValue %></td>
                   <td><%= es.observationValueUnit %></td>
                   <td><%= If(es.referenceRangeLowValue & es.referenceRangeHighValue = "", "", es.referenceRangeLowValue & " - " & es.referenceRangeHighValue) %></td>
               </tr>
    End Function

    ''' <summary>
    ''' The observation of one exam: code (cda_Code unless another is given), value (PQ with its unit
    ''' when the type is NM, else text), interpretation, method, specimen, media and reference range,
    ''' in the order the CDA schema fixes. A repeated exam (RipTot above 1) names its specimen by Rip.
    ''' </summary>
    Private Function cda_observation(ByVal es As cdaEsame, Optional code As XElement = Nothing) As XElement
        ' The two-argument If keeps a passed code element and otherwise builds one with no
        ' regional or national translation, using observationCodeDisplay as the LOINC display too.
        ' Status defaults to "completed", time to TodayTime's first 12 characters. An NM value
        ' puts the raw text in PQ's value attribute with the unit; any other type writes text. The
        ' media value puts the optional reference before the base64 text. The range is written
        ' when either bound is non-empty, and then both low and high appear with the exam's unit.
        Return <observation classCode="OBS" moodCode="EVN">
                   <%= If(code, cda_Code(es.observationCode, "", "", es.observationCodeDisplay, es.observationCodeLoinc, es.observationCodeDisplay)) %>
                   <statusCode code=<%= If(es.StatusCode = "", "completed", es.StatusCode) %>/>
                   <effectiveTime value=<%= If(es.observationEffectiveTime = "", TodayTime.Substring(0, 12), es.observationEffectiveTime) %>/>
                   <%= If(es.observationValueType = "NM",
                          <value xsi:type="PQ" value=<%= es.observationValue %> unit=<%= es.observationValueUnit %>/>,
                          <value xsi:type="ST"><%= es.observationValue %></value>) %>
                   <%= If(es.interpretationCodeCode = "", Nothing,
                          <interpretationCode code=<%= es.interpretationCodeCode %> codeSystem="2.16.840.1.113883.5.83" codeSystemName="ObservationInterpretation"/>) %>
                   <%= If(es.MethodCode = "", Nothing,
                          <methodCode code=<%= es.MethodCode %> codeSystem="2.16.840.1.113883.5.84" codeSystemName="ObservationMethod" displayName=<%= es.MethodDisplay %>/>) %>
                   <%= If(es.SpecimenCode = "", Nothing,
                          <specimen typeCode="SPC">
                              <specimenRole classCode="SPEC">
                                  <%= If(Val(es.RipTot) > 1, <id root="2.16.840.1.113883.2.9.99" extension=<%= es.Rip %>/>, Nothing) %>
                                  <specimenPlayingEntity>
                                      <code code=<%= es.SpecimenCode %> codeSystem="2.16.840.1.113883.5.129" codeSystemName="SpecimenType"
                                          displayName=<%= es.SpecimenCodeDisplay %>/>
                                  </specimenPlayingEntity>
                              </specimenRole>
                          </specimen>) %>
                   <%= If(es.observationMediaID = "", Nothing,
                          <entryRelationship typeCode="COMP">
                              <observationMedia classCode="OBS" moodCode="EVN" ID=<%= es.observationMediaID %>>
                                  <value mediaType=<%= es.observationMediaType %> representation="B64"><%= If(es.observationMediaReference = "", Nothing, <reference value=<%= es.observationMediaReference %>/>) %><%= es.observationMedia %></value>
                              </observationMedia>
                          </entryRelationship>) %>
                   <%= If(es.referenceRangeLowValue & es.referenceRangeHighValue = "", Nothing,
                          <referenceRange>
                              <observationRange>
                                  <value xsi:type="IVL_PQ">
                                      <low value=<%= es.referenceRangeLowValue %> unit=<%= es.observationValueUnit %>/>
                                      <high value=<%= es.referenceRangeHighValue %> unit=<%= es.observationValueUnit %>/>
                                  </value>
                              </observationRange>
                          </referenceRange>) %>
               </observation>
    End Function

    ''' <summary>
    ''' An exam's observation as a component of the section's BATTERY organizer. The organizer
    ''' carries the section's specimen, so the observation keeps its own only for a repeated exam,
    ''' whose specimen id tells the collections apart.
    ''' </summary>
    Private Function cda_ObservationComponent(ByVal es As cdaEsame) As XElement
        ' Built without a code argument, so the observation takes cda_Code's default code for the
        ' exam.
        Dim obs As XElement = cda_observation(es)
        ' The <specimen> axis resolves in the imported HL7 namespace, the same one the literals
        ' use, so it finds the specimen written by cda_observation. Val of an empty RipTot is 0,
        ' so records without one also lose their specimen and rely on the organizer's.
        If Val(es.RipTot) <= 1 Then obs.<specimen>.Remove()
        ' The observation is placed in a component so each one is a separate child of the BATTERY
        ' organizer.
        Return <component><%= obs %></component>
    End Function

End Class
