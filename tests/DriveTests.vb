Imports System.IO
Imports Xunit

''' <summary>The Skydrive page on a drive folder (LIVE_DRIVE) holding Lists/readme.txt, Lists/words.xml, Lists/wrong.xml (not well-formed), Photos/ and notes.txt.</summary>
Public Class DriveTests
    ''' <summary>
    ''' A one-word list; its first 40 characters also become wrong.xml, which is cut off
    ''' mid-document.
    ''' </summary>
    Private Const List As String = "<FCVocaPhraseList><Phrases><Eng>yearn</Eng><Phonetic>[jɜːn]</Phonetic><Defi>v. 渴望</Defi><Date>2013-01-02</Date><Audio></Audio></Phrases></FCVocaPhraseList>"
    Private ReadOnly Phone As New PhoneSession

    Public Sub New()
        ' xUnit builds a new instance for each test, so each test gets its own drive folder and
        ' its own phone.
        Dim drive As String = Directory.CreateTempSubdirectory("drive").FullName
        Directory.CreateDirectory(Path.Combine(drive, "Lists"))
        Directory.CreateDirectory(Path.Combine(drive, "Photos"))
        File.WriteAllText(Path.Combine(drive, "Lists", "readme.txt"), "")
        File.WriteAllText(Path.Combine(drive, "Lists", "words.xml"), List)
        File.WriteAllText(Path.Combine(drive, "Lists", "wrong.xml"), List.Substring(0, 40))
        File.WriteAllText(Path.Combine(drive, "notes.txt"), "")
        ' The session passes LIVE_DRIVE to PhoneHost, which points the drive at this folder.
        Phone.Environment("LIVE_DRIVE") = drive
    End Sub

    <Fact>
    Public Sub ThePageSignsInAndBrowsesTheDrive()
        ' A screen's segment runs up to the next "--- " header, so it also holds the next touch's
        ' echo and logs: screen 1 holds the sign-in for opening the page, and screen 3 holds the
        ' GET that refresh reissues.
        Dim screens As String() = PhoneSession.Screens(Phone.Run("tap 设置", "tap Skydrive", "select SkydriveFolders 0", "tap 刷新", "tap 返回根目录", "tap 登录"))
        ' Seventeen spaces, the width of "SkydriveFolders: ", align each later entry under the
        ' first.
        Dim root As String = "SkydriveFolders:   0 Lists" & vbLf & New String(" "c, 17) & "  1 Photos" & vbLf & New String(" "c, 17) & "  2 notes.txt"
        Dim lists As String = "SkydriveFolders:   0 readme.txt" & vbLf & New String(" "c, 17) & "  1 words.xml"
        Assert.Contains("[Live] sign-in (wl.skydrive, wl.signin) -> Connected", screens(1))
        Assert.Contains(root, screens(2))
        Assert.Contains(lists, screens(3))
        Assert.Contains("[Live] GET folder.Lists/files -> readme.txt, words.xml", screens(3))
        Assert.Contains(lists, screens(4))
        Assert.Contains(root, screens(5))
        Assert.Contains("[Live] sign-in", screens(5))
        Assert.Contains(root, screens(6))
    End Sub

    <Fact>
    Public Sub BeforeAnyFolderIsOpenedRefreshAndReopeningListTheRoot()
        ' The calendar tap signs in first, so opening the page later must not sign in again;
        ' refresh before any folder is open, and reopening the page, both list the root.
        Dim printed As String = Phone.Run("tap 添加到日历", "tap 设置", "tap Skydrive", "tap 刷新", "back", "tap Skydrive")
        Dim screens As String() = PhoneSession.Screens(printed)
        Dim root As String = "SkydriveFolders:   0 Lists" & vbLf & New String(" "c, 17) & "  1 Photos" & vbLf & New String(" "c, 17) & "  2 notes.txt"
        Assert.Equal(1, printed.Split("[Live] sign-in").Length - 1)
        Assert.Contains(root, screens(3))
        Assert.Contains(root, screens(4))
        Assert.Contains(root, screens(6))
    End Sub

    <Fact>
    Public Sub SelectingAFileHighlightsItAlone()
        ' The first select opens Lists; later selects inside it only mark a file with * and a
        ' colour, and only the latest pick stays marked.
        Dim screens As String() = PhoneSession.Screens(Phone.Run("tap 设置", "tap Skydrive", "select SkydriveFolders 0", "select SkydriveFolders 1", "select SkydriveFolders 0"))
        Assert.Contains("  0 readme.txt" & vbLf & New String(" "c, 17) & "* 1 words.xml (#FF094AB2)", screens(4))
        Assert.Contains("* 0 readme.txt (#FF094AB2)" & vbLf & New String(" "c, 17) & "  1 words.xml" & vbLf, screens(5))
    End Sub

    <Fact>
    Public Sub DownloadReplacesTheListWithTheSelectedXmlFile()
        ' Only two downloads reach the drive: selecting readme.txt makes no DOWNLOAD line,
        ' wrong.xml is rejected as not valid XML, and words.xml succeeds. Refresh then re-lists
        ' Lists, and two backs return to the card.
        Dim printed As String = Phone.Run("tap 设置", "tap Skydrive", "tap 下载", "select SkydriveFolders 0", "select SkydriveFolders 0", "tap 下载",
                                          "select SkydriveFolders 2", "tap 下载", "select SkydriveFolders 1", "tap 下载", "tap 刷新", "back", "back", "tap 下一个")
        ' The toast (select a list file first) follows the echoed tap directly, so a download with
        ' nothing selected does nothing else.
        Assert.Contains("> tap 下载" & vbLf & "[Toast] 请先选中要下载的生词本文件", printed)
        Assert.Equal(2, printed.Split("[Live] DOWNLOAD").Length - 1)
        Assert.Contains("[Toast] 生词本不是有效的XML文件", printed)
        Assert.Contains("[Toast] 生词本已经成功下载", printed)
        Assert.Contains("[Live] GET folder.Lists/files -> readme.txt, words.xml", printed.Split("> tap 刷新")(1))
        Assert.Contains("<Eng>yearn</Eng>", File.ReadAllText(Path.Combine(Phone.Store, "abc.xml")))
        Assert.Contains("EngBox: yearn", PhoneSession.Screens(printed).Last())
    End Sub
End Class
