' Adds a custom SOAP security header to each outgoing WCF client request and keeps the last
' request and reply as text. Callers set CertCN, PinCNS and datiAss before a call, since
' BeforeSendRequest reads all three and dereferences datiAss. When assertions are on, it first
' stamps a UTC creation time and a SHA-1 digest into datiAss. Shared helpers look up a certificate
' by subject CN across several stores.
Imports System.ServiceModel.Dispatcher
Imports System.ServiceModel.Channels
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Public Class SecurityInspector
    Implements IClientMessageInspector
    Public datiAss As DatiAssertion
    Public PinCNS As String
    Public CertCN As String
    Private Shared Identifier As String


    Public Sub AfterReceiveReply(ByRef reply As System.ServiceModel.Channels.Message, correlationState As Object) Implements IClientMessageInspector.AfterReceiveReply
        ' Overwritten on every reply, so it holds only the latest exchange.
        LastResponseXML = reply.ToString
    End Sub

    Public Function BeforeSendRequest(ByRef request As System.ServiceModel.Channels.Message, channel As System.ServiceModel.IClientChannel) As Object Implements IClientMessageInspector.BeforeSendRequest
        Dim security As New SoapSecurityHeader(CertCN, PinCNS)
        If datiAss.addAssertions Then
            ' Millisecond precision and invariant culture keep the text stable, since it is hashed
            ' on the next line.
            datiAss.appCreated = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)
            Using shA1Provider As New SHA1CryptoServiceProvider()
                ' Digest is Base64 of SHA-1 over the UTF-8 of nonce, created time and a fixed
                ' string, concatenated in that order.
                datiAss.appDigest = Convert.ToBase64String(shA1Provider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(datiAss.appNonce + datiAss.appCreated + "YOUR_APP_SECRET")))
            End Using
            security.datiAss = datiAss
        End If
        ' Drops any Action header in this namespace before the security header is added.
        request.Headers.RemoveAll("Action", "http://schemas.microsoft.com/ws/2005/05/addressing/none")
        request.Headers.Add(security)
        LastRequestXML = request.ToString
        ' This value becomes the correlation state for AfterReceiveReply, which ignores it.
        Return request
    End Function

    Private m_LastRequestXML As String

    Property LastRequestXML() As String
        Get
            Return m_LastRequestXML
        End Get
        Private Set(ByVal value As String)
            m_LastRequestXML = value
        End Set
    End Property

    Private m_LastResponseXML As String

    Property LastResponseXML() As String
        Get
            Return m_LastResponseXML
        End Get
        Private Set(ByVal value As String)
            m_LastResponseXML = value
        End Set
    End Property

    Public Shared Function CertificateCollection(ByVal storeName As StoreName, ByVal storeLocation As StoreLocation) As X509CertificateCollection
        Dim store As New X509Store(storeName, storeLocation)
        store.Open(OpenFlags.ReadOnly)
        Return store.Certificates
    End Function

    Public Shared Function FindCertificateBySubject(ByVal subject As String) As X509Certificate2
        Dim collections As New List(Of X509CertificateCollection)
        ' Stores are searched in this order, so a match in TrustedPeople of LocalMachine wins over
        ' later stores.
        collections.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.LocalMachine))
        collections.Add(CertificateCollection(StoreName.My, StoreLocation.LocalMachine))
        collections.Add(CertificateCollection(StoreName.TrustedPeople, StoreLocation.CurrentUser))
        collections.Add(CertificateCollection(StoreName.My, StoreLocation.CurrentUser))
        collections.Add(CertificateCollection(StoreName.Root, StoreLocation.LocalMachine))
        collections.Add(CertificateCollection(StoreName.Root, StoreLocation.CurrentUser))
        For Each collection As X509CertificateCollection In collections
            For Each cert As X509Certificate2 In collection
                ' InStr is 1-based and returns 0 when absent. Subject "Rossi" also matches
                ' "CN=Rossi Mario".
                If InStr(cert.Subject, "CN=" & subject) > 0 Then Return cert
            Next
        Next
        Return Nothing
    End Function

End Class
