Imports Xunit

Public Class CalendarTests

    <Fact>
    Public Sub TheCalendarItemSignsInOnceThenAddsTheShownWordAsAnAllDayEvent()
        ' Slider value 4 picks diligent, the fourth sample word, and the "next" tap (下一个) between
        ' the two add-to-calendar taps (添加到日历) moves to eager.
        Dim printed As String = New PhoneSession().Run("slide WordSlider 4", "tap 添加到日历", "tap 下一个", "tap 添加到日历")
        ' Splitting on the echoed touch puts the first calendar tap's output at index 1 and the
        ' second tap's output at index 2.
        Dim first As String = printed.Split("> tap 添加到日历")(1)
        Dim again As String = printed.Split("> tap 添加到日历")(2)
        Assert.Contains("[Live] sign-in (wl.skydrive, wl.signin, wl.calendars) -> Connected" & vbLf & "[Live] POST me/calendars {name=每日一词} -> calendar.1", first)
        Assert.Contains($"[Live] POST calendar.1/events {{name=diligent, description=---{vbCrLf}adj. 勤奋的, start_time={Date.Today:s}, end_time={Date.Today.AddDays(1):s}, is_all_day_event=True}} -> event.1", first)
        Assert.Contains("[Toast] 已添加到日历: diligent", first)
        ' The second tap must not sign in again, and its event is expected under calendar.2.
        Assert.DoesNotContain("sign-in", again)
        Assert.Contains("[Live] POST calendar.2/events {name=eager,", again)
        Assert.Contains("[Toast] 已添加到日历: eager", again)
    End Sub
End Class
