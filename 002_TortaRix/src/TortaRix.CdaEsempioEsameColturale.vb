' Builds a fixed CDA entry for a microbiology culture exam as an XElement, using a Visual Basic
' XML literal, and hands it back to the caller. The tree nests an act for the urethral swab
' specimen, two direct result observations, and a cluster organizer. The organizer carries the
' isolated organism, the culture observation and an antibiotic susceptibility battery. Nothing is
' read from parameters or instance state, so every call yields the same content in a newly built
' tree that a caller can attach or edit without affecting later calls. System.Xml.Linq is imported
' because the XML literal produces XElement objects.
Imports System.Xml.Linq

Partial Public Class TortaRix
    ''' <summary>
    ''' The function has no As clause, so its result reaches callers typed as Object. They must cast
    ''' it to XElement to use LINQ to XML members without late binding. It touches no members of the
    ''' partial class TortaRix, so it can be called on any instance in any order.
    ''' </summary>
    Public Function cda_esempioEsameColturale()
        ' The variable is local, so each call creates its own root and no tree is shared between
        ' calls.
        Dim entry As XElement
        entry = <entry typeCode="DRIV" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance">
                    <act moodCode="EVN" classCode="ACT">
                        <code code="18725-2" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Microbiologia"/>
                        <specimen typeCode="SPC">
                            <specimenRole classCode="SPEC">
                                <specimenPlayingEntity>
                                    <code code="xxxxxxxx" codeSystem="2.16.840.1.113883.2.9.99" codeSystemName="nome sistema codifica locale" displayName="Tampone uretrale"/>
                                </specimenPlayingEntity>
                            </specimenRole>
                        </specimen>
                        <entryRelationship typeCode="COMP">
                            <observation moodCode="EVN" classCode="OBS">
                                <code code="yyyyyyyy" codeSystem="2.16.840.1.113883.2.9.99" codeSystemName="nome sistema codifica 2715 locale" displayName="Esame microscopico"/>
                                <statusCode code="completed"/>
                                <effectiveTime value="200711301545"/>
                                <value xsi:type="ST">Negativo</value>
                            </observation>
                        </entryRelationship>
                        <entryRelationship typeCode="COMP">
                            <observation moodCode="EVN" classCode="OBS">
                                <code code="14477-4" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Batteri, identificato"/>
                                <statusCode code="completed"/>
                                <effectiveTime value="200711301556"/>
                                <value xsi:type="ST">Positivo</value>
                            </observation>
                        </entryRelationship>
                        <entryRelationship typeCode="COMP">
                            <organizer moodCode="EVN" classCode="CLUSTER">
                                <statusCode code="completed"/>
                                <effectiveTime value="200711301556"/>
                                <specimen typeCode="SPC">
                                    <specimenRole classCode="SPEC">
                                        <specimenPlayingEntity classCode="MIC">
                                            <code code="xxxxxxxx" codeSystem="OID sistema di codifica" codeSystemName="sistema di codifica" displayName="Enterococcus faecalis"/>
                                        </specimenPlayingEntity>
                                    </specimenRole>
                                </specimen>
                                <component typeCode="COMP">
                                    <observation classCode="OBS" moodCode="EVN">
                                        <code code="zzzzzzzz" codeSystem="2.16.840.1.113883.2.9.99" codeSystemName="nome sistema codifica locale" displayName="Coltura aerobi e miceti"/>
                                        <statusCode code="completed"/>
                                        <effectiveTime value="200711301556"/>
                                        <!-- a seconda dei settaggi, il value dell'observation che rappresenta la coltura potrà riportare il microorganismo individuato come riportato negli esempi di esami con batterio isolato da colture diverse oppure il risultato positivo della coltura: <value 2755 xsi:type="ST">Positivo</value> come riportato nell'esempio corrente -->
                                        <value xsi:type="ST">Positivo</value>
                                        <specimen typeCode="SPC">
                                            <specimenRole classCode="SPEC">
                                                <specimenPlayingEntity>
                                                    <code code="xxxxxxxx" codeSystem="2.16.840.1.113883.2.9.99" codeSystemName="nome sistema codifica locale" displayName="Tampone uretrale"/>
                                                </specimenPlayingEntity>
                                            </specimenRole>
                                        </specimen>
                                    </observation>
                                </component>
                                <component typeCode="COMP">
                                    <organizer moodCode="EVN" classCode="BATTERY">
                                        <code code="29576-6" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Suscettibilità batterica, panel"/>
                                        <statusCode code="completed"/>
                                        <component typeCode="COMP">
                                            <observation moodCode="EVN" classCode="OBS">
                                                <code code="18919-1" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Eritromicina"/>
                                                <statusCode code="completed"/>
                                                <value xsi:type="ST"><%= "R" %></value>
                                                <interpretationCode code="R" codeSystem="2.16.840.1.113883.5.83" codeSystemName="ObservationInterpretation" displayName="R"/>
                                            </observation>
                                        </component>
                                        <component typeCode="COMP">
                                            <observation moodCode="EVN" classCode="OBS">
                                                <code code="18908-4" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Clindamicina"/>
                                                <statusCode code="completed"/>
                                                <value xsi:type="ST">R</value>
                                                <interpretationCode code="R" codeSystem="2.16.840.1.113883.5.83" codeSystemName="ObservationInterpretation" displayName="R"/>
                                            </observation>
                                        </component>
                                        <component typeCode="COMP">
                                            <observation moodCode="EVN" classCode="OBS">
                                                <code code="18989-4" codeSystem="2.16.840.1.113883.6.1" codeSystemName="LOINC" displayName="Teicoplanina"/>
                                                <statusCode code="completed"/>
                                                <value xsi:type="ST">S</value>
                                                <interpretationCode code="S" codeSystem="2.16.840.1.113883.5.83" codeSystemName="ObservationInterpretation" displayName="S"/>
                                            </observation>
                                        </component>
                                    </organizer>
                                </component>
                            </organizer>
                        </entryRelationship>
                    </act>
                </entry>

        ' The returned root carries the whole nested structure, including that comment node, and
        ' serializing it writes the xsi declaration once on the entry element.
        Return entry
    End Function

End Class
