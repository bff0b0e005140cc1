' Stand-in services: one console program that answers, on 127.0.0.1 only, the outside web
' services the two parts call and that cannot be reached here. Each service is a module with a
' Handle function that answers the requests it knows and returns False for the others.
' Usage: mono Services.exe [port]   (default 8090)
Imports System.Text

Module Program
    Private ReadOnly Handlers As Func(Of HttpListenerContext, String, Boolean)() = {AddressOf SmsProviders.Handle, AddressOf X1V1.Handle, AddressOf DocumentService.Handle, AddressOf MoliseZcs.Handle}

    Sub Main(args As String())
        Dim port = If(args.Length > 0, args(0), "8090")
        FseGateway.Start()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        IniServices.Start()
        listener.Start()
        Console.WriteLine("Services listening on http://127.0.0.1:" & port & "/")
        Do
            Dim ctx = listener.GetContext()
            Try
                Dim body = ReadBody(ctx)
                If Not Handlers.Any(Function(h) h(ctx, body)) Then Reply(ctx, 404, "text/plain", "Not found: " & ctx.Request.Url.AbsolutePath)
            Catch ex As Exception
                Reply(ctx, 500, "text/plain", ex.Message)
            End Try
        Loop
    End Sub

    Private Function ReadBody(ctx As HttpListenerContext) As String
        Using reader As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Reply(ctx As HttpListenerContext, status As Integer, contentType As String, body As String)
        Dim bytes = Encoding.UTF8.GetBytes(body)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = bytes.Length
        ' Mono's HttpWebRequest, given a kept-alive connection again for a WCF call, waited for an
        ' answer that had come: each answer closes its connection.
        ctx.Response.KeepAlive = False
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Module
