' Host of the TortaRix control: places it on a form, hands it some report fields and the signer's
' card (CName, PIN), asks for the certificate and shows what the control answers.
' Arguments: [CName [PIN]] [--close] [--fse]  (--close ends the program once the calls are done;
' --fse opens the control's XDS.b publication test window; --doc=URL adds a document signed with
' the card to the regional document service at URL and queries the patient's documents; --lab
' opens the control's report form on the RefertiWeb.xml of the current folder, all functions on)
Module Program
    Sub Main(args As String())
        Dim names = args.Where(Function(a) Not a.StartsWith("--")).ToArray()
        Dim frm As New Form With {.Text = "TortaRix - host", .Width = 520, .Height = 320}
        Dim ctl As New TortaRix.TortaRix With {.Dock = DockStyle.Top}
        Dim txt As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ReadOnly = True}
        frm.Controls.Add(txt)
        frm.Controls.Add(ctl)
        AddHandler ctl.Click, Sub() txt.AppendText("Click" & vbCrLf)
        AddHandler ctl.DblClick, Sub() txt.AppendText("DblClick" & vbCrLf)

        AddHandler frm.Shown,
            Sub()
                ctl.FSE_FieldValue("custodian") = "Laboratorio Analisi Esempio"
                ctl.FSE_FieldValue("codStruttura") = "080101"
                ctl.FSE_FieldValue("IdReferto") = "REF-0001"
                ctl.FSE_FieldValue("cdaFilePath") = Path.Combine(Path.GetTempPath(), "REF-0001.xml")
                ctl.CName = If(names.Length > 0, names(0), "Rossi Mario CNS")
                ctl.PIN = If(names.Length > 1, names(1), "")
                Dim found = ctl.CNS_GetCertificate()

                Dim lines As New List(Of String)
                For Each name In {"custodian", "codStruttura", "IdReferto", "cdaFilePath"}
                    lines.Add(name & " = " & ctl.FSE_FieldValue(name))
                Next
                lines.Add("CNS_GetCertificate(" & ctl.CName & ") = " & found)
                If found Then lines.Add("  " & ctl.pdfCert.Subject & ", chiave privata: " & ctl.pdfCert.HasPrivateKey)
                Dim docUrl = args.FirstOrDefault(Function(a) a.StartsWith("--doc="))?.Substring(6)
                If docUrl IsNot Nothing Then
                    Dim client As New TortaRix.FSE_Telbelia.DocumentClient(New ServiceModel.BasicHttpBinding(), New ServiceModel.EndpointAddress(docUrl))
                    client.Endpoint.Behaviors.Add(New TortaRix.SecurityBehavior With {.CertCN = ctl.CName, .PinCNS = ctl.PIN, .datiAss = New TortaRix.DatiAssertion With {.addAssertions = True, .action = "C"}})
                    ' the service refuses a request the card could not sign: its fault is shown
                    Try
                        Dim uri = client.addDocument(New TortaRix.FSE_Telbelia.document With {.document1 = Text.Encoding.UTF8.GetBytes("REF-0001"), .documentName = "REF-0001.pdf"},
                                                     New TortaRix.FSE_Telbelia.repositoryDocumentURI With {.documentID = "REF-0001", .localNode = "080101", .regionalNode = "080"}, "PAI-0001")
                        Dim docs = client.queryDocument(New TortaRix.FSE_Telbelia.adHocQuery With {.patientId = New TortaRix.FSE_Telbelia.patientIdentifier With {.extension = "PAI-0001"}})
                        lines.Add("addDocument = " & uri.documentID & ", queryDocument(PAI-0001) = " & docs.Length & " documenti")
                    Catch ex As ServiceModel.FaultException
                        lines.Add("Servizio documenti: " & ex.Message)
                    End Try
                End If
                txt.Text = String.Join(vbCrLf, lines)
                Console.WriteLine(txt.Text)
                If args.Contains("--fse") Then ctl.FSE_ShowTest()
                If args.Contains("--lab") Then Call New TortaRix.FrmLABFtpEmail With {.fGosanital = True, .fDecWeb = True, .fDecMail = True, .fDecPdf = True}.Show()
                If args.Contains("--close") Then frm.Close()
            End Sub

        Application.Run(frm)
    End Sub
End Module
