Imports System.Drawing.Printing
Imports System.IO
Imports System.Net
Imports System.Text
Imports Dillo.Sms
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports System.ComponentModel
Imports System.Net.Mail

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column index that SortByColumn compares on. cbxSelect_SelectedIndexChanged sets it just
    ''' before it sorts lstSMS.
    ''' </summary>
    Private SortIndex% '    Creo una variabile intera 


    ''' <summary>
    ''' Turns plaintext into Base64 TripleDES ciphertext. DecryptData uses the same key, IV and text
    ''' encoding, so the two functions round-trip. The provider's default cipher mode and padding
    ''' apply to both.
    ''' </summary>
    Public Function EncryptData(ByVal plaintext As String) As String

        ' Dichiaro un oggetto TripleDESCryptoServiceProvider chiamato tdes
        Dim tdes As System.Security.Cryptography.TripleDESCryptoServiceProvider = New System.Security.Cryptography.TripleDESCryptoServiceProvider

        tdes.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("QGGNOO-6:,,:MMFMF3,2+6<;", 127))
        tdes.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("MFMFGNOO", 127))

        'Converto il testo in byte
        Dim msgBytes() As Byte

        ' Unicode here is UTF-16, two bytes per character. DecryptData must decode with the same
        ' encoding or the text comes back garbled.
        msgBytes = System.Text.Encoding.Unicode.GetBytes(plaintext)

        Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
        Dim enc As System.Security.Cryptography.CryptoStream = _
            New System.Security.Cryptography.CryptoStream(ms, _
            tdes.CreateEncryptor(), _
            System.Security.Cryptography.CryptoStreamMode.Write)

        enc.Write(msgBytes, 0, msgBytes.Length)
        ' FlushFinalBlock writes the last padded block into ms. Without it, ms.ToArray would lack
        ' the final block and decryption would fail.
        enc.FlushFinalBlock()
        ' Base64 lets the binary ciphertext be stored or passed as ordinary text.
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    ''' <summary>
    ''' Inverse of EncryptData: Base64 text, then TripleDES decryption, then UTF-16 text.
    ''' </summary>
    Public Function DecryptData(ByVal encryptedText As String) As String
        Dim tdes As System.Security.Cryptography.TripleDESCryptoServiceProvider = New System.Security.Cryptography.TripleDESCryptoServiceProvider

        tdes.Key = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("QGGNOO-6:,,:MMFMF3,2+6<;", 127))
        tdes.IV = System.Text.ASCIIEncoding.ASCII.GetBytes(UnObfuscateString("MFMFGNOO", 127))

        Dim msgBytes() As Byte

        ' Any failure returns the empty string, so callers cannot tell it from an empty plaintext.
        ' Failures include a non-Base64 input, a wrong length or a bad padding.
        Try
            msgBytes = System.Convert.FromBase64String(encryptedText)

            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
            Dim dec As System.Security.Cryptography.CryptoStream = _
                New System.Security.Cryptography.CryptoStream(ms, _
                tdes.CreateDecryptor(), _
                System.Security.Cryptography.CryptoStreamMode.Write)

            dec.Write(msgBytes, 0, msgBytes.Length)
            dec.FlushFinalBlock()
            ' The UTF-16 decoding matches the encoding EncryptData used.
            Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' XORs each character code with x. Applying it twice with the same x gives back the input, so
    ''' one function serves both directions. Example with x = 127: "A" (65) becomes 62 and 62
    ''' becomes 65 again.
    ''' </summary>
    Function xStr(sIn As String, x As Integer) As String
        ' Questa funzione viene chiamata in 2 differenti modalita
        ' per codificare ed decodificare la Stringa sIn passata
        ' Lo E-x-OR produce risultati uguali ma INVERSI x Codifica/Decodifica
        ' a.
        ' si esegue lo E-x-OR di ogni Carattere con la chiave x
        ' il codice ASCII

        Dim ix As Integer
        Dim ret$
        ret = ""
        For ix = 1 To sIn.Length()
            ' Asc and Chr work on the character code. Each XORed character is appended in order,
            ' so the length is unchanged.
            ret = ret & Chr(Asc(Mid(sIn, ix, 1)) Xor x)
        Next
        ' c.
        ' il Ciclo For..Next esegue lo E-x-OR di tutti gli n Caratteri della Stringa
        ' con la chiave x e concatena in ret il risultato
        xStr = ret
    End Function

    ''' <summary>
    ''' Reorders the characters, then XORs them with x. It first takes the characters from the last
    ''' position back by steps of two, then the ones from the second-to-last back by two. Example
    ''' "ABCDE": the first loop gives "ECA", the second "DB", so "ECADB" is what gets XORed. An
    ''' empty input skips both loops and returns "".
    ''' </summary>
    Function ObfuscateString(sInput As String, x As Integer) As String
        Dim ix As Integer
        Dim jx As Integer
        Dim tmpS$, rv$

        'i caratteri pari
        rv = ""
        tmpS = ""
        jx = sInput.Length
        ix = jx
        Do While ix >= 1
            tmpS = tmpS & Mid(sInput, ix, 1)
            ix = ix + -2
        Loop
        'i caratteri dispari
        ix = jx - 1
        Do While ix >= 1
            tmpS = tmpS & Mid(sInput, ix, 1)
            ix = ix + -2
        Loop

        'Codifico la stringa
        rv = xStr(tmpS, x)
        'risultato
        ObfuscateString = rv

    End Function

    Function UnObfuscateString(sInput As String, x As Integer) As String
        Dim ix As Integer
        Dim jx As Integer
        Dim hx As Integer
        Dim rx As Integer
        Dim tmpS$, rv$, xP$

        'i caratteri pari

        '--- Codifico la stringa
        xP = xStr(sInput, x)

        rv = ""
        tmpS = ""

        jx = xP.Length
        ' rx is the length's parity and hx its half. The first hx + rx positions hold the group
        ' taken from the end of the original.
        rx = jx Mod 2
        hx = jx \ 2

        ' Walking the first group backwards rebuilds the original from its start. Each step emits
        ' one character from each group.
        For ix = hx + rx To 1 Step -1
            ' For even lengths the partner from the second group comes first. "DBCA" (hx 2) gives
            ' "A","B" at ix 2, then "C","D" at ix 1, so "ABCD".
            If rx = 0 Then tmpS = tmpS & Mid(xP, ix + hx, 1)
            tmpS = tmpS & Mid(xP, ix, 1)
            ' For odd lengths the first group is one longer, so its last step (ix 1) has no
            ' partner from the second group.
            If rx = 1 And ix <> 1 Then tmpS = tmpS & Mid(xP, ix + hx, 1)
        Next

        'Restituisco la stringa
        UnObfuscateString = tmpS

    End Function

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ' Opens the manual, a PDF named after the product in the startup folder.
        OpenWithReader(IO.Path.Combine(Application.StartupPath, Application.ProductName & ".pdf"))
    End Sub

    ''' <summary>
    ''' Requires fDecPdf. Counts the checked rows and asks for confirmation before AddFilesPassword
    ''' runs.
    ''' </summary>
    Private Sub CmdPassword_Click(sender As Object, e As EventArgs) Handles CmdPassword.Click
        Dim n% = 0
        If Not fDecPdf Then
            MsgBox("Funzione non abilitata ... contattare Contoso Software!")
            Exit Sub
        End If
        For Each lstitem As ListViewItem In LstPDF.Items
            If lstitem.Checked Then n += 1
        Next
        If n = 0 Then
            MsgBox("Selezionare i files da proteggere con Password ... ")
            Exit Sub
        End If

        '    Richiedo la conferma
        If MsgBox("Attenzione!! Chiudere eventuali documenti se aperti con altre applicazioni  ..." & vbNewLine &
                  "Confermare assegnazione automatica Password per " & n & " file(s) selezionati?",
                  vbYesNo) = vbNo Then Exit Sub
        ' Only the checked count is shown in the prompt. AddFilesPassword receives the whole list.
        AddFilesPassword(LstPDF, True)
    End Sub

    Private Sub btnFolder_Click(sender As Object, e As EventArgs) Handles btnFolder.Click
        Dim FileDial As OpenFileDialog
        ' Any error while building or showing the dialog is passed over.
        On Error Resume Next
        FileDial = New OpenFileDialog With {.Multiselect = True}
        FileDial.InitialDirectory = PdfPath

        FileDial.ShowDialog()
    End Sub

    ''' <summary>
    ''' Copies each checked file whose column 5 holds exactly two characters. The copy's name has
    ''' "_XX_" replaced by "__". Example: column 5 "AB" and file "x_AB_y.pdf" give "x__y.pdf".
    ''' </summary>
    Private Sub DuplicaMenuItem_Click(sender As Object, e As EventArgs) Handles DuplicaMenuItem.Click
        Dim n%, ris%
        For Each lstitem As ListViewItem In LstPDF.Items
            If lstitem.Checked Then n += 1
        Next
        If n = 0 Then
            MsgBox("Selezionare i files da firmare ... ")
            Exit Sub
        End If
        ris = MsgBox("Confermare la duplicazione dei referti destinati alle Strutture Convenzionate per i rispettivi pazienti?", MsgBoxStyle.YesNo)
        If ris = MsgBoxResult.No Then Exit Sub

        Dim newName, oldName As String
        For Each lstitem As ListViewItem In LstPDF.Items
            If lstitem.Checked And (lstitem.SubItems(5).Text.Length = 2) Then
                ' The path joins txtPdfPath.Text and the column-9 file name with no separator
                ' added. Replace works on this whole path, folder included.
                oldName = txtPdfPath.Text & lstitem.SubItems(9).Text
                newName = oldName.Replace("_" & lstitem.SubItems(5).Text & "_", "__")
                'Copy!
                Try
                    ' A failed copy shows its message and the loop goes on with the next file.
                    FileCopy(oldName, newName)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
        Next

        ' Reloads the list so the new copies appear.
        btnLoadPdf.PerformClick()

    End Sub
    ''' <summary>
    ''' Requires fDecMail. For each checked row, Yes marks the phone number in column 7 for SMS by
    ''' prefixing "§", and No removes the mark. Both renames the file and updates columns 7 and 9 to
    ''' match. Cancel stops before any change.
    ''' </summary>
    Private Sub cmdSms_Click(sender As Object, e As EventArgs) Handles cmdSms.Click
        Dim n%, ris%
        If Not fDecMail Then
            MsgBox("Funzione non abilitata ... contattare Contoso Software!")
            Exit Sub
        End If
        For Each lstitem As ListViewItem In LstPDF.Items
            If lstitem.Checked Then n += 1
        Next
        If n = 0 Then
            MsgBox("Selezionare i files da contrassegnare per l'invio di SMS ... ")
            Exit Sub
        End If
        ris = MsgBox("Scegliere SI per Contrassegnare l'invio SMS, NO per Non contrassegnare l'invio di SMS", MsgBoxStyle.YesNoCancel)
        If ris = MsgBoxResult.Cancel Then Exit Sub

        Dim newName, newTel As String
        For Each lstitem As ListViewItem In LstPDF.Items
            ' Only rows with at least nine characters in column 7 and an empty column 5 are
            ' touched.
            If lstitem.Checked And (lstitem.SubItems(7).Text.Length >= 9) And lstitem.SubItems(5).Text = "" Then
                ' Yes acts only on unmarked numbers starting with "3". Example: "3331234567"
                ' becomes "§3331234567", and a file name containing it is renamed to match.
                If ris = vbYes And (lstitem.SubItems(7).Text.Substring(0, 1) <> "§") And (lstitem.SubItems(7).Text.Substring(0, 1) = "3") Then
                    newTel = "§" & lstitem.SubItems(7).Text
                    ' Replace changes every occurrence of the number in the file name.
                    newName = lstitem.SubItems(9).Text.Replace(lstitem.SubItems(7).Text, newTel)
                    'Rename!
                    Rename(txtPdfPath.Text & "\" & lstitem.SubItems(9).Text, txtPdfPath.Text & "\" & newName)
                    ' Updating the row keeps the next run's checks in step with the file on disk.
                    lstitem.SubItems(7).Text = newTel
                    lstitem.SubItems(9).Text = newName
                ElseIf ris = vbNo And (lstitem.SubItems(7).Text.Substring(0, 1) = "§") And (lstitem.SubItems(7).Text.Substring(1, 1) = "3") Then
                    newTel = lstitem.SubItems(7).Text.Substring(1, lstitem.SubItems(7).Text.Length - 1)
                    newName = lstitem.SubItems(9).Text.Replace(lstitem.SubItems(7).Text, newTel)
                    'Rename!
                    Rename(txtPdfPath.Text & "\" & lstitem.SubItems(9).Text, txtPdfPath.Text & "\" & newName)
                    lstitem.SubItems(7).Text = newTel
                    lstitem.SubItems(9).Text = newName
                End If
            End If
        Next
        ' Refreshes the button caption with the credit HowManySMS reports.
        cmdSms.Text = "SMS (" & HowManySMS() & ")"
        FrmWaitMsg.Hide()
        MsgBox("Processo terminato.")
    End Sub
    ''' <summary>
    ''' Sends one SMS through the provider chosen by smsService. Service 1 logs in and posts through
    ''' sendSMS. Any other value posts a JSON request to service 0's API.
    ''' </summary>
    Public Function SMSSend(numTel As String, smsMsg As String) As SMSSent
        Dim result As SMSSent
        If smsService = 1 Then
            Dim myAuth = authenticate(smsUsername, smsPassword)
            Dim sndSms As New SendSMS With {
                .message = smsMsg,
                .message_type = MESSAGE_HIGH_QUALITY,
                .recipient = {numTel}
            }
            result = sendSMS(myAuth, sndSms)
            ' The callers read the message id from order_id as JSON, the shape service 0 answers.
            result.order_id = New JObject(New JProperty("id", result.order_id)).ToString()
            Return result
        Else
            ' numTel needs at least three characters for Substring. "3331234567" becomes
            ' "+393331234567", and a number already starting "+39" is kept.
            Dim numTel1 As String = IIf(numTel.Substring(0, 3) <> "+39", "+39" & numTel, numTel)
            ' Enables TLS 1.2, 1.1 and 1.0 for the whole process before the HTTPS call.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
            Dim payload As New JObject(New JProperty("SmsSender", smsSender), New JProperty("Message", smsMsg), New JProperty("TelephoneNumber", numTel1))
            ' MessagePayload is a compact JSON string nested as a string value inside the outer
            ' object, not as a child object.
            Dim requestJson As String = New JObject(New JProperty("SendActionType", "Sms"), New JProperty("MessagePayload", payload.ToString(Formatting.None))).ToString()

            Using client As WebClient = New WebClient()
                Dim response As String
                Try
                    client.Encoding = Encoding.UTF8
                    client.Headers.Add("CustomerCode", smsUsername)
                    client.Headers.Add("ApiKey", smsPassword)
                    client.Headers.Set(HttpRequestHeader.ContentType, "application/json")
                    ' The raw reply body becomes order_id, and result is "OK" whenever the POST
                    ' does not throw.
                    response = client.UploadString(DilloUrl() & "sendaction", "POST", requestJson)
                    Return New SMSSent With {
                        .result = "OK",
                        .order_id = response
                    }
                Catch ex As WebException
                    ' With no reply (no network, a timeout) there is no status.
                    Dim statusCode As HttpStatusCode? = (CType(ex.Response, HttpWebResponse))?.StatusCode
                    Dim serverResponse As String = ReplyText(ex)
                    ' An HTTP or network error gives result "Error" with an empty order_id.
                    Return New SMSSent With {
                        .result = "Error",
                        .order_id = ""
                    }
                End Try
            End Using

        End If
    End Function
    ''' <summary>
    ''' Logs in to service 1 and returns the reply split on ";". Item 0 is sent as user_key and item
    ''' 1 as Session_key by sendSMS and HowManySMS. It also sets the shared BASEURL those two use,
    ''' so it must run before them. On a WebException it shows a message and returns Nothing.
    ''' </summary>
    Private Shared Function authenticate(ByVal username As String, ByVal password As String) As String()
        Dim session As String()

        session = Nothing
        ' The API address depends on whether the username starts with "Sms". IIf evaluates both
        ' SmsUrl calls, and the username needs at least three characters.
        BASEURL = IIf(username.Substring(0, 3) = "Sms", SmsUrl("ArubaSmsUrl", "https://adminsms.aruba.it/API/v1.0/REST/"), SmsUrl("ArubaBusinessSmsUrl", "https://sms.arubabusiness.it/API/v1.0/REST/"))
        Using webClient = New WebClient()
            Dim result As String
            Try
                ' EscapeDataString keeps characters such as "&" or "=" in the credentials from
                ' splitting the query string.
                result = webClient.DownloadString(BASEURL & "login?username=" + Uri.EscapeDataString(username) & "&password=" & Uri.EscapeDataString(password))
                session = result.Split(";")
            Catch we As WebException
                MsgBox("Errore su autenticazione SMS")
            End Try
        End Using
        Return session

    End Function
    ' A provider's API address: the appSettings key of the program's .config, else today's URL.
    Friend Shared Function SmsUrl(key As String, url As String) As String
        ' If returns url only when the key is absent (Nothing).
        Return If(System.Configuration.ConfigurationManager.AppSettings(key), url)
    End Function

    ' The body of a provider's error reply; with no reply (no network, a timeout), the error itself.
    Friend Shared Function ReplyText(ex As WebException) As String
        If ex.Response Is Nothing Then Return ex.Message
        ' Using disposes both the reader and the error response.
        Using response = ex.Response, reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    ' The address of service 0's API (appSettings key DilloApiUrl).
    Friend Shared Function DilloUrl() As String
        ' The callers append paths such as "sendaction" directly, so a configured value needs its
        ' trailing slash.
        Return SmsUrl("DilloApiUrl", "https://api.dillo.cloud/api/")
    End Function
    ''' <summary>
    ''' Posts the SendSMS fields, serialized by Json.NET under their own names, and reads the reply
    ''' as SMSSent.
    ''' </summary>
    Private Shared Function sendSMS(ByVal auth As String(), ByVal sndSMS As SendSMS) As SMSSent
        Using webClient = New WebClient()
            Try
                webClient.Encoding = Encoding.UTF8
                webClient.Headers.Set(HttpRequestHeader.ContentType, "application/json")
                webClient.Headers.Add("user_key", auth(0))
                webClient.Headers.Add("Session_key", auth(1))
                Dim jsonData = JsonConvert.SerializeObject(sndSMS)
                Dim json = webClient.UploadString(BASEURL & "sms", "POST", jsonData)
                Return JsonConvert.DeserializeObject(Of SMSSent)(json)
            Catch ex As Exception
                ' Any failure yields a fixed SMSSent carrying an error text and zero counts.
                ' Json.NET accepts the single quotes and skips the internal_order_id key, which
                ' has no matching member.
                Return JsonConvert.DeserializeObject(Of SMSSent)("{'result':'Testo SMS non valido!','order_id':'','total_sent':0,'remaining_credits':0,'internal_order_id':''}")
            End Try

        End Using
    End Function
    ''' <summary>
    ''' Returns the remaining SMS credit as text for the cmdSms caption.
    ''' </summary>
    Public Function HowManySMS() As String
        If smsService = 1 Then

            Dim myAuth = authenticate(smsUsername, smsPassword)
            If myAuth IsNot Nothing Then
                Using myClient As New WebClient
                    Try
                        Dim qty As String
                        myClient.Encoding = Encoding.UTF8
                        myClient.Headers.Set(HttpRequestHeader.ContentType, "application/json")
                        myClient.Headers.Add("user_key", myAuth(0))
                        myClient.Headers.Add("Session_key", myAuth(1))
                        Dim result As String = myClient.DownloadString(BASEURL & "status")
                        ' The offset 10 skips the eight letters of quantity plus its closing quote
                        ' and colon. The six characters taken must contain the "}". Example:
                        ' ...quantity":250} gives "250}.." and then "250".
                        qty = result.Substring(result.IndexOf("quantity") + 10, 6)
                        qty = qty.Substring(0, qty.IndexOf("}"))
                        Return qty
                    Catch wexc As WebException
                        Dim statusCode As HttpStatusCode? = (CType(wexc.Response, HttpWebResponse))?.StatusCode
                        MsgBox("Errore SMS Query: " & ReplyText(wexc))
                    End Try
                End Using

            End If
            ' Reached when the login returned Nothing or the query failed.
            Return ""

        Else

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls

            Using client As WebClient = New WebClient()
                Try
                    Dim response As String
                    client.Encoding = Encoding.UTF8
                    client.Headers.Add("CustomerCode", smsUsername)
                    client.Headers.Add("ApiKey", smsPassword)
                    client.Headers.Set(HttpRequestHeader.ContentType, "application/json")
                    response = client.DownloadString(DilloUrl() & "customercredit")
                    ' A credit of "150.0" is shown as "150".
                    Return If(response.EndsWith(".0"), response.Substring(0, response.Length - 2), response)
                Catch wexc As WebException
                    Dim statusCode As HttpStatusCode? = (CType(wexc.Response, HttpWebResponse))?.StatusCode
                    MsgBox("Errore SMS Query: " & ReplyText(wexc))
                End Try
            End Using

        End If
    End Function

    Private Sub btnLog_Click(sender As Object, e As EventArgs) Handles btnLog.Click
        ' The log path is under the current directory: SMSLog, the year, then SMSLogMM-DD.csv.
        ' Format with "00" pads month 3 to "03".
        Dim smsLog = CurDir() & "\SMSLog\" & DataLog.Value.Year.ToString & "\SMSLog" & Format(DataLog.Value.Month, "00") & "-" & Format(DataLog.Value.Day, "00") & ".csv"
        If My.Computer.FileSystem.FileExists(smsLog) Then
            ' The view is cleared only when a log exists. A missing file leaves the previous rows.
            lstSMS.Items.Clear()
            Dim smsLines As List(Of String) = IO.File.ReadAllLines(smsLog).ToList
            Dim smsFields As String()
            Dim lvItem As ListViewItem
            For z As Integer = 0 To smsLines.Count - 1
                ' Each line splits on ";". Field 0 is the item text and name, and later fields
                ' become subitems in order. Field 7 is therefore the SubItems(7) that
                ' lstSMS_DoubleClick reads as the SMS id.
                smsFields = smsLines(z).Split(";")
                lvItem = New ListViewItem(smsFields(0))
                lvItem.Name = smsFields(0)
                For subs = 1 To smsFields.Count - 1
                    lvItem.SubItems.Add(smsFields(subs))
                Next
                lstSMS.Items.Add(lvItem)
            Next
        Else
            MsgBox("Nessun SMS inviato per la data indicata!")
        End If
    End Sub

    Private Function SortByColumn(x As ListViewItem, y As ListViewItem) As Integer
        ' Compares subitem text, so numbers and dates sort as strings ("10" before "9"). A
        ' SortIndex beyond a row's subitems throws.
        Return x.SubItems(SortIndex).Text.CompareTo(y.SubItems(SortIndex).Text)
    End Function

    ''' <summary>
    ''' The combo's index is used directly as the column index.
    ''' </summary>
    Private Sub cbxSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbxSelect.SelectedIndexChanged
        Dim sortList As New List(Of ListViewItem)
        SortIndex = cbxSelect.SelectedIndex
        ' The items are copied out, sorted and re-added, because the list view itself is not
        ' sorted here. List.Sort is not stable, so rows with equal keys may change order.
        For Each item In lstSMS.Items
            sortList.Add(item)
        Next
        sortList.Sort(AddressOf SortByColumn)
        lstSMS.Items.Clear()
        lstSMS.Items.AddRange(sortList.ToArray)
    End Sub

    Private Sub btnQuery_Click(sender As Object, e As EventArgs) Handles btnQuery.Click
        If lstSMS.SelectedItems.Count > 0 Then
            ' Reuses the double-click query for the selected row, then returns focus to the list.
            lstSMS_DoubleClick(sender, e)
            lstSMS.Focus()
        Else
            MsgBox("Selezionare un elemento (o eseguire doppio click)!")
        End If
    End Sub

    ''' <summary>
    ''' Asks service 0 for the delivery status of one sent SMS. It returns ParseJson's summary, or
    ''' "Errore: " with the reply text on an HTTP or network error.
    ''' </summary>
    Function SMSStatus(smsId As String) As String
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls
        With FrmSettings
            Using client As WebClient = New WebClient()
                Try
                    Dim response As String
                    client.Encoding = Encoding.UTF8
                    client.Headers.Add("CustomerCode", smsUsername)
                    client.Headers.Add("ApiKey", smsPassword)
                    client.Headers.Set(HttpRequestHeader.ContentType, "application/x-www-form-urlencoded")
                    response = client.DownloadString(DilloUrl() & "sendaction/sms/" & smsId)
                    Return ParseJson(response)
                Catch wexc As WebException
                    Dim statusCode As HttpStatusCode? = (CType(wexc.Response, HttpWebResponse))?.StatusCode
                    Return "Errore: " & ReplyText(wexc)
                End Try
            End Using
        End With
    End Function
    ''' <summary>
    ''' Builds a readable summary from the status object, taking code and description from
    ''' primaryStatus. Only when the primary code is "200" does it add secondaryStatus. The whole
    ''' JSON is appended at the end.
    ''' </summary>
    Private Function ParseJson(json) As String
        'Jsons are series of key value pairs.
        'sample json {key: value, key: value...}
        'Tags are always in a key-value pair format
        'values without tags CANNOT be extracted easily from the structure,
        'so make sure you know the tags prior to extracting the values.
        'Basically Json is a list of tags that holds data.
        'Getting the "values" is what this code does.
        'Tags are like bins, they contain stuff.
        Dim jsonObject = JObject.Parse(json)
        'tags are specified as strings [("tag")]
        'Dont specify a tag and it will error; for example, you cant do
        'jsonobject[("")]
        Dim errorTag As String = jsonObject("status")("statusCode")
        ' The JToken values convert to String implicitly.
        Dim primaryCode As String = jsonObject("status")("primaryStatus")("code")
        Dim primDescription As String = jsonObject("status")("primaryStatus")("description")
        Dim statusText As String = "Primary Status: " + primaryCode.ToString + " (" + primDescription.ToString + ")" + vbCrLf
        If primaryCode.ToString = "200" Then
            Dim secondaryCode As String = jsonObject("status")("secondaryStatus")("code")
            Dim secondaryDescription As String = jsonObject("status")("secondaryStatus")("description")
            statusText = statusText + "Secondary Status: " + secondaryCode.ToString + " (" + secondaryDescription + ")" + vbCrLf
        End If
        statusText = statusText + "Json Status:" + jsonObject.ToString

        Return statusText
    End Function

    Private Sub lstSMS_DoubleClick(sender As Object, e As EventArgs) Handles lstSMS.DoubleClick
        ' Column 7 of the selected row holds the id taken from the log's field 7. btnQuery checks
        ' for a selection before calling here.
        Dim smsId As String = lstSMS.SelectedItems(0).SubItems(7).Text
        MsgBox(SMSStatus(smsId))
    End Sub
End Class

''' <summary>
''' Request body for service 1's send call. Json.NET writes each public field under its own name, so
''' recipient becomes a JSON array and unset fields go out as null.
''' </summary>
Public Class SendSMS
    Public message As String
    Public message_type As String
    Public sender As String
    Public scheduled_delivery_time As DateTime?
    Public recipient As String()
    Public returnCredits As Boolean = False
End Class

''' <summary>
''' Send outcome. For service 1 it is read from the reply. For service 0, SMSSend fills it, with
''' order_id holding the raw reply.
''' </summary>
Public Class SMSSent
    Public result As String
    Public order_id As String
    Public total_sent As Integer
    Public remaining_credits As Integer
End Class
Class SmsValues
    Private DataOra As Date
    Private NumAcc As String
    Private DatAcc As String
    Private CodiceFiscale As String
    Private Cognome As String
    Private Nome As String
    Private Telefono As Decimal
    Private smsId As String
    ''' <summary>
    ''' Splits a log line on ";" and reads fields 0 to 6. Field 0 goes through Convert.ToDateTime
    ''' under the current culture. A line with fewer than seven fields throws.
    ''' </summary>
    Public Shared Function FromCsv(ByVal csvLine As String) As SmsValues
        Dim values As String() = csvLine.Split(New Char() {";"})
        Dim smsResult As SmsValues = New SmsValues
        smsResult.DataOra = Convert.ToDateTime(values(0))
        smsResult.NumAcc = values(1)
        smsResult.DatAcc = values(2)
        smsResult.CodiceFiscale = values(3)
        smsResult.Cognome = values(4)
        smsResult.Nome = values(5)
        smsResult.smsId = values(6)
        Return smsResult
    End Function

End Class
