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
    ''' Returns an XElement typed as Object, so callers must cast it back. Each call builds a
    ''' new tree and shares no state.
    ''' </summary>
    Public Function cda_esempioEsameColturaleNegativo() As Object

        Dim ENTRY As XElement = New XElement(XName.Get("entry", ""))
        ' DRIV marks this entry as derived from the section's narrative text.
        ENTRY.Add(New XAttribute(XName.Get("typeCode", ""), "DRIV"))
        ' Declares the xsi prefix on the root of this entry. Without it, LINQ to XML invents a
        ' prefix such as p1 for the xsi:type attributes further down.
        ENTRY.Add(New XAttribute(XName.Get("xsi", "http://www.w3.org/2000/xmlns/"), "http://www.w3.org/2001/XMLSchema-instance"))


        Dim xACT As XElement = New XElement(XName.Get("act", ""))
        xACT.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
        xACT.Add(New XAttribute(XName.Get("classCode", ""), "ACT"))

        Dim XELEMENT1 As XElement = New XElement(XName.Get("code", ""))
        ' An element can hold each attribute name only once. Adding the same name again throws
        ' InvalidOperationException.
        XELEMENT1.Add(New XAttribute(XName.Get("code", ""), "32810-4"))
        XELEMENT1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
        XELEMENT1.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
        XELEMENT1.Add(New XAttribute(XName.Get("displayName", ""), "Batteri, identificato"))
        xACT.Add(XELEMENT1)


        Dim XELEMENT2 As XElement = New XElement(XName.Get("specimen", ""))
        XELEMENT2.Add(New XAttribute(XName.Get("typeCode", ""), "SPC"))

        Dim xspecimenRole As XElement = New XElement(XName.Get("specimenRole", ""))
        xspecimenRole.Add(New XAttribute(XName.Get("classCode", ""), "SPEC"))

        Dim xspecimenPlayingEntity As XElement = New XElement(XName.Get("specimenPlayingEntity", ""))


        Dim codeBroncoaspirato As XElement = New XElement(XName.Get("code", ""))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("code", ""), "yyyyyyyy"))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica 2645 locale"))
        codeBroncoaspirato.Add(New XAttribute(XName.Get("displayName", ""), "Broncoaspirato"))
        xspecimenPlayingEntity.Add(codeBroncoaspirato)

        xspecimenRole.Add(xspecimenPlayingEntity)
        XELEMENT2.Add(xspecimenRole)
        xACT.Add(XELEMENT2)


        ' COMP makes each observation a component of the enclosing act.
        Dim XELEMENT3 As XElement = New XElement(XName.Get("entryRelationship", ""))
        XELEMENT3.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))

        Dim XELEMENT31 As XElement = New XElement(XName.Get("observation", ""))
        XELEMENT31.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))
        XELEMENT31.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))

        ' CODICE ESAME
        XELEMENT1 = New XElement(XName.Get("code", ""))
        XELEMENT1.Add(New XAttribute(XName.Get("code", ""), "xxxxxxxx"))
        XELEMENT1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.2.9.99"))
        XELEMENT1.Add(New XAttribute(XName.Get("codeSystemName", ""), "nome sistema codifica locale"))
        XELEMENT1.Add(New XAttribute(XName.Get("displayName", ""), "Esame microscopico"))
        XELEMENT31.Add(XELEMENT1)

        ' Reassigning XELEMENT1 leaves the element added before in place, because the parent
        ' already holds it. Keep the Add order: code, statusCode, effectiveTime, value follows
        ' the sequence the CDA schema requires.
        XELEMENT1 = New XElement(XName.Get("statusCode", ""))
        XELEMENT1.Add(New XAttribute(XName.Get("code", ""), "completed"))
        XELEMENT31.Add(XELEMENT1)

        XELEMENT1 = New XElement(XName.Get("effectiveTime", ""))
        ' HL7 timestamp in YYYYMMDDhhmm form, 12 digits, accurate to the minute.
        XELEMENT1.Add(New XAttribute(XName.Get("value", ""), "200711301556"))   ' <!-- data dell'osservazione -->
        XELEMENT31.Add(XELEMENT1)

        ' Esame Microscopico
        XELEMENT1 = New XElement(XName.Get("value", ""))
        ' xsi:type ST makes the value a plain string, and the element's text content is that
        ' string.
        XELEMENT1.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        XELEMENT1.Add("cellule delle basse vie aeree, disceto numero di leucociti")
        XELEMENT31.Add(XELEMENT1)

        XELEMENT3.Add(XELEMENT31)
        xACT.Add(XELEMENT3)


        Dim XELEMENT4 As XElement = New XElement(XName.Get("entryRelationship", ""))
        XELEMENT4.Add(New XAttribute(XName.Get("typeCode", ""), "COMP"))

        Dim XELEMENT41 As XElement = New XElement(XName.Get("observation", ""))
        XELEMENT41.Add(New XAttribute(XName.Get("classCode", ""), "OBS"))
        XELEMENT41.Add(New XAttribute(XName.Get("moodCode", ""), "EVN"))

        XELEMENT1 = New XElement(XName.Get("code", ""))
        XELEMENT1.Add(New XAttribute(XName.Get("code", ""), "604-9"))
        XELEMENT1.Add(New XAttribute(XName.Get("codeSystem", ""), "2.16.840.1.113883.6.1"))
        XELEMENT1.Add(New XAttribute(XName.Get("codeSystemName", ""), "LOINC"))
        XELEMENT1.Add(New XAttribute(XName.Get("displayName", ""), "Batteri, identificato"))
        XELEMENT41.Add(XELEMENT1)

        XELEMENT1 = New XElement(XName.Get("statusCode", ""))
        XELEMENT1.Add(New XAttribute(XName.Get("code", ""), "completed"))
        XELEMENT41.Add(XELEMENT1)

        XELEMENT1 = New XElement(XName.Get("effectiveTime", ""))
        ' Both observations carry the same timestamp, so a change to one needs the same change
        ' here.
        XELEMENT1.Add(New XAttribute(XName.Get("value", ""), "200711301556"))
        XELEMENT41.Add(XELEMENT1)

        XELEMENT1 = New XElement(XName.Get("value", ""))
        XELEMENT1.Add(New XAttribute(XName.Get("type", "http://www.w3.org/2001/XMLSchema-instance"), "ST"))
        XELEMENT1.Add("coltura sterile")
        XELEMENT41.Add(XELEMENT1)

        XELEMENT4.Add(XELEMENT41)
        xACT.Add(XELEMENT4)

        ENTRY.Add(xACT)

        Return ENTRY
    End Function


End Class
