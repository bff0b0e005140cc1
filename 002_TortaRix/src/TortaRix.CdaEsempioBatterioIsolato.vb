' Builds one fixed HL7 CDA-style entry fragment with LINQ to XML and returns it. The fragment is
' an act that records an identified-bacteria exam on a sputum specimen. Under it sit a free-text
' microscopic-exam observation and three organizer clusters, one per isolated organism, each
' holding the isolate, its culture observation, its concentration and an antibiotic susceptibility
' panel. Every code, text and timestamp is a literal, and nothing is read from or written to the
' class, so repeated calls give identical, independent trees. Each element is given its
' attributes, filled with children inside a With block, then appended to its parent, so output
' order follows the order of the Add calls.
Imports Newtonsoft.Json.Linq

Partial Public Class TortaRix


    ''' <summary>
    ''' Takes no input and uses no TortaRix fields, so each call creates a brand new tree. Its root
    ''' is an XElement named entry, but it is returned typed as Object. A caller must convert the
    ''' result back, for instance with DirectCast to XElement, before it can read the tree or attach
    ''' it to a larger document.
    ''' </summary>
    Public Function cda_esempioBatterioIsolato() As Object

        'NB: per gestire l'indentazione tengo presente che XElement apre il tag si e no. quindi FINO a quando metto elementi als suo interno, devo
        '    tenermi dentro. Appena termino, dove normalmente chiuderei il tag, invece devo uscire.

        Dim entry, act, code, specimen As XElement


        ' entry
        entry = New XElement("entry")
        ' The only attribute on entry is typeCode DRIV. entry carries no namespace declaration;
        ' the xsi prefix used by the value elements further down comes from the declaration placed
        ' on act.
        entry.Add(New XAttribute("typeCode", "DRIV"))
        ' This With spans the whole body, but the only call that resolves to entry is the final
        ' .Add(act). Every .Add inside the nested With blocks below binds to its innermost With
        ' target, never to entry.
        With entry


            ' act
            act = New XElement("act")
            ' moodCode EVN and classCode ACT make act a recorded event act. Attributes serialize
            ' in the order they are added, which only affects the text of the tag, not its
            ' meaning.
            act.Add(New XAttribute("moodCode", "EVN"))
            ' act is created parentless and stays that way until the very end of the method, so
            ' everything added below builds up a detached subtree.
            act.Add(New XAttribute("classCode", "ACT"))
            ' XNamespace.Xmlns plus "xsi" produces an xmlns:xsi namespace declaration on act. On
            ' output, LINQ to XML looks through ancestors for a prefix bound to an attribute's
            ' namespace, so every xsi:type below act is written with the xsi prefix. Without this
            ' declaration the serializer would make up a prefix such as p1 and declare it on each
            ' value element instead.
            act.Add(New XAttribute(XNamespace.Xmlns + "xsi", "http://www.w3.org/2001/XMLSchema-instance"))

            ' codice dell'esame
            code = New XElement("code")
            ' code is a method-level variable that is reassigned many times in the blocks below.
            ' This first instance becomes act's own code child, the identified-bacteria code, with
            ' the LOINC OID and its name written as a pair.
            code.Add(New XAttribute("code", "622-1"))
            code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
            code.Add(New XAttribute("codeSystemName", "LOINC"))
            code.Add(New XAttribute("displayName", "Batteri, identificato"))
            ' Appending code before anything else makes it act's first element child, ahead of the
            ' specimen, the comments and every entryRelationship.
            act.Add(code)

            ' tipo di materiale
            specimen = New XElement("specimen")
            ' The act-level specimen names the material sampled for the whole act. The same
            ' specimen, specimenRole, specimenPlayingEntity, code nesting is repeated later, once
            ' for each isolate and once for each culture's source material.
            specimen.Add(New XAttribute("typeCode", "SPC"))
            With specimen
                ' Names declared inside a With block are scoped to that block. That is why the
                ' later blocks can declare their own specimenRole and specimenPlayingEntity
                ' without clashing with these.
                Dim specimenRole, specimenPlayingEntity, code2 As XElement
                specimenRole = New XElement("specimenRole")
                ' specimenRole gets classCode SPEC here and in every other specimen built by this
                ' method.
                specimenRole.Add(New XAttribute("classCode", "SPEC"))
                With specimenRole
                    ' tipo di materiale
                    specimenPlayingEntity = New XElement("specimenPlayingEntity")
                    With specimenPlayingEntity
                        ' code2 keeps the material code apart from the method-level code variable,
                        ' which at this point still refers to act's exam code element.
                        code2 = New XElement("code")
                        code2.Add(New XAttribute("code", "SPT"))
                        ' The SpecimenType code system OID and name are written as a pair. The
                        ' same SPT/Sputum code reappears unchanged inside each culture
                        ' observation's specimen, so a change of material has to be made in all
                        ' four places.
                        code2.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.129"))
                        code2.Add(New XAttribute("codeSystemName", "SpecimenType"))
                        code2.Add(New XAttribute("displayName", "Sputum"))
                        ' Inside With specimenPlayingEntity, .Add attaches code2 to
                        ' specimenPlayingEntity. Each closing step below then attaches a finished
                        ' child one level up.
                        .Add(code2)
                    End With
                    ' This .Add binds to With specimenRole, so specimenPlayingEntity becomes the
                    ' only child of specimenRole.
                    .Add(specimenPlayingEntity)
                End With
                ' This .Add binds to With specimen, so specimenRole lands inside the specimen
                ' element that carries typeCode SPC.
                .Add(specimenRole)
            End With
            ' Adding specimen after code places it second among act's children, before the
            ' microscopic-exam comment and observation.
            act.Add(specimen)

            '----------------------------------------------------------------------------
            ' 2° BLOCCO DI CODICE - observation per l'esito dell'esame microscipico
            '----------------------------------------------------------------------------
            act.Add(New XComment("Observation per Esame microscopico"))
            ' This With act only opens a block scope; the sole call bound to it is the
            ' .Add(entryRelationship) at the end. The locals declared just below live only inside
            ' it.
            With act
                ' These locals are declared again, independently, in the later cluster blocks.
                ' Only code and specimen are shared across blocks, as method-level variables.
                Dim observation, entryRelationship, statusCode, effectiveTime, value, interpretationCode As XElement

                ' observation per l'esito dell'esame microscopico
                entryRelationship = New XElement("entryRelationship")
                ' typeCode COMP is used for every entryRelationship and component in this
                ' fragment, so each nested item is marked as a part of its container.
                entryRelationship.Add(New XAttribute("typeCode", "COMP"))
                With entryRelationship
                    ' The microscopic-exam observation is a recorded observation (moodCode EVN,
                    ' classCode OBS), the same pair used by every observation below.
                    observation = New XElement("observation")
                    observation.Add(New XAttribute("moodCode", "EVN"))
                    observation.Add(New XAttribute("classCode", "OBS"))
                    With observation
                        ' Reassigning code creates a fresh element. The element it held before
                        ' stays attached to act, because the variable only held a reference to it.
                        code = New XElement("code")
                        code.Add(New XAttribute("code", "11553-5"))
                        code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                        code.Add(New XAttribute("codeSystemName", "LOINC"))
                        code.Add(New XAttribute("displayName", "Esame microscopico"))
                        .Add(code)
                        ' statusCode completed appears on this observation and on every organizer
                        ' and observation below, so the whole fragment is presented as finished
                        ' results.
                        statusCode = New XElement("statusCode")
                        statusCode.Add(New XAttribute("code", "completed"))
                        .Add(statusCode)
                        ' The effectiveTime value is a literal string written verbatim; nothing
                        ' formats or checks it.
                        effectiveTime = New XElement("effectiveTime")
                        effectiveTime.Add(New XAttribute("value", "20071130"))
                        .Add(effectiveTime)
                        value = New XElement("value")
                        ' XName.Get with the XMLSchema-instance namespace puts the attribute in
                        ' that namespace. Because of the declaration on act it is written as
                        ' xsi:type with value ST, marking the result as plain text.
                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
                        ' Adding a String to an XElement appends it as text content, escaped on
                        ' output where needed. The microscopic findings are therefore carried as
                        ' one free-text sentence rather than as coded values.
                        value.Add("alcuni leucociti, bacilli gram negativi, cocchi gram positivi, carica batterica maggiore 100.000 UFC/mL")
                        .Add(value)
                        ' interpretationCode A with displayName Abnormal flags the microscopic
                        ' result. Its codeSystem OID is paired with the ObservationInterpretation
                        ' name, the same pair the susceptibility results use further down.
                        interpretationCode = New XElement("interpretationCode")
                        interpretationCode.Add(New XAttribute("code", "A"))
                        interpretationCode.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.83"))
                        interpretationCode.Add(New XAttribute("codeSystemName", "ObservationInterpretation"))
                        interpretationCode.Add(New XAttribute("displayName", "Abnormal"))
                        ' The observation's children are appended in the order code, statusCode,
                        ' effectiveTime, value, interpretationCode, and they serialize in that
                        ' same order.
                        .Add(interpretationCode)
                    End With
                    ' This .Add binds to With entryRelationship, so the observation becomes that
                    ' relationship's only element child.
                    .Add(observation)
                End With
                ' This .Add binds to With act, placing the relationship right after the XComment
                ' added just before this block.
                .Add(entryRelationship)

            End With


            '----------------------------------------------------------------------------
            ' 3° BLOCCO DI CODICE - risultato dell'esame colturale in aerobiosi
            '----------------------------------------------------------------------------
            act.Add(New XComment("Organizer cluster che descrive le prove di resistenza agli antibiotici sull'isolato Staphylococcus aureus identificato attraverso l'esame colturale in aerobiosi "))
            ' This With act opens a fresh scope for the first organizer cluster. The second and
            ' third cluster blocks follow the same layout with their own locals.
            With act


                ' interpretationCode, value and effectiveTime are block locals here, reused for
                ' the culture, the concentration and the susceptibility observations inside this
                ' cluster.
                Dim organizer, entryRelationship, statusCode, effectiveTime, value, interpretationCode, specimenRole, specimenPlayingEntity As XElement


                ' organizer contentente Clustering delle informazioni relative all'isolato
                ' Staphylococcus aureus identificato attraverso l'esame colturale in aerobiosi
                entryRelationship = New XElement("entryRelationship")
                ' The relationship wraps a single organizer. That organizer, not the relationship,
                ' is where the isolate and its results are grouped.
                entryRelationship.Add(New XAttribute("typeCode", "COMP"))
                With entryRelationship

                    ' classCode CLUSTER marks this organizer as a grouping of related results for
                    ' one isolate. Its children end up in the order statusCode, effectiveTime,
                    ' specimen, comment, then three components.
                    organizer = New XElement("organizer")
                    organizer.Add(New XAttribute("moodCode", "EVN"))
                    organizer.Add(New XAttribute("classCode", "CLUSTER"))
                    With organizer
                        statusCode = New XElement("statusCode")
                        statusCode.Add(New XAttribute("code", "completed"))
                        ' statusCode is appended first inside the organizer, so it comes before
                        ' effectiveTime and the specimen in the output.
                        .Add(statusCode)

                        effectiveTime = New XElement("effectiveTime")
                        ' The cluster's effectiveTime literal is separate from the literals on its
                        ' component observations; each is written independently, and nothing keeps
                        ' them consistent.
                        effectiveTime.Add(New XAttribute("value", "200711301609"))
                        .Add(effectiveTime)


                        ' specimen: sostanza in esame: isolato Staphylococcus aureus
                        specimen = New XElement("specimen")
                        specimen.Add(New XAttribute("typeCode", "SPC"))
                        With specimen
                            specimenRole = New XElement("specimenRole")
                            specimenRole.Add(New XAttribute("classCode", "SPEC"))
                            With specimenRole
                                specimenPlayingEntity = New XElement("specimenPlayingEntity")
                                ' classCode MIC on this specimenPlayingEntity marks the isolate as
                                ' the organism itself, unlike the sputum entity, which gets no
                                ' classCode.
                                specimenPlayingEntity.Add(New XAttribute("classCode", "MIC"))
                                With specimenPlayingEntity
                                    code = New XElement("code")
                                    ' code, codeSystem and codeSystemName are literal strings
                                    ' written as given; nothing validates them.
                                    code.Add(New XAttribute("code", "xxxxxx"))
                                    code.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
                                    code.Add(New XAttribute("codeSystemName", "sistema di codifica"))
                                    ' The organism is described twice: here, as the cluster's
                                    ' specimen, and again as the coded value of the culture
                                    ' observation below. Both carry the same code and displayName,
                                    ' so a change to the organism has to be made in both places.
                                    code.Add(New XAttribute("displayName", "Staphylococcus aureus"))
                                    .Add(code)
                                End With
                                .Add(specimenPlayingEntity)
                            End With
                            .Add(specimenRole)

                        End With
                        ' The isolate specimen is appended after statusCode and effectiveTime, so
                        ' it serializes as the organizer's third child.
                        .Add(specimen)

                    End With

                    ' specimen: organizer: Esame colturale in aerobiosi che ha isolato Staphylococcus aureus
                    ' component: esame colturale in aerobiosi che ha identificato lo Staphyloccus aureus 
                    organizer.Add(New XComment("Observation per Esame colturale in aerobiosi che ha identificato lo Staphylococcus aureus"))
                    ' This second With organizer reopens the same element to add the culture and
                    ' concentration components in a new scope, so component and observation can be
                    ' declared here.
                    With organizer
                        Dim component, observation As XElement
                        component = New XElement("component")
                        ' The first component holds the culture observation that identified the
                        ' organism.
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            observation = New XElement("observation")
                            ' Here classCode is added before moodCode, the reverse of other
                            ' observations. XML gives attribute order no meaning, so only the
                            ' serialized text differs.
                            observation.Add(New XAttribute("classCode", "OBS"))
                            observation.Add(New XAttribute("moodCode", "EVN"))
                            With observation

                                ' batteri identificati
                                code = New XElement("code")
                                ' The culture observation reuses the act's identified-bacteria
                                ' LOINC code, 622-1; the organism itself goes in the value.
                                code.Add(New XAttribute("code", "622-1"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                code.Add(New XAttribute("codeSystemName", "LOINC"))
                                code.Add(New XAttribute("displayName", "Batteri, identificato"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                effectiveTime = New XElement("effectiveTime")
                                ' This effectiveTime literal is shared by the culture and
                                ' concentration observations of this cluster, but is written
                                ' separately in each.
                                effectiveTime.Add(New XAttribute("value", "200711301556"))
                                .Add(effectiveTime)

                                value = New XElement("value")
                                ' xsi:type CE makes value a coded entry. Its four attributes
                                ' follow the same code, codeSystem, codeSystemName, displayName
                                ' layout as the isolate's specimenPlayingEntity code above.
                                value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "CE"))
                                value.Add(New XAttribute("code", "xxxxxx"))
                                value.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
                                value.Add(New XAttribute("codeSystemName", "sistema di codifica"))
                                value.Add(New XAttribute("displayName", "Staphylococcus aureus"))
                                .Add(value)

                                ' Materiale biologico da cui si è isolato il batterio
                                ' specimen: sostanza in esame: sputum
                                specimen = New XElement("specimen")
                                specimen.Add(New XAttribute("typeCode", "SPC"))
                                With specimen
                                    specimenRole = New XElement("specimenRole")
                                    specimenRole.Add(New XAttribute("classCode", "SPEC"))
                                    With specimenRole
                                        specimenPlayingEntity = New XElement("specimenPlayingEntity")
                                        With specimenPlayingEntity
                                            ' code2 is declared inside this With block, so it is a
                                            ' fresh local separate from the code2 of the act-level
                                            ' specimen.
                                            Dim code2 As XElement
                                            code2 = New XElement("code")
                                            code2.Add(New XAttribute("code", "SPT"))
                                            code2.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.129"))
                                            code2.Add(New XAttribute("codeSystemName", "SpecimenType"))
                                            code2.Add(New XAttribute("displayName", "Sputum"))
                                            ' code2 is appended to this nested
                                            ' specimenPlayingEntity, which then climbs back up
                                            ' through specimenRole and specimen into the
                                            ' observation.
                                            .Add(code2)
                                        End With
                                        .Add(specimenPlayingEntity)
                                    End With
                                    .Add(specimenRole)
                                End With
                                ' The source-material specimen is appended after value, making it
                                ' the culture observation's last child.
                                .Add(specimen)
                            End With
                            ' This .Add binds to With component, so the finished observation
                            ' becomes the component's only element child.
                            .Add(observation)
                        End With

                        ' organizer: observation che descrive la quantità di staffilococco aureus trovato nella sostanza in esame
                        ' component: concentrazione batterica
                        .Add(component)
                        ' component is reassigned only after the previous component was attached
                        ' to organizer by the preceding .Add. Swapping those two lines would drop
                        ' the culture observation from the output.
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            observation = New XElement("observation")
                            observation.Add(New XAttribute("moodCode", "EVN"))
                            observation.Add(New XAttribute("classCode", "OBS"))
                            With observation

                                ' concentrazione batterica
                                code = New XElement("code")
                                ' The concentration observation uses a code from a local code
                                ' system, with its OID and name written as a pair, rather than a
                                ' LOINC code.
                                code.Add(New XAttribute("code", "xxxxxxxx"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
                                code.Add(New XAttribute("codeSystemName", "nome sistema codifica locale"))
                                code.Add(New XAttribute("displayName", "Concentrazione"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                effectiveTime = New XElement("effectiveTime")
                                ' The concentration carries the same effectiveTime literal as the
                                ' culture observation of this cluster.
                                effectiveTime.Add(New XAttribute("value", "200711301556"))
                                .Add(effectiveTime)

                                value = New XElement("value")
                                ' xsi:type PQ makes value a physical quantity, held as separate
                                ' value and unit attributes instead of text.
                                value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "PQ"))
                                ' The amount is a literal string and is not parsed: value 100000
                                ' with unit /mL is written out exactly as the two attribute
                                ' strings 100000 and /mL.
                                value.Add(New XAttribute("value", "100000"))
                                value.Add(New XAttribute("unit", "/mL"))
                                .Add(value)

                            End With
                            ' The concentration observation has no interpretationCode and no
                            ' specimen, only code, statusCode, effectiveTime and value.
                            .Add(observation)
                        End With
                        ' The second component is appended after the first, so the culture result
                        ' comes before the concentration in the output.
                        .Add(component)
                    End With


                    '----------------------------------------------------------------------------
                    ' 5° BLOCCO DI CODICE - esecuzione prova di resistenza agli antibiotici
                    '                       tramite esame colturale in aerobiosi
                    '----------------------------------------------------------------------------
                    With organizer
                        ' A third With organizer adds the susceptibility panel. Redeclaring
                        ' component and observation here is allowed because the earlier
                        ' declarations were scoped to the previous With block.
                        Dim component, organizer2, component2, observation As XElement
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            ' organizer2 is an organizer nested inside a component of the cluster.
                            ' classCode BATTERY groups the individual antibiotic tests as one
                            ' panel.
                            organizer2 = New XElement("organizer")
                            organizer2.Add(New XAttribute("moodCode", "EVN"))
                            organizer2.Add(New XAttribute("classCode", "BATTERY"))
                            With organizer2
                                code = New XElement("code")
                                ' The panel is identified by LOINC code 29576-6, paired with the
                                ' LOINC OID and name.
                                code.Add(New XAttribute("code", "29576-6"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                code.Add(New XAttribute("codeSystemName", "LOINC"))
                                code.Add(New XAttribute("displayName", "Suscettibilità batterica, panel"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                ' The panel organizer carries code and statusCode but no
                                ' effectiveTime; neither do the antibiotic observations inside it.
                                .Add(statusCode)

                                ' prova di resistenza alla penicillina g: batterio isolato Staphylococcus aureus
                                component2 = New XElement("component")
                                ' Each antibiotic test is wrapped in its own component2 with
                                ' typeCode COMP, appended to organizer2 in the order written.
                                component2.Add(New XAttribute("typeCode", "COMP"))
                                ' This comment is added to component2 before its observation, so
                                ' it comes out as the first child inside the component. The
                                ' cluster-level comments, by contrast, sit on the parent just
                                ' before their element.
                                component2.Add(New XComment("Observation per la prova di resistenza alla ""Penicillina g"" del batterio isolato Staphylococcus aureus"))
                                With component2
                                    observation = New XElement("observation")
                                    observation.Add(New XAttribute("moodCode", "EVN"))
                                    observation.Add(New XAttribute("classCode", "OBS"))
                                    With observation
                                        ' la condotta da tenere per la prova di resistenza agli antibiotici:
                                        code = New XElement("code")
                                        ' Each antibiotic is identified by its own LOINC code;
                                        ' 18965-4 here is labelled Penicillina G.
                                        code.Add(New XAttribute("code", "18965-4"))
                                        code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                        code.Add(New XAttribute("codeSystemName", "LOINC"))
                                        code.Add(New XAttribute("displayName", "Penicillina G"))
                                        .Add(code)

                                        statusCode = New XElement("statusCode")
                                        statusCode.Add(New XAttribute("code", "completed"))
                                        ' The antibiotic observation follows the order code,
                                        ' statusCode, value, interpretationCode, with no
                                        ' effectiveTime between them.
                                        .Add(statusCode)

                                        value = New XElement("value")
                                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
                                        ' The result is written as text with the string exactly as
                                        ' given, surrounding spaces included, while
                                        ' interpretationCode below carries the same result as a
                                        ' code. A change to one needs the same change in the
                                        ' other.
                                        value.Add(" R ")
                                        .Add(value)

                                        interpretationCode = New XElement("interpretationCode")
                                        ' code R with displayName R in ObservationInterpretation
                                        ' marks the isolate as resistant to this antibiotic.
                                        interpretationCode.Add(New XAttribute("code", "R"))
                                        interpretationCode.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.83"))
                                        interpretationCode.Add(New XAttribute("codeSystemName", "ObservationInterpretation"))
                                        interpretationCode.Add(New XAttribute("displayName", "R"))
                                        .Add(interpretationCode)
                                    End With
                                    .Add(observation)
                                End With
                                ' The first component2 must be attached to organizer2 here, before
                                ' the variable is reassigned for the next antibiotic.
                                .Add(component2)


                                ' prova di resistenza alla "Ciprofloxacina" del batterio isolato Staphylococcus aureus
                                component2 = New XElement("component")
                                ' The second test has the same shape as the first; only the LOINC
                                ' code, the displayName and the comment text differ.
                                component2.Add(New XAttribute("typeCode", "COMP"))
                                component2.Add(New XComment("Observation per la prova di resistenza alla ""Ciprofloxacina"" del batterio isolato Staphylococcus aureus"))
                                With component2
                                    observation = New XElement("observation")
                                    observation.Add(New XAttribute("moodCode", "EVN"))
                                    observation.Add(New XAttribute("classCode", "OBS"))
                                    With observation
                                        ' la condotta da tenere per la prova di resistenza agli antibiotici:
                                        code = New XElement("code")
                                        ' LOINC 18906-8, labelled Ciprofloxacina; the same code is
                                        ' reused for this antibiotic in all three clusters.
                                        code.Add(New XAttribute("code", "18906-8"))
                                        code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                        code.Add(New XAttribute("codeSystemName", "LOINC"))
                                        code.Add(New XAttribute("displayName", "Ciprofloxacina"))
                                        .Add(code)

                                        statusCode = New XElement("statusCode")
                                        statusCode.Add(New XAttribute("code", "completed"))
                                        .Add(statusCode)

                                        value = New XElement("value")
                                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
                                        ' For this isolate, the ciprofloxacin result is R in both
                                        ' the text value and the interpretationCode.
                                        value.Add(" R ")
                                        .Add(value)

                                        interpretationCode = New XElement("interpretationCode")
                                        interpretationCode.Add(New XAttribute("code", "R"))
                                        interpretationCode.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.83"))
                                        interpretationCode.Add(New XAttribute("codeSystemName", "ObservationInterpretation"))
                                        interpretationCode.Add(New XAttribute("displayName", "R"))
                                        .Add(interpretationCode)
                                    End With
                                    .Add(observation)
                                End With
                                ' After this call organizer2 holds two tests, penicillin first and
                                ' ciprofloxacin second.
                                .Add(component2)

                            End With

                            ' This .Add binds to With component, so the finished panel organizer
                            ' becomes the component's only child.
                            .Add(organizer2)

                        End With

                        ' The panel component is appended last, making it the cluster organizer's
                        ' third component, after the culture and concentration.
                        .Add(component)

                    End With

                    ' organizer is attached to entryRelationship only once it is complete. A
                    ' parentless XElement is attached by reference, not copied, so attaching it
                    ' earlier would still carry the later additions.
                    .Add(organizer)

                    ' fine entryRelationship
                End With
                ' The first cluster's relationship lands on act after the microscopic-exam
                ' relationship and its own comment.
                .Add(entryRelationship)

            End With


            '----------------------------------------------------------------------------
            ' 6° BLOCCO DI CODICE - risultato dell'esame colturale in aerobiosi
            '----------------------------------------------------------------------------
            act.Add(New XComment("Organizer cluster che descrive le prove di resistenza agli antibiotici sull'isolato Pseud. Aeruginosa identificato attraverso l'esame colturale in aerobiosi "))
            ' The second cluster repeats the first cluster's layout. It differs in the organism,
            ' the concentration, and a panel that contains only a ciprofloxacin test with a
            ' susceptible result.
            With act


                ' Fresh locals for this cluster; code and specimen are still the shared
                ' method-level variables.
                Dim organizer, entryRelationship, statusCode, effectiveTime, value, interpretationCode, specimenRole, specimenPlayingEntity As XElement


                ' organizer contentente Clustering delle informazioni relative all'isolato
                ' Pseud. Aeruginosa identificato attraverso l'esame colturale in aerobiosi
                entryRelationship = New XElement("entryRelationship")
                entryRelationship.Add(New XAttribute("typeCode", "COMP"))
                With entryRelationship

                    organizer = New XElement("organizer")
                    organizer.Add(New XAttribute("moodCode", "EVN"))
                    organizer.Add(New XAttribute("classCode", "CLUSTER"))
                    With organizer
                        statusCode = New XElement("statusCode")
                        statusCode.Add(New XAttribute("code", "completed"))
                        .Add(statusCode)

                        effectiveTime = New XElement("effectiveTime")
                        ' The cluster effectiveTime literal is written independently of the first
                        ' cluster's, even though the strings are equal.
                        effectiveTime.Add(New XAttribute("value", "200711301609"))
                        .Add(effectiveTime)

                        ' specimen: sostanza in esame: isolato Pseud. Aeruginosa
                        specimen = New XElement("specimen")
                        specimen.Add(New XAttribute("typeCode", "SPC"))
                        With specimen
                            specimenRole = New XElement("specimenRole")
                            specimenRole.Add(New XAttribute("classCode", "SPEC"))
                            With specimenRole
                                specimenPlayingEntity = New XElement("specimenPlayingEntity")
                                ' As in the first cluster, MIC marks the isolate entity; the
                                ' sputum entities inside the culture observation have no
                                ' classCode.
                                specimenPlayingEntity.Add(New XAttribute("classCode", "MIC"))
                                With specimenPlayingEntity
                                    code = New XElement("code")
                                    ' This organism code string is repeated on the culture
                                    ' observation's value below, and the two must stay identical.
                                    code.Add(New XAttribute("code", "xxxxxxxx"))
                                    code.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
                                    code.Add(New XAttribute("codeSystemName", "sistema di codifica"))
                                    code.Add(New XAttribute("displayName", "Pseud. Aeruginosa"))
                                    .Add(code)
                                End With
                                .Add(specimenPlayingEntity)
                            End With
                            .Add(specimenRole)

                        End With
                        .Add(specimen)

                    End With

                    ' specimen: organizer: Esame colturale in aerobiosi che ha isolato Pseud. Aeruginosa
                    ' component: esame colturale in aerobiosi che ha identificato lo Pseud. Aeruginosa
                    organizer.Add(New XComment("Observation per Esame colturale in aerobiosi che ha identificato lo Pseud. Aeruginosa"))
                    With organizer
                        Dim component, observation As XElement
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            observation = New XElement("observation")
                            observation.Add(New XAttribute("classCode", "OBS"))
                            observation.Add(New XAttribute("moodCode", "EVN"))
                            With observation

                                ' batteri identificati
                                code = New XElement("code")
                                ' The aerobic culture observation again uses LOINC 622-1, matching
                                ' the first cluster, rather than the local code used by the
                                ' anaerobic cluster.
                                code.Add(New XAttribute("code", "622-1"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                code.Add(New XAttribute("codeSystemName", "LOINC"))
                                code.Add(New XAttribute("displayName", "Batteri, identificato"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                effectiveTime = New XElement("effectiveTime")
                                effectiveTime.Add(New XAttribute("value", "200711301556"))
                                .Add(effectiveTime)

                                value = New XElement("value")
                                value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "CE"))
                                ' Matches the code on the isolate's specimenPlayingEntity above,
                                ' keeping the cluster's two descriptions of the organism aligned.
                                value.Add(New XAttribute("code", "xxxxxxxx"))
                                value.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
                                value.Add(New XAttribute("codeSystemName", "sistema di codifica"))
                                value.Add(New XAttribute("displayName", "Pseud. Aeruginosa"))
                                .Add(value)

                                ' Materiale biologico da cui si è isolato il batterio
                                ' specimen: sostanza in esame: sputum
                                specimen = New XElement("specimen")
                                specimen.Add(New XAttribute("typeCode", "SPC"))
                                With specimen
                                    specimenRole = New XElement("specimenRole")
                                    specimenRole.Add(New XAttribute("classCode", "SPEC"))
                                    With specimenRole
                                        ' As in the other culture observations, the
                                        ' source-material entity has only a code child naming
                                        ' sputum.
                                        specimenPlayingEntity = New XElement("specimenPlayingEntity")
                                        With specimenPlayingEntity
                                            Dim code2 As XElement
                                            code2 = New XElement("code")
                                            code2.Add(New XAttribute("code", "SPT"))
                                            code2.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.129"))
                                            code2.Add(New XAttribute("codeSystemName", "SpecimenType"))
                                            code2.Add(New XAttribute("displayName", "Sputum"))
                                            .Add(code2)
                                        End With
                                        .Add(specimenPlayingEntity)
                                    End With
                                    .Add(specimenRole)
                                End With
                                .Add(specimen)
                            End With
                            .Add(observation)
                        End With

                        ' organizer: observation che descrive la quantità di Pseud. Aeruginosa trovato nella sostanza in esame
                        ' component: concentrazione batterica
                        .Add(component)
                        ' component is reassigned after the culture component was attached by the
                        ' previous .Add.
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            observation = New XElement("observation")
                            observation.Add(New XAttribute("moodCode", "EVN"))
                            observation.Add(New XAttribute("classCode", "OBS"))
                            With observation

                                ' concentrazione batterica
                                code = New XElement("code")
                                code.Add(New XAttribute("code", "xxxxxxxx"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
                                code.Add(New XAttribute("codeSystemName", "nome sistema codifica locale"))
                                code.Add(New XAttribute("displayName", "Concentrazione"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                effectiveTime = New XElement("effectiveTime")
                                effectiveTime.Add(New XAttribute("value", "200711301556"))
                                .Add(effectiveTime)

                                value = New XElement("value")
                                value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "PQ"))
                                ' The concentration here is value 200000 with unit /mL, written as
                                ' two attribute strings just like the first cluster's 100000.
                                value.Add(New XAttribute("value", "200000"))
                                value.Add(New XAttribute("unit", "/mL"))
                                .Add(value)

                            End With
                            .Add(observation)
                        End With
                        .Add(component)
                    End With


                    '----------------------------------------------------------------------------
                    ' 5° BLOCCO DI CODICE - esecuzione prova di resistenza agli antibiotici
                    '                       tramite esame colturale in aerobiosi
                    '----------------------------------------------------------------------------
                    With organizer
                        ' The panel for this isolate is built in its own With organizer scope,
                        ' exactly like the first cluster's.
                        Dim component, organizer2, component2, observation As XElement
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            organizer2 = New XElement("organizer")
                            organizer2.Add(New XAttribute("moodCode", "EVN"))
                            organizer2.Add(New XAttribute("classCode", "BATTERY"))
                            With organizer2
                                ' The panel code uses the same LOINC 29576-6 as the other
                                ' clusters.
                                code = New XElement("code")
                                code.Add(New XAttribute("code", "29576-6"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                code.Add(New XAttribute("codeSystemName", "LOINC"))
                                code.Add(New XAttribute("displayName", " Suscettibilità batterica, panel"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                ' prova di resistenza alla "Ciprofloxacina" del batterio isolato Pseud. Aeruginosa
                                component2 = New XElement("component")
                                ' This panel gets only one component2, so the BATTERY organizer
                                ' holds a single ciprofloxacin observation.
                                component2.Add(New XAttribute("typeCode", "COMP"))
                                component2.Add(New XComment("Observation per la prova di resistenza alla ""Ciprofloxacina"" del batterio isolato Pseud. Aeruginosa"))
                                With component2
                                    observation = New XElement("observation")
                                    observation.Add(New XAttribute("moodCode", "EVN"))
                                    observation.Add(New XAttribute("classCode", "OBS"))
                                    With observation
                                        ' la condotta da tenere per la prova di resistenza agli antibiotici:
                                        code = New XElement("code")
                                        ' Same ciprofloxacin LOINC code as in the Staphylococcus
                                        ' panels; only the result differs.
                                        code.Add(New XAttribute("code", "18906-8"))
                                        code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                        code.Add(New XAttribute("codeSystemName", "LOINC"))
                                        code.Add(New XAttribute("displayName", "Ciprofloxacina"))
                                        .Add(code)

                                        statusCode = New XElement("statusCode")
                                        statusCode.Add(New XAttribute("code", "completed"))
                                        .Add(statusCode)

                                        value = New XElement("value")
                                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
                                        ' Text result S, matched by interpretationCode S below;
                                        ' the two are written separately and must agree.
                                        value.Add(" S ")
                                        .Add(value)

                                        interpretationCode = New XElement("interpretationCode")
                                        ' code S with displayName S in ObservationInterpretation
                                        ' marks the isolate as susceptible.
                                        interpretationCode.Add(New XAttribute("code", "S"))
                                        interpretationCode.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.83"))
                                        interpretationCode.Add(New XAttribute("codeSystemName", "ObservationInterpretation"))
                                        interpretationCode.Add(New XAttribute("displayName", "S"))
                                        .Add(interpretationCode)
                                    End With
                                    .Add(observation)
                                End With
                                ' The single test component is attached to organizer2, completing
                                ' the panel.
                                .Add(component2)

                            End With

                            ' The panel organizer is attached to its wrapping component.
                            .Add(organizer2)

                        End With

                        ' The panel component is appended after the culture and concentration
                        ' components of this cluster.
                        .Add(component)

                    End With

                    ' The completed second cluster organizer is attached to its entryRelationship.
                    .Add(organizer)

                    ' fine entryRelationship
                End With
                ' The second cluster's relationship follows the first cluster's on act.
                .Add(entryRelationship)

            End With


            '----------------------------------------------------------------------------
            ' 3° BLOCCO DI CODICE - risultato dell'esame colturale in anaerobiosi
            '----------------------------------------------------------------------------
            act.Add(New XComment("Organizer cluster che descrive le prove di resistenza agli antibiotici sull'isolato Staphylococcus aureus identificato attraverso l'esame colturale in anaerobiosi "))
            ' The third cluster repeats the first cluster's layout for the same organism,
            ' described as found by the anaerobic culture; its culture observation code and
            ' timestamps differ.
            With act


                Dim organizer, entryRelationship, statusCode, effectiveTime, value, interpretationCode, specimenRole, specimenPlayingEntity As XElement


                ' organizer contentente Clustering delle informazioni relative all'isolato
                ' Staphylococcus aureus identificato attraverso l'esame colturale in anaerobiosi
                entryRelationship = New XElement("entryRelationship")
                entryRelationship.Add(New XAttribute("typeCode", "COMP"))
                With entryRelationship

                    organizer = New XElement("organizer")
                    organizer.Add(New XAttribute("moodCode", "EVN"))
                    organizer.Add(New XAttribute("classCode", "CLUSTER"))
                    With organizer
                        statusCode = New XElement("statusCode")
                        statusCode.Add(New XAttribute("code", "completed"))
                        .Add(statusCode)

                        effectiveTime = New XElement("effectiveTime")
                        ' The organizer effectiveTime literal here is different from the one used
                        ' by both aerobic clusters.
                        effectiveTime.Add(New XAttribute("value", "200711301650"))
                        .Add(effectiveTime)


                        ' specimen: sostanza in esame: isolato Staphylococcus aureus
                        specimen = New XElement("specimen")
                        specimen.Add(New XAttribute("typeCode", "SPC"))
                        With specimen
                            specimenRole = New XElement("specimenRole")
                            specimenRole.Add(New XAttribute("classCode", "SPEC"))
                            With specimenRole
                                specimenPlayingEntity = New XElement("specimenPlayingEntity")
                                ' MIC again marks the isolate entity for the organism.
                                specimenPlayingEntity.Add(New XAttribute("classCode", "MIC"))
                                With specimenPlayingEntity
                                    code = New XElement("code")
                                    ' Same organism code string as the first cluster and as this
                                    ' cluster's culture value below.
                                    code.Add(New XAttribute("code", "xxxxxx"))
                                    code.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
                                    code.Add(New XAttribute("codeSystemName", "sistema di codifica"))
                                    code.Add(New XAttribute("displayName", "Staphylococcus aureus"))
                                    .Add(code)
                                End With
                                .Add(specimenPlayingEntity)
                            End With
                            .Add(specimenRole)

                        End With
                        .Add(specimen)

                    End With

                    ' specimen: organizer: Esame colturale in anaerobiosi che ha isolato Staphylococcus aureus
                    ' component: esame colturale in anaerobiosi che ha identificato lo Staphyloccus aureus 
                    organizer.Add(New XComment("Observation per Esame colturale in anaerobiosi che ha identificato lo Staphylococcus aureus"))
                    With organizer
                        Dim component, observation As XElement
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            observation = New XElement("observation")
                            observation.Add(New XAttribute("classCode", "OBS"))
                            observation.Add(New XAttribute("moodCode", "EVN"))
                            With observation

                                ' Esame colturale in anaerobiosi
                                code = New XElement("code")
                                ' Unlike the two aerobic clusters, the culture observation is
                                ' coded from the local code system with displayName Esame
                                ' colturale in anaerobiosi instead of LOINC 622-1.
                                code.Add(New XAttribute("code", "xxxxxxxx"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
                                code.Add(New XAttribute("codeSystemName", "nome sistema codifica locale"))
                                code.Add(New XAttribute("displayName", "Esame colturale in anaerobiosi"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                effectiveTime = New XElement("effectiveTime")
                                ' The culture observation has its own effectiveTime literal; the
                                ' concentration observation below keeps the one used in the
                                ' aerobic clusters.
                                effectiveTime.Add(New XAttribute("value", "200711301615"))
                                .Add(effectiveTime)

                                value = New XElement("value")
                                ' The organism is again a CE coded value with the same code,
                                ' codeSystem and name layout as the isolate's
                                ' specimenPlayingEntity.
                                value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "CE"))
                                value.Add(New XAttribute("code", "xxxxxx"))
                                value.Add(New XAttribute("codeSystem", "OID sistema di codifica"))
                                value.Add(New XAttribute("codeSystemName", "sistema di codifica"))
                                value.Add(New XAttribute("displayName", "Stapylococcus aureus"))
                                .Add(value)

                                ' Materiale biologico da cui si è isolato il batterio
                                ' specimen: sostanza in esame: sputum
                                specimen = New XElement("specimen")
                                specimen.Add(New XAttribute("typeCode", "SPC"))
                                With specimen
                                    specimenRole = New XElement("specimenRole")
                                    specimenRole.Add(New XAttribute("classCode", "SPEC"))
                                    With specimenRole
                                        specimenPlayingEntity = New XElement("specimenPlayingEntity")
                                        With specimenPlayingEntity
                                            Dim code2 As XElement
                                            code2 = New XElement("code")
                                            code2.Add(New XAttribute("code", "SPT"))
                                            code2.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.129"))
                                            code2.Add(New XAttribute("codeSystemName", "SpecimenType"))
                                            code2.Add(New XAttribute("displayName", "Sputum"))
                                            .Add(code2)
                                        End With
                                        .Add(specimenPlayingEntity)
                                    End With
                                    .Add(specimenRole)
                                End With
                                .Add(specimen)
                            End With
                            .Add(observation)
                        End With

                        ' organizer: observation che descrive la quantità di staffilococco aureus trovato nella sostanza in esame
                        ' component: concentrazione batterica
                        .Add(component)
                        ' component is reassigned only after the culture component was attached by
                        ' the preceding .Add.
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            observation = New XElement("observation")
                            observation.Add(New XAttribute("moodCode", "EVN"))
                            observation.Add(New XAttribute("classCode", "OBS"))
                            With observation

                                ' concentrazione batterica
                                code = New XElement("code")
                                code.Add(New XAttribute("code", "xxxxxxxx"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.2.9.99"))
                                code.Add(New XAttribute("codeSystemName", "nome sistema codifica locale"))
                                code.Add(New XAttribute("displayName", "Concentrazione"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                effectiveTime = New XElement("effectiveTime")
                                effectiveTime.Add(New XAttribute("value", "200711301556"))
                                .Add(effectiveTime)

                                value = New XElement("value")
                                value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "PQ"))
                                ' Concentration 100000 with unit /mL, the same attribute strings
                                ' as the first cluster.
                                value.Add(New XAttribute("value", "100000"))
                                value.Add(New XAttribute("unit", "/mL"))
                                .Add(value)

                            End With
                            .Add(observation)
                        End With
                        .Add(component)
                    End With


                    '----------------------------------------------------------------------------
                    ' 5° BLOCCO DI CODICE - esecuzione prova di resistenza agli antibiotici
                    '                       tramite esame colturale in anaerobiosi
                    '----------------------------------------------------------------------------
                    With organizer
                        ' The anaerobic panel is built in its own scope; it has the same two tests
                        ' as the first cluster.
                        Dim component, organizer2, component2, observation As XElement
                        component = New XElement("component")
                        component.Add(New XAttribute("typeCode", "COMP"))
                        With component
                            organizer2 = New XElement("organizer")
                            organizer2.Add(New XAttribute("moodCode", "EVN"))
                            organizer2.Add(New XAttribute("classCode", "BATTERY"))
                            With organizer2
                                code = New XElement("code")
                                code.Add(New XAttribute("code", "29576-6"))
                                code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                code.Add(New XAttribute("codeSystemName", "LOINC"))
                                code.Add(New XAttribute("displayName", " Suscettibilità batterica, panel"))
                                .Add(code)

                                statusCode = New XElement("statusCode")
                                statusCode.Add(New XAttribute("code", "completed"))
                                .Add(statusCode)

                                ' prova di resistenza alla penicillina g: batterio isolato Staphylococcus aureus
                                component2 = New XElement("component")
                                component2.Add(New XAttribute("typeCode", "COMP"))
                                ' The comment is the first child inside this component2, before
                                ' the penicillin observation.
                                component2.Add(New XComment("Observation per la prova di resistenza alla ""Penicillina g"" del batterio isolato Staphylococcus aureus"))
                                With component2
                                    observation = New XElement("observation")
                                    observation.Add(New XAttribute("moodCode", "EVN"))
                                    observation.Add(New XAttribute("classCode", "OBS"))
                                    With observation
                                        ' la condotta da tenere per la prova di resistenza agli antibiotici:
                                        code = New XElement("code")
                                        ' Penicillin G LOINC code, as in the first panel.
                                        code.Add(New XAttribute("code", "18965-4"))
                                        code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                        code.Add(New XAttribute("codeSystemName", "LOINC"))
                                        code.Add(New XAttribute("displayName", "Penicillina G"))
                                        .Add(code)

                                        statusCode = New XElement("statusCode")
                                        statusCode.Add(New XAttribute("code", "completed"))
                                        .Add(statusCode)

                                        value = New XElement("value")
                                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
                                        ' Resistant result, text and interpretationCode both R.
                                        value.Add(" R ")
                                        .Add(value)

                                        interpretationCode = New XElement("interpretationCode")
                                        interpretationCode.Add(New XAttribute("code", "R"))
                                        interpretationCode.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.83"))
                                        interpretationCode.Add(New XAttribute("codeSystemName", "ObservationInterpretation"))
                                        interpretationCode.Add(New XAttribute("displayName", "R"))
                                        .Add(interpretationCode)
                                    End With
                                    .Add(observation)
                                End With
                                .Add(component2)


                                ' prova di resistenza alla "Ciprofloxacina" del batterio isolato Staphylococcus aureus
                                component2 = New XElement("component")
                                ' Second test of this panel, ciprofloxacin.
                                component2.Add(New XAttribute("typeCode", "COMP"))
                                component2.Add(New XComment("Observation per la prova di resistenza alla ""Ciprofloxacina"" del batterio isolato Staphylococcus aureus"))
                                With component2
                                    observation = New XElement("observation")
                                    observation.Add(New XAttribute("moodCode", "EVN"))
                                    observation.Add(New XAttribute("classCode", "OBS"))
                                    With observation
                                        ' la condotta da tenere per la prova di resistenza agli antibiotici:
                                        code = New XElement("code")
                                        code.Add(New XAttribute("code", "18906-8"))
                                        code.Add(New XAttribute("codeSystem", "2.16.840.1.113883.6.1"))
                                        code.Add(New XAttribute("codeSystemName", "LOINC"))
                                        code.Add(New XAttribute("displayName", "Ciprofloxacina"))
                                        .Add(code)

                                        statusCode = New XElement("statusCode")
                                        statusCode.Add(New XAttribute("code", "completed"))
                                        .Add(statusCode)

                                        value = New XElement("value")
                                        value.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
                                        ' Resistant result for ciprofloxacin, matching the first
                                        ' cluster's result for the same organism.
                                        value.Add(" R ")
                                        .Add(value)

                                        interpretationCode = New XElement("interpretationCode")
                                        interpretationCode.Add(New XAttribute("code", "R"))
                                        interpretationCode.Add(New XAttribute("codeSystem", "2.16.840.1.113883.5.83"))
                                        interpretationCode.Add(New XAttribute("codeSystemName", "ObservationInterpretation"))
                                        interpretationCode.Add(New XAttribute("displayName", "R"))
                                        .Add(interpretationCode)
                                    End With
                                    .Add(observation)
                                End With
                                ' After this call the panel holds penicillin then ciprofloxacin,
                                ' the same order as in the first cluster.
                                .Add(component2)

                            End With

                            ' The panel organizer is attached to its wrapping component.
                            .Add(organizer2)

                        End With

                        ' The panel component becomes the third component of the anaerobic cluster
                        ' organizer.
                        .Add(component)

                    End With

                    ' The completed anaerobic cluster is attached to its entryRelationship.
                    .Add(organizer)

                    ' fine entryRelationship
                End With
                ' The third relationship becomes the last entryRelationship on act.
                .Add(entryRelationship)

            End With


            ' This trailing comment is act's final child. No further elements follow it, so it is
            ' the last node inside act in the output.
            act.Add(New XComment(" ..... altri blocchi di codice .... "))

            ' This .Add binds to the outer With entry, attaching the finished act as entry's only
            ' element child, after the typeCode attribute.
            .Add(act)

        End With

        ' The root is returned as Object. The xmlns:xsi declaration travels inside it, on act, so
        ' the xsi prefixes survive when the fragment is serialized on its own or inserted
        ' elsewhere.
        Return entry

    End Function


End Class
