' Stand-in for the regional FSE document service (SCATEL FSE IDocumentService) that the control's
' FSE_Telbelia.DocumentClient calls: SOAP 1.1 at /fse/IDocumentService. A request must carry in
' wsse:Security an X.509 token and a signature that verifies with that token's certificate, or it
' gets a fault. addDocument stores the document sent (kept in memory) and answers its new URI;
' retrieveDocument returns it to its patient; queryDocument lists the documents of a patient;
' updateDocument replaces it.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports System.Xml.Linq

Module DocumentService
    Private ReadOnly fse As XNamespace = "http://www.sist.telbelia.it/Schemas/PDD_SIST/SCATEL/FSE/"
    Private ReadOnly env As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ' documentID -> the document element as sent, with the patient (idPAI) and regional node.
    Private ReadOnly Documents As New Dictionary(Of String, XElement)

    Public Function Handle(ctx As HttpListenerContext, body As String) As Boolean
        If ctx.Request.Url.AbsolutePath <> "/fse/IDocumentService" Then Return False
        Dim xml As New XmlDocument With {.PreserveWhitespace = True}
        xml.LoadXml(body)
        Dim problem = SignatureProblem(xml)
        Dim request = XElement.Parse(body).Element(env + "Body").Elements().First()
        Dim answer As XElement = Nothing
        If problem Is Nothing Then
            SyncLock Documents
                answer = Operation(request, problem)
            End SyncLock
        End If
        If problem IsNot Nothing Then answer = New XElement(env + "Fault", New XElement("faultcode", "s:Client"), New XElement("faultstring", problem))
        Reply(ctx, If(problem Is Nothing, 200, 500), "text/xml; charset=utf-8",
              New XElement(env + "Envelope", New XAttribute(XNamespace.Xmlns + "s", env), New XElement(env + "Body", answer)).ToString(SaveOptions.DisableFormatting))
        Return True
    End Function

    ' Nothing when wsse:Security holds a BinarySecurityToken and a Signature that verifies with it.
    Private Function SignatureProblem(xml As XmlDocument) As String
        Dim ns As New XmlNamespaceManager(xml.NameTable)
        ns.AddNamespace("wsse", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd")
        ns.AddNamespace("ds", SignedXml.XmlDsigNamespaceUrl)
        Dim token = xml.SelectSingleNode("//wsse:Security/wsse:BinarySecurityToken", ns)
        Dim signature = TryCast(xml.SelectSingleNode("//wsse:Security/ds:Signature", ns), XmlElement)
        If token Is Nothing OrElse signature Is Nothing Then Return "Richiesta senza firma WS-Security"
        Dim signed As New SignedXmlWsu(xml)
        signed.LoadXml(signature)
        If signed.SignedInfo.References.Count = 0 Then Return "Firma senza riferimenti"
        If Not signed.CheckSignature(New X509Certificate2(Convert.FromBase64String(token.InnerText)), True) Then Return "Firma non valida"
        Return Nothing
    End Function

    Private Class SignedXmlWsu
        Inherits SignedXml
        Public Sub New(xml As XmlDocument)
            MyBase.New(xml)
        End Sub
        Public Overrides Function GetIdElement(doc As XmlDocument, id As String) As XmlElement
            Return If(MyBase.GetIdElement(doc, id), doc.SelectNodes("//*").Cast(Of XmlElement).FirstOrDefault(Function(e) e.GetAttribute("Id", "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-utility-1.0.xsd") = id))
        End Function
    End Class

    ' The child of e named name, whatever its namespace (Mono drops the body's namespaces).
    Private Function Part(e As XElement, name As String) As XElement
        Return e?.Elements().FirstOrDefault(Function(x) x.Name.LocalName = name)
    End Function

    Private Function Operation(request As XElement, ByRef problem As String) As XElement
        Dim op = request.Name.LocalName
        Dim id = Part(Part(request, "documentURI"), "documentID")?.Value
        Dim stored As XElement = Nothing
        If id IsNot Nothing AndAlso Not Documents.TryGetValue(id, stored) Then problem = "Documento " & id & " non trovato" : Return Nothing
        Select Case op
            Case "addDocument"
                id = Guid.NewGuid().ToString("N")
                stored = New XElement(Part(request, "document"))
                stored.Add(New XAttribute("idPAI", If(Part(request, "idPAI")?.Value, "")), New XAttribute("regionalNode", If(Part(Part(request, "repositoryDocumentURI"), "regionalNode")?.Value, "")))
                Documents(id) = stored
                Return New XElement(fse + "addDocumentResponse", Uri(id, stored))
            Case "retrieveDocument"
                If stored Is Nothing OrElse stored.Attribute("idPAI").Value <> Part(request, "patientId")?.Value Then problem = "Documento non trovato per il paziente" : Return Nothing
                Return New XElement(fse + "retrieveDocumentResponse", New XElement(fse + "document", stored.Elements().Select(Function(x) New XElement(fse + x.Name.LocalName, x.Value))))
            Case "queryDocument"
                Dim patient = Part(Part(Part(request, "query"), "patientId"), "extension")?.Value
                Return New XElement(fse + "queryDocumentResponse", New XElement(fse + "documents",
                    Documents.Where(Function(d) d.Value.Attribute("idPAI").Value = patient).Select(Function(d) New XElement(fse + "documentInfo", Uri(d.Key, d.Value)))))
            Case "updateDocument"
                If stored Is Nothing Then problem = "Documento da aggiornare non indicato" : Return Nothing
                stored.ReplaceNodes(Part(request, "document").Elements())
                Return New XElement(fse + "updateDocumentResponse", Uri(id, stored))
        End Select
        problem = "Operazione sconosciuta: " & op
        Return Nothing
    End Function

    Private Function Uri(id As String, stored As XElement) As XElement
        Return New XElement(fse + "documentURI", New XElement(fse + "documentID", id), New XElement(fse + "regionalNode", stored.Attribute("regionalNode").Value))
    End Function
End Module
