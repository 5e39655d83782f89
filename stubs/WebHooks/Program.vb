' Stand-in for the Google Apps Script log endpoints and the Telegram Bot API: an HTTP listener on
' 127.0.0.1 that writes each request as one line "METHOD PATH?QUERY BODY" to a file and answers
' 200 with {"ok":true}. Start: mono WebHooksStub.exe PORT LOG_FILE
Public Module Program
    Sub Main(args() As String)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Web-hook stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim context = listener.GetContext()
            Dim body As String
            Using reader As New StreamReader(context.Request.InputStream)
                body = reader.ReadToEnd()
            End Using
            File.AppendAllText(args(1), context.Request.HttpMethod & " " & context.Request.Url.PathAndQuery & " " &
                               body.Replace(vbCr, " ").Replace(vbLf, " ") & vbLf)
            Dim answer = Text.Encoding.UTF8.GetBytes("{""ok"":true}")
            context.Response.ContentType = "application/json"
            context.Response.OutputStream.Write(answer, 0, answer.Length)
            context.Response.Close()
        Loop
    End Sub
End Module
