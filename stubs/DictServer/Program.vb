' Stand-in for the dictionary's web page and its audio server, which can't be had here. It listens
' on 127.0.0.1 and the app reaches it as its HTTP proxy. It holds a folder of WORD.mp3 files:
' for the dictionary page (?view=touch&q=WORD) of a word it holds it answers a page with the word's
' media id and the word, written as the app reads them; for /en-uk/ID.mp3 it answers the bytes of
' that word's file; for the page of a word it lacks, as the dictionary does, a page with neither;
' anything else is 404.
'
'     dotnet run --project stubs/DictServer -- FOLDER [PORT]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Module Program
    Sub Main(args As String())
        Dim folder As String = args(0)
        Dim port As Integer = If(args.Length > 1, Integer.Parse(args(1)), 8888)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"DictServer on 127.0.0.1:{port} serves {folder}")
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Task.Run(Sub() Serve(client, folder))
        Loop
    End Sub

    ''' <summary>A word's media id: 32 hex characters computed from the word.</summary>
    Private Function MediaId(word As String) As String
        Return Convert.ToHexString(MD5.HashData(Encoding.UTF8.GetBytes(word))).ToLowerInvariant()
    End Function

    Private Sub Serve(client As TcpClient, folder As String)
        Using stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim target As String = reader.ReadLine().Split(" "c)(1)
            While reader.ReadLine() <> ""
            End While
            ' As a proxy it is asked for absolute addresses; the path and query are what count.
            Dim address As New Uri(New Uri("http://localhost/"), target)
            Dim words = Directory.GetFiles(folder, "*.mp3").Select(AddressOf Path.GetFileNameWithoutExtension)
            Dim query = HttpUtility.ParseQueryString(address.Query)
            Dim body As Byte() = Nothing
            If address.AbsolutePath = "/" AndAlso query("view") = "touch" AndAlso words.Contains(query("q")) Then
                body = Encoding.UTF8.GetBytes($"<html><body><a class=""sound"" data-hmp3=""{MediaId(query("q"))}""></a><input type=""hidden"" name=""q"" value=""{query("q")}"" /></body></html>")
            ElseIf address.AbsolutePath = "/" AndAlso query("view") = "touch" Then
                body = Encoding.UTF8.GetBytes($"<html><body><p>{HttpUtility.HtmlEncode(query("q"))}: no result</p></body></html>")
            ElseIf address.AbsolutePath.StartsWith("/en-uk/") AndAlso address.AbsolutePath.EndsWith(".mp3") Then
                Dim word As String = words.FirstOrDefault(Function(w) MediaId(w) = Path.GetFileNameWithoutExtension(address.AbsolutePath))
                If word IsNot Nothing Then body = File.ReadAllBytes(Path.Combine(folder, word & ".mp3"))
            End If
            Dim status As String = If(body Is Nothing, "404 Not Found", "200 OK")
            Console.WriteLine($"GET {target} -> {status}")
            body = If(body, Array.Empty(Of Byte)())
            stream.Write(Encoding.ASCII.GetBytes($"HTTP/1.1 {status}{vbCrLf}Content-Length: {body.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}"))
            stream.Write(body)
        End Using
        client.Close()
    End Sub
End Module
