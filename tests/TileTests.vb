Imports System.IO
Imports Xunit

''' <summary>Pinning words to Start, launching from their tiles, and cleaning up tile images.</summary>
Public Class TileTests

    <Fact>
    Public Sub PinShowsThePanelThenWritesBothImagesAndCreatesTheTile()
        Dim phone As New PhoneSession
        ' Slider value 4 is diligent; the pin tap shows a preview (screen 3), tapping StackPanel1
        ' confirms it, and "tiles" lists the Start tiles.
        Dim printed As String = phone.Run("slide WordSlider 4", "tap 固定到开始屏幕", "tap StackPanel1", "tiles")
        Dim preview As String = PhoneSession.Screens(printed)(3)
        Assert.Contains("PhraseBox: diligent", preview)
        Assert.DoesNotContain("Symbox", preview)
        Assert.Contains("DefinitionBox: adj. 勤奋的", preview)
        ' The app's own tile "/" is listed first, then the word's tile, whose address carries the
        ' word in q.
        Assert.Contains("[Start] tile /" & vbLf & "[Start] tile /MainPage.xaml?q=diligent", printed)
        Dim images As String = Path.Combine(phone.Store, "Shared", "ShellContent")
        ' Pinning writes word.jpg and word_bak.jpg; an ordinal sort keeps the comparison stable.
        Assert.Equal({"diligent.jpg", "diligent_bak.jpg"}, Directory.GetFiles(images).Select(AddressOf Path.GetFileName).Order(StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub PinningAPinnedWordAsksBeforeReplacingItsTile()
        ' Trace: the first pin creates the tile; the second and third pins of abandon ask first;
        ' cancel keeps the tile and OK removes and recreates it; the "aband" pin differs in name,
        ' so it asks nothing.
        Dim printed As String = New PhoneSession().Run("slide WordSlider 1", "tap 固定到开始屏幕", "tap StackPanel1",
            "tap 固定到开始屏幕", "tap StackPanel1", "cancel", "tap 固定到开始屏幕", "tap StackPanel1", "ok", "tiles",
            "start /MainPage.xaml?q=aband", "tap 固定到开始屏幕", "tap StackPanel1", "tiles")
        Assert.Contains("Symbox: [əˈbændən]", printed)
        Assert.Equal(2, printed.Split("[MessageBox] A host with the same name is already pined").Length - 1)
        Assert.Equal(1, printed.Split("[Start] removed tile /MainPage.xaml?q=abandon").Length - 1)
        ' The first listing runs from "> tiles" to the next screen header and must hold only the
        ' root and abandon.
        Assert.Equal("[Start] tile /" & vbLf & "[Start] tile /MainPage.xaml?q=abandon", printed.Split("> tiles")(1).Split(vbLf & "--- ")(0).Trim())
        Assert.EndsWith("?q=abandon" & vbLf & "[Start] tile /MainPage.xaml?q=aband", printed.Split("> tiles")(2).Split(vbLf & "--- ")(0).Trim())
    End Sub

    <Fact>
    Public Sub ATileOpensTheAppAtItsWordOrSaysItIsNotInTheList()
        ' benefit is pinned, the card moves to eager and back leaves; benefit's tile must then
        ' reopen at 2 of 5, and zeal's at a card saying the word isn't in the list.
        Dim printed As String = New PhoneSession().Run("slide WordSlider 2", "tap 固定到开始屏幕", "tap StackPanel1",
            "slide WordSlider 5", "back", "start /MainPage.xaml?q=benefit", "start /MainPage.xaml?q=zeal")
        Dim screens As String() = PhoneSession.Screens(printed)
        Assert.Contains("EngBox: benefit", screens(screens.Length - 2))
        Assert.Contains("DateBox: 共5 第2", screens(screens.Length - 2))
        Assert.Contains("EngBox: zeal", screens.Last())
        Assert.Contains("PhoneticBox: 这个词没有收录啊", screens.Last())
    End Sub

    <Fact>
    Public Sub BackDeletesTheImagesThatNoTileUses()
        Dim phone As New PhoneSession
        phone.Run()
        Dim images As String = Path.Combine(phone.Store, "Shared", "ShellContent")
        ' unpinned.jpg belongs to no tile; after pinning curious and Zeal, back leaves only their
        ' four images, and the ordinal sort puts the capital Z first.
        File.WriteAllText(Path.Combine(images, "unpinned.jpg"), "")
        phone.Run("slide WordSlider 3", "tap 固定到开始屏幕", "tap StackPanel1", "start /MainPage.xaml?q=Zeal", "tap 固定到开始屏幕", "tap StackPanel1", "back")
        Assert.Equal({"Zeal.jpg", "Zeal_bak.jpg", "curious.jpg", "curious_bak.jpg"}, Directory.GetFiles(images).Select(AddressOf Path.GetFileName).Order(StringComparer.Ordinal))
    End Sub
End Class
