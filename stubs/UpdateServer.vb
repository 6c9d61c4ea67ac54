' Stand-in for the sidebar's update web server (update.aspx), which can't be had here. It listens
' on 127.0.0.1 at the port given and serves the files of the folder given (the folder that Deploy
' writes): GET /update.aspx?filename=NAME answers with the bytes of NAME there, or 404. The hash
' parameter only defeats caches. Each request is printed on a line of its own.
' Usage: mono UpdateServer.exe PORT FOLDER
Imports System.IO
Imports System.Net

Module UpdateServer
    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Serving " & args(1) & " at http://127.0.0.1:" & args(0) & "/")

        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim name As String = context.Request.QueryString("filename")
            Dim file As String = Path.Combine(args(1), Path.GetFileName(If(name, "")))
            Console.WriteLine(context.Request.Url.PathAndQuery)

            If context.Request.Url.AbsolutePath = "/update.aspx" AndAlso name <> "" AndAlso IO.File.Exists(file) Then
                Dim bytes() As Byte = IO.File.ReadAllBytes(file)
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            Else
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Loop
    End Sub
End Module
