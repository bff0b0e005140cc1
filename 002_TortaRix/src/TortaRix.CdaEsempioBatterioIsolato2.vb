' Builds, with LINQ to XML, a fixed clinical-document entry that describes a bacterium isolated
' from a specimen, together with its antibiotic resistance results. Every value is a literal, so
' each call returns an identical, newly built tree. The tree is assembled bottom-up: a leaf
' element gets its attributes, is added to its parent, and each parent is later added to its own
' parent, ending with the act under the root entry. The resulting shape is entry > act >
' entryRelationship > CLUSTER organizer. That organizer holds a specimen, two culture observations
' and a nested BATTERY organizer with one observation per antibiotic.
Imports System.Xml.XPath
Imports System.Xml.Linq

Partial Public Class TortaRix
    ''' <summary>
    ''' Takes no input and touches no class state. The result is an XElement typed as Object, so
    ''' callers must cast it before they can navigate or serialize it.
    ''' </summary>
    Function cda_esempioBatterioIsolato2() As Object

        ' Element names are plain strings, so every element lands in the empty namespace; only the
        ' xsi:type attributes added further down carry a namespace.
        Dim result As New xElement("entry")
        result.Add(New XAttribute("typeCode", "DRIV"))
        ' Declaring the xsi prefix on the root lets LINQ to XML reuse it when the xsi:type
        ' attributes below are serialized, so they print as xsi:type rather than with a generated
        ' prefix. Removing it changes the output text but not the namespace of those attributes.
        result.Add(New XAttribute(XNamespace.Xmlns + "xsi", "http://www.w3.org/2001/XMLSchema-instance"))

        Dim clinicalStatement As New xElement("act")
        clinicalStatement.Add(New XAttribute("moodCode", "EVN"))
        clinicalStatement.Add(New XAttribute("classCode", "ACT"))

        ' x is a scratch variable reused for several unrelated elements. Once an element has been
        ' added to a parent, reassigning x does not alter the part of the tree already built.
        Dim x As xElement
        x = New xElement("code")
        x.Add(New XAttribute("code", "17928-3"))
        x.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
        x.Add(New XAttribute("codeSystemName", "LOINC"))
        x.Add(New XAttribute("displayName", "Batteri, identificato"))
        ' Child order in the output follows the order of Add calls, so the act's code comes before
        ' its specimen and its entryRelationship.
        clinicalStatement.Add(x)

        ' Specimen
        x = New xElement("specimen")
        ' The act-level specimen names the sampled material. Its playing entity has no classCode,
        ' unlike the organism entity in the organizer's specimen further down.
        x.Add(New XAttribute("typeCode", "SPC"))
        ' specimenRole
        Dim specimenRole As xElement
        specimenRole = New xElement("specimenRole")
        specimenRole.Add(New XAttribute("classCode", "SPEC"))
        '...rootEntity
        ' specimenPlayingEntity
        Dim specimenPlayingEntity As New xElement("specimenPlayingEntity")
        ' dummy, like x, is reused for many short-lived elements throughout the method.
        Dim dummy As New xElement("code")
        dummy.Add(New XAttribute("code", "yyyyyyyy"))
        dummy.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
        dummy.Add(New XAttribute("codeSystemName", "nome sistema di codifica locale"))
        dummy.Add(New XAttribute("displayName", "Sangue da vena periferica"))
        specimenPlayingEntity.Add(dummy)
        specimenRole.Add(specimenPlayingEntity)
        '...entityChoice
        x.Add(specimenRole)
        '...participationAttributes
        clinicalStatement.Add(x)

        ' XComment nodes are written out as XML comments, so this one appears inside the act just
        ' before the entryRelationship it describes.
        clinicalStatement.Add(New XComment("Organizer cluster che descrive le prove di resistenza agli antibiotici sull'isolato Staphylococcus aureus " +
                                           "identificato attraverso due esami colturali: in aerobiosi e in anaerobiosi"))
        Dim xentryRelationship1 As xElement
        '...organizer
        xentryRelationship1 = New xElement("entryRelationship")
        ' typeCode COMP links the CLUSTER organizer to the act as a component.
        xentryRelationship1.Add(New XAttribute("typeCode", "COMP"))
        '...type of directrelationship-componente
        Dim organizer1 As xElement
        organizer1 = New xElement("organizer")
        organizer1.Add(New XAttribute("moodCode", "EVN"))
        organizer1.Add(New XAttribute("classCode", "CLUSTER"))
        ' The CLUSTER organizer gets no code element, so statusCode and then effectiveTime are its
        ' first children, followed by its specimen and components in the order they are added
        ' below.
        dummy = New xElement("statusCode")
        dummy.Add(New XAttribute("code", "completed"))
        organizer1.Add(dummy)
        dummy = New xElement("effectiveTime")
        dummy.Add(New XAttribute("value", "200711301609"))
        organizer1.Add(dummy)
        '...specimen
        Dim specimen1_1 As xElement
        specimen1_1 = New xElement("specimen")
        specimen1_1.Add(New XAttribute("typeCode", "SPC"))
        '...specimenRole
        specimenRole = New xElement("specimenRole")
        specimenRole.Add(New XAttribute("classCode", "SPEC"))
        '...rootEntity
        specimenPlayingEntity = New xElement("specimenPlayingEntity")
        ' classCode MIC is set only on this playing entity; the other playing entities carry none.
        ' Its code repeats the organism given in the value of both culture observations, so
        ' changing the organism means editing all three places.
        specimenPlayingEntity.Add(New XAttribute("classCode", "MIC"))
        x = New xElement("code")
        x.Add(New XAttribute("code", "xxxxxx"))
        x.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
        x.Add(New XAttribute("codeSystemName", "sistema di codifica"))
        x.Add(New XAttribute("displayName", "Staphylococcus aureus"))
        specimenPlayingEntity.Add(x)
        specimenRole.Add(specimenPlayingEntity)
        '...entityChoice
        specimen1_1.Add(specimenRole)
        '...participationAttributes 
        organizer1.Add(specimen1_1)

        ' Observation isolamento 1: aerobiosi che ha identificato lo Staphylococcus aureus
        organizer1.Add(New XComment("Observation per Esame colturale in aerobiosi che ha identificato lo Staphylococcus aureus"))

        '...component
        Dim componentObservation1 As xElement
        '...observation
        componentObservation1 = New xElement("component")
        ' Each culture observation is wrapped in its own COMP component, which is then added to
        ' the CLUSTER organizer.
        componentObservation1.Add(New XAttribute("typeCode", "COMP"))
        Dim observation1 As xElement
        observation1 = New xElement("observation")
        observation1.Add(New XAttribute("classCode", "OBS"))
        observation1.Add(New XAttribute("moodCode", "EVN"))
        ' The first observation reuses the LOINC code of the act, while the second observation
        ' uses a local code that names the anaerobic culture.
        dummy = New xElement("code")
        dummy.Add(New XAttribute("code", "17928-3"))
        dummy.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
        dummy.Add(New XAttribute("codeSystemName", "LOINC"))
        dummy.Add(New XAttribute("displayName", "Batteri, identificato"))
        observation1.Add(dummy)
        dummy = New xElement("statusCode")
        dummy.Add(New XAttribute("code", "completed"))
        observation1.Add(dummy)
        dummy = New xElement("effectiveTime")
        dummy.Add(New XAttribute("value", "200711301556"))
        observation1.Add(dummy)
        dummy = New xElement("value")
        ' XName.Get with the XML Schema instance namespace builds the xsi:type attribute. Type CE
        ' is paired here with coded attributes, whereas the antibiotic values below use ST with
        ' text content.
        dummy.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "CE"))
        dummy.Add(New XAttribute("code", "xxxxxx"))
        dummy.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
        dummy.Add(New XAttribute("codeSystemName", "sistema di codifica"))
        dummy.Add(New XAttribute("displayName", "Staphylococcus aureus"))
        observation1.Add(dummy)
        '...specimen
        Dim specimen1_1_1 As xElement
        ' Each observation carries its own specimen, built with separate variables but with the
        ' same specimen > specimenRole > specimenPlayingEntity > code nesting as the act's
        ' specimen.
        specimen1_1_1 = New xElement("specimen")
        specimen1_1_1.Add(New XAttribute("typeCode", "SPC"))
        '...specimenRole
        Dim specimenRole1_1_1 As xElement
        specimenRole1_1_1 = New xElement("specimenRole")
        specimenRole1_1_1.Add(New XAttribute("classCode", "SPEC"))
        '...rootEntity
        Dim specimenPlayingEntity1_1_1 As xElement
        specimenPlayingEntity1_1_1 = New xElement("specimenPlayingEntity")
        dummy = New xElement("code")
        dummy.Add(New XAttribute("code", "yyyyyyyy"))
        dummy.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
        dummy.Add(New XAttribute("codeSystemName", "nome sistema di codifica 2550 locale"))
        dummy.Add(New XAttribute("displayName", "Sangue da vena periferica"))
        specimenPlayingEntity1_1_1.Add(dummy)
        specimenRole1_1_1.Add(specimenPlayingEntity1_1_1)
        '...entityChoice
        specimen1_1_1.Add(specimenRole1_1_1)
        '...participationAttributes 
        observation1.Add(specimen1_1_1)
        componentObservation1.Add(observation1)
        ' The component is added after the XComment that was appended just before, so in the
        ' output the comment precedes this observation.
        organizer1.Add(componentObservation1)

        ' Observation isolamento 2: anaerobiosi che ha identificato lo Staphylococcus aureus
        organizer1.Add(New XComment("Observation per Esame colturale in anaerobiosi che ha identificato lo Staphylococcus aureus"))
        '...component
        Dim componentObservation2 As xElement
        '...observation
        componentObservation2 = New xElement("component")
        ' The second isolation mirrors the first one. Only the observation code, the effectiveTime
        ' and the specimen's text differ.
        componentObservation2.Add(New XAttribute("typeCode", "COMP"))
        Dim observation2 As xElement
        observation2 = New xElement("observation")
        observation2.Add(New XAttribute("classCode", "OBS"))
        observation2.Add(New XAttribute("moodCode", "EVN"))
        dummy = New xElement("code")
        dummy.Add(New XAttribute("code", "yyyyyyyy"))
        dummy.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
        dummy.Add(New XAttribute("codeSystemName", "nome sistema codifica locale"))
        dummy.Add(New XAttribute("displayName", "Esame colturale in anaerobiosi"))
        observation2.Add(dummy)
        dummy = New xElement("statusCode")
        dummy.Add(New XAttribute("code", "completed"))
        observation2.Add(dummy)
        dummy = New xElement("effectiveTime")
        dummy.Add(New XAttribute("value", "200711301601"))
        observation2.Add(dummy)
        dummy = New xElement("value")
        dummy.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "CE"))
        dummy.Add(New XAttribute("code", "xxxxxx"))
        dummy.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
        dummy.Add(New XAttribute("codeSystemName", "sistema di codifica"))
        dummy.Add(New XAttribute("displayName", "Staphylococcus aureus"))
        observation2.Add(dummy)
        '...specimen
        Dim specimen1_1_2 As xElement
        specimen1_1_2 = New xElement("specimen")
        specimen1_1_2.Add(New XAttribute("typeCode", "SPC"))
        '...specimenRole
        Dim specimenRole1_1_2 As xElement
        specimenRole1_1_2 = New xElement("specimenRole")
        specimenRole1_1_2.Add(New XAttribute("classCode", "SPEC"))
        '...rootEntity
        Dim specimenPlayingEntity1_1_2 As xElement
        specimenPlayingEntity1_1_2 = New xElement("specimenPlayingEntity")
        dummy = New xElement("code")
        dummy.Add(New XAttribute("code", "yyyyyyyy"))
        dummy.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
        dummy.Add(New XAttribute("codeSystemName", "nome sistema di codifica locale"))
        dummy.Add(New XAttribute("displayName", "Sangue da vena periferica"))
        specimenPlayingEntity1_1_2.Add(dummy)
        specimenRole1_1_2.Add(specimenPlayingEntity1_1_2)
        '...entityChoice
        specimen1_1_2.Add(specimenRole1_1_2)
        '...participationAttributes 
        observation2.Add(specimen1_1_2)
        '...ritorno all'observation
        componentObservation2.Add(observation2)
        '...ritorno all'organizer1
        organizer1.Add(componentObservation2)

        '...component panel antibiotici
        Dim componentObservationPanelAntibiotici As xElement
        '...observation
        componentObservationPanelAntibiotici = New xElement("component")
        ' This third component of the CLUSTER organizer holds the antibiotic panel rather than an
        ' observation.
        componentObservationPanelAntibiotici.Add(New XAttribute("typeCode", "COMP"))
        Dim organizerPanelAntibiotici As xElement
        ' The panel is an organizer of class BATTERY nested inside the CLUSTER organizer. Each
        ' antibiotic result becomes one of its components.
        organizerPanelAntibiotici = New xElement("organizer")
        organizerPanelAntibiotici.Add(New XAttribute("moodCode", "EVN"))
        organizerPanelAntibiotici.Add(New XAttribute("classCode", "BATTERY"))
        dummy = New xElement("code")
        dummy.Add(New XAttribute("code", "29576-6"))
        dummy.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
        dummy.Add(New XAttribute("codeSystemName", "LOINC"))
        dummy.Add(New XAttribute("displayName", "Suscettibilità batterica, panel"))
        organizerPanelAntibiotici.Add(dummy)
        '...status code
        dummy = New xElement("statusCode")
        dummy.Add(New XAttribute("code", "completed"))
        organizerPanelAntibiotici.Add(dummy)

        ' Each antibiotic result is its own COMP component, with its comment placed inside the
        ' component ahead of the observation. A further antibiotic can be added by repeating this
        ' block and adding its component to organizerPanelAntibiotici before the panel is attached
        ' below.
        dummy = New xElement("component")
        dummy.Add(New xAttribute("typeCode", "COMP"))
        ' Doubled quote characters in a VB string literal become single literal quotes inside the
        ' emitted comment.
        dummy.Add(New XComment("Observation per la prova di resistenza alla ""Penicillina g"" del batterio isolato Staphylococcus aureus"))
        Dim observationPenicillinaG As New xElement("observation")
        observationPenicillinaG.Add(New XAttribute("moodCode", "EVN"))
        observationPenicillinaG.Add(New XAttribute("classCode", "OBS"))
        Dim x1 As New xElement("code")
        x1.Add(New XAttribute("code", "18965-4"))
        x1.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
        x1.Add(New XAttribute("codeSystemName", "LOINC"))
        x1.Add(New XAttribute("displayName", "Penicillina G"))
        observationPenicillinaG.Add(x1)
        x1 = New xElement("statusCode")
        x1.Add(New xAttribute("code", "completed"))
        observationPenicillinaG.Add(x1)
        x1 = New xElement("value")
        x1.Add(New xAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        ' The ST value holds the result as text, and the surrounding spaces are written out
        ' exactly as given. The coded form of the same result is the interpretationCode that
        ' follows, whose code and displayName are both R.
        x1.Add(" R ")
        observationPenicillinaG.Add(x1)
        x1 = New xElement("interpretationCode")
        x1.Add(New xAttribute("code", "R"))
        ' Both antibiotic observations use this code system, labelled ObservationInterpretation,
        ' for their interpretation codes.
        x1.Add(New xAttribute("codeSystem", "2.16.840.1.113883.5.83"))
        x1.Add(New xAttribute("codeSystemName", "ObservationInterpretation"))
        x1.Add(New xAttribute("displayName", "R"))
        observationPenicillinaG.Add(x1)
        dummy.Add(observationPenicillinaG)
        organizerPanelAntibiotici.Add(dummy)

        dummy = New xElement("component")
        dummy.Add(New xAttribute("typeCode", "COMP"))
        dummy.Add(New XComment("Observation per la prova di resistenza alla ""Ciprofloxacina"" del batterio isolato Staphylococcus aureus"))
        Dim observationCiprofloxacina As New xElement("observation")
        observationCiprofloxacina.Add(New XAttribute("moodCode", "EVN"))
        observationCiprofloxacina.Add(New XAttribute("classCode", "OBS"))
        ' x2 mirrors x1 for the second antibiotic, so the two observations can be edited
        ' independently.
        Dim x2 As New xElement("code")
        x2.Add(New XAttribute("code", "18906-8"))
        x2.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
        x2.Add(New XAttribute("codeSystemName", "LOINC"))
        x2.Add(New XAttribute("displayName", "Ciprofloxacina"))
        observationCiprofloxacina.Add(x2)
        x2 = New xElement("statusCode")
        x2.Add(New xAttribute("code", "completed"))
        observationCiprofloxacina.Add(x2)
        x2 = New xElement("value")
        x2.Add(New xAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        x2.Add(" R ")
        observationCiprofloxacina.Add(x2)
        x2 = New xElement("interpretationCode")
        x2.Add(New xAttribute("code", "R"))
        x2.Add(New xAttribute("codeSystem", "2.16.840.1.113883.5.83"))
        x2.Add(New xAttribute("codeSystemName", "ObservationInterpretation"))
        x2.Add(New xAttribute("displayName", "R"))
        observationCiprofloxacina.Add(x2)
        dummy.Add(observationCiprofloxacina)
        organizerPanelAntibiotici.Add(dummy)

        ' Assembly closes from the inside out: the panel goes into its component, which is added
        ' to the CLUSTER organizer after the two culture observations.
        componentObservationPanelAntibiotici.Add(organizerPanelAntibiotici)
        organizer1.Add(componentObservationPanelAntibiotici)

        ' The organizer goes into the entryRelationship, which is added to the act after the act's
        ' code, specimen and comment.
        xentryRelationship1.Add(organizer1)
        clinicalStatement.Add(xentryRelationship1)
        result.Add(clinicalStatement)
        ' The returned root has no parent, so a caller can insert it into a larger document or
        ' serialize it directly.
        Return result
    End Function
End Class
