Imports System.ServiceModel
Imports TortaRix.FSE_Telbelia

' The caller's part, as a host does it: the client on a binding and address, SecurityBehavior added,
' then the operation; the stand-in service checks the signature each request carries.
Public Class SoapSecurityTests
    Implements IDisposable

    ' Mono's Windows Forms put their SynchronizationContext on a thread that creates a form (the
    ' header's certificate list does), and Mono's HttpWebRequest now and then posts a step of the
    ' request to it; the synchronous WCF call blocks that thread, so the step never ran and the call
    ' ended after a minute in a TimeoutException. The caller keeps its own context while a test runs.
    Public Sub New()
        WindowsFormsSynchronizationContext.AutoInstall = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WindowsFormsSynchronizationContext.AutoInstall = True
    End Sub

    Private Shared ReadOnly ServiceUrl As String = $"http://127.0.0.1:{ServicesPort}/fse/IDocumentService"

    Private Shared Function NewClient(certCN As String) As DocumentClient
        EnsureServices()
        TortaRixTests.EnsureCnsStore()
        Dim client As New DocumentClient(New BasicHttpBinding(), New EndpointAddress(ServiceUrl))
        client.Endpoint.EndpointBehaviors.Add(New Global.TortaRix.SecurityBehavior With {.CertCN = certCN, .PinCNS = "",
            .datiAss = New Global.TortaRix.DatiAssertion With {.addAssertions = True, .action = "C", .appNonce = "n-1", .opCodiceFiscale = "RSSMRA70A01H501U"}})
        Return client
    End Function

    Private Shared Function Add(client As DocumentClient, patient As String, content As String) As documentURI
        Return client.addDocument(New document With {.document1 = System.Text.Encoding.UTF8.GetBytes(content), .documentName = "referto.pdf", .status = "Validato"},
                                  New repositoryDocumentURI With {.documentID = "REF-1", .localNode = "080101", .regionalNode = "080"}, patient)
    End Function

    <Fact>
    Public Sub AddDocumentIsSignedAndAnswered()
        Using client = NewClient("Rossi Mario CNS")
            Dim uri = Add(client, "PAI-" & Guid.NewGuid().ToString("N"), "referto 1")
            Assert.Equal("080", uri.regionalNode)
            Assert.False(String.IsNullOrEmpty(uri.documentID))
            Dim sent = client.Endpoint.Behaviors.Find(Of Global.TortaRix.SecurityBehavior)().LastRequestXML
            For Each id In {"identity-assertion", "authorization-assertion", "applicative-assertion", "wsse:BinarySecurityToken", "SignatureValue"}
                Assert.Contains(id, sent)
            Next
            ' each assertion's subject is a SAML NameID, and each xs:string type has its prefix declared
            Dim saml As XNamespace = "urn:oasis:names:tc:SAML:2.0:assertion", xsi As XNamespace = "http://www.w3.org/2001/XMLSchema-instance"
            Dim msg = XDocument.Parse(sent)
            Assert.Equal({"NameID", "NameID", "NameID"}, msg.Descendants(saml + "Subject").Select(Function(s) s.Elements().Single().Name.LocalName))
            Dim typed = msg.Descendants().Where(Function(e) CStr(e.Attribute(xsi + "type")) = "xs:string").ToList()
            Assert.NotEmpty(typed)
            Assert.All(typed, Sub(e) Assert.Equal("http://www.w3.org/2001/XMLSchema", e.GetNamespaceOfPrefix("xs")?.NamespaceName))
        End Using
    End Sub

    <Fact>
    Public Sub DocumentIsQueriedRetrievedAndUpdated()
        Using client = NewClient("Rossi Mario CNS")
            Dim patient = "PAI-" & Guid.NewGuid().ToString("N")
            Dim uri = Add(client, patient, "prima versione")
            Dim found = client.queryDocument(New adHocQuery With {.patientId = New patientIdentifier With {.root = "2.16.840.1.113883.2.9.4.3.2", .extension = patient}})
            Assert.Equal(uri.documentID, Assert.Single(found).documentURI.documentID)
            Assert.Equal("prima versione", System.Text.Encoding.UTF8.GetString(client.retrieveDocument(uri, patient).document))

            client.updateDocument(uri, New document With {.document1 = System.Text.Encoding.UTF8.GetBytes("seconda versione"), .documentName = "referto.pdf", .status = "Sostituito"},
                                  New repositoryDocumentURI With {.documentID = "REF-1", .localNode = "080101", .regionalNode = "080"})
            Dim again = client.retrieveDocument(uri, patient)
            Assert.Equal("seconda versione", System.Text.Encoding.UTF8.GetString(again.document))
            Assert.Equal("Sostituito", again.status)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownCertificateListsTheStoreAndIsRefused()
        Using client = NewClient("Nessun Certificato")
            Dim ex As Exception = Nothing
            Assert.Equal(1, TortaRixTests.CloseDialogs(Sub() ex = Record.Exception(Sub() Add(client, "PAI-x", "x"))))
            Assert.IsType(Of FaultException)(ex)
            Dim list = Application.OpenForms.OfType(Of Global.TortaRix.FormCert)().Single()
            Assert.Contains("Rossi Mario CNS", CType(list.Controls("LstCert"), ListBox).Items.Cast(Of String)())
            list.Hide()
        End Using
    End Sub
End Class
