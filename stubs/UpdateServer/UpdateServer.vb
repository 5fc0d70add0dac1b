'Stand-in for the vendor's download site, which is not reached from this machine:
'serves the files of a folder by URL path, 404 where there is none, also when it is reached as the http_proxy.
'Usage: UpdateServer.exe Folder Port; prints its address, then the path of each request.
Module UpdateServer

    Sub Main(ByVal Args() As String)
        Dim Listener As New HttpListener, Prefix As String = "http://*:" & Args(1) & "/"
        Listener.Prefixes.Add(Prefix)
        Listener.Start()
        Console.WriteLine(Prefix)
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Console.WriteLine(Context.Request.Url.AbsolutePath)
            Dim FileName As String = Path.Combine(Args(0), Uri.UnescapeDataString(Context.Request.Url.AbsolutePath).TrimStart("/"c))
            If File.Exists(FileName) Then
                Dim Data() As Byte = File.ReadAllBytes(FileName)
                Context.Response.ContentLength64 = Data.Length
                Context.Response.OutputStream.Write(Data, 0, Data.Length)
            Else
                Context.Response.StatusCode = 404
            End If
            Context.Response.Close()
        Loop
    End Sub

End Module
