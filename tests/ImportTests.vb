Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

''' <summary>ImportPage against a plain static web server on 127.0.0.1 that serves a folder with abc.xml.</summary>
Public Class ImportTests
    Private Const List As String = "<FCVocaPhraseList><Phrases><Eng>zeal</Eng><Phonetic>[ziːl]</Phonetic><Defi>n. 热心</Defi><Date>2013-01-01</Date><Audio></Audio></Phrases></FCVocaPhraseList>"

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system choose a free port; stopping the listener frees that port for the
        ' server.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>Debian's python3 -m http.server on a folder that holds abc.xml; stop it with Kill.</summary>
    Private Shared Function StartServer(port As Integer, Optional withList As Boolean = True) As Process
        ' Without the list the folder is empty, so a request for abc.xml gets a 404.
        Dim folder As String = Directory.CreateTempSubdirectory("pc").FullName
        If withList Then File.WriteAllText(Path.Combine(folder, "abc.xml"), List)
        ' python3's http.server serves the folder on loopback only; its output is redirected so
        ' that it stays out of the test output.
        Dim server = Process.Start(New ProcessStartInfo("python3", $"-m http.server {port} --bind 127.0.0.1 --directory {folder}") With {.RedirectStandardError = True, .RedirectStandardOutput = True})
        ' Connecting is tried up to 50 times, 100 ms apart (about five seconds), and the process
        ' is returned whether or not it ever answered.
        For attempt = 1 To 50
            Try
                ' The client is opened and closed at once; only whether the connect succeeds
                ' matters.
                Using client As New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
        Return server
    End Function

    Private Shared Function Address(port As Integer) As String()
        Return {"tap 设置", "tap Import", "type IP1 127", "type IP2 0", "type IP3 0", "type IP4 1", "type Port " & port}
    End Function

    <Fact>
    Public Sub FocusingABoxSelectsItsText()
        ' No server is needed here; brackets around a value mark text that was selected when its
        ' box got focus.
        Dim screen As String = PhoneSession.Screens(New PhoneSession().Run(Address(8000))).Last()
        Assert.Contains("IP1: [127]", screen)
        Assert.Contains("IP4: [1]", screen)
        Assert.Contains("Port: [8000]", screen)
    End Sub

    <Fact>
    Public Sub TestConnectionTellsWhetherTheServerAnswers()
        ' The silent port was free when picked and nothing is started on it, so the second
        ' connection test fails.
        Dim port As Integer = FreePort(), silent As Integer = FreePort()
        Dim server As Process = StartServer(port)
        Try
            ' Screens 1 and 2 are settings and import, 3 to 7 the typing, 8 the first test, 9 the
            ' port change and 10 the second test.
            Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run(Address(port).Concat({"tap 测试连接", "type Port " & silent, "tap 测试连接"}).ToArray()))
            ' The status text is the last text before the app bar line, so the screen is cut there
            ' and trimmed before checking its ending.
            Assert.EndsWith("设备与电脑之间连接正常!", screens(8).Split(vbLf & "[app bar]")(0).TrimEnd())
            Assert.EndsWith("无法创建与电脑之间的连接，请检查IP地址和端口号", screens(10).Split(vbLf & "[app bar]")(0).TrimEnd())
        Finally
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ImportReplacesTheListAndRemembersTheAddress()
        Dim port As Integer = FreePort()
        Dim server As Process = StartServer(port)
        Try
            Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run(Address(port).Concat(
                {"tap 导入", "tap 导入", "back", "back", "tap 下一个", "tap 设置", "tap Import"}).ToArray()))
            ' The progress bar counts bytes, and the Chinese and IPA characters take several UTF-8
            ' bytes each, so the maximum is larger than the string's length.
            Dim size As Integer = Text.Encoding.UTF8.GetByteCount(List)
            Assert.Contains($"DownloadProgress: {size} (0..{size})", screens(8))
            ' The first import shows "importing..." and then "new list imported"; the second first
            ' deletes the old list, shown as "old list deleted".
            Assert.EndsWith("正在导入..." & vbLf & New String(" "c, 9) & vbLf & "         新的生词本已经导入", screens(8).Split(vbLf & "[app bar]")(0).TrimEnd())
            Assert.EndsWith("旧的生词本已经删除" & vbLf & New String(" "c, 9) & vbLf & "         新的生词本已经导入", screens(9).Split(vbLf & "[app bar]")(0).TrimEnd())
            Assert.Contains("EngBox: zeal", screens(12))
            ' The reopened page still shows the typed address and port, so they were stored.
            Assert.Contains("IP1: [127]", screens(14))
            Assert.Contains($"Port: [{port}]", screens(14))
        Finally
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ImportOfAMissingListKeepsTheOldOne()
        Dim port As Integer = FreePort()
        Dim server As Process = StartServer(port, withList:=False)
        Try
            Dim phone As New PhoneSession
            Dim printed As String = phone.Run(Address(port).Concat({"tap 导入", "back", "back", "tap 下一个"}).ToArray())
            ' The connection test passes, but the import fails with HTTP 404; the sample list of
            ' five stays, and no abc.xml is written.
            Assert.Contains("设备与电脑之间连接正常！正在导入...", printed)
            Assert.DoesNotContain("新的生词本已经导入", printed)
            Assert.Contains("导入生词本失败。HTTP 404", printed)
            Assert.Contains("DateBox: 共5", PhoneSession.Screens(printed).Last())
            Assert.False(File.Exists(Path.Combine(phone.Store, "abc.xml")))
        Finally
            server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ImportWithNothingListeningOpensTheBrowserAndSavesNothing()
        Dim port As Integer = FreePort()
        ' With nothing listening, import opens the address in the web browser task, and reopening
        ' the page shows the defaults 192 and 80 instead of the typed address.
        Dim printed As String = New PhoneSession().Run(Address(port).Concat({"tap 导入", "back", "tap Import"}).ToArray())
        Assert.Contains($"[WebBrowserTask] opens http://127.0.0.1:{port}", printed)
        Assert.Contains("IP1: [192]", PhoneSession.Screens(printed).Last())
        Assert.Contains("Port: [80]", PhoneSession.Screens(printed).Last())
    End Sub

    ''' <summary>A server on 127.0.0.1 that answers its connections in turn with abc.xml, each after its delay in milliseconds; stop it with Stop.</summary>
    Private Shared Function ServeSlowly(ParamArray delays As Integer()) As TcpListener
        ' The listener takes a free loopback port; a background task answers one connection per
        ' delay, in order.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Task.Run(Sub()
                     For Each delay In delays
                         Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                             Dim request As New StreamReader(stream)
                             ' This reads the request headers up to the blank line; VB compares
                             ' Nothing as equal to "", so a closed stream also ends the loop.
                             While request.ReadLine() <> ""
                             End While
                             Thread.Sleep(delay)
                             Dim body As Byte() = Text.Encoding.UTF8.GetBytes(List)
                             ' The HTTP/1.0 reply gives Content-Length and Connection: close, so
                             ' the client reads exactly the body and then sees the connection
                             ' close.
                             Dim head As Byte() = Text.Encoding.ASCII.GetBytes($"HTTP/1.0 200 OK{vbCrLf}Content-Length: {body.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
                             stream.Write(head.Concat(body).ToArray())
                         End Using
                     Next
                 End Sub)
        Return listener
    End Function

    <Fact>
    Public Sub MainPageMovesATransferThatOutlivedTheImportPage()
        ' The server answers the connection test at once but sends abc.xml only after 12 seconds, past
        ' the 10 seconds PhoneHost waits for a touch's work; the app is then started anew.
        Dim listener As TcpListener = ServeSlowly(0, 12000)
        Dim phone As New PhoneSession
        ' The first connection, with no delay, answers the connection test, and the second holds
        ' the transfer for 12 s; by the second start the 12 s have passed, so MainPage finds the
        ' finished transfer and stores it without the import page's message.
        Dim printed As String = phone.Run(Address(CType(listener.LocalEndpoint, IPEndPoint).Port).Concat(
            {"tap 导入", "start /MainPage.xaml", "wait 5", "start /MainPage.xaml", "tap 下一个"}).ToArray())
        listener.Stop()
        Assert.DoesNotContain("新的生词本已经导入", printed)
        ' The stored list must match the served text exactly.
        Assert.Equal(List, File.ReadAllText(Path.Combine(phone.Store, "abc.xml")))
        Assert.Contains("EngBox: zeal", PhoneSession.Screens(printed).Last())
    End Sub

    <Fact>
    Public Sub ImportStartedAgainReplacesATransferThatIsStillQueued()
        ' The first server holds abc.xml back for a minute, so its transfer is still queued when the
        ' import is started again, at a second server.
        Dim slow As TcpListener = ServeSlowly(0, 60000)
        Dim port As Integer = FreePort()
        Dim server As Process = StartServer(port)
        Try
            ' The second import, aimed at the python server, must replace the transfer still
            ' waiting on the slow server without the add-task failure message, and the new list is
            ' what the card shows.
            Dim printed As String = New PhoneSession().Run(Address(CType(slow.LocalEndpoint, IPEndPoint).Port).Concat(
                {"tap 导入", "type Port " & port, "tap 导入", "back", "back", "tap 下一个"}).ToArray())
            Assert.DoesNotContain("添加导入任务失败", printed)
            Assert.Contains("新的生词本已经导入", printed)
            Assert.Contains("EngBox: zeal", PhoneSession.Screens(printed).Last())
        Finally
            ' Both servers are stopped even when an assertion fails.
            slow.Stop()
            server.Kill()
        End Try
    End Sub
End Class
