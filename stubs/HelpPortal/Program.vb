' Stand-in for the help portal (http://www.helpportal.example/Help/), which can't be had here.
' The program reaches it as its proxy (http_proxy=http://127.0.0.1:PORT), so every request
' carries the portal's whole address; the path of that address is served from the files under
' FOLDER, and what is not there answers 404. Given USER:PASSWORD as well, it answers 407 to
' every request that does not carry them, as a proxy that asks for sign-in does.
' Usage: mono HelpPortal.exe FOLDER PORT [USER:PASSWORD]
Module Program
    Sub Main(args As String())
        Dim root = IO.Path.GetFullPath(args(0))
        Dim credentials As String = Nothing
        If args.Length > 2 Then credentials = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(args(2)))

        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add($"http://*:{args(1)}/")
        listener.Start()
        Console.WriteLine($"HelpPortal: {root} on port {args(1)}")

        Do
            Dim context = listener.GetContext()
            Dim response = context.Response
            Dim file = IO.Path.Combine(root, Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c))
            If credentials IsNot Nothing AndAlso context.Request.Headers("Proxy-Authorization") <> credentials Then
                response.StatusCode = 407
                response.AddHeader("Proxy-Authenticate", "Basic realm=""HelpPortal""")
            ElseIf IO.File.Exists(file) Then
                Dim content = IO.File.ReadAllBytes(file)
                response.OutputStream.Write(content, 0, content.Length)
            Else
                response.StatusCode = 404
            End If
            response.Close()
        Loop
    End Sub
End Module
