Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' Classe necessaria alla firma delle FatturePA.
''' Consente di firmare un riferimento in un Node o XML
''' <list type="bullet">
''' <item>
''' StackOverflow: Generate XML Digital Signature Including wsu:Id in Reference Tag
''' http://codepre.com/generate-xml-digital-signature-including-wsuid-in-reference-tag.html
''' </item>
''' <item>http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd</item>
''' <item>https://msdn.microsoft.com/it-it/library/system.xml.xmlnamespacemanager.aspx</item>
''' </list>
''' </summary>
Public Class SignedXmlWithId
    Inherits SignedXml

    Public Sub New(xml As XmlDocument)
        MyBase.New(xml)
    End Sub


    Public Sub New(xmlElement As XmlElement)
        MyBase.New(xmlElement)
    End Sub


    ''' <summary>
    ''' Ritorna l'elemento Id CORRETTO da firmare
    ''' <example>
    ''' '---Firma del parametro Reference URI
    ''' Dim reference As New Reference("#" + ParentNodeToSign.SelectSingleNode("@wsu:Id", nspace).Value)
    ''' </example>
    ''' </summary>
    Public Overrides Function GetIdElement(ByVal doc As XmlDocument, ByVal id As String) As XmlElement
        ' Base lookup runs first, so a plain Id attribute wins over wsu:Id.
        Dim idElem As XmlElement = MyBase.GetIdElement(doc, id)
        If idElem Is Nothing Then

            Dim nsMngr As New XmlNamespaceManager(doc.NameTable)
            ' The wsu prefix is bound only for this query; the document may use any prefix for
            ' that namespace.
            nsMngr.AddNamespace("wsu", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd")

            ' With duplicate wsu:Id values the first element in document order wins; no match
            ' returns Nothing.
            idElem = TryCast(doc.SelectSingleNode("//*[@wsu:Id=""" & id & """]", nsMngr), XmlElement)
        End If
        Return idElem
    End Function


End Class
