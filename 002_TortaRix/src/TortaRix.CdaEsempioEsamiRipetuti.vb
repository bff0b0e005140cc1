' Builds one CDA entry fragment from fixed values only, describing a glucose load curve taken on
' three samples. The fragment has one outer act with a local exam code, three child acts that
' record when each sample was collected and under which specimen id, and three observations that
' give each sample's value, interpretation and reference range. Each element is created, given its
' attributes, filled through nested With blocks and then appended to its parent, so output order
' is the order of the Add calls. Collection acts and observations are tied only by matching
' specimen id extensions under the same root. The function takes no input, keeps no state and
' builds a new tree on every call.
Imports System.Xml.Linq

Partial Public Class TortaRix



    ''' <summary>
    ''' Metodo che restituisce un esempio di CDA2 LB composto da un esame ripetuto più volte 
    ''' con specimen differenti in data e ora differenti
    ''' E' una curva glicemica su 3 prelievi.
    ''' </summary>
    Function cda_esempioEsamiRipetuti()

        ' Root of the returned fragment. Because the function declares no return type, callers
        ' receive this XElement typed as Object and must cast it. Every element name in the tree
        ' is created with an empty namespace, so all elements are unqualified local names.
        Dim entry As New XElement(XName.Get("entry", ""))
        ' The entry's relationship to its container is set as the fixed code DRIV. Nothing here
        ' varies by input.
        entry.Add(New XAttribute(XName.Get("typeCode", ""), "DRIV"))
        ' An attribute in the xmlns namespace is how LINQ to XML declares a prefix, so this binds
        ' xsi to the XML Schema instance namespace. The xsi:type attributes added later on the
        ' value elements then serialize with the xsi prefix rather than a generated one.
        entry.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))
        ' Inside this block a bare .Add targets entry. The only such call is the final one that
        ' attaches the fully built act.
        With entry
            ' Outer act that groups the whole curve. Its children end up in this order: an XML
            ' comment, the exam code, three collection acts, then three observations, each group
            ' preceded by its own XML comments.
            Dim act As New XElement(XName.Get("act", ""))
            act.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
            act.Add(New XAttribute(XName.Get("classCode", ""), "ACT"))
            ' XComment nodes become real comments in the serialized XML. Because this is appended
            ' before code, it appears as the act's first child.
            act.Add(New XComment("codeSystem dovrebbe essere valorizzato con OID sistema codifica interno"))
            With act
                ' Exam code for the whole curve. The same code, code system and display name are
                ' repeated on each of the three observations, so a change here has to be mirrored
                ' there to keep the act and its results consistent.
                Dim code As New XElement(XName.Get("code", ""))
                code.Add(New XAttribute(XName.Get("code", ""), "1135.154"))
                code.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
                code.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica locale"))
                code.Add(New XAttribute(XName.Get("displayName", ""), "GLUCOSIO (CURVA DA CARICO 3 DETERMINAZIONI)"))
                With code
                    ' The translation is nested inside code and gives a second code for the same
                    ' exam under another local coding label. Both use the same codeSystem value,
                    ' and only the codeSystemName text tells them apart.
                    Dim translation As New XElement(XName.Get("translation", ""))
                    translation.Add(New XAttribute(XName.Get("code", ""), "333"))
                    translation.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
                    translation.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica interno"))
                    translation.Add(New XAttribute(XName.Get("displayName", ""), "Glicemia 3 Dosaggi"))
                    ' Within With code, this .Add puts translation under code rather than under
                    ' act.
                    .Add(translation)
                End With
                ' This .Add resolves to act, the enclosing With target, so the code element
                ' follows the comment added above.
                .Add(code)
                ' Each group of entryRelationships is preceded by comments appended to act at that
                ' moment, so in the output every comment sits immediately before the element it
                ' describes.
                act.Add(New XComment("questa entryRelationship, di classe ACT, contiene data e ora del 2835 primo prelievo effettuato "))
                act.Add(New XComment("primo prelievo, delle 9.00 "))

                ' First of three near-identical COMP relationships. Each wraps an act that records
                ' only the collection time and specimen id of one sample, with no result value.
                Dim entryRelationship As New XElement(XName.Get("entryRelationship", ""))
                entryRelationship.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))
                With entryRelationship
                    ' act1 is declared inside this With block and so is scoped to it. That lets
                    ' the second and third blocks declare their own act1 without a name clash.
                    Dim act1 As New XElement(XName.Get("act", ""))
                    act1.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
                    act1.Add(New XAttribute(XName.Get("classCode", ""), "ACT"))
                    With act1
                        Dim code1 As New XElement(XName.Get("code", ""))
                        ' Fixed LOINC collection-date code, the same in all three collection acts.
                        ' Only the effectiveTime and the specimen id differ between them.
                        code1.Add(New XAttribute(XName.Get("code", ""), "33882-2"))
                        code1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
                        code1.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
                        code1.Add(New XAttribute(XName.Get("codeSystemVersion", ""), "2.19"))
                        code1.Add(New XAttribute(XName.Get("displayName", ""), "Data di raccolta"))
                        .Add(code1)

                        ' Collection timestamp for this sample. The hour-minute tail 0900 matches
                        ' the 9.00 noted in the preceding comment, and the second and third acts
                        ' use 0930 and 1000.
                        Dim effectiveTime As New XElement(XName.Get("effectiveTime", ""))
                        effectiveTime.Add(New XAttribute(XName.Get("value", ""), "200905080900"))
                        .Add(effectiveTime)

                        ' Specimen reference for the first sample. In this act it carries only an
                        ' id, while the matching observation's specimen also states the specimen
                        ' type.
                        Dim specimen As New XElement(XName.Get("specimen", ""))
                        specimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))
                        With specimen
                            Dim specimenRole As New XElement(XName.Get("specimenRole", ""))
                            specimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))
                            With specimenRole
                                Dim id As New XElement(XName.Get("id", ""))
                                id.Add(New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.99"))
                                ' Extension 1111 is the key that pairs this collection act with
                                ' the first observation, whose specimen id uses the same root and
                                ' extension. Changing one without the other breaks the pairing.
                                id.Add(New XAttribute(XName.Get("extension", ""), "1111"))
                                .Add(id)
                            End With
                            .Add(specimenRole)
                        End With
                        .Add(specimen)

                        ' Performer participant given only by a postal address, with no id or
                        ' name. The three collection acts carry identical participants.
                        Dim participant As New XElement(XName.Get("participant", ""))
                        participant.Add(New XAttribute(XName.Get("typeCode", ""), "PRF"))
                        With participant
                            Dim participantRole As New XElement(XName.Get("participantRole", ""))
                            With participantRole
                                ' Address parts are appended in street, county, country, postal
                                ' code order, and that is the order they serialize in.
                                Dim addr As New XElement(XName.Get("addr", ""))
                                With addr
                                    Dim streetAddressLine As New XElement(XName.Get("streetAddressLine", ""))
                                    ' Adding a string to an XElement makes it the element's text
                                    ' content, not an attribute.
                                    streetAddressLine.Add("Via Esempio, 1")
                                    .Add(streetAddressLine)
                                    Dim county As New XElement(XName.Get("county", ""))
                                    county.Add("TN")
                                    .Add(county)
                                    Dim country As New XElement(XName.Get("country", ""))
                                    country.Add("IT")
                                    .Add(country)
                                    Dim postalCode As New XElement(XName.Get("postalCode", ""))
                                    postalCode.Add("38100")
                                    .Add(postalCode)
                                End With
                                .Add(addr)
                            End With
                            .Add(participantRole)
                        End With
                        ' This call uses act1 explicitly, but inside With act1 it is the same as
                        ' .Add. Either way the participant becomes the last child of act1, after
                        ' code, effectiveTime and specimen.
                        act1.Add(participant)
                    End With
                    ' After End With act1, the bare .Add targets entryRelationship, which nests
                    ' act1 inside it.
                    .Add(act1)
                End With
                ' The first collection relationship is now attached to act, so reassigning the
                ' entryRelationship variable below does not affect it.
                act.Add(entryRelationship)

                act.Add(New XComment("questa entryRelationship, di classe ACT, contiene data e ora del secondo prelievo effettuato "))
                act.Add(New XComment("primo prelievo, delle 9.30 "))
                ' A fresh element is created rather than reusing the one already attached to act.
                ' The variable is only a handle for building the next child.
                entryRelationship = New XElement(XName.Get("entryRelationship", ""))
                entryRelationship.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))
                With entryRelationship
                    ' Second collection act, structurally identical to the first. It differs only
                    ' in the 0930 time tail and specimen extension 2222.
                    Dim act1 As New XElement(XName.Get("act", ""))
                    act1.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
                    act1.Add(New XAttribute(XName.Get("classCode", ""), "ACT"))
                    With act1
                        Dim code1 As New XElement(XName.Get("code", ""))
                        code1.Add(New XAttribute(XName.Get("code", ""), "33882-2"))
                        code1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
                        code1.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
                        code1.Add(New XAttribute(XName.Get("codeSystemVersion", ""), "2.19"))
                        code1.Add(New XAttribute(XName.Get("displayName", ""), "Data di raccolta"))
                        .Add(code1)

                        Dim effectiveTime As New XElement(XName.Get("effectiveTime", ""))
                        ' The 0930 tail matches the 9.30 sample. The effectiveTime strings sort in
                        ' the same order as the three collection acts appear.
                        effectiveTime.Add(New XAttribute(XName.Get("value", ""), "200905080930"))
                        .Add(effectiveTime)

                        Dim specimen As New XElement(XName.Get("specimen", ""))
                        specimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))
                        With specimen
                            Dim specimenRole As New XElement(XName.Get("specimenRole", ""))
                            specimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))
                            With specimenRole
                                Dim id As New XElement(XName.Get("id", ""))
                                id.Add(New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.99"))
                                ' Extension 2222 pairs this act with the second observation's
                                ' specimen id below.
                                id.Add(New XAttribute(XName.Get("extension", ""), "2222"))
                                .Add(id)
                            End With
                            .Add(specimenRole)
                        End With
                        .Add(specimen)

                        Dim participant As New XElement(XName.Get("participant", ""))
                        participant.Add(New XAttribute(XName.Get("typeCode", ""), "PRF"))
                        With participant
                            Dim participantRole As New XElement(XName.Get("participantRole", ""))
                            With participantRole
                                Dim addr As New XElement(XName.Get("addr", ""))
                                With addr
                                    Dim streetAddressLine As New XElement(XName.Get("streetAddressLine", ""))
                                    streetAddressLine.Add("Via Esempio, 1")
                                    .Add(streetAddressLine)
                                    Dim county As New XElement(XName.Get("county", ""))
                                    county.Add("TN")
                                    .Add(county)
                                    Dim country As New XElement(XName.Get("country", ""))
                                    country.Add("IT")
                                    .Add(country)
                                    Dim postalCode As New XElement(XName.Get("postalCode", ""))
                                    postalCode.Add("38100")
                                    .Add(postalCode)
                                End With
                                .Add(addr)
                            End With
                            .Add(participantRole)
                        End With
                        ' The participant is identical to the first act's. A change to the
                        ' performer address has to be repeated in all three copies.
                        act1.Add(participant)
                    End With
                    .Add(act1)
                End With
                ' The second collection relationship is appended after the first, keeping sample
                ' order in the output.
                act.Add(entryRelationship)


                act.Add(New XComment("questa entryRelationship, di classe ACT, contiene data e ora del terzo prelievo effettuato "))
                act.Add(New XComment("primo prelievo, delle 10.00 "))
                ' Third collection relationship, built the same way as the previous two.
                entryRelationship = New XElement(XName.Get("entryRelationship", ""))
                entryRelationship.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))
                With entryRelationship
                    Dim act1 As New XElement(XName.Get("act", ""))
                    act1.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
                    act1.Add(New XAttribute(XName.Get("classCode", ""), "ACT"))
                    With act1
                        Dim code1 As New XElement(XName.Get("code", ""))
                        code1.Add(New XAttribute(XName.Get("code", ""), "33882-2"))
                        code1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
                        code1.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
                        code1.Add(New XAttribute(XName.Get("codeSystemVersion", ""), "2.19"))
                        code1.Add(New XAttribute(XName.Get("displayName", ""), "Data di raccolta"))
                        .Add(code1)

                        Dim effectiveTime As New XElement(XName.Get("effectiveTime", ""))
                        ' The 1000 tail matches the 10.00 sample described in the preceding
                        ' comment.
                        effectiveTime.Add(New XAttribute(XName.Get("value", ""), "200905081000"))
                        .Add(effectiveTime)

                        Dim specimen As New XElement(XName.Get("specimen", ""))
                        specimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))
                        With specimen
                            Dim specimenRole As New XElement(XName.Get("specimenRole", ""))
                            specimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))
                            With specimenRole
                                Dim id As New XElement(XName.Get("id", ""))
                                id.Add(New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.99"))
                                ' Extension 3333 pairs this act with the third observation's
                                ' specimen id.
                                id.Add(New XAttribute(XName.Get("extension", ""), "3333"))
                                .Add(id)
                            End With
                            .Add(specimenRole)
                        End With
                        .Add(specimen)

                        Dim participant As New XElement(XName.Get("participant", ""))
                        participant.Add(New XAttribute(XName.Get("typeCode", ""), "PRF"))
                        With participant
                            Dim participantRole As New XElement(XName.Get("participantRole", ""))
                            With participantRole
                                Dim addr As New XElement(XName.Get("addr", ""))
                                With addr
                                    Dim streetAddressLine As New XElement(XName.Get("streetAddressLine", ""))
                                    streetAddressLine.Add("Via Esempio, 1")
                                    .Add(streetAddressLine)
                                    Dim county As New XElement(XName.Get("county", ""))
                                    county.Add("TN")
                                    .Add(county)
                                    Dim country As New XElement(XName.Get("country", ""))
                                    country.Add("IT")
                                    .Add(country)
                                    Dim postalCode As New XElement(XName.Get("postalCode", ""))
                                    postalCode.Add("38100")
                                    .Add(postalCode)
                                End With
                                .Add(addr)
                            End With
                            .Add(participantRole)
                        End With
                        act1.Add(participant)
                    End With
                    .Add(act1)
                End With
                ' All three collection acts are now attached, and the observation relationships
                ' that follow come after them in document order.
                act.Add(entryRelationship)




                ' The observations start here. Each result relationship wraps an observation
                ' rather than an act and carries the measured value for one sample.
                act.Add(New XComment("La prima observation riporta il valore del glucosio alle 9.00 "))
                entryRelationship = New XElement(XName.Get("entryRelationship", ""))
                entryRelationship.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))
                With entryRelationship
                    ' Children of each observation are appended in this order: code, statusCode,
                    ' comment, effectiveTime, value, interpretationCode, specimen, referenceRange.
                    ' The three observations keep this same order.
                    Dim observation As New XElement(XName.Get("observation", ""))
                    observation.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
                    observation.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))
                    With observation
                        Dim code1 As New XElement(XName.Get("code", ""))
                        ' The code repeats the outer act's exam code, so each result is identified
                        ' as one determination of the same curve exam.
                        code1.Add(New XAttribute(XName.Get("code", ""), "1135.154"))
                        code1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
                        code1.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica locale"))
                        code1.Add(New XAttribute(XName.Get("displayName", ""), "GLUCOSIO (CURVA DA CARICO 3 DETERMINAZIONI)"))
                        .Add(code1)
                        Dim statusCode As New XElement(XName.Get("statusCode", ""))
                        ' Each observation is marked completed with a fixed string, since every
                        ' result in this example is final.
                        statusCode.Add(New XAttribute(XName.Get("code", ""), "completed"))
                        .Add(statusCode)
                        ' observation.Add appends at the current end, so this comment lands
                        ' between statusCode and effectiveTime, just ahead of the element it
                        ' explains.
                        observation.Add(New XComment("Data e ora in cui viene effettuato l'esame."))
                        Dim effectiveTime As New XElement(XName.Get("effectiveTime", ""))
                        ' This is the exam time, separate from the collection times in the acts
                        ' above. All three observations use the same value here, so sample order
                        ' comes from the specimen ids, not from this field.
                        effectiveTime.Add(New XAttribute(XName.Get("value", ""), "200905081030"))
                        .Add(effectiveTime)
                        Dim value As New XElement(XName.Get("value", ""))
                        ' xsi:type is built with the schema-instance namespace declared on entry,
                        ' so it serializes as xsi:type="PQ" and marks the value as a physical
                        ' quantity with value and unit.
                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "PQ"))
                        ' Result for the first sample. It is held as the string 90, with its unit
                        ' given separately on the next attribute.
                        value.Add(New XAttribute(XName.Get("value", ""), "90"))
                        value.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                        .Add(value)
                        Dim interpretationCode As New XElement(XName.Get("interpretationCode", ""))
                        ' The interpretation is set by hand, not computed. 90 lies between the
                        ' range low 15 and high 200 below, so it is marked N.
                        interpretationCode.Add(New XAttribute(XName.Get("code", ""), "N"))
                        interpretationCode.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.83"))
                        .Add(interpretationCode)

                        Dim specimen As New XElement(XName.Get("specimen", ""))
                        specimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))
                        With specimen
                            Dim specimenRole As New XElement(XName.Get("specimenRole", ""))
                            specimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))
                            With specimenRole
                                Dim id As New XElement(XName.Get("id", ""))
                                ' Extension 1111 and the shared root match the first collection
                                ' act, which is how a reader ties this result to its 9.00 sample.
                                ' Attribute order differs from the acts but does not change the
                                ' XML's meaning.
                                id.Add(New XAttribute(XName.Get("extension", ""), "1111"))
                                id.Add(New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.99"))
                                .Add(id)
                                ' The specimen type (whole blood) appears only on the
                                ' observations' specimens, never on the collection acts'
                                ' specimens.
                                Dim specimenPlayingEntity As New XElement(XName.Get("specimenPlayingEntity", ""))
                                With specimenPlayingEntity
                                    Dim code2 As New XElement(XName.Get("code", ""))
                                    code2.Add(New XAttribute(XName.Get("code", ""), "BLD"))
                                    code2.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.129"))
                                    code2.Add(New XAttribute(XName.Get("codeSystemName", ""), "SpecimenType"))
                                    code2.Add(New XAttribute(XName.Get("displayName", ""), "Whole blood"))
                                    .Add(code2)
                                End With
                                .Add(specimenPlayingEntity)

                            End With
                            .Add(specimenRole)
                        End With
                        .Add(specimen)

                        ' The reference range is expressed as an IVL_PQ interval with low 15 and
                        ' high 200 in the same unit as the value. It is repeated unchanged on all
                        ' three observations.
                        Dim referenceRange As New XElement(XName.Get("referenceRange", ""))
                        With referenceRange
                            Dim observationRange As New XElement(XName.Get("observationRange", ""))
                            With observationRange
                                Dim bvalue As New XElement(XName.Get("value", ""))
                                ' The name bvalue only avoids a clash with the local value already
                                ' declared in this block. The element itself is still named value.
                                bvalue.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "IVL_PQ"))
                                With bvalue
                                    Dim low As New XElement(XName.Get("low", ""))
                                    low.Add(New XAttribute(XName.Get("value", ""), "15"))
                                    low.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                                    .Add(low)
                                    Dim high As New XElement(XName.Get("high", ""))
                                    high.Add(New XAttribute(XName.Get("value", ""), "200"))
                                    high.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                                    .Add(high)

                                End With
                                .Add(bvalue)
                            End With
                            .Add(observationRange)
                        End With
                        ' The reference range is the observation's last child, after specimen.
                        observation.Add(referenceRange)
                    End With
                    .Add(observation)
                End With
                ' The first observation is attached after all collection acts.
                act.Add(entryRelationship)

                ' Second result, built exactly like the first except for its value, interpretation
                ' code and specimen extension.
                act.Add(New XComment("La seconda observation riporta il valore del glucosio alle 9.30 2950 "))
                entryRelationship = New XElement(XName.Get("entryRelationship", ""))
                entryRelationship.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))
                With entryRelationship
                    Dim observation As New XElement(XName.Get("observation", ""))
                    observation.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
                    observation.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))
                    With observation
                        Dim code1 As New XElement(XName.Get("code", ""))
                        code1.Add(New XAttribute(XName.Get("code", ""), "1135.154"))
                        code1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
                        code1.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica 2955 locale"))
                        code1.Add(New XAttribute(XName.Get("displayName", ""), "GLUCOSIO (CURVA DA CARICO 3 DETERMINAZIONI)"))
                        .Add(code1)
                        Dim statusCode As New XElement(XName.Get("statusCode", ""))
                        statusCode.Add(New XAttribute(XName.Get("code", ""), "completed"))
                        .Add(statusCode)
                        observation.Add(New XComment("Data e ora in cui viene effettuato l'esame."))
                        Dim effectiveTime As New XElement(XName.Get("effectiveTime", ""))
                        effectiveTime.Add(New XAttribute(XName.Get("value", ""), "200905081030"))
                        .Add(effectiveTime)
                        Dim value As New XElement(XName.Get("value", ""))
                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "PQ"))
                        ' Result for the second sample, given as the string 210.
                        value.Add(New XAttribute(XName.Get("value", ""), "210"))
                        value.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                        .Add(value)
                        Dim interpretationCode As New XElement(XName.Get("interpretationCode", ""))
                        ' 210 exceeds the range high of 200, so this one is marked H. It is the
                        ' only result in the example outside its reference range.
                        interpretationCode.Add(New XAttribute(XName.Get("code", ""), "H"))
                        interpretationCode.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.83"))
                        .Add(interpretationCode)

                        Dim specimen As New XElement(XName.Get("specimen", ""))
                        specimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))
                        With specimen
                            Dim specimenRole As New XElement(XName.Get("specimenRole", ""))
                            specimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))
                            With specimenRole
                                Dim id As New XElement(XName.Get("id", ""))
                                ' Extension 2222 ties this result to the second collection act.
                                id.Add(New XAttribute(XName.Get("extension", ""), "2222"))
                                id.Add(New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.99"))
                                .Add(id)
                                Dim specimenPlayingEntity As New XElement(XName.Get("specimenPlayingEntity", ""))
                                With specimenPlayingEntity
                                    Dim code2 As New XElement(XName.Get("code", ""))
                                    code2.Add(New XAttribute(XName.Get("code", ""), "BLD"))
                                    code2.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.129"))
                                    code2.Add(New XAttribute(XName.Get("codeSystemName", ""), "SpecimenType"))
                                    code2.Add(New XAttribute(XName.Get("displayName", ""), "Whole blood"))
                                    .Add(code2)
                                End With
                                .Add(specimenPlayingEntity)

                            End With
                            .Add(specimenRole)
                        End With
                        .Add(specimen)

                        Dim referenceRange As New XElement(XName.Get("referenceRange", ""))
                        With referenceRange
                            Dim observationRange As New XElement(XName.Get("observationRange", ""))
                            With observationRange
                                Dim bvalue As New XElement(XName.Get("value", ""))
                                bvalue.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "IVL_PQ"))
                                With bvalue
                                    Dim low As New XElement(XName.Get("low", ""))
                                    low.Add(New XAttribute(XName.Get("value", ""), "15"))
                                    low.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                                    .Add(low)
                                    Dim high As New XElement(XName.Get("high", ""))
                                    high.Add(New XAttribute(XName.Get("value", ""), "200"))
                                    high.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                                    .Add(high)

                                End With
                                .Add(bvalue)
                            End With
                            .Add(observationRange)
                        End With
                        observation.Add(referenceRange)
                    End With
                    .Add(observation)
                End With
                ' The second observation follows the first, so results appear in sample order.
                act.Add(entryRelationship)

                ' Third result, with the same structure as the other two observations.
                act.Add(New XComment("La terza observation riporta il valore del glucosio alle 10.00 "))
                entryRelationship = New XElement(XName.Get("entryRelationship", ""))
                entryRelationship.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))
                With entryRelationship
                    Dim observation As New XElement(XName.Get("observation", ""))
                    observation.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
                    observation.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))
                    With observation
                        Dim code1 As New XElement(XName.Get("code", ""))
                        code1.Add(New XAttribute(XName.Get("code", ""), "1135.154"))
                        code1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
                        code1.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica locale"))
                        code1.Add(New XAttribute(XName.Get("displayName", ""), "GLUCOSIO (CURVA DA CARICO 3 DETERMINAZIONI)"))
                        .Add(code1)
                        Dim statusCode As New XElement(XName.Get("statusCode", ""))
                        statusCode.Add(New XAttribute(XName.Get("code", ""), "completed"))
                        .Add(statusCode)
                        observation.Add(New XComment("Data e ora in cui viene effettuato l'esame."))
                        Dim effectiveTime As New XElement(XName.Get("effectiveTime", ""))
                        effectiveTime.Add(New XAttribute(XName.Get("value", ""), "200905081030"))
                        .Add(effectiveTime)
                        Dim value As New XElement(XName.Get("value", ""))
                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "PQ"))
                        ' Result for the third sample, given as the string 170.
                        value.Add(New XAttribute(XName.Get("value", ""), "170"))
                        value.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                        .Add(value)
                        Dim interpretationCode As New XElement(XName.Get("interpretationCode", ""))
                        ' 170 lies within 15 to 200, so it is marked N, the same as the first
                        ' result.
                        interpretationCode.Add(New XAttribute(XName.Get("code", ""), "N"))
                        interpretationCode.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.83"))
                        .Add(interpretationCode)

                        Dim specimen As New XElement(XName.Get("specimen", ""))
                        specimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))
                        With specimen
                            Dim specimenRole As New XElement(XName.Get("specimenRole", ""))
                            specimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))
                            With specimenRole
                                Dim id As New XElement(XName.Get("id", ""))
                                ' Extension 3333 ties this result to the third collection act.
                                id.Add(New XAttribute(XName.Get("extension", ""), "3333"))
                                id.Add(New XAttribute(XName.Get("root", ""), "2.16.840.1.113883.2.9.99"))
                                .Add(id)
                                Dim specimenPlayingEntity As New XElement(XName.Get("specimenPlayingEntity", ""))
                                With specimenPlayingEntity
                                    Dim code2 As New XElement(XName.Get("code", ""))
                                    code2.Add(New XAttribute(XName.Get("code", ""), "BLD"))
                                    code2.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.5.129"))
                                    code2.Add(New XAttribute(XName.Get("codeSystemName", ""), "SpecimenType"))
                                    code2.Add(New XAttribute(XName.Get("displayName", ""), "Whole blood"))
                                    .Add(code2)
                                End With
                                .Add(specimenPlayingEntity)

                            End With
                            .Add(specimenRole)
                        End With
                        .Add(specimen)

                        Dim referenceRange As New XElement(XName.Get("referenceRange", ""))
                        With referenceRange
                            Dim observationRange As New XElement(XName.Get("observationRange", ""))
                            With observationRange
                                Dim bvalue As New XElement(XName.Get("value", ""))
                                bvalue.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "IVL_PQ"))
                                With bvalue
                                    Dim low As New XElement(XName.Get("low", ""))
                                    low.Add(New XAttribute(XName.Get("value", ""), "15"))
                                    low.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                                    .Add(low)
                                    Dim high As New XElement(XName.Get("high", ""))
                                    high.Add(New XAttribute(XName.Get("value", ""), "200"))
                                    high.Add(New XAttribute(XName.Get("unit", ""), "mg/l"))
                                    .Add(high)

                                End With
                                .Add(bvalue)
                            End With
                            .Add(observationRange)
                        End With
                        observation.Add(referenceRange)
                    End With
                    .Add(observation)
                End With
                ' After this call act holds, in order, the code, three collection relationships
                ' and three observation relationships, each preceded by its comments.
                act.Add(entryRelationship)

            End With
            ' The bare .Add targets entry. The act becomes entry's only child element, next to the
            ' two attributes set at the top.
            .Add(act)
        End With


        ' A new entry tree is returned on every call. The caller can insert it into a larger
        ' document without affecting later calls.
        Return entry
    End Function
End Class
