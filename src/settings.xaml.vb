' Settings page that mirrors three values in the application's isolated storage settings. The
' AutoRotate and AutoSpeak flags are stored by key presence alone: checking a box adds the key
' with the text "True", unchecking removes it, and each change is saved at once. The autoplay
' interval is stored as a whole-number string, written when a slider drag finishes, while the
' label follows every value change.
Imports System
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Phone.Controls

Partial Public Class settings
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Reloading on every arrival keeps the controls in step with storage, including after coming
    ''' back from the import page.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(e As System.Windows.Navigation.NavigationEventArgs)
        loadSettings()
    End Sub

    Private Sub AutoRotate_Checked(sender As Object, e As RoutedEventArgs) Handles AutoRotate.Checked
        ' Setting IsChecked in loadSettings also raises this handler, so the Contains guard stops
        ' Add from being called for a key that already exists, which would throw.
        If Not appSettings.Contains("AutoRotate") Then
            appSettings.Add("AutoRotate", "True")
            appSettings.Save()
        End If
    End Sub

    Private Sub loadSettings()
        If appSettings.Contains("AutoRotate") Then
            AutoRotate.IsChecked = True
        Else
            AutoRotate.IsChecked = False
        End If
        If appSettings.Contains("AutoSpeak") Then
            AutoSpeak.IsChecked = True
        Else
            AutoSpeak.IsChecked = False
        End If
        If appSettings.Contains("AutoPlayInterval") = False Then
            Slider1.Value = 3
            TextBlock1.Text = "自动播放时间间隔：3秒"
        Else
            ' The interval is stored as a string, so CDbl converts it back; a stored "5" gives a
            ' slider value of 5 and a label of 5 seconds.
            Dim SliderValue = TryCast(IsolatedStorageSettings.ApplicationSettings("AutoPlayInterval"), String)
            Slider1.Value = CDbl(SliderValue)
            TextBlock1.Text = "自动播放时间间隔：" & Slider1.Value & "秒"
        End If
    End Sub

    Private Sub AutoSpeak_Checked(sender As Object, e As RoutedEventArgs) Handles AutoSpeak.Checked
        If Not appSettings.Contains("AutoSpeak") Then
            appSettings.Add("AutoSpeak", "True")
            appSettings.Save()
        End If
    End Sub

    Private Sub AutoSpeak_Unchecked(sender As Object, e As RoutedEventArgs) Handles AutoSpeak.Unchecked
        If appSettings.Contains("AutoSpeak") Then
            appSettings.Remove("AutoSpeak")
            appSettings.Save()
        End If
    End Sub

    Private Sub AutoRotate_Unchecked(sender As Object, e As RoutedEventArgs) Handles AutoRotate.Unchecked
        If appSettings.Contains("AutoRotate") Then
            appSettings.Remove("AutoRotate")
            appSettings.Save()
        End If
    End Sub

    Private Sub ApplicationBarIconButton1_Click(sender As Object, e As EventArgs) Handles ApplicationBarIconButton1.Click
        NavigationService.GoBack()
    End Sub

    Private Sub Import_Click(sender As Object, e As RoutedEventArgs) Handles Import.Click
        NavigationService.Navigate(New Uri("/ImportPage.xaml", UriKind.Relative))
    End Sub

    Private Sub Slider1_ManipulationCompleted(sender As Object, e As System.Windows.Input.ManipulationCompletedEventArgs) Handles Slider1.ManipulationCompleted
        If Not appSettings.Contains("AutoPlayInterval") Then
            ' N0 rounds to a whole number, so a drag ending at 3.6 stores "4". Add is used only
            ' for a new key, and an existing key is overwritten through the indexer.
            appSettings.Add("AutoPlayInterval", Slider1.Value.ToString("N0"))
            appSettings.Save()
        Else
            appSettings("AutoPlayInterval") = Slider1.Value.ToString("N0")
            appSettings.Save()
        End If
    End Sub

    Private Sub Slider1_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles Slider1.ValueChanged
        ' Also raised when loadSettings assigns the slider value, though loadSettings then writes
        ' the label itself right after.
        TextBlock1.Text = "自动播放时间间隔：" & Slider1.Value.ToString("N0") & "秒"
    End Sub

    Dim appSettings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings

    Private Sub Skydrive_Click(sender As Object, e As RoutedEventArgs) Handles Skydrive.Click
        NavigationService.Navigate(New Uri("/skydrive.xaml", UriKind.Relative))
    End Sub
End Class
