' Builds two fixed sample CDA entry fragments as LINQ to XML trees. The first pairs a laboratory
' act with a nested act that records the specimen collection date and a performer address. The
' second pairs an act with a nested procedure that records the sampling site. Both functions
' follow the same steps: create an empty entry element with typeCode DRIV, add a single act
' literal as its child, and return the element. Neither reads input or shared state, so they can
' be called in any order, and each call yields a new tree.
Imports Eu.Teltaza.X1V1Gateway.DEC
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports FirmaXadesNet
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.InteropFormTools
Imports System.Net.Http

Partial Public Class TortaRix

    ''' <summary>
    ''' Declared without an As clause, so the return type is Object; callers receive the XElement
    ''' and must cast it or use late binding to work with it.
    ''' </summary>
    Function cda_esempioDataOra()

        ' The XML literal produces an XElement, which the Add call below extends in place.
        Dim xmlEntry = <entry typeCode="DRIV"/>

        ' The XML comments inside this literal become XComment nodes in the tree and are emitted
        ' along with the elements. The nested specimen repeats the root and extension of the first
        ' specimen, so the collection-date act refers to the same sample; editing one id means
        ' editing the other. The effectiveTime value carries a date only, with no time part.
        xmlEntry.Add(<act moodCode="EVN" classCode="ACT">
                         <code code="2002273" codeSystem="2.16.840.1.113883.2.9.2.42101.6.2.1" codeSystemName="Codici Esami 1975 Laboratorio" displayName="ESAME MICROBIOLOGICO DELLE VIE AEREE"/>
                         <specimen typeCode="SPC">
                             <specimenRole classCode="SPEC">
                                 <id root="2.16.840.1.113883.2.9.99" extension="9999999"/>
                                 <specimenPlayingEntity>
                                     <code code="SPT" codeSystem="2.16.840.1.113883.5.129" codeSystemName="SpecimenType" displayName="Sputum"/>
                                 </specimenPlayingEntity>
                             </specimenRole>
                         </specimen>
                         <specimen typeCode="SPC">
                             <specimenRole classCode="SPEC">
                                 <!-- ..... altri blocchi di codice-->
                             </specimenRole>
                         </specimen>
                         <!-- ..... altri blocchi di codice-->
                         <!--Act per per gestione data/ora di collezionamento campione-->
                         <entryRelationship typeCode="COMP">
                             <act moodCode="EVN" classCode="ACT">
                                 <code code="33882-2" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" codeSystemVersion="2.19" displayName="Data di raccolta"/>
                                 <effectiveTime value="20071130"/>
                                 <specimen typeCode="SPC">
                                     <specimenRole classCode="SPEC">
                                         <id root="2.16.840.1.113883.2.9.99" extension="9999999"/>
                                     </specimenRole>
                                 </specimen>
                                 <participant typeCode="PRF">
                                     <participantRole>
                                         <addr>
                                             <streetAddressLine>Via Esempio, 1</streetAddressLine>
                                             <county>TN</county>
                                             <country>IT</country>
                                             <postalCode>38100</postalCode>
                                         </addr>
                                     </participantRole>
                                 </participant>
                             </act>
                         </entryRelationship>
                         <!-- ..... altri blocchi di codice-->
                     </act>)

        ' The returned element is the entry root, whose only child element is the act added above.
        Return xmlEntry

    End Function

    ''' <summary>
    ''' Like the previous function, this returns an Object holding an XElement that is built fresh
    ''' on each call.
    ''' </summary>
    Function cda_esempioProcedure()

        ' Same empty DRIV entry shell as above; the act added next becomes its content.
        Dim xmlEntry = <entry typeCode="DRIV"/>

        ' Here the nested entryRelationship holds a procedure instead of an act, and its
        ' targetSiteCode from the ActSite system carries the sampling site. Its specimen id again
        ' matches the first specimen, which ties the site to that sample. The second specimen
        ' block holds only a placeholder comment and has no id.
        xmlEntry.Add(<act moodCode="EVN" classCode="ACT">
                         <code code="10353-1" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Batteri, identificato"/>
                         <specimen typeCode="SPC">
                             <specimenRole classCode="SPEC">
                                 <id root="2.16.840.1.113883.2.9.99" extension="9999999"/>
                                 <specimenPlayingEntity>
                                     <code code="NOS" codeSystem="2.16.840.1.113883.5.129" codeSystemName="SpecimenType" displayName="Nose (nasal passage)"/>
                                 </specimenPlayingEntity>
                             </specimenRole>
                         </specimen>
                         <specimen typeCode="SPC">
                             <specimenRole classCode="SPEC">
                                 <!-- ..... altri blocchi di codice-->
                             </specimenRole>
                         </specimen>
                         <!--Procedure per gestione sito di prelievo del campione-->
                         <entryRelationship typeCode="COMP">
                             <procedure moodCode="EVN" classCode="PROC">
                                 <effectiveTime value="20071130"/>
                                 <targetSiteCode code="LN" codeSystem="2.16.840.1.113883.5.1052" codeSystemName="ActSite" displayName="left naris"/>
                                 <specimen typeCode="SPC">
                                     <specimenRole classCode="SPEC">
                                         <id root="2.16.840.1.113883.2.9.99" extension="9999999"/>
                                     </specimenRole>
                                 </specimen>
                             </procedure>
                         </entryRelationship>
                     </act>)
        ' Returns the entry tree without serializing it, so the caller decides how it is written
        ' out.
        Return xmlEntry

    End Function


End Class
