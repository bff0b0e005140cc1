' Stand-in for CryptoUpgNet.NonExportablePK.CmsSignedDataGenWithRsaCsp, the outside library that
' makes a CMS signature with a key held in a Windows CSP (smart card). It hands the CMS work on to
' BouncyCastle and signs the signed attributes with the RSACryptoServiceProvider itself, so the key
' never has to be exported.
Imports System.IO
Imports System.Security.Cryptography
Imports Org.BouncyCastle.Asn1.Cms
Imports Org.BouncyCastle.Cms
Imports Org.BouncyCastle.Crypto

Namespace CryptoUpgNet.NonExportablePK
    Public Class CmsSignedDataGenWithRsaCsp
        Inherits CmsSignedDataGenerator

        Public Sub MyAddSigner(key As RSACryptoServiceProvider, cert As Org.BouncyCastle.X509.X509Certificate,
                               encOid As String, digestOid As String,
                               signedAttr As AttributeTable, unsignedAttr As AttributeTable)
            Dim builder As New SignerInfoGeneratorBuilder()
            builder.WithSignedAttributeGenerator(New DefaultSignedAttributeTableGenerator(signedAttr))
            If unsignedAttr IsNot Nothing Then builder.WithUnsignedAttributeGenerator(New SimpleAttributeTableGenerator(unsignedAttr))
            AddSignerInfoGenerator(builder.Build(New CspSignatureFactory(key, encOid, digestOid), cert))
        End Sub

        Private Class CspSignatureFactory
            Implements ISignatureFactory

            Private ReadOnly m_key As RSACryptoServiceProvider
            Private ReadOnly m_algorithm As Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier
            Private ReadOnly m_hash As HashAlgorithmName

            Public Sub New(key As RSACryptoServiceProvider, encOid As String, digestOid As String)
                m_key = key
                m_algorithm = New Org.BouncyCastle.Asn1.X509.AlgorithmIdentifier(New Org.BouncyCastle.Asn1.DerObjectIdentifier(encOid), Org.BouncyCastle.Asn1.DerNull.Instance)
                Select Case digestOid
                    Case "1.3.14.3.2.26" : m_hash = HashAlgorithmName.SHA1
                    Case "2.16.840.1.101.3.4.2.2" : m_hash = HashAlgorithmName.SHA384
                    Case "2.16.840.1.101.3.4.2.3" : m_hash = HashAlgorithmName.SHA512
                    Case Else : m_hash = HashAlgorithmName.SHA256
                End Select
            End Sub

            Public ReadOnly Property AlgorithmDetails As Object Implements ISignatureFactory.AlgorithmDetails
                Get
                    Return m_algorithm
                End Get
            End Property

            Public Function CreateCalculator() As IStreamCalculator(Of IBlockResult) Implements ISignatureFactory.CreateCalculator
                Return New CspCalculator(m_key, m_hash)
            End Function
        End Class

        Private Class CspCalculator
            Implements IStreamCalculator(Of IBlockResult)

            Private ReadOnly m_key As RSACryptoServiceProvider
            Private ReadOnly m_hash As HashAlgorithmName
            Private ReadOnly m_data As New MemoryStream()

            Public Sub New(key As RSACryptoServiceProvider, hash As HashAlgorithmName)
                m_key = key
                m_hash = hash
            End Sub

            Public ReadOnly Property Stream As Stream Implements IStreamCalculator(Of IBlockResult).Stream
                Get
                    Return m_data
                End Get
            End Property

            Public Function GetResult() As IBlockResult Implements IStreamCalculator(Of IBlockResult).GetResult
                Return New Org.BouncyCastle.Crypto.SimpleBlockResult(m_key.SignData(m_data.ToArray(), m_hash, RSASignaturePadding.Pkcs1))
            End Function
        End Class
    End Class
End Namespace
