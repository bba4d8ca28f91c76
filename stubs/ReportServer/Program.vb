' Branch report server stand-in for SieArgWeb: the branch's own report server is outside code.
' On 127.0.0.1:9150 it takes a report code, writes Rep<code>.pdf, a one-page PDF that names that
' report and when it was made, into its folder, answers with the file's name and closes. Over
' HTTP on 127.0.0.1:<port> it serves that folder at /Reps/Pos/.
' Usage: ReportServer <folder> [HTTP port, 9151]
Module Program
    Sub Main(args As String())
        Dim folder = args(0)
        Directory.CreateDirectory(folder)
        Dim web As New HttpListener
        web.Prefixes.Add("http://127.0.0.1:" & If(args.Length > 1, args(1), "9151") & "/Reps/Pos/")
        web.Start()
        Dim files As New Threading.Thread(
            Sub()
                Do
                    Dim context = web.GetContext()
                    Dim file = Path.Combine(folder, Path.GetFileName(context.Request.Url.AbsolutePath))
                    If IO.File.Exists(file) Then
                        context.Response.ContentType = "application/pdf"
                        context.Response.OutputStream.Write(IO.File.ReadAllBytes(file))
                    Else
                        context.Response.StatusCode = 404
                    End If
                    context.Response.Close()
                Loop
            End Sub) With {.IsBackground = True}
        files.Start()
        Dim listener As New TcpListener(IPAddress.Loopback, 9150)
        listener.Start()
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Dim request(63) As Byte
                Dim code = Encoding.ASCII.GetString(request, 0, stream.Read(request, 0, request.Length))
                Dim name = "Rep" & code & ".pdf"
                Pdf.Write(Path.Combine(folder, name), "Reporte " & code, "Generado el " & Now.ToString("dd-MM-yyyy HH:mm:ss"))
                stream.Write(Encoding.ASCII.GetBytes(name))
            End Using
        Loop
    End Sub
End Module
