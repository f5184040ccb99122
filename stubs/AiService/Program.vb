' AI service stand-in: a plain stand-in for a language model, not a model. It answers the two
' calls the program makes on 127.0.0.1, under /v1beta/:
'   GET  models?key=KEY                       the models, one of which cannot generate content
'   POST models/NAME:generateContent?key=KEY  an answer made from the prompt: the user's question
'                                             restated, and the script lines found between the
'                                             prompt's SCRIPT START and SCRIPT END markers, fenced
'                                             (```bash ... ```)
' Any key but the one it is started with is refused with an error status.
'   AiService --port 8772 --key KEY
Imports System.Net
Imports System.Text
Imports System.Text.Json.Nodes

Module Program

    Private ReadOnly Models As String() = {"stand-in-chat:generateContent,countTokens", "stand-in-embedding:embedContent", "stand-in-chat-lite:generateContent"}

    Sub Main(args As String())
        Dim port As String = If(Array.IndexOf(args, "--port") >= 0, args(Array.IndexOf(args, "--port") + 1), "8772")
        Dim expectedKey As String = If(Array.IndexOf(args, "--key") >= 0, args(Array.IndexOf(args, "--key") + 1), "test-key")
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/v1beta/")
        listener.Start()
        Console.WriteLine($"AI service stand-in on http://127.0.0.1:{port}/v1beta/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim path As String = context.Request.Url.AbsolutePath
            Dim answer As JsonNode
            If context.Request.QueryString("key") <> expectedKey Then
                context.Response.StatusCode = 400
                answer = New JsonObject From {{"error", New JsonObject From {{"code", 400}, {"message", "API key not valid. Please pass a valid API key."}, {"status", "INVALID_ARGUMENT"}}}}
            ElseIf context.Request.HttpMethod = "GET" AndAlso path = "/v1beta/models" Then
                Dim list As New JsonArray()
                For Each model In Models
                    Dim parts = model.Split(":"c)
                    list.Add(New JsonObject From {{"name", "models/" & parts(0)}, {"supportedGenerationMethods", New JsonArray(parts(1).Split(","c).Select(Function(m) CType(JsonValue.Create(m), JsonNode)).ToArray())}})
                Next
                answer = New JsonObject From {{"models", list}}
            ElseIf context.Request.HttpMethod = "POST" AndAlso path.EndsWith(":generateContent") Then
                Dim prompt As String
                Using reader As New IO.StreamReader(context.Request.InputStream)
                    prompt = JsonNode.Parse(reader.ReadToEnd())("contents")(0)("parts")(0)("text").GetValue(Of String)()
                End Using
                Dim text = New JsonObject From {{"text", AnswerFrom(prompt)}}
                answer = New JsonObject From {{"candidates", New JsonArray(New JsonObject From {{"content", New JsonObject From {{"parts", New JsonArray(text)}, {"role", "model"}}}})}}
            Else
                context.Response.StatusCode = 404
                answer = New JsonObject From {{"error", New JsonObject From {{"code", 404}, {"message", $"No such call: {path}"}}}}
            End If
            Console.WriteLine($"{context.Request.HttpMethod} {path} -> {context.Response.StatusCode}")
            Dim body As Byte() = Encoding.UTF8.GetBytes(answer.ToJsonString())
            context.Response.ContentType = "application/json"
            context.Response.ContentLength64 = body.Length
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Restates the question and returns the prompt's script fenced, the opening fence tagged
    ''' with a language as models often write it.
    ''' </summary>
    Private Function AnswerFrom(prompt As String) As String
        Dim lines As String() = prompt.Replace(vbCrLf, vbLf).Split(vbLf)
        Dim question As String = lines.FirstOrDefault(Function(l) l.StartsWith("The user's question is:"))
        Dim startIndex As Integer = Array.FindIndex(lines, Function(l) l.Contains("SCRIPT START"))
        Dim endIndex As Integer = Array.FindIndex(lines, Function(l) l.Contains("SCRIPT END"))
        Dim script As IEnumerable(Of String) = If(startIndex >= 0 AndAlso endIndex > startIndex, lines.Skip(startIndex + 1).Take(endIndex - startIndex - 1), Enumerable.Empty(Of String)())
        Dim answer As New StringBuilder()
        answer.AppendLine($"You asked: {If(question?.Substring("The user's question is:".Length).Trim(), "(no question found)")}")
        answer.AppendLine("Here is the script you sent, to build on:")
        answer.AppendLine("```bash")
        For Each line In script.Where(Function(l) l.Trim() <> "")
            answer.AppendLine(line)
        Next
        answer.AppendLine("```")
        Return answer.ToString()
    End Function

End Module
