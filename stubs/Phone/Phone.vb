' Stand-in for the phone's page model, app bar, Start tiles and tasks (Microsoft.Phone, its toolkit's
' ToggleSwitch, System.Windows.Navigation): state and events only; PhoneHost does the phone's part.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Navigation
Imports System.Windows.Threading
Imports Microsoft.Phone.Shell

Namespace Microsoft.Phone.Controls

    Public Enum SupportedPageOrientation
        Portrait = 1
        Landscape = 2
        PortraitOrLandscape = 3
    End Enum

    <Flags>
    Public Enum PageOrientation
        None = 0
        Portrait = 1
        Landscape = 2
        PortraitUp = 5
        ''' <summary>
        ''' The phone's PageOrientation also has PortraitDown and LandscapeRight, which this stub
        ''' lacks.
        ''' </summary>
        LandscapeLeft = 18
    End Enum

    Public Class OrientationChangedEventArgs
        Inherits EventArgs
        Public Sub New(orientation As PageOrientation)
            Me.Orientation = orientation
        End Sub
        Public ReadOnly Property Orientation As PageOrientation
    End Class

    Public Class PhoneApplicationPage
        Inherits FrameworkElement
        Public Property Content As UIElement
        Public Property ApplicationBar As ApplicationBar
        Public Property SupportedOrientations As SupportedPageOrientation = SupportedPageOrientation.Portrait
        Private _orientation As PageOrientation = PageOrientation.PortraitUp
        Public Property NavigationService As NavigationService
        Public Event OrientationChanged As EventHandler(Of OrientationChangedEventArgs)
        Public Event BackKeyPress As EventHandler(Of CancelEventArgs)

        Protected Overridable Sub OnNavigatedTo(e As NavigationEventArgs)
        End Sub

        Friend Sub NavigatedTo(e As NavigationEventArgs)
            OnNavigatedTo(e)
        End Sub

        ''' <summary>Turns the page, as far as SupportedOrientations allow; False when it stays as it is.</summary>
        Public Function Rotate(orientation As PageOrientation) As Boolean
            ' The phone turns a page when the device rotates, and its page has no such method;
            ' this lets a caller turn it instead.
            If (CInt(SupportedOrientations) And CInt(orientation) And 3) = 0 OrElse (CInt(_orientation) And CInt(orientation) And 3) <> 0 Then Return False
            _orientation = orientation
            RaiseEvent OrientationChanged(Me, New OrientationChangedEventArgs(orientation))
            Return True
        End Function

        ''' <summary>Raises BackKeyPress; False when a handler cancelled it.</summary>
        Public Function PressBack() As Boolean
            Dim e As New CancelEventArgs
            RaiseEvent BackKeyPress(Me, e)
            Return Not e.Cancel
        End Function
    End Class

    ''' <summary>The root frame: the app's page stack, navigated through its NavigationService.</summary>
    Public Class PhoneApplicationFrame
        Inherits FrameworkElement
        Public ReadOnly Property NavigationService As New NavigationService

        Public Function Navigate(source As Uri) As Boolean
            Return NavigationService.Navigate(source)
        End Function
    End Class

    Public Class ToggleSwitch
        Inherits System.Windows.Controls.Control
        Private _isChecked As Boolean?
        Public Property Header As Object
        Public Event Checked As EventHandler(Of RoutedEventArgs)
        Public Event Unchecked As EventHandler(Of RoutedEventArgs)

        Public Property IsChecked As Boolean?
            Get
                Return _isChecked
            End Get
            Set(value As Boolean?)
                If Nullable.Equals(value, _isChecked) Then Return
                _isChecked = value
                ' Nothing raises Unchecked here, while the toolkit's ToggleSwitch raises
                ' Indeterminate for it.
                If value = True Then RaiseEvent Checked(Me, New RoutedEventArgs) Else RaiseEvent Unchecked(Me, New RoutedEventArgs)
            End Set
        End Property
    End Class

End Namespace

Namespace System.Windows.Navigation

    Public Enum NavigationMode
        [New]
        Back
    End Enum

    Public Class NavigationEventArgs
        Inherits EventArgs
        Public Sub New(uri As Uri, navigationMode As NavigationMode)
            Me.Uri = uri
            Me.NavigationMode = navigationMode
        End Sub
        Public ReadOnly Property Uri As Uri
        Public ReadOnly Property NavigationMode As NavigationMode
    End Class

    ''' <summary>
    ''' Keeps the back stack. As on the phone, a navigation runs after the work that asked for it:
    ''' the page that the address names (its file name, without case) is created and shown.
    ''' </summary>
    Public Class NavigationService
        Private ReadOnly _pages As New List(Of Microsoft.Phone.Controls.PhoneApplicationPage)
        Private ReadOnly _uris As New List(Of Uri)

        Public ReadOnly Property CurrentPage As Microsoft.Phone.Controls.PhoneApplicationPage
            Get
                Return If(_pages.Count = 0, Nothing, _pages(_pages.Count - 1))
            End Get
        End Property

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return _pages.Count > 1
            End Get
        End Property

        Public Function Navigate(source As Uri) As Boolean
            Dispatcher.Current.Post(Sub(state) Show(source), Nothing)
            Return True
        End Function

        ''' <summary>
        ''' The phone's GoBack throws at once when CanGoBack is False; this one checks nothing
        ''' before posting the step back.
        ''' </summary>
        Public Sub GoBack()
            Dispatcher.Current.Post(Sub(state)
                                        _pages.RemoveAt(_pages.Count - 1)
                                        _uris.RemoveAt(_uris.Count - 1)
                                        CurrentPage.NavigatedTo(New NavigationEventArgs(_uris(_uris.Count - 1), NavigationMode.Back))
                                    End Sub, Nothing)
        End Sub

        Private Sub Show(source As Uri)
            ' A page is found by the file name alone, matched to a class name without case,
            ' whereas the phone loads the XAML file at that path, so pages with one name in
            ' different folders resolve to the same class here.
            Dim name As String = Path.GetFileNameWithoutExtension(source.OriginalString.Split("?"c)(0))
            Dim pageType As Type = Array.Find(Application.Current.GetType().Assembly.GetTypes(),
                Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso t.IsSubclassOf(GetType(Microsoft.Phone.Controls.PhoneApplicationPage)))
            Dim page = CType(Activator.CreateInstance(pageType), Microsoft.Phone.Controls.PhoneApplicationPage)
            page.NavigationService = Me
            _pages.Add(page)
            _uris.Add(source)
            page.NavigatedTo(New NavigationEventArgs(source, NavigationMode.New))
        End Sub
    End Class

End Namespace

Namespace Microsoft.Phone.Shell

    Public Class ApplicationBar
        Public ReadOnly Property Buttons As New List(Of Object)
        Public ReadOnly Property MenuItems As New List(Of Object)
    End Class

    Public Class ApplicationBarMenuItem
        Public Property Text As String
        Public Property IsEnabled As Boolean = True
        Public Event Click As EventHandler

        Public Sub RaiseClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ApplicationBarIconButton
        Inherits ApplicationBarMenuItem
        Public Property IconUri As Uri
    End Class

    Public MustInherit Class ShellTileData
        Public Property Title As String
    End Class

    Public Class StandardTileData
        Inherits ShellTileData
        Public Property BackgroundImage As Uri
        Public Property Count As Integer?
        Public Property BackTitle As String
        Public Property BackContent As String
        Public Property BackBackgroundImage As Uri
    End Class

    ''' <summary>The Start screen's tiles of this app: its own tile ("/") first, then those it pinned.</summary>
    Public Class ShellTile
        Private Shared ReadOnly _tiles As New List(Of ShellTile) From {New ShellTile With {.NavigationUri = New Uri("/", UriKind.Relative)}}
        Public Property NavigationUri As Uri

        Public Shared ReadOnly Property ActiveTiles As IEnumerable(Of ShellTile)
            Get
                Return _tiles.ToArray()
            End Get
        End Property

        Public Shared Sub Create(navigationUri As Uri, initialData As ShellTileData)
            ' The phone refuses a second tile with a NavigationUri already pinned and sends the
            ' app to the background after pinning; here both the duplicate is kept and the app
            ' runs on.
            _tiles.Add(New ShellTile With {.NavigationUri = navigationUri})
            Console.WriteLine("[Start] pinned tile " & navigationUri.OriginalString & " (" & initialData.Title & ")")
        End Sub

        Public Sub Delete()
            _tiles.Remove(Me)
            Console.WriteLine("[Start] removed tile " & NavigationUri.OriginalString)
        End Sub
    End Class

End Namespace

Namespace Microsoft.Phone.Tasks

    ''' <summary>The phone's web browser is not rebuilt: Show prints the address it would open.</summary>
    Public Class WebBrowserTask
        Public Property Uri As Uri

        Public Sub Show()
            Console.WriteLine("[WebBrowserTask] opens " & Uri.OriginalString)
        End Sub
    End Class

End Namespace
