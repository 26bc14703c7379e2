' STAND-IN for the product registration server, which is a licence server and can't be had here.
' It always refuses: CheckActivation answers ProdKeyNotExist for every request; GetServerTime answers its own clock.
' Usage: RegistrationServer [prefix]   (default http://127.0.0.1:8765/)
Module RegistrationServer
    Sub Main(ByVal Args() As String)
        Dim Prefix As String = If(Args.Length > 0, Args(0), "http://127.0.0.1:8765/")
        Dim Listener As New HttpListener
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
        Console.WriteLine("Registration server stand-in listening on " & Prefix)
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Request As String = Context.Request.Url.AbsolutePath
            Dim Answer As String = "<QueryResult><ServerTime>" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "</ServerTime>"
            If Request.EndsWith("/CheckActivation") Then
                Answer &= "<Result>ProdKeyNotExist</Result>"
            ElseIf Not Request.EndsWith("/GetServerTime") Then
                Context.Response.StatusCode = 404
            End If
            Dim Body() As Byte = Encoding.UTF8.GetBytes(Answer & "</QueryResult>")
            Context.Response.ContentType = "text/xml"
            Context.Response.OutputStream.Write(Body, 0, Body.Length)
            Context.Response.Close()
        Loop
    End Sub
End Module
