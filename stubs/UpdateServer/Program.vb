' Update server stand-in: the program's update feed and installer download, served on 127.0.0.1.
' It serves the feed (/update/version, url, notes, mandatory) built from what it is started with,
' and at the feed's url the installer file it is given, with its length so a download reports
' progress.
'   UpdateServer --port 8771 --version 99.0.0 --notes "text" --mandatory true --file setup.exe
Imports System.IO
Imports System.Net
Imports System.Security

Module Program

    Sub Main(args As String())
        Dim options As New Dictionary(Of String, String)
        For i As Integer = 0 To args.Length - 2 Step 2
            options(args(i).TrimStart("-"c)) = args(i + 1)
        Next
        Dim port As String = If(options.GetValueOrDefault("port"), "8771")
        Dim installerPath As String = options.GetValueOrDefault("file")
        Dim installerUrl As String = $"http://127.0.0.1:{port}/download/{Path.GetFileName(installerPath)}"

        Dim feed As New Text.StringBuilder("<update>")
        For Each name In {"version", "notes", "mandatory"}
            If options.ContainsKey(name) Then feed.Append($"<{name}>{SecurityElement.Escape(options(name))}</{name}>")
        Next
        If installerPath IsNot Nothing Then feed.Append($"<url>{installerUrl}</url>")
        feed.Append("</update>")

        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Console.WriteLine($"Update server stand-in on http://127.0.0.1:{port}/update.xml")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim body As Byte()
            If context.Request.Url.AbsolutePath = "/update.xml" Then
                body = Text.Encoding.UTF8.GetBytes(feed.ToString())
                context.Response.ContentType = "application/xml"
            ElseIf installerPath IsNot Nothing AndAlso context.Request.Url.AbsoluteUri = New Uri(installerUrl).AbsoluteUri Then
                body = File.ReadAllBytes(installerPath)
                context.Response.ContentType = "application/octet-stream"
            Else
                context.Response.StatusCode = 404
                body = Text.Encoding.UTF8.GetBytes("Not found")
            End If
            Console.WriteLine($"{context.Request.HttpMethod} {context.Request.Url.AbsolutePath} -> {context.Response.StatusCode}")
            context.Response.ContentLength64 = body.Length
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Loop
    End Sub

End Module
