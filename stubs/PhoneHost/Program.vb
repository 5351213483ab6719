' PhoneHost does the phone's part and no more: it starts the app in the app's folder, reads typed
' touches from standard input, one a line, runs the work each line started (web requests and
' transfers included, bounded in time) and prints what the page shows.
Imports System.Globalization
Imports System.IO.IsolatedStorage
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Module Program
    ' How long the work of one touch may take, in seconds.
    Private Const WorkLimit As Double = 10
    Private App As BingFlashCardVB.App
    Private Dispatcher As Dispatcher

    ''' <summary>As on the phone, a web response is read whole before the app gets it, so its stream has a Length.</summary>
    Private Class BufferedRequestCreator
        Implements IWebRequestCreate

        Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
            Dim request As HttpWebRequest = WebRequest.CreateHttp(uri)
            request.AllowReadStreamBuffering = True
            Return request
        End Function
    End Class

    Sub Main(args As String())
        Console.OutputEncoding = Text.Encoding.UTF8
        Environment.CurrentDirectory = AppContext.BaseDirectory
        ' Only http addresses get the buffering creator. An https request keeps the desktop
        ' default, so its response is not read whole before the app gets it, unlike the phone,
        ' where every request is buffered by default.
        WebRequest.RegisterPrefix("http://", New BufferedRequestCreator)
        Run(Sub() Start(If(args.Length > 0, args(0), "/MainPage.xaml")))
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            If line.Trim() = "" Then Continue Do
            Console.WriteLine("> " & line)
            Run(Sub() Touch(line.Trim()))
        Loop
        If App IsNot Nothing Then CloseApp()
    End Sub

    ''' <summary>Starts the app anew at the address, as tapping one of its tiles on Start does.</summary>
    Private Sub Start(address As String)
        If App IsNot Nothing Then CloseApp()
        Dispatcher = New Dispatcher
        ' As on the phone, the store has the folder for tile images from the start.
        Using store = IsolatedStorageFile.GetUserStoreForApplication()
            store.CreateDirectory("Shared/ShellContent")
        End Using
        UIElement.FocusedElement = Nothing
        App = New BingFlashCardVB.App
        Console.WriteLine("[Phone] starts the app at " & address)
        App.RootFrame.Navigate(New Uri(address, UriKind.Relative))
    End Sub

    Private Sub CloseApp()
        IsolatedStorageSettings.ApplicationSettings.Save()
        App = Nothing
        Console.WriteLine("[Phone] the app is closed")
    End Sub

    ''' <summary>Does one touch, runs the work it started, and prints the screen; a crash closes the app.</summary>
    Private Sub Run(touch As Action)
        Try
            ' Timer ticks that fell due while the user was typing come first.
            If App IsNot Nothing Then Dispatcher.Run(0, True)
            touch()
            ' The phone sets no such time limit. Work still running after WorkLimit seconds is
            ' left behind, and its completions run at the next touch or wait.
            If App IsNot Nothing Then Dispatcher.Run(WorkLimit, True)
        Catch ex As Exception
            Console.WriteLine("[Phone] the app crashed: " & ex.ToString())
            CloseApp()
        End Try
        If App IsNot Nothing Then Print(CurrentPage)
    End Sub

    Private ReadOnly Property CurrentPage As PhoneApplicationPage
        Get
            Return App.RootFrame.NavigationService.CurrentPage
        End Get
    End Property

    Private Sub Touch(line As String)
        Dim words As String() = line.Split(" "c, 2)
        Dim verb As String = words(0).ToLowerInvariant()
        Dim argument As String = If(words.Length > 1, words(1), "")
        Select Case verb
            Case "start"
                Start(argument)
                Return
            Case "tiles"
                For Each tile In ShellTile.ActiveTiles
                    Console.WriteLine("[Start] tile " & tile.NavigationUri.OriginalString)
                Next
                Return
        End Select
        If App Is Nothing Then
            Console.WriteLine("[Phone] the app is closed: only start and tiles are taken")
            Return
        End If
        Dim page As PhoneApplicationPage = CurrentPage
        Dim nameAndValue As String() = argument.Split(" "c, 2)
        Dim element As Object = page.FindName(nameAndValue(0))
        Dim barItems = If(page.ApplicationBar?.Buttons.Concat(page.ApplicationBar.MenuItems), {}).Cast(Of ApplicationBarMenuItem)()
        If element Is Nothing AndAlso {"tap", "type", "slide", "select", "toggle"}.Contains(verb) AndAlso Not (verb = "tap" AndAlso barItems.Any(Function(i) i.Text = argument)) Then
            Console.WriteLine("[Phone] nothing on this page is called " & nameAndValue(0))
            Return
        End If
        Select Case verb
            Case "tap"
                Dim item As ApplicationBarMenuItem = barItems.FirstOrDefault(Function(i) i.Text = argument)
                If item IsNot Nothing Then
                    If item.IsEnabled Then item.RaiseClick() Else Console.WriteLine("[Phone] " & argument & " is disabled")
                ElseIf TypeOf element Is Button Then
                    CType(element, Button).RaiseClick()
                Else
                    CType(element, UIElement).RaiseTap()
                End If
            Case "type"
                Dim box = CType(element, TextBox)
                If UIElement.FocusedElement IsNot box Then
                    box.SelectionStart = box.Text.Length
                    box.SelectionLength = 0
                    box.Focus()
                End If
                Dim typed As String = If(nameAndValue.Length > 1, nameAndValue(1), "")
                box.Text = box.Text.Remove(box.SelectionStart, box.SelectionLength).Insert(box.SelectionStart, typed)
                box.SelectionStart += typed.Length
                box.SelectionLength = 0
            Case "slide"
                Dim slider = CType(element, Slider)
                slider.RaiseManipulationStarted()
                ' The value jumps to the typed number in one assignment between the manipulation
                ' events, where a finger on the phone passes through the values in between.
                slider.Value = Double.Parse(nameAndValue(1), CultureInfo.InvariantCulture)
                Console.WriteLine("[Phone] sliding")
                Print(page)
                slider.RaiseManipulationCompleted()
            Case "select"
                CType(element, ListBox).SelectedIndex = Integer.Parse(nameAndValue(1))
            Case "toggle"
                Dim switch = CType(element, ToggleSwitch)
                switch.IsChecked = Not switch.IsChecked
            Case "rotate"
                If Not page.Rotate(If(argument = "landscape", PageOrientation.LandscapeLeft, PageOrientation.PortraitUp)) Then
                    Console.WriteLine("[Phone] the page stays as it is")
                End If
            Case "back"
                If page.PressBack() Then
                    If App.RootFrame.NavigationService.CanGoBack Then App.RootFrame.NavigationService.GoBack() Else CloseApp()
                End If
            Case "wait"
                Dispatcher.Run(Double.Parse(argument, CultureInfo.InvariantCulture), False)
            Case Else
                Console.WriteLine("[Phone] unknown touch: " & line)
        End Select
    End Sub

    ''' <summary>Prints each visible text with its element's name, slider values, list rows and the app bar.</summary>
    Private Sub Print(page As PhoneApplicationPage)
        Console.WriteLine("--- " & page.GetType().Name & " ---")
        PrintElement(page.Content)
        If page.ApplicationBar IsNot Nothing Then
            Dim describe = Function(item As ApplicationBarMenuItem) item.Text & If(item.IsEnabled, "", " (disabled)")
            For Each bar In {("[app bar] ", page.ApplicationBar.Buttons), ("[menu] ", page.ApplicationBar.MenuItems)}
                If bar.Item2.Count > 0 Then Console.WriteLine(bar.Item1 & String.Join(" | ", bar.Item2.Cast(Of ApplicationBarMenuItem)().Select(describe)))
            Next
        End If
    End Sub

    Private Sub PrintElement(element As Object)
        Dim visual = TryCast(element, FrameworkElement)
        If visual Is Nothing OrElse visual.Visibility = Visibility.Collapsed Then Return
        Dim shown As String = Nothing
        Select Case True
            Case TypeOf visual Is TextBlock
                shown = CType(visual, TextBlock).Text
                If shown = "" Then shown = Nothing
            Case TypeOf visual Is TextBox
                shown = "[" & CType(visual, TextBox).Text & "]"
            Case TypeOf visual Is Slider
                Dim slider = CType(visual, Slider)
                shown = String.Format(CultureInfo.InvariantCulture, "{0:0.##} ({1:0.##}..{2:0.##})", slider.Value, slider.Minimum, slider.Maximum)
            Case TypeOf visual Is ToggleSwitch
                shown = CType(visual, ToggleSwitch).Header & If(CType(visual, ToggleSwitch).IsChecked = True, " on", " off")
            Case TypeOf visual Is Button
                shown = "[" & CType(visual, Button).Content & "]"
            Case TypeOf visual Is ProgressBar
                If CType(visual, ProgressBar).IsIndeterminate Then shown = "busy"
            Case TypeOf visual Is ScrollViewer
                If Not Double.IsInfinity(visual.MaxHeight) Then shown = "max height " & visual.MaxHeight
            Case TypeOf visual Is ListBox
                Dim list = CType(visual, ListBox)
                shown = String.Join(vbLf, list.Items.Select(Function(row, i) If(i = list.SelectedIndex, "* ", "  ") & i & " " & RowText(row)))
        End Select
        If visual.Opacity < 1 Then shown &= " (opacity " & visual.Opacity.ToString(CultureInfo.InvariantCulture) & ")"
        If shown IsNot Nothing Then
            Dim label As String = If(visual.Name, visual.GetType().Name) & ": "
            Console.WriteLine(label & shown.Replace(vbCrLf, vbLf).Replace(vbLf, vbLf & New String(" "c, label.Length)))
        End If
        If TypeOf visual Is Panel Then
            For Each child In CType(visual, Panel).Children
                PrintElement(child)
            Next
        ElseIf TypeOf visual Is ScrollViewer Then
            PrintElement(CType(visual, ScrollViewer).Content)
        End If
    End Sub

    ''' <summary>A list row's texts; a text in a colour other than black shows that colour.</summary>
    Private Function RowText(row As Object) As String
        Dim block = TryCast(row, TextBlock)
        If block IsNot Nothing Then
            Dim brush = TryCast(block.Foreground, SolidColorBrush)
            Return block.Text & If(brush Is Nothing OrElse brush.Color.Equals(Colors.Black), "", " (" & brush.Color.ToString() & ")")
        End If
        Dim panel = TryCast(row, Panel)
        Return If(panel Is Nothing, row.ToString(), String.Join(" ", panel.Children.Select(AddressOf RowText).Where(Function(t) t <> "")))
    End Function
End Module
