Imports System.IO
Imports Xunit

''' <summary>The card jobs of MainPage, on the sample list (abandon, benefit, curious, diligent, eager).</summary>
Public Class CardTests

    <Fact>
    Public Sub LaunchShowsTheSampleListThenReopensAtTheLastWord()
        Dim phone As New PhoneSession
        ' The run starts on a fresh store, so the sample list is in use; slider value 5 is eager,
        ' its last word.
        Dim first As String = phone.Run("slide WordSlider 5")
        Assert.Contains("[MessageBox] 正在使用示例生词本", first)
        Dim card As String = PhoneSession.Screens(first).Last()
        Assert.Contains("EngBox: eager", card)
        Assert.Contains("PhoneticBox: [ˈiːɡə(r)]", card)
        ' The second definition line is indented nine spaces, the width of "DefiBox: ", so it
        ' lines up under the first.
        Assert.Contains("DefiBox: adj. 渴望的" & vbLf & "         adj. 热切的", card)
        ' DateBox reads "total 5, number 5, added:" and then the word's date.
        Assert.Contains("DateBox: 共5 第5 添加时间：2012-05-05", card)

        ' A run with no touches prints only the launch screen, and that screen must show eager, so
        ' the position is kept between runs.
        Assert.Contains("EngBox: eager", PhoneSession.Screens(phone.Run()).Single())

        ' Writing abc.xml straight into the store replaces the sample list for the next run, so
        ' the sample-list message must not appear.
        File.WriteAllText(Path.Combine(phone.Store, "abc.xml"),
            "<FCVocaPhraseList><Phrases><Eng>zeal</Eng><Phonetic>[ziːl]</Phonetic><Defi>n. 热心</Defi><Date>2013-01-01</Date><Audio></Audio></Phrases></FCVocaPhraseList>")
        ' With one word in the list, "next" can only land on zeal again, so DateBox reads 1 of 1.
        Dim imported As String = phone.Run("tap 下一个")
        Assert.DoesNotContain("正在使用示例生词本", imported)
        Assert.Contains("EngBox: zeal", imported)
        Assert.Contains("DateBox: 共1 第1 添加时间：2013-01-01", imported)
    End Sub

    <Fact>
    Public Sub AFirstLaunchOnAnEmptyListShowsNoCard()
        Dim phone As New PhoneSession
        ' The first run only creates the store.
        phone.Run()
        File.WriteAllText(Path.Combine(phone.Store, "abc.xml"), "<FCVocaPhraseList />")
        ' Deleting the settings file makes the next run a first launch again, this time on an
        ' empty list, where neither a crash nor any card may appear.
        File.Delete(Path.Combine(phone.Store, "__ApplicationSettings"))
        Dim printed As String = phone.Run("tap 下一个")
        Assert.DoesNotContain("crashed", printed)
        Assert.DoesNotContain("EngBox", printed)
    End Sub

    <Fact>
    Public Sub PreviousAndNextWrapAtBothEnds()
        ' Screen 0 is the launch and the slide prints two screens, so screens 3 to 5 follow
        ' previous, next and next: from abandon, previous wraps to eager, next wraps back to
        ' abandon, and next again gives benefit.
        Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run("slide WordSlider 1", "tap 上一个", "tap 下一个", "tap 下一个"))
        Assert.Contains("EngBox: eager", screens(3))
        Assert.Contains("EngBox: abandon", screens(4))
        Assert.Contains("EngBox: benefit", screens(5))
    End Sub

    <Fact>
    Public Sub SlidingShowsTheIndexThenTheWord()
        Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run("slide WordSlider 4"))
        Assert.Contains("IndexBox: 4", screens(1))
        ' While the slider moves, only the index is shown, with the contents at opacity 0.4; the
        ' word replaces it on the following screen.
        Assert.Contains("Contents:  (opacity 0.4)", screens(1))
        Assert.DoesNotContain("IndexBox", screens(2))
        Assert.Contains("EngBox: diligent", screens(2))
    End Sub

    <Fact>
    Public Sub AutoplayAdvancesEachIntervalWithTheDefinitionDimmedUntilStopped()
        ' Trace: after the autoplay tap, abandon's definition is dimmed to 0.1 and the bar offers
        ' stop; 1.5 s in it is undimmed; 3.5 s in the card is benefit; after stop, 3.5 more
        ' seconds leave benefit showing.
        Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run(
            "slide WordSlider 1", "tap 自动播放", "wait 1.5", "wait 2", "tap 停止", "wait 3.5"))
        Assert.Contains("DefiBox: v. 放弃", screens(3))
        Assert.Contains("(opacity 0.1)", screens(3))
        Assert.Contains("[app bar] 上一个 | 下一个 | 停止 | 发音", screens(3))
        Assert.Contains("EngBox: abandon", screens(4))
        Assert.DoesNotContain("opacity", screens(4))
        Assert.Contains("EngBox: benefit", screens(5))
        Assert.Contains("[app bar] 上一个 | 下一个 | 自动播放 | 发音", screens(6))
        Assert.Contains("EngBox: benefit", screens(7))
    End Sub

    <Fact>
    Public Sub AutoplayWithAOneSecondIntervalDoesNotDim()
        ' The interval is set to one second on the settings page; the definition is then never
        ' dimmed, and benefit follows within 1.5 seconds.
        Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run(
            "tap 设置", "slide Slider1 1", "tap 返回", "slide WordSlider 1", "tap 自动播放", "wait 1.5"))
        Assert.DoesNotContain("opacity", screens(7))
        Assert.Contains("EngBox: benefit", screens(8))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheWordAfterOkAndKeepsItAfterCancel()
        Dim phone As New PhoneSession
        ' Cancel keeps benefit as 2 of 5; OK removes it, so curious moves up to 2 of 4, and
        ' abc.xml is rewritten without benefit.
        Dim screens As String() = PhoneSession.Screens(phone.Run("slide WordSlider 2", "tap 删除这个词", "cancel", "tap 删除这个词", "ok"))
        Assert.Contains("EngBox: benefit", screens(3))
        Assert.Contains("DateBox: 共5 第2", screens(3))
        Assert.Contains("EngBox: curious", screens(4))
        Assert.Contains("DateBox: 共4 第2", screens(4))
        Dim stored As String = File.ReadAllText(Path.Combine(phone.Store, "abc.xml"))
        Assert.DoesNotContain("benefit", stored)
        Assert.Contains("curious", stored)
    End Sub

    <Fact>
    Public Sub TurningResizesTheDefinitionOnlyWithAutoRotateOn()
        ' The first turn happens with AutoRotate off, so the height stays 440; once the switch is
        ' on, landscape gives 300 and portrait gives 440 again.
        Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run(
            "rotate landscape", "tap 设置", "toggle AutoRotate", "tap 返回", "rotate landscape", "rotate portrait"))
        Assert.Contains("ScrollViewer1: max height 440", screens(1))
        Assert.Contains("ScrollViewer1: max height 300", screens(5))
        Assert.Contains("ScrollViewer1: max height 440", screens(6))
    End Sub
End Class
