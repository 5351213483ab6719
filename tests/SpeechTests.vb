Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' Speaking words, with DictServer on 127.0.0.1 as the app's proxy, holding abandon.mp3 (1234 bytes),
''' benefit.mp3 (777 bytes) and zeal.mp3 (555 bytes), a word not in the list. In the sample list
''' abandon's Audio tag is its 32-character media id; the other words have none.
''' </summary>
Public Class SpeechTests
    Implements IDisposable

    ''' <summary>
    ''' This is the DictServer process that acts as the app's HTTP proxy; it is killed in Dispose.
    ''' </summary>
    Private ReadOnly Server As Process
    ''' <summary>
    ''' This holds one line per request that the server handled, appended by a background reader of
    ''' its output.
    ''' </summary>
    Private ReadOnly Requests As New Text.StringBuilder
    Private ReadOnly Phone As New PhoneSession

    Public Sub New()
        Dim folder As String = Directory.CreateTempSubdirectory("audio").FullName
        ' A VB array bound is the last index, so New Byte(1233) holds 1234 bytes.
        File.WriteAllBytes(Path.Combine(folder, "abandon.mp3"), New Byte(1233) {})
        File.WriteAllBytes(Path.Combine(folder, "benefit.mp3"), New Byte(776) {})
        File.WriteAllBytes(Path.Combine(folder, "zeal.mp3"), New Byte(554) {})
        ' The free port is picked the same way as in ImportTests and then handed to DictServer.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Server = Process.Start(New ProcessStartInfo("dotnet", $"{PhoneSession.Built("DictServer")} {folder} {port}") With {.RedirectStandardOutput = True})
        ' This blocks until the server prints its first line; that line is left out of Requests.
        Server.StandardOutput.ReadLine()
        Task.Run(Sub()
                     Dim line As String = Server.StandardOutput.ReadLine()
                     While line IsNot Nothing
                         Requests.AppendLine(line)
                         line = Server.StandardOutput.ReadLine()
                     End While
                 End Sub)
        ' http_proxy routes the app's web requests through DictServer, while no_proxy keeps
        ' loopback traffic direct.
        Phone.Environment("http_proxy") = "http://127.0.0.1:" & port
        Phone.Environment("no_proxy") = "127.0.0.1,localhost"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes each test's instance, so every test's server is killed.
        Server.Kill()
    End Sub

    ''' <summary>Puts an audio file into the app's store, after a first run has made the store.</summary>
    Private Sub StoreAudio(word As String, size As Integer)
        ' An empty run creates the store that Phone.Store looks for.
        Phone.Run()
        Directory.CreateDirectory(Path.Combine(Phone.Store, "audio"))
        ' An upper bound of size - 1 gives exactly size bytes.
        File.WriteAllBytes(Path.Combine(Phone.Store, "audio", word & ".mp3"), New Byte(size - 1) {})
    End Sub

    <Fact>
    Public Sub StoredAudioPlaysAtOnce()
        StoreAudio("curious", 55)
        ' Slider value 3 is curious, whose stored file plays at once with no request, and the
        ' button is usable again afterwards.
        Dim printed As String = Phone.Run("slide WordSlider 3", "tap 发音")
        Assert.Contains("> tap 发音" & vbLf & "[MediaElement] plays 55 bytes", printed)
        Assert.Contains("[app bar] 上一个 | 下一个 | 自动播放 | 发音" & vbLf, PhoneSession.Screens(printed).Last())
        Assert.Equal("", Requests.ToString())
    End Sub

    <Fact>
    Public Sub AudioIsFetchedDirectlyOrThroughTheDictionaryPageThenSavedAndPlayed()
        ' abandon's audio is fetched directly by its media id; benefit has none, so its dictionary
        ' page is fetched, then the mp3 it leads to, giving three requests in all, and each file
        ' is saved under audio.
        Dim printed As String = Phone.Run("slide WordSlider 1", "tap 发音", "tap 下一个", "tap 发音")
        Assert.Contains("[MediaElement] plays 1234 bytes", printed)
        Assert.Contains("[MediaElement] plays 777 bytes", printed)
        Assert.Contains("[app bar] 上一个 | 下一个 | 自动播放 | 发音" & vbLf, PhoneSession.Screens(printed).Last())
        Dim asked As String() = Requests.ToString().Split(vbLf, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(3, asked.Length)
        Assert.StartsWith("GET http://media.engkoo.com:8129/en-uk/b0bbb2218aa3c78802a8ed8c78aa2cae.mp3 -> 200", asked(0))
        Assert.StartsWith("GET http://dict.bing.com.cn/?view=touch&q=benefit -> 200", asked(1))
        Assert.EndsWith(".mp3 -> 200 OK", asked(2).TrimEnd())
        Assert.Equal(1234, New FileInfo(Path.Combine(Phone.Store, "audio", "abandon.mp3")).Length)
        Assert.Equal(777, New FileInfo(Path.Combine(Phone.Store, "audio", "benefit.mp3")).Length)
    End Sub

    <Fact>
    Public Sub ATileWordNotInTheListIsSpokenByItsOwnName()
        ' A tile start with a word not in the list is spoken by looking up that word's own name,
        ' and its audio is saved.
        Dim printed As String = Phone.Run("start /MainPage.xaml?q=zeal", "tap 发音")
        Assert.Contains("[MediaElement] plays 555 bytes", printed)
        Assert.Contains("GET http://dict.bing.com.cn/?view=touch&q=zeal -> 200", Requests.ToString())
        Assert.True(File.Exists(Path.Combine(Phone.Store, "audio", "zeal.mp3")))
    End Sub

    <Fact>
    Public Sub AWordWithoutAudioSaysSoAndEnablesTheButton()
        ' eager has no media id, and the server holds no eager.mp3, so the phonetic box says "this
        ' audio may not exist" and the button is usable again.
        Dim screen As String = PhoneSession.Screens(Phone.Run("slide WordSlider 5", "tap 发音")).Last()
        Assert.Contains("PhoneticBox: 这个音频可能不存在", screen)
        Assert.Contains("[app bar] 上一个 | 下一个 | 自动播放 | 发音" & vbLf, screen)
    End Sub

    <Fact>
    Public Sub AutoSpeakPlaysOnlyStoredAudioAsTheCardAppears()
        StoreAudio("benefit", 66)
        ' With AutoSpeak on, benefit's stored 66 bytes play just before its card is shown; curious
        ' has nothing stored, so "next" plays nothing and makes no request.
        Dim printed As String = Phone.Run("tap 设置", "toggle AutoSpeak", "back", "slide WordSlider 2", "tap 下一个")
        Assert.Contains("[MediaElement] plays 66 bytes" & vbLf & "--- MainPage", printed.Split("> slide WordSlider 2")(1))
        Assert.DoesNotContain("[MediaElement]", printed.Split("> tap 下一个")(1))
        Assert.Equal("", Requests.ToString())
    End Sub
End Class
