Imports System.IO
Imports Xunit

Public Class SettingsTests

    <Fact>
    Public Sub SwitchesAndIntervalAreStoredAndShownAgain()
        Dim phone As New PhoneSession
        Dim screens As String() = PhoneSession.Screens(phone.Run(
            "tap 设置", "toggle AutoRotate", "toggle AutoSpeak", "toggle AutoSpeak", "slide Slider1 4.6", "tap 返回", "tap 设置"))
        Assert.Contains("TextBlock1: 自动播放时间间隔：5秒", screens(6))
        Assert.StartsWith("MainPage", screens(7))
        Assert.Contains("AutoRotate: 自动旋转 on", screens(8))
        Assert.Contains("AutoSpeak: 自动发音 off", screens(8))
        Assert.Contains("Slider1: 5 (1..10)", screens(8))
        ' The settings file in the store holds one Setting element per key.
        Dim stored As String = File.ReadAllText(Path.Combine(phone.Store, "__ApplicationSettings"))
        Assert.Contains("<Setting Key=""AutoPlayInterval"">5</Setting>", stored)
        Assert.Contains("<Setting Key=""AutoRotate"">", stored)
        Assert.DoesNotContain("AutoSpeak", stored)
    End Sub

    <Fact>
    Public Sub ImportAndSkydriveOpenTheirPages()
        ' Back from the import page returns to the settings page, from which Skydrive opens its
        ' own page.
        Dim screens As String() = PhoneSession.Screens(New PhoneSession().Run("tap 设置", "tap Import", "back", "tap Skydrive"))
        Assert.StartsWith("ImportPage", screens(2))
        Assert.StartsWith("settings", screens(3))
        Assert.StartsWith("Skydrive", screens(4))
    End Sub
End Class
