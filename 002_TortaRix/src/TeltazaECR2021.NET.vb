Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports Microsoft.VisualBasic.CallType
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Linq
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Linq
Imports System.IdentityModel.Tokens
Imports System.Security.Cryptography.Xml
Imports System.ServiceModel
' The report's elements are HL7 v3 ones.
Imports <xmlns="urn:hl7-org:v3">

Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl

#Region "Cohesion A1 Message"
    ''' <summary>
    ''' Builds one report component for a group of exam items that share the section header data
    ''' held in the first item. The caller must pass at least one item. No return type is declared,
    ''' so the XElement is returned as Object.
    ''' </summary>
    Public Function cda2_Section(ByVal secId As List(Of cdaEsame))

        ' For custodian "80" a fixed catalogue OID is used. Any other value is inserted into the
        ' OID. For example, "030" gives "2.16.840.1.113883.2.9.2.030.6.12". IIf evaluates both
        ' branches, so both strings are always built, which is harmless here because neither
        ' branch can fail.
        Dim nomenclatore As String = IIf(m_cda_custodian = "80", "2.16.840.1.113883.2.9.2.80.6.1.11", "2.16.840.1.113883.2.9.2." & m_cda_custodian & ".6.12")
        ' This name must stay paired with the OID chosen on the line above. Both lines test the
        ' same custodian value, so changing the condition in one means changing it in the other.
        Dim Iden_Nomenclatore As String = IIf(m_cda_custodian = "80", "Catalogo Unico SOLE", "Nomenclatore Tariffario")


        ' InStr and Mid count from 1, so the scan starts at the first character.
        Dim pos As Integer = 1
        ' m_DatePrelievi is a class member that keeps values between calls. It is cleared first so
        ' dates from a previously built section do not appear in this one. The collection-date
        ' entryRelationships below are produced from this list, so it must be filled before the
        ' XML literal is built.
        m_DatePrelievi.Clear()
        ' Only text that is followed by a comma is collected, so the last date is kept only when
        ' DatePrelievi ends with a comma. For example, "202101010800,202101020900," yields two
        ' dates, but "202101010800,202101020900" yields just the first. An empty DatePrelievi adds
        ' nothing, and the loop never runs.
        While InStr(pos, secId(0).DatePrelievi, ",") <> 0
            ' The length is the distance from pos to the next comma, so the comma itself is not
            ' stored.
            m_DatePrelievi.Add(Mid(secId(0).DatePrelievi, pos, InStr(pos, secId(0).DatePrelievi, ",") - pos))
            ' The position moves past the segment just added plus its comma. For "a,bb," pos goes 1
            ' → 3 → 6. An empty segment between two commas adds an empty string and moves pos by 1,
            ' and it still produces an effectiveTime with an empty value.
            pos += Len(m_DatePrelievi.Item(m_DatePrelievi.Count - 1)) + 1
        End While

        ' An embedded value of Nothing adds no node, so the conditional translation, statusCode,
        ' specimen and renderMultiMedia nodes drop out when their field is empty. Only items with
        ' an empty renderLine become table rows or observations. An empty observationEffectiveTime
        ' falls back to the first 12 characters of TodayTime, which must be at least that long.
        ' The AUTHEN participant appears only when DatePrelievi is empty. With Batterio false, the
        ' organizer is used only when the group has more than two items, counting filtered ones
        ' too: 3 items give an organizer with one component per observation, while 2 items put the
        ' observations straight into the entryRelationship.
        Return <component>
                   <section>
                       <code code=<%= secId.Item(0).sectionCode %>
                             codeSystemName="Codifica Interna Laboratorio"
                             displayName=<%= secId.Item(0).sectionCodeDisplay %>>
                           <%= If(secId.Item(0).sectionCodeReg = "", Nothing,
                                  <translation code=<%= secId.Item(0).sectionCodeReg %>
                                      codeSystem=<%= nomenclatore %>
                                      codeSystemVersion="1.0"
                                      codeSystemName=<%= Iden_Nomenclatore %>
                                      displayName=<%= secId.Item(0).sectionCodeDisplay %>/>
                           ) %>
                           <%= If(secId.Item(0).sectionCodeNaz = "", Nothing,
                                  <translation code=<%= secId.Item(0).sectionCodeNaz %>
                                      codeSystem="2.16.840.1.113883.2.9.2.0.6.12"
                                      codeSystemVersion="1.0"
                                      codeSystemName="Nomenclatore Nazionale"
                                      displayName=<%= secId.Item(0).sectionCodeDisplay %>/>
                           ) %>
                           <%= If(secId.Item(0).sectionCodeLoinc = "", Nothing,
                                  <translation code=<%= secId.Item(0).sectionCodeLoinc %>
                                      codeSystem="2.16.840.1.113883.6.1"
                                      codeSystemName="LOINC"
                                      displayName=<%= secId.Item(0).sectionCodeDisplayLoinc %>/>
                           ) %>
                       </code>
                       <text>
                           <table border="1" width="100%">
                               <thead>
                                   <tr>
                                       <th><%= secId.Item(0).subSectionTitle %></th>
                                   </tr>
                                   <%= cda2_narrativeHeader(secId) %>
                               </thead>
                               <tbody>
                                   <%= From esame In secId
                                       Where esame.renderLine = ""
                                       Select cda2_narrativeRow(esame)
                                   %>
                               </tbody>
                           </table>
                       </text>
                       <%= If(secId.Item(0).renderMultimedia = "", Nothing,
                              <renderMultiMedia referencedObject=<%= secId.Item(0).renderMultimedia %>/>
                       ) %>
                       <entry typeCode="DRIV">
                           <act classCode="ACT" moodCode="EVN">
                               <code code=<%= secId.Item(0).sectionCode %>
                                     codeSystemName="Codifica Interna Laboratorio"
                                     displayName=<%= secId.Item(0).sectionCodeDisplay %>>
                                   <%= If(secId.Item(0).sectionCodeReg = "", Nothing,
                                          <translation code=<%= secId.Item(0).sectionCodeReg %>
                                              codeSystem=<%= nomenclatore %>
                                              codeSystemVersion="1.0"
                                              codeSystemName=<%= Iden_Nomenclatore %>
                                              displayName=<%= secId.Item(0).sectionCodeDisplay %>/>
                                   ) %>
                                   <%= If(secId.Item(0).sectionCodeNaz = "", Nothing,
                                          <translation code=<%= secId.Item(0).sectionCodeNaz %>
                                              codeSystem="2.16.840.1.113883.2.9.2.0.6.12"
                                              codeSystemVersion="1.0"
                                              codeSystemName="Nomenclatore Nazionale"
                                              displayName=<%= secId.Item(0).sectionCodeDisplay %>/>
                                   ) %>
                                   <%= If(secId.Item(0).sectionCodeLoinc = "", Nothing,
                                          <translation code=<%= secId.Item(0).sectionCodeLoinc %>
                                              codeSystem="2.16.840.1.113883.6.1"
                                              codeSystemName="LOINC"
                                              displayName=<%= secId.Item(0).sectionCodeDisplayLoinc %>/>
                                   ) %>
                               </code>
                               <%= If(secId.Item(0).StatusCode = "", Nothing,
                                   <statusCode code=<%= secId.Item(0).StatusCode %>/>
                               ) %>
                               <%= If(secId.Item(0).observationEffectiveTime = "", <effectiveTime value=<%= TodayTime.Substring(0, 12) %>/>,
                                                                                <effectiveTime value=<%= secId.Item(0).observationEffectiveTime %>/>
                                   ) %>
                               <%= If(secId.Item(0).SpecimenCode = "", Nothing,
                                              <specimen>
                                                  <specimenRole classCode="SPEC">
                                                      <%= If(Val(secId.Item(0).RipTot) > 1,
                                                              <id root="2.16.840.1.113883.2.9.99" extension=<%= secId.Item(0).Rip %>/>,
                                                              <id root="2.16.840.1.113883.18.227" extension="2339-0"/>
                                                          ) %>
                                                      <specimenPlayingEntity>
                                                          <code code=<%= secId.Item(0).SpecimenCode %>
                                                              codeSystem="2.16.840.1.113883.5.129"
                                                              codeSystemName="SpecimenType"
                                                              displayName=<%= secId.Item(0).SpecimenCodeDisplay %>/>
                                                      </specimenPlayingEntity>
                                                  </specimenRole>
                                              </specimen>
                                )%>
                               <%= (From dataPrelievo In m_DatePrelievi
                                    Select <entryRelationship typeCode="COMP">
                                               <observation moodCode="EVN" classCode="OBS">
                                                   <code code="33882-2" codeSystem="2.16.840.1.113883.6.1"
                                                         codeSystemName="LOINC" displayName="Data di raccolta"/>
                                                   <effectiveTime value=<%= dataPrelievo %>/>
                                               </observation>
                                           </entryRelationship>
                                    ) %>
                               <%= If(secId.Item(0).DatePrelievi <> "", Nothing,
                                   <participant typeCode="AUTHEN">
                                       <participantRole>
                                           <id root="2.16.840.1.113883.2.9.4.3.2" extension=<%= m_cda_Author.Id %> assigningAuthorityName="MEF"/>
                                           <addr>
                                               <streetAddressLine><%= m_cda_custodianStreetName %></streetAddressLine>
                                               <city><%= m_cda_custodianCity %></city>
                                               <country><%= m_cda_custodianCountry %></country>
                                               <postalCode><%= m_cda_custodianPostalCode %></postalCode>
                                           </addr>
                                       </participantRole>
                                   </participant>
                               ) %>
                               <%= If(secId.Item(0).NrPrelievi = "", Nothing,
                                   <entryRelationship typeCode="COMP"> <!-- QUI CI DEVONO ESSERE TUTTE LE DATE/ORE DEI PRELIEVI-->
                                       <act moodCode="EVN" classCode="ACT">
                                           <code code="33882-2" codeSystem="2.16.840.1.113883.6.1"
                                                 codeSystemName="LOINC" displayName="Data di raccolta"/>
                                           <effectiveTime value="20071130"/>
                                           <%= If(secId.Item(0).SpecimenCode = "", Nothing,
                                                 <specimen>
                                                     <specimenRole classCode="SPEC">
                                                         <%= If(Val(secId.Item(0).RipTot) > 1,
                                                                 <id root="2.16.840.1.113883.2.9.99" extension=<%= secId.Item(0).Rip %>/>,
                                                                 <id root="2.16.840.1.113883.18.227" extension="2339-0"/>
                                                              ) %>
                                                         <specimenPlayingEntity>
                                                             <code code=<%= secId.Item(0).SpecimenCode %>
                                                                 codeSystem="2.16.840.1.113883.5.129"
                                                                 codeSystemName="SpecimenType"
                                                                 displayName=<%= secId.Item(0).SpecimenCodeDisplay %>/>
                                                         </specimenPlayingEntity>
                                                     </specimenRole>
                                                 </specimen>
                                               ) %>
                                           <participant typeCode="PRF">
                                               <participantRole>
                                                   <id root="2.16.840.1.113883.2.9.4.3.2" extension=<%= m_cda_Author.Id %> assigningAuthorityName="MEF"/>
                                                   <addr>
                                                       <streetAddressLine><%= m_cda_custodianStreetName %></streetAddressLine>
                                                       <city><%= m_cda_custodianCity %></city>
                                                       <country><%= m_cda_custodianCountry %></country>
                                                       <postalCode><%= m_cda_custodianPostalCode %></postalCode>
                                                   </addr>
                                               </participantRole>
                                           </participant>
                                       </act>
                                   </entryRelationship>
                               ) %>
                               <%= If(secId.Item(0).Batterio, cda2_Cluster(secId), Nothing) %>
                               <%= If(secId.Item(0).Batterio, cda2_ClusterNote(secId), Nothing) %>
                               <%= If(secId.Item(0).Batterio, Nothing,
                                          <entryRelationship typeCode="COMP">
                                              <%= If(secId.Count > 2 And secId.Item(0).Batterio = False,
                                                   <organizer classCode="BATTERY" moodCode="EVN">
                                                       <code code=<%= secId.Item(0).sectionCode %>
                                                             codeSystemName="Codifica Interna Laboratorio"
                                                             displayName=<%= secId.Item(0).sectionCodeDisplay %>>
                                                           <%= If(secId.Item(0).sectionCodeReg = "", Nothing,
                                                                  <translation code=<%= secId.Item(0).sectionCodeReg %>
                                                                      codeSystem=<%= nomenclatore %>
                                                                      codeSystemVersion="1.0"
                                                                      codeSystemName=<%= Iden_Nomenclatore %>
                                                                      displayName=<%= secId.Item(0).sectionCodeDisplay %>/>
                                                           ) %>
                                                           <%= If(secId.Item(0).sectionCodeNaz = "", Nothing,
                                                                  <translation code=<%= secId.Item(0).sectionCodeNaz %>
                                                                      codeSystem="2.16.840.1.113883.2.9.2.0.6.12"
                                                                      codeSystemVersion="1.0"
                                                                      codeSystemName="Nomenclatore Nazionale"
                                                                      displayName=<%= secId.Item(0).sectionCodeDisplay %>/>
                                                           ) %>
                                                           <%= If(secId.Item(0).sectionCodeLoinc = "", Nothing,
                                                                  <translation code=<%= secId.Item(0).sectionCodeLoinc %>
                                                                      codeSystem="2.16.840.1.113883.6.1"
                                                                      codeSystemName="LOINC"
                                                                      displayName=<%= secId.Item(0).sectionCodeDisplayLoinc %>/>
                                                           ) %>
                                                       </code>
                                                       <statusCode code=<%= secId.Item(0).StatusCode %>/>
                                                       <%= If(secId.Item(0).observationEffectiveTime = "", <effectiveTime value=<%= TodayTime.Substring(0, 12) %>/>,
                                                                <effectiveTime value=<%= secId.Item(0).observationEffectiveTime %>/>
                                                           ) %>
                                                       <%= If(secId.Item(0).SpecimenCode = "", Nothing,
                                                                      <specimen typeCode="SPC">
                                                                          <specimenRole classCode="SPEC">
                                                                              <%= If(Val(secId.Item(0).RipTot) > 1,
                                                                                      <id root="2.16.840.1.113883.2.9.99" extension=<%= secId.Item(0).Rip %>/>,
                                                                                      <id root="2.16.840.1.113883.18.227" extension="2339-0"/>
                                                                                  ) %>
                                                                              <specimenPlayingEntity>
                                                                                  <code code=<%= secId.Item(0).SpecimenCode %>
                                                                                      codeSystem="2.16.840.1.113883.5.129"
                                                                                      codeSystemName="SpecimenType"
                                                                                      displayName=<%= secId.Item(0).SpecimenCodeDisplay %>/>
                                                                              </specimenPlayingEntity>
                                                                          </specimenRole>
                                                                      </specimen>
                                                        )%>
                                                       <%= From esame In secId
                                                           Where esame.renderLine = ""
                                                           Select <component><%= cda2_Observation(esame) %></component>
                                                       %>
                                                   </organizer>,
                                                  (From esame In secId
                                                  Where esame.renderLine = ""
                                                  Select cda2_Observation(esame))
                                               )%>
                                          </entryRelationship>
                                 )%>
                           </act>
                       </entry>
                   </section>
               </component>
    End Function

    ''' <summary>
    ''' The cda2_ layout shows the same table as the cda_ one.
    ''' </summary>
    Private Function cda2_narrativeHeader(ByVal secId As List(Of cdaEsame)) As XElement
        ' The whole group is passed unfiltered, while the body rows in cda2_Section come only from
        ' items with an empty renderLine; the header element is returned exactly as
        ' cda_narrativeHeader builds it.
        Return cda_narrativeHeader(secId)
    End Function

    ''' <summary>
    ''' Builds the narrative table row for one exam. cda2_Section calls it once for each item whose
    ''' renderLine is empty, in list order, so the rows follow the order of the group.
    ''' </summary>
    Private Function cda2_narrativeRow(ByVal esame As cdaEsame) As XElement
        ' The row comes unchanged from cda_narrative, so any change there changes these rows as
        ' well.
        Return cda_narrative(esame)
    End Function

    ''' <summary>
    ''' The observation of one exam with the cda2_ code: the lab's code plus its LOINC translation.
    ''' </summary>
    Private Function cda2_Observation(ByVal esame As cdaEsame) As XElement
        ' The code element handed to cda_observation is built here: the lab's own code, plus a
        ' LOINC translation only when observationCodeLoinc is set, since an embedded Nothing adds
        ' no node. Unlike the section code, it carries no regional or national translation, and
        ' the LOINC translation reuses observationCodeDisplay rather than a separate LOINC name.
        ' Because it is an XML literal in this file, the element takes the urn:hl7-org:v3
        ' namespace imported above.
        Return cda_observation(esame,
                   <code code=<%= esame.observationCode %> codeSystemName="Codifica Interna Laboratorio" displayName=<%= esame.observationCodeDisplay %>>
                       <%= If(esame.observationCodeLoinc = "", Nothing,
                              <translation code=<%= esame.observationCodeLoinc %> codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC"
                                  displayName=<%= esame.observationCodeDisplay %>/>) %>
                   </code>)
    End Function

#End Region

End Class
