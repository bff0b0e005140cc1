Imports System.Xml
Imports System.IO

Imports Newtonsoft.Json

Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Imports System.ServiceModel
Imports System.ServiceModel.Security
Imports System.Security.Cryptography
Imports System.IO.Compression

Imports Eu.Dedalus.X1V1Gateway

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports wgssSTU
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Linq

Imports System.Runtime.InteropServices
Imports Microsoft.InteropFormTools

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ComClass(TortaRix.ClassId, TortaRix.InterfaceId, TortaRix.EventsId)> _
Partial Public Class TortaRix
    Inherits System.Windows.Forms.UserControl

    'these GUIDs provide the COM identity for this class 
    'and its COM interfaces. If you change them, existing 
    'clients will no longer be able to access the class.
    Public Const ClassId As String = "7eb50da6-6a06-4eec-a598-aba0c19d3bc0"
    Public Const InterfaceId As String = "543b6ce6-10b5-4ba9-8cea-3650aa6ad2e3"
    Public Const EventsId As String = "a01c35cf-acce-4d28-9390-6c939478b9ec"

    ''' =========================================================================
    ''' FSE ________________________________________________________________FSE
    ''' =========================================================================

    Dim FSE_Richiesta, FSE_Ricevuta, m_FSE_BasicAuthBehavior

    Dim SecurityInterceptor
    Dim MyDoc As XDSbDocument
    Dim MyDocSet

    Dim m_cda_AuthorRole, m_cda_DateTime, m_cda_AuthorDateTime As String
    Dim m_cda_custodian, m_cda_custodianStreetName, m_cda_custodianCity As String, m_cda_custodianCountry As Object, m_cda_custodianPostalCode, m_cda_custodianPIVA As String
    Dim m_cda_Regione, m_cda_CodSSA, m_cda_CodSTS11, m_cda_confidentialityCode, m_cda_confidentialityDisplay As String
    Dim relatedDocument_Ext, relatedDocument_AssAuthName, componentOf_TimeLow, componentOf_TimeHigh, m_rootId, m_rootAuthorityName As String

    'xml
    Dim m_EsamiIndex As Integer
    Dim m_EsamiCount As Integer
    Dim m_cda_PatientId, m_cda_PatientFamilyName, m_cda_PatientGivenName, m_cda_PatientBirthDate, m_cda_PatientGender, m_cda_PatientAddress, m_cda_PatientCity, m_cda_PatientZipCode, m_cda_PatientProvince, m_cda_PatientCountry As String
    Dim m_cda_RefertoB64, m_cda_FilePath, m_cda_renderMultimedia, m_cda_observationMedia, m_cda_observationMediaType, m_cda_observationMediaReference As String
    Dim m_cda_addMMSample As Boolean

    'WACOM_STU Sign
    Dim m_wacom_bmpSign As System.Drawing.Bitmap
    Dim m_wacom_UsbDeviceId As Integer
    Dim m_wacom_ImgSign As stdole.IPictureDisp

    Dim m_RegimeDocumento As String

    'ZCS
    Public m_ZCS_TokenJwt As String
    Public m_ZCS_ConfigInviata As Boolean
    Dim m_ZCS_cda_AuthorTel, m_ZCS_cda_AuthorEmail, m_ZCS_cda_AuthorPec As String
    Dim m_ZCS_dtAccesso, m_ZCS_oraAccesso, m_ZCS_progGiornal As String
    Dim m_ZCS_codiceAccettazione As String
    Dim m_ZCS_MedPrescrittoreCF, m_ZCS_MedPrescrittoreCognome, m_ZCS_MedPrescrittoreNome, m_ZCS_MedPrescrittoreCodRegle As String

    Private m_XmlMsg As String
    Private m_LAB_FtpEnabled As Boolean
    Private m_LAB_EmailEnabled As Boolean
    Private m_XML_EndTag As String
    Private m_XML_p7mPath As String
    Private m_XML_xmlPath As String
    Private m_XML_xslPath As String
    Private m_XML_xsdPath As String
    Private m_XML_xsdSignPath As String
    Private m_XML_htmlPath As String
    Private m_XML_Error As Boolean
    Private m_XML_ErrorMsg As String
    Private m_SR_Endpoint As String
    Private m_SSL_CName As String
    Private m_SSL_Pin As String
    Private m_SSL_Error As String
    Private m_FSE_riferimentoInterno As String
    Private m_FSE_dataSpedizione As String
    Private m_FSE_dataEmissione As String
    Private m_FSE_assCodiceFiscale As String
    Private m_FSE_assNome As String
    Private m_FSE_assCognome As String
    Private m_FSE_assGenere As String
    Private m_FSE_assDataNascita As String
    Private m_FSE_documentoID As String
    Private m_FSE_labId As String
    Private m_FSE_tipoPrescrittore As String
    Private m_FSE_IdentificativoApplicativoRichiedente As String
    Private m_FSE_FornitoreApplicativoRichiedente As String
    Private m_FSE_VersioneApplicativoRichiedente As String
    Private m_FSE_DocumentoFirmato As String
    Private m_FSE_CertFilePath As String
    Private m_FSE_CertPassword As String
    Private m_FSE_TsAuthMode As Integer
    Private m_FSE_IdentificativoUtente As String
    Private m_FSE_pinCode As String
    Private m_FSE_IdentificativoOrganizzazione As String
    Private m_FSE_StrutturaUtente As String
    Private m_FSE_RuoloUtente As String
    Private m_FSE_ContestoOperativo As String
    Private m_FSE_TipoDocumento As String
    Private m_FSE_IdentificativoAssistito As String
    Private m_FSE_PresaInCarico As String
    Private m_FSE_TipoAttivita As String
    Private m_FSE_TipologiaStrutturaProdDoc As String
    Private m_FSE_TipoMime As String
    Private m_FSE_LivelloConfidenzialita As String
    Private m_FSE_TipologiaDocumentoAlto As String
    Private m_FSE_TipologiaDocumentoMedio As String
    Private m_FSE_TipologiaDocumentoBasso As String
    Private m_FSE_RiferimentoDocumento As String
    Private m_FSE_DataValidazioneDocumento As String
    Private m_FSE_RuoloAutore As String
    Private m_FSE_IstituzioneAutore As String
    Private m_FSE_CodiceFiscaleAutore As String
    Private m_FSE_TelecAutore As String
    Private m_FSE_AssettoOrganizzativo As String
    Private m_FSE_TipoAttivitaClinica As String
    Private m_FSE_DataInizioPrestazione As String
    Private m_FSE_DataFinePrestazione As String
    Private m_FSE_RappresentanteLegale As String
    Private m_fse_ConservazioneSost As String
    Private m_fse_workflowInstanceId As String
    Private m_FSE_XmlRequest As String
    Private m_FSE_XmlResponse As String
    Private m_FSE_IdReferto As String
    Private m_FSE_RegioneID As String
    Private m_FSE_cdaFilePath As String
    Private m_FSE_pdfFilePath As String
    Private m_FSE_UserName As String
    Private m_FSE_Password As String
    Private m_FSE_CodStruttura As String
    Private m_FSE_DocumentUniqueId As String
    Private m_FSE_DocumentID As String
    Private m_FSE_cdaError As Boolean
    Private m_FSE_cdaErrorDes As String
    Private m_FSE_SendError As Boolean
    Private m_FSE_SendErrorDes As String

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are disposed only on an explicit Dispose (disposing = True), never
        ' from the finalizer path, while the base UserControl cleanup runs in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl1.Location = New System.Drawing.Point(3, 0)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(78, 17)
        Me.lbl1.TabIndex = 0
        Me.lbl1.Text = "TortaRix"
        '
        'TortaRix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbl1)
        Me.Name = "TortaRix"
        Me.Size = New System.Drawing.Size(94, 33)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' The label is the control's only child and shows its name, so the COM host sees a small
    ''' labelled box; it has no event handlers in the code shown.
    ''' </summary>
    Friend WithEvents lbl1 As Label

    ''' <summary>
    ''' Runs when the assembly is registered for COM and hands the type to
    ''' ComRegistration.RegisterControl, so a COM host can insert TortaRix as a control and not only
    ''' create it as an object.
    ''' </summary>
    <ComRegisterFunction()> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    ''' <summary>
    ''' Mirror of Register, run when the assembly is unregistered; keep the two paired so no
    ''' registration is left behind.
    ''' </summary>
    <ComUnregisterFunction()> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

    ''' <summary>
    ''' These events are what COM clients see through the EventsId interface; both carry no
    ''' arguments, so the client learns only that the click happened.
    ''' </summary>
    Public Event Click As ClickEventHandler
    Public Event DblClick As DblClickEventHandler

    ''' <summary>
    ''' Forwards the WinForms Click of the control surface to the COM-visible Click event.
    ''' </summary>
    Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    ''' <summary>
    ''' Same forwarding for DoubleClick, raised to COM clients under the name DblClick.
    ''' </summary>
    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' =========================================================================
    ''' FSE ________________________________________________________________FSE
    ''' =========================================================================
    Public Sub FSE_GetStatus()
        ' Creiamo un Identificativo unico per il boundary del doc da inviare nella request multipart/form-data
        Dim boundary As String = Guid.NewGuid().ToString("N")

        'Impostazioni
        Dim jwtAuthorization As String = "Bearer " & jwtBearer

        'Aggiunto Tls1.2
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        'Pulizia variabili Errore
        FSE_SendError = False
        ' Each call clears the error state first, so after it returns FSE_SendError and
        ' FSE_SendErrorDes describe only this request.
        FSE_SendErrorDes = ""

        Dim json_Type As String = "application/json"

        ' A body-less GET to SR_EndPoint; the certificate load below sits outside the Try, so a
        ' bad p12 path or password throws to the caller and is not stored in FSE_SendErrorDes.
        Dim request As HttpWebRequest = CType(WebRequest.Create(SR_EndPoint), HttpWebRequest)
        request.Method = "GET"

        ' The client certificate is loaded from p12FilePath with p12Password on every call and
        ' presented during the TLS handshake alongside the two JWT headers.
        Dim cert As New X509Certificate2(p12FilePath, p12Password)
        request.ClientCertificates.Add(cert)
        request.Headers.Add("Authorization", jwtAuthorization)
        request.Headers.Add("FSE-JWT-Signature", jwtSignature)
        request.Accept = json_Type

        ' On success FSE_ResponseText holds the raw response text; only WebException is caught,
        ' and when the server did answer, its error body goes to FSE_Problem unparsed.
        Try
            Using response As HttpWebResponse = request.GetResponse
                FSE_ResponseText = New StreamReader(response.GetResponseStream).ReadToEnd
            End Using
        Catch ex As WebException
            FSE_SendError = True
            FSE_SendErrorDes = ex.Message
            If Not ex.Response Is Nothing Then FSE_Problem = New StreamReader(ex.Response.GetResponseStream).ReadToEnd
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string on success or an Italian message on failure; it runs
    ''' pdf-generator.jar with java.exe, and the relative jar path resolves against the process's
    ''' current directory.
    ''' </summary>
    Public Function FSE_AttachFile(ByVal pdfSourcePath As String, ByVal attachfilePath As String, ByVal outputFilePath As String) As String
        If Not System.IO.File.Exists(pdfSourcePath) Then Return "File di origine: " & pdfSourcePath & " non trovato!"
        If Not System.IO.File.Exists(attachfilePath) Then Return "File .xml:  non trovato!"
        ' Every path is wrapped in double quotes so paths with spaces stay single arguments, e.g.
        ' -c "C:\a b\doc.xml" -p "C:\in.pdf" -o "C:\out.pdf".
        Dim processArguments As String = "-jar pdf-generator.jar -c """ & attachfilePath & """ -p """ & pdfSourcePath & """ -o """ & outputFilePath & """"

        'Rimozione file di output preesistente
        Using p As New Process
            ' Deleting an old output first means the existence check after the run proves this run
            ' produced the file.
            If System.IO.File.Exists(outputFilePath) Then System.IO.File.Delete(outputFilePath)
            Dim psi As New ProcessStartInfo("java.exe ", processArguments)
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            psi.RedirectStandardError = True
            psi.RedirectStandardOutput = True
            p.StartInfo = psi
            p.Start()
            ' The tool's output is read as it comes, so a full pipe never stops it.
            p.StandardError.ReadToEndAsync()
            ' Blocks until the tool closes its standard output, then WaitForExit makes sure the
            ' process has ended before the output file is checked.
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using

        If Not System.IO.File.Exists(outputFilePath) Then
            ' The message adds the current directory and the full argument line, which is where
            ' the jar and the relative paths were looked up.
            Return "Output File: " & outputFilePath & " non generato!" & vbNewLine & CurDir() & vbNewLine & processArguments
        End If

        Return ""
    End Function
    ''' <summary>
    ''' With FSE_RichiestaHttpType "V" it POSTs a multipart validation request carrying the PDF at
    ''' FSE_PdfFilePath; any other value sends a body-less GET. Results go to FSE_ResponseText, the
    ''' trace properties, or FSE_Problem on error.
    ''' </summary>
    Public Sub FSE_RichiestaHttp()
        'Aggiunto Tls1.2
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' Creiamo un Identificativo unico per il boundary del doc da inviare nella request multipart/form-data
        Dim boundary As String = Guid.NewGuid().ToString("N")

        'Impostazioni
        Dim jwtAuthorization As String = "Bearer " & jwtBearer
        Dim json_Type As String = "application/json"
        Dim form_Type As String = "multipart/form-data"

        'Costruzione array byte del file PDF da inviare 
        Dim requestBody As String
        Dim requestBodyByte, requestBodyPdfByte As Byte()
        If m_FSE_RichiestaHttpType = "V" Then
            requestBody = "{""healthDataFormat"": ""CDA"", ""mode"": ""ATTACHMENT"", ""activity"": ""VALIDATION""}"
        Else
        End If

        'Pulizia variabili Errore
        FSE_SendError = False
        FSE_SendErrorDes = ""

        ' The method is chosen by the same "V" test that later decides whether a body is written;
        ' a GET must not open a request stream.
        Dim request As HttpWebRequest = CType(WebRequest.Create(SR_EndPoint), HttpWebRequest)
        If m_FSE_RichiestaHttpType = "V" Then
            request.Method = "POST"
        Else
            request.Method = "GET"
        End If

        ' The p12 certificate is loaded before any Try, so a missing file or wrong password
        ' surfaces as an exception to the caller.
        Dim cert As New X509Certificate2(p12FilePath, p12Password)
        request.ClientCertificates.Add(cert)
        request.Headers.Add("Authorization", jwtAuthorization)
        request.Headers.Add("FSE-JWT-Signature", jwtSignature)
        request.Accept = json_Type

        Dim requestPayload As New StringBuilder

        'Impostazione Header ContentType
        If m_FSE_RichiestaHttpType = "V" Then
            ' The boundary in Content-Type must be the exact string used in the part delimiters;
            ' Guid format "N" yields 32 hex digits with no hyphens, which never occur inside the
            ' text parts.
            request.ContentType = form_Type & "; boundary=" & boundary
            ' The whole PDF is read into memory, so the request size is the file size plus a few
            ' hundred bytes of headers.
            requestBodyPdfByte = System.IO.File.ReadAllBytes(FSE_PdfFilePath)

            ' First part, named requestBody, carries the JSON options; the second part, named
            ' file, follows with the full local path as its filename and type application/pdf.
            requestPayload.AppendLine("--" & boundary)
            requestPayload.AppendLine("Content-Disposition: form-data; name=""requestBody""")
            requestPayload.AppendLine()
            requestPayload.AppendLine("{""healthDataFormat"": ""CDA"", ""mode"": ""ATTACHMENT"", ""activity"": ""VALIDATION""}")
            requestPayload.AppendLine("--" & boundary)
            requestPayload.AppendLine("Content-Disposition: form-data; name=""file""; filename=""" & FSE_PdfFilePath & """")
            requestPayload.AppendLine("Content-Type: application/pdf")
            requestPayload.AppendLine()
            ' Inseriamo il dato CPD Ricevuto
            Dim payloadHead As Byte() = Encoding.UTF8.GetBytes(requestPayload.ToString())
            ' The tail's leading CRLF ends the file part, and the trailing "--" after the boundary
            ' marks the end of the whole multipart body.
            Dim payloadTail As Byte() = Encoding.UTF8.GetBytes(vbCrLf & "--" & boundary & "--" & vbCrLf)
            ' From here requestPayload only feeds the log file; the PDF is decoded as UTF-8 text
            ' for logging, while the bytes actually sent are built separately below.
            requestPayload.AppendLine(Encoding.UTF8.GetString(requestBodyPdfByte))
            requestPayload.AppendLine("--" & boundary & "--")

            ' Raw PDF bytes sit between head and tail unchanged, so binary content is not altered
            ' by any text encoding.
            requestBodyByte = payloadHead.Concat(requestBodyPdfByte).Concat(payloadTail).ToArray()
            ' ContentLength must equal the bytes written to the request stream, or the request is
            ' rejected when the stream is closed.
            request.ContentLength = requestBodyByte.Length

            Dim requestDetails As String = ""
            requestDetails &= String.Format("URL: {0}", SR_EndPoint) & vbCrLf
            requestDetails &= String.Format("Metodo: {0}", request.Method) & vbCrLf
            requestDetails &= "Headers:"

            ' The two credential headers are logged as *** so the token and signature values never
            ' reach the log file.
            For Each headerKey In request.Headers.AllKeys
                If headerKey = "Authorization" OrElse headerKey = "FSE-JWT-Signature" Then
                    requestDetails &= String.Format("{0}: {1}", headerKey, "***") & vbCrLf
                Else
                    requestDetails &= String.Format("{0}: {1}", headerKey, request.Headers(headerKey)) & vbCrLf
                End If
            Next

            requestDetails &= "Contenuto Body: " & requestPayload.ToString

            ' The log is overwritten on each "V" call in the current directory, and a failed write
            ' is ignored so logging never stops the send.
            Dim logFilePath As String = CurDir() & "\FSE_RichiestaHttp.txt"
            Try
                System.IO.File.WriteAllText(logFilePath, requestDetails)
            Catch ex As Exception

            End Try

            ' If the body cannot be written, the error is recorded and the method returns without
            ' asking for a response.
            Try
                Using requestStream As Stream = request.GetRequestStream()
                    requestStream.Write(requestBodyByte, 0, requestBodyByte.Length)
                End Using

            Catch ex As Exception
                FSE_SendError = True
                FSE_SendErrorDes = ex.Message
                Return
            End Try
        Else

        End If

        ' Reading the response is shared by both modes; for "V" FSE_ResponseText receives the
        ' result of comparing the body with an empty string, for other modes the body itself.
        Try
            Using response As HttpWebResponse = request.GetResponse
                Dim sr As StreamReader = New StreamReader(response.GetResponseStream)
                Dim responseBody As String = sr.ReadToEnd
                If m_FSE_RichiestaHttpType <> "V" Then
                    FSE_ResponseText = responseBody
                Else
                    FSE_ResponseText = (responseBody = "")
                End If
                ' Both modes parse the success body as OKResponse to fill the trace, span,
                ' workflow and warning properties; an empty or non-JSON body makes this throw and
                ' lands in the general Catch below.
                Dim obj_jsonResponse As OKResponse = JsonConvert.DeserializeObject(Of OKResponse)(responseBody)
                FSE_TraceId = obj_jsonResponse.traceID
                FSE_SpanId = obj_jsonResponse.spanId
                FSE_WorkFlowId = obj_jsonResponse.workflowInstanceId
                FSE_Warnig = obj_jsonResponse.warning

                sr.Close()
                response.Close()
            End Using
        Catch ex As WebException
            FSE_SendError = True
            FSE_SendErrorDes = ex.Message

            ' A WebException can carry the server's error reply, for example a 4xx with a JSON
            ' problem body; without one only the exception message is kept.
            Dim httpResponse As HttpWebResponse = CType(ex.Response, HttpWebResponse)
            If Not httpResponse Is Nothing Then
                Dim responseBody As String
                Using body As Stream = httpResponse.GetResponseStream
                    Using sr As New StreamReader(body)
                        responseBody = sr.ReadToEnd
                    End Using

                    ' The body is parsed as ProblemDetails and flattened into a readable
                    ' Type/Status/Title/Detail/Govway_id text; if parsing fails or Type or Status
                    ' is Nothing, the bare Catch keeps the raw body instead.
                    Try
                        Dim obj_jsonProblem As ProblemDetails = JsonConvert.DeserializeObject(Of ProblemDetails)(responseBody)

                        FSE_TraceId = obj_jsonProblem.traceID
                        FSE_SpanId = obj_jsonProblem.spanId
                        FSE_WorkFlowId = obj_jsonProblem.workflowInstanceId

                        FSE_Problem = "Type: " & obj_jsonProblem.Type.ToString & vbNewLine & "Status: " & obj_jsonProblem.Status.ToString & vbNewLine & "Title: " & obj_jsonProblem.Title & vbNewLine & "Detail: " & obj_jsonProblem.Detail & vbNewLine & "Govway_id: " & obj_jsonProblem.Govway_id
                    Catch
                        FSE_Problem = responseBody
                    End Try
                End Using

                httpResponse.Close()
            End If

            'Funzione su Errore
        Catch ex As Exception
            FSE_SendErrorDes = ex.Message
        End Try
        request = Nothing
    End Sub

    ''' <summary>
    ''' "V" selects the multipart validation POST in FSE_RichiestaHttp; every other value, Nothing
    ''' included, selects a GET.
    ''' </summary>
    Public Property FSE_RichiestaHttpType As String
        Get
            Return m_FSE_RichiestaHttpType
        End Get
        Set(value As String)
            m_FSE_RichiestaHttpType = value
        End Set
    End Property

    Private m_jwtBearer As String
    ''' <summary>
    ''' Sent as "Bearer " followed by this value in the Authorization header of both HTTP methods.
    ''' </summary>
    Public Property jwtBearer As String
        Get
            Return m_jwtBearer
        End Get
        Set(ByVal value As String)
            m_jwtBearer = value
        End Set
    End Property


    Private m_jwtSignature As String
    ''' <summary>
    ''' Sent unchanged in the FSE-JWT-Signature header of both HTTP methods.
    ''' </summary>
    Public Property jwtSignature As String
        Get
            Return m_jwtSignature
        End Get
        Set(ByVal value As String)
            m_jwtSignature = value
        End Set
    End Property
    Private m_p12FilePath As String
    ''' <summary>
    ''' Path of the PKCS#12 file opened as the TLS client certificate on every request; p12Password
    ''' below is its password.
    ''' </summary>
    Public Property p12FilePath As String
        Get
            Return m_p12FilePath
        End Get
        Set(ByVal value As String)
            m_p12FilePath = value
        End Set
    End Property

    Private m_p12Password As String
    Public Property p12Password As String
        Get
            Return m_p12Password
        End Get
        Set(ByVal value As String)
            m_p12Password = value
        End Set
    End Property

    Private m_FSE_TraceId As String
    ''' <summary>
    ''' Trace, span and workflow ids are overwritten by each FSE_RichiestaHttp response, success or
    ''' parsed error, so they refer to the last call only.
    ''' </summary>
    Public Property FSE_TraceId As String
        Get
            Return m_FSE_TraceId
        End Get
        Set(value As String)
            m_FSE_TraceId = value
        End Set
    End Property

    Private m_FSE_SpanId As String
    Public Property FSE_SpanId As String
        Get
            Return m_FSE_SpanId
        End Get
        Set(value As String)
            m_FSE_SpanId = value
        End Set
    End Property

    Private m_FSE_Warnig As String
    Public Property FSE_Warnig As String
        Get
            Return m_FSE_Warnig
        End Get
        Set(value As String)
            m_FSE_Warnig = value
        End Set
    End Property

    Private m_FSE_Problem As String
    ''' <summary>
    ''' Holds either the flattened ProblemDetails text or the raw error body from the last failed
    ''' request.
    ''' </summary>
    Public Property FSE_Problem As String
        Get
            Return m_FSE_Problem
        End Get
        Set(value As String)
            m_FSE_Problem = value
        End Set
    End Property

    Private m_FSE_WorkFlowId As String
    Public Property FSE_WorkFlowId As String
        Get
            Return m_FSE_WorkFlowId
        End Get
        Set(value As String)
            m_FSE_WorkFlowId = value
        End Set
    End Property


    Private m_FSE_ResponseText As String
    Public Property FSE_ResponseText As String
        Get
            Return m_FSE_ResponseText
        End Get
        Set(value As String)
            m_FSE_ResponseText = value
        End Set
    End Property

    ''' <summary>
    ''' Declared after its property, which VB allows; FSE_RichiestaHttpType is its only accessor in
    ''' the code shown.
    ''' </summary>
    Private m_FSE_RichiestaHttpType As String

    ''' <summary>
    ''' The value is stored in m_wacom_UsbDeviceId; nothing in the code shown reads it.
    ''' </summary>
    Public Property WACOM_UsbDeviceId As Integer
        Get
            Return m_wacom_UsbDeviceId
        End Get
        Set(value As Integer)
            m_wacom_UsbDeviceId = value
        End Set
    End Property

    ''' <summary>
    ''' Encrypts a file with TripleDES using the ASCII bytes of Key and KeyIV, which must give 16 or
    ''' 24 key bytes and 8 IV bytes, or setting them throws. Returns True, or shows a message box
    ''' and returns False.
    ''' </summary>
    Private Function EncryptFile(ByVal inputFile As String, ByVal outputFile As String, ByVal Key As String, ByVal KeyIV As String) As Object
        Dim outFileName As String
        Dim cryptStream As CryptoStream
        Dim data As Integer
        Dim fsOutput, fsInput As FileStream
        Dim i As Long
        Dim tdes As TripleDESCryptoServiceProvider
        Try
            tdes = New TripleDESCryptoServiceProvider
            tdes.Key = Encoding.ASCII.GetBytes(Key)
            tdes.IV = Encoding.ASCII.GetBytes(KeyIV)
            outFileName = outputFile
            fsOutput = New FileStream(outFileName, FileMode.Create)
            cryptStream = New CryptoStream(fsOutput, tdes.CreateEncryptor(), CryptoStreamMode.Write)
            fsInput = New FileStream(inputFile, FileMode.Open)
            ' Copies one byte at a time for exactly Length bytes, so ReadByte never reaches end of
            ' stream and the -1 case cannot occur.
            For i = 1 To fsInput.Length
                data = fsInput.ReadByte()
                cryptStream.WriteByte(CByte(data))
            Next
            fsInput.Close()
            ' Closing the CryptoStream writes the final padded block; it must happen before the
            ' output is treated as finished, or the last block is lost.
            cryptStream.Close()
            fsOutput.Close()
            EncryptFile = True
        Catch ex As Exception
            If fsInput IsNot Nothing Then fsInput.Close()
            If fsOutput IsNot Nothing Then fsOutput.Close()
            MessageBox.Show(ex.Message)
            EncryptFile = False
        End Try
    End Function

    ''' <summary>
    ''' The text is encoded as UTF-16, two bytes per character, encrypted with TripleDES using its
    ''' default CBC mode and PKCS7 padding, then Base64 encoded; "abc" gives 6 bytes, padded to 8,
    ''' which becomes 12 Base64 characters.
    ''' </summary>
    Public Function EncryptData(ByVal plaintext As String) As String
        Dim encStream As CryptoStream
        Dim ms As MemoryStream
        Dim plaintextBytes As Byte()
        Dim tdes As New TripleDESCryptoServiceProvider
        tdes.Key = Encoding.ASCII.GetBytes(UnObfuscateString("<OBFUSCATED_3DES_KEY>", 127))
        tdes.IV = Encoding.ASCII.GetBytes(UnObfuscateString("<OBFUSCATED_3DES_IV>", 127))
        plaintextBytes = Encoding.Unicode.GetBytes(plaintext)
        ms = New MemoryStream
        encStream = New CryptoStream(ms, tdes.CreateEncryptor(), CryptoStreamMode.Write)
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        ' FlushFinalBlock adds the padding block; without it the last partial block would never
        ' reach the memory stream.
        encStream.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    ''' <summary>
    ''' Reverses EncryptData with the same key, IV and UTF-16 decoding; bad Base64, a wrong key or
    ''' broken padding all return an empty string rather than throwing.
    ''' </summary>
    Public Function DecryptData(ByVal encryptedText As String) As String
        Dim tdes As New TripleDESCryptoServiceProvider
        tdes.Key = Encoding.ASCII.GetBytes(UnObfuscateString("<OBFUSCATED_3DES_KEY>", 127))
        tdes.IV = Encoding.ASCII.GetBytes(UnObfuscateString("<OBFUSCATED_3DES_IV>", 127))
        Try
            Dim decStream As CryptoStream
            Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedText)
            Dim ms As New MemoryStream
            decStream = New CryptoStream(ms, tdes.CreateDecryptor(), CryptoStreamMode.Write)
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            decStream.FlushFinalBlock()
            DecryptData = Encoding.Unicode.GetString(ms.ToArray)
        Catch ex As Exception
            DecryptData = ""
        End Try
    End Function

    ''' <summary>
    ''' XORs each character code with x; since (c Xor x) Xor x = c, calling it twice with the same x
    ''' restores the input for characters that Asc and Chr map one-to-one. E.g. "A" (65) Xor 127 =
    ''' 62, "&gt;". An empty input returns "".
    ''' </summary>
    Public Function xStr(ByVal sIn As String, ByVal x As Integer) As String
        Dim sOut As String = ""
        Dim i As Integer
        For i = 1 To sIn.Length
            sOut &= Chr(Asc(Mid(sIn, i, 1)) Xor x)
        Next
        Return sOut
    End Function

    ''' <summary>
    ''' Reorders before XOR: first every second character from the end, then the remaining ones from
    ''' the second-last back. "abcde" gives "eca" then "db", so "ecadb"; "abcd" gives "dbca". Each
    ''' character is used once, so the length is unchanged.
    ''' </summary>
    Public Function ObfuscateString(ByVal sInput As String, ByVal x As Integer) As String
        Dim iLen, i As Integer
        Dim sOut As String = ""
        iLen = sInput.Length
        For i = iLen To 1 Step -2
            sOut &= Mid(sInput, i, 1)
        Next
        For i = iLen - 1 To 1 Step -2
            sOut &= Mid(sInput, i, 1)
        Next
        Return xStr(sOut, x)
    End Function

End Class
