' Builds one CDA entry in memory with LINQ to XML, reporting a culture exam with a negative
' result. The entry holds an act whose children are its code, the specimen, and two component
' observations: a microscopic finding and a bacteria result. Each element gets its attributes and
' children, then is added to its parent, and the act goes into the entry last. No input is read,
' so every call returns a new tree with the same fixed content.
Imports System
Imports System.Xml.Serialization
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Diagnostics.FileVersionInfo
Imports System.Net.Http
Imports System.Xml.Linq
Imports FirmaXadesNet
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports System.ServiceModel
Imports Eu.Dedalus.X1V1Gateway
Imports FirmaXadesNet.Signature.Parameters
Imports FirmaXadesNet.Upgraders.Enums
Imports System.Security.Cryptography.Xml
Imports iTextSharp.text.xml
Imports iTextSharp.text.xml.simpleparser
Imports iTextSharp.text.html
Imports System.Security.Cryptography


Partial Public Class TortaRix

    ''' <summary>
    ''' The result is typed as Object, so callers must cast it to XElement before appending it to a
    ''' section. Each call builds a new detached tree, so callers may attach or change it freely.
    ''' </summary>
    Public Function cda_esempioEsameColturaleNegativo() As Object

        Dim xentry As XElement = New XElement(XName.Get("entry", ""))
        xentry.Add(New XAttribute(XName.Get("typeCode", ""), "DRIV"))
        ' An attribute named xsi in the xmlns namespace is how LINQ to XML declares a prefix. It
        ' binds xsi to the XMLSchema-instance namespace, so the type attributes on the value
        ' elements serialize as xsi:type rather than with a generated prefix.
        xentry.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))


        ' The act's children are added in this order: code, then specimen, then the two
        ' entryRelationships. The serialized XML keeps that order.
        Dim xact As XElement = New XElement(XName.Get("act", ""))
        xact.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
        xact.Add(New XAttribute(XName.Get("classCode", ""), "ACT"))

        Dim xchild As XElement = New XElement(XName.Get("code", ""))
        xchild.Add(New XAttribute(XName.Get("code", ""), "32810-4"))
        xchild.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
        xchild.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
        xchild.Add(New XAttribute(XName.Get("displayName", ""), "Batteri, identificato"))
        xact.Add(xchild)


        ' The specimen chain nests specimen, specimenRole and specimenPlayingEntity, and it is
        ' attached inner-first. This leaves the coded material at the deepest level.
        Dim xspecimen As XElement = New XElement(XName.Get("specimen", ""))
        xspecimen.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))

        Dim xspecimenRole As XElement = New XElement(XName.Get("specimenRole", ""))
        xspecimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))

        Dim xspecimenPlayingEntity As XElement = New XElement(XName.Get("specimenPlayingEntity", ""))


        ' The material code uses a local coding system, unlike the act and bacteria codes, which
        ' use the LOINC system.
        Dim codeBroncoaspirato As XElement = New XElement(XName.Get("code", ""))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("code", ""), "yyyyyyyy"))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica 2645 locale"))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("displayName", ""), "Broncoaspirato"))
        xspecimenPlayingEntity.Add(codeBroncoaspirato)

        xspecimenRole.Add(xspecimenPlayingEntity)
        xspecimen.Add(xspecimenRole)
        xact.Add(xspecimen)


        ' Each result gets its own entryRelationship with typeCode COMP, making it a component of
        ' the act. The microscopic one is added first, so it precedes the bacteria result.
        Dim xentryRelationshipMicroscopico As XElement = New XElement(XName.Get("entryRelationship", ""))
        xentryRelationshipMicroscopico.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))

        Dim xobservationMicroscopico As XElement = New XElement(XName.Get("observation", ""))
        xobservationMicroscopico.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
        xobservationMicroscopico.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))

        ' CODICE ESAME
        xchild = New XElement(XName.Get("code", ""))
        xchild.Add(New XAttribute(XName.Get("code", ""), "xxxxxxxx"))
        xchild.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
        xchild.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica locale"))
        xchild.Add(New XAttribute(XName.Get("displayName", ""), "Esame microscopico"))
        xobservationMicroscopico.Add(xchild)

        ' Reassigning xchild leaves the element added before in place, because the parent
        ' already holds it. Keep the Add order: code, statusCode, effectiveTime, value follows
        ' the sequence the CDA schema requires.
        xchild = New XElement(XName.Get("statusCode", ""))
        xchild.Add(New XAttribute(XName.Get("code", ""), "completed"))
        xobservationMicroscopico.Add(xchild)

        xchild = New XElement(XName.Get("effectiveTime", ""))
        xchild.Add(New XAttribute(XName.Get("value", ""), "200711301556"))   ' <!-- data dell'osservazione -->
        xobservationMicroscopico.Add(xchild)

        ' Esame Microscopico
        xchild = New XElement(XName.Get("value", ""))
        ' Because the entry declares the prefix, this attribute serializes as xsi:type="ST",
        ' marking the value as plain text. The text itself is added on the next line.
        xchild.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        xchild.Add("cellule delle basse vie aeree, disceto numero di leucociti")
        xobservationMicroscopico.Add(xchild)

        xentryRelationshipMicroscopico.Add(xobservationMicroscopico)
        xact.Add(xentryRelationshipMicroscopico)


        Dim xentryRelationshipBatteri As XElement = New XElement(XName.Get("entryRelationship", ""))
        xentryRelationshipBatteri.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))

        ' Attributes are added here in the reverse order from the microscopic observation.
        ' Attribute order does not change the XML's meaning.
        Dim xobservationBatteri As XElement = New XElement(XName.Get("observation", ""))
        xobservationBatteri.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))
        xobservationBatteri.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))

        xchild = New XElement(XName.Get("code", ""))
        xchild.Add(New XAttribute(XName.Get("code", ""), "604-9"))
        xchild.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
        xchild.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
        xchild.Add(New XAttribute(XName.Get("displayName", ""), "Batteri, identificato"))
        xobservationBatteri.Add(xchild)

        xchild = New XElement(XName.Get("statusCode", ""))
        xchild.Add(New XAttribute(XName.Get("code", ""), "completed"))
        xobservationBatteri.Add(xchild)

        xchild = New XElement(XName.Get("effectiveTime", ""))
        ' This is the same literal as the microscopic effectiveTime but kept as a separate string,
        ' so editing one does not update the other.
        xchild.Add(New XAttribute(XName.Get("value", ""), "200711301556"))
        xobservationBatteri.Add(xchild)

        xchild = New XElement(XName.Get("value", ""))
        xchild.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        ' This text carries the negative outcome that the whole entry reports.
        xchild.Add("coltura sterile")
        xobservationBatteri.Add(xchild)

        xentryRelationshipBatteri.Add(xobservationBatteri)
        xact.Add(xentryRelationshipBatteri)

        ' The act is attached only after its subtree is complete, which leaves the entry with a
        ' single child element.
        xentry.Add(xact)

        Return xentry
    End Function


End Class
