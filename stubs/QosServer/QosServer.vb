''' <summary>
''' Stand-in for the QoS server that KeepAliveService posts its reports to (SERVER1 + "/api/ari" in
''' c:\sonda\QOE.ini), which can't be had here. It listens on 127.0.0.1 at the port given on its
''' command line, writes each report posted to /api/ari (path and form fields) as one line to its
''' output and answers 200; anything else gets 404.
''' </summary>
Module QosServer

    Sub Main(ByVal args() As String)
        Dim Listener As New HttpListener()
        Listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        Listener.Start()
        Console.WriteLine("QoS stand-in listening on http://127.0.0.1:" & args(0) & "/api/ari")

        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            If Context.Request.HttpMethod = "POST" And Context.Request.Url.AbsolutePath = "/api/ari" Then
                Dim Form As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(New StreamReader(Context.Request.InputStream).ReadToEnd())
                Dim Line As String = Date.Now.ToString("s") & " POST " & Context.Request.Url.AbsolutePath
                For Each Key As String In Form.AllKeys
                    Line &= " " & Key & "=" & Form(Key)
                Next
                Console.WriteLine(Line)
                Context.Response.StatusCode = 200
            Else
                Context.Response.StatusCode = 404
            End If
            Context.Response.Close()
        Loop
    End Sub

End Module
