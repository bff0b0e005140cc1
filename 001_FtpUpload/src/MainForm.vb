' Holds the state of the application's main window: public and private fields for SMS, SMTP email,
' FTP, folder paths and digital-signature options, which other code can read and set. It also
' builds the path of an XML settings file beside the executable. The constructor runs the
' designer's InitializeComponent, and Dispose releases the designer's component container before
' disposing the base form.
#Region "Imports"

Imports Dillo.Sms
Imports System.Drawing.Printing
Imports System.IO
Imports System.Net.Mail
Imports System.Windows.forms
Imports System.Xml.Serialization
Imports System.Xml

Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Security


#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

#Region "Properties"

    'Field che rappresenta l'indice di ordinamento corrente

    ' Base URL
    Public Shared BASEURL As String

    Private sPassword As String
    Private pdfPassword As String
    Private pwd As String
    Public fGosanital As Boolean
    Public fDecWeb As Boolean
    Public fDecPdf As Boolean
    Public fDecMail As Boolean
    Private fAutoLoad As Boolean

    Private PathUploadList As String

    ''' <summary>
    ''' The only string field with an initial value; the other fields start at Nothing, False or 0
    ''' until assigned.
    ''' </summary>
    Public SwHouse As String = "Esempio Software"

    'Properties SMS
    Public smsService As Integer
    Public smsSender As String
    Public smsUsername As String
    Public smsPassword As String
    Public smsEmail As String
    Public smsWeb As String

    'Properties Email
    Public smtpServerName As String
    ''' <summary>
    ''' Held as a String, so numeric use of the port needs a conversion.
    ''' </summary>
    Public smtpPort As String
    Public smtpSSL As Boolean
    Public smtpTimeout As Long
    Public emailUsername As String
    Public emailEnabled As Boolean
    Public emailSender As String
    Public emailSenderName As String
    Public emailPassword As String
    Public emailObject As String
    Public emailBody As String
    Public emailObject2 As String
    Public emailBody2 As String
    Public emailObject3 As String
    Public emailBody3 As String
    Public emailCC As String
    Public emailCCN As String
    Public flagSignText As Boolean
    Public signText As String

    Public flagEmailNoPw As Boolean

    Public flagNoUpload As Boolean
    Public flagSC As Boolean

    'Properties Firma
    Public flagArchPdf As Boolean


    'Properties Website
    Public FtpServerName As String
    Public FtpUsername As String
    Public FtpPassword As String

    'Properties Path Cartelle
    Public PdfPath As String
    Public PathAllegati As String
    Public PathArchPdf As String

    'Properties Opzioni Firma
    Public DeleteFiles, DeleteAfterEmail, UploadList, UploadSigned As Boolean
    Public SignedString As String
    Public DigitalSign, goSanital As Boolean

    'Properties Sign Digital
    Public pIva As String
    Public CName As String
    Public PIN As String

    ''' <summary>
    ''' Evaluated per instance; StartupPath has no trailing separator, so a startup folder of C:\App
    ''' gives C:\App\RefertiWeb.xml.
    ''' </summary>
    Public IniFileName As String = System.Windows.Forms.Application.StartupPath & "\" & "RefertiWeb.xml"
    ''' <summary>
    ''' Built with the parameterless constructor, so it holds no certificate data until one is
    ''' loaded into it.
    ''' </summary>
    Public decCert As New X509Certificate2()

#End Region

    ''' <summary>
    ''' InitializeComponent must run first so the designer's controls exist before any other code
    ''' uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit Dispose (disposing True), and
            ' only when a container exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block runs the base Dispose even if releasing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
