Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports iTextSharp.text
Imports iTextSharp.text.pdf

' Starts, once per test run, the servers the tests talk to on 127.0.0.1: Debian's pyftpdlib (FTP),
' aiosmtpd (SMTP, each message stored in a Maildir) and the stand-in services of stubs/Services.
' Each is stopped when the test process ends. Also what both test projects share: the reader stand-in,
' the answers to modal windows, clicks and waits on the form's thread, report PDFs and the signer's card.
Friend Module LocalServers
    Public Const FtpPort As Integer = 2121, SmtpPort As Integer = 2525, ServicesPort As Integer = 8090
    Public Const FtpUser As String = "referti", FtpPassword As String = "ftp-pw"
    Public ReadOnly FtpRoot As String = Path.Combine(Path.GetTempPath(), "referti-ftp")
    Public ReadOnly MailDir As String = Path.Combine(Path.GetTempPath(), "referti-mail")
    Private ReadOnly Started As New Dictionary(Of Integer, Process)

    Public Sub EnsureFtp()
        Directory.CreateDirectory(FtpRoot)
        Start(FtpPort, "/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {FtpPort} -w -d {FtpRoot} -u {FtpUser} -P {FtpPassword}")
    End Sub

    Public Sub EnsureSmtp()
        Start(SmtpPort, "/usr/bin/python3", $"-m aiosmtpd -n -l 127.0.0.1:{SmtpPort} -c aiosmtpd.handlers.Mailbox {MailDir}")
    End Sub

    Public Sub EnsureServices()
        Dim exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/Services/bin/Debug/net48/Services.exe"))
        Start(ServicesPort, "mono", $"""{exe}"" {ServicesPort}")
    End Sub

    ' The messages the SMTP server received, as raw text.
    Public Function ReceivedMails() As List(Of String)
        Dim dir = Path.Combine(MailDir, "new")
        Return If(Directory.Exists(dir), Directory.GetFiles(dir).Select(Function(f) File.ReadAllText(f)).ToList(), New List(Of String))
    End Function

    Private Sub Start(port As Integer, exe As String, args As String)
        SyncLock Started
            If Started.ContainsKey(port) OrElse Listening(port) Then Return
            ' The server is stopped by a watcher once the test process is gone.
            Started(port) = AtExit($"{exe} {args.Replace("""", "\""")} >/dev/null 2>&1 & s=$!;", "kill $s")
            Dim deadline = DateTime.Now.AddSeconds(20)
            Do Until Listening(port) OrElse DateTime.Now > deadline
                Threading.Thread.Sleep(200)
            Loop
        End SyncLock
    End Sub

    ' A shell that runs the commands first, then waits for the test process to end and runs last.
    Private Function AtExit(first As String, last As String) As Process
        Return Process.Start(New ProcessStartInfo("bash", $"-c ""{first} while kill -0 {Process.GetCurrentProcess().Id} 2>/dev/null; do sleep 1; done; {last}""") With {.UseShellExecute = False})
    End Function

    Private Function Listening(port As Integer) As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function
    ' The system's PDF reader is a host program: a script put first on PATH notes the file it is
    ' handed. Gives back that file, or Nothing when nothing was handed within 10 seconds.
    Public Function OpenedByReader(dir As String, open As Action) As String
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        File.WriteAllText(dir & "xdg-open", "#!/bin/sh" & vbLf & "echo ""$1"" > " & dir & "opened.txt" & vbLf)
        Process.Start("chmod", "+x " & dir & "xdg-open").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", dir & ":" & oldPath)
        Try
            open()
            Dim deadline = DateTime.Now.AddSeconds(10)
            Do Until File.Exists(dir & "opened.txt") OrElse DateTime.Now > deadline
                Threading.Thread.Sleep(100)
            Loop
            Return If(File.Exists(dir & "opened.txt"), File.ReadAllText(dir & "opened.txt").Trim(), Nothing)
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Function

    ' Runs action while a timer answers, in turn, the modal windows it opens, and gives back what each
    ' said: a message box its text, an input box its prompt, any other window its type's name. An
    ' answer is the text of the button to press, the text to type into the input box or the file
    ' dialog's name box before OK / Open, or an Action(Of Form) (posted, so that the timer answers
    ' the windows it opens); with no answer left the window is closed.
    Public Function Answer(action As Action, ParamArray answers() As Object) As List(Of String)
        Const Hidden = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim shown As New List(Of String), seen As New HashSet(Of Form)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible AndAlso seen.Add(x)).ToList()
                        Dim msg = f.GetType().GetField("msgbox_text", Hidden)
                        ' Mono's InputBox is a plain Form
                        shown.Add(If(msg IsNot Nothing, CStr(msg.GetValue(f)), If(f.GetType() Is GetType(Form), f.Controls.OfType(Of Label).First().Text, f.GetType().Name)))
                        Dim a = If(shown.Count <= answers.Length, answers(shown.Count - 1), Nothing)
                        Dim buttons = f.Controls.OfType(Of Button)()
                        If a Is Nothing Then
                            f.Close()
                        ElseIf TypeOf a Is Action(Of Form) Then
                            f.BeginInvoke(New MethodInvoker(Sub()
                                                                CType(a, Action(Of Form))(f)
                                                                seen.Remove(f) ' a dialog object may be shown again
                                                            End Sub))
                        ElseIf buttons.Any(Function(b) b.Text = CStr(a)) Then
                            buttons.First(Function(b) b.Text = CStr(a)).PerformClick()
                        Else
                            Dim owner = f.GetType().GetField("owner", Hidden)?.GetValue(f)
                            Dim box As Control = If(owner Is Nothing, f.Controls.OfType(Of TextBox).First(), GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(owner))
                            box.Text = CStr(a)
                            buttons.First(Function(b) b.Text = "OK" OrElse b.Text = "Open").PerformClick()
                        End If
                    Next
                End Sub
            t.Start()
            action()
        End Using
        Return shown
    End Function

    ' The user's click (or double click: "OnDoubleClick") on a control without a PerformClick, also
    ' on one the form keeps hidden.
    Public Sub Click(ctl As Control, Optional onEvent As String = "OnClick")
        GetType(Control).GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {EventArgs.Empty})
    End Sub

    ' Lets the form's thread run until done() holds, for 20 seconds at most.
    Public Sub WaitFor(done As Func(Of Boolean))
        Dim until = Now.AddSeconds(20)
        Do Until done() OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(done())
    End Sub

    ' Runs start, which starts worker, and lets the form's thread run until the worker's completion
    ' handlers are done; gives back what the windows said (the first answered with OK).
    Public Function UntilCompleted(worker As ComponentModel.BackgroundWorker, start As Action) As List(Of String)
        Dim completed = False
        AddHandler worker.RunWorkerCompleted, Sub() completed = True
        Return Answer(Sub()
                          start()
                          WaitFor(Function() completed)
                      End Sub, "OK")
    End Function

    ' A one-page PDF showing text.
    Public Sub MakePdf(fileName As String, text As String)
        Using fs As New FileStream(fileName, FileMode.Create)
            Dim doc As New Document()
            PdfWriter.GetInstance(doc, fs)
            doc.Open()
            doc.Add(New Paragraph(text))
            doc.Close()
        End Using
    End Sub

    ' Mono's user store stands in for the signer's card: a throw-away certificate named cn, with its
    ' key. Gives back cn. The key is signer-key.pem beside the tests: Mono 6.8 drops from its store the
    ' key of a certificate when a part of the RSA key begins with a zero byte (about one newly made
    ' key in forty), and the signer's certificate was then now and then "without private key".
    Public Function AddCertificate(cn As String) As String
        Dim dir = Path.Combine(CertHome(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim key = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "signer-key.pem")
        Dim psi As New ProcessStartInfo("bash", "-c ""openssl req -x509 -key " & key & " -subj '/CN=" & cn & "' -days 2 -out c.pem" &
            " && openssl pkcs12 -export -legacy -passout pass:pw -inkey " & key & " -in c.pem -out c.pfx && certmgr -add -c -p pw My c.pfx && certmgr -importKey -c -p pw My c.pfx""") With
            {.UseShellExecute = False, .WorkingDirectory = dir, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception(p.StandardError.ReadToEnd())
        End Using
        Return cn
    End Function

    ' Mono reads the user store under the first XDG_CONFIG_HOME it sees and keeps it, so every
    ' certificate of the test process goes to one throw-away store, removed when the process ends.
    Public Function CertHome() As String
        Dim home = Path.Combine(Path.GetTempPath(), "test-cns-")
        Dim cfg = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        If cfg Is Nothing OrElse Not cfg.StartsWith(home) Then
            cfg = home & Guid.NewGuid().ToString("N")
            AtExit("", "rm -rf " & cfg)
        End If
        Directory.CreateDirectory(cfg)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", cfg)
        Return cfg
    End Function
End Module
