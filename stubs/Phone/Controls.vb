' Stand-in for the phone's Silverlight controls (System.Windows.Controls): state and events only.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Media

Namespace System.Windows.Controls

    Public Enum Orientation
        Vertical
        Horizontal
    End Enum

    Public Class Control
        Inherits FrameworkElement
        Public Property Foreground As Brush
        Public Property Background As Brush
    End Class

    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New List(Of UIElement)
        Public Property Background As Brush
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String = ""
        Public Property Foreground As Brush
        Public Property FontSize As Double
        Public Property Padding As Thickness
        Public Property TextWrapping As TextWrapping
    End Class

    Public Class TextBox
        Inherits Control
        Public Property Text As String = ""
        Public Property SelectionStart As Integer
        Public Property SelectionLength As Integer

        Public Sub SelectAll()
            SelectionStart = 0
            SelectionLength = Text.Length
        End Sub
    End Class

    Public Class Button
        Inherits Control
        Public Property Content As Object
        Public Event Click As RoutedEventHandler

        ''' <summary>
        ''' Silverlight's Button has no public member that raises Click; this lets a caller press
        ''' the button without input.
        ''' </summary>
        Public Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class ScrollViewer
        Inherits Control
        Public Property Content As Object
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Property IsIndeterminate As Boolean
    End Class

    Public Class Slider
        Inherits Control
        Private _minimum As Double, _maximum As Double = 10, _value As Double
        Public Event ValueChanged As RoutedPropertyChangedEventHandler(Of Double)

        Public Property Minimum As Double
            Get
                Return _minimum
            End Get
            Set(value As Double)
                ' Unlike Silverlight, which raises Maximum to meet a Minimum set above it, Maximum
                ' is left as it is here, so the clamp in Value can settle below the new Minimum.
                _minimum = value
                Me.Value = _value
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return _maximum
            End Get
            Set(value As Double)
                _maximum = Math.Max(value, _minimum)
                Me.Value = _value
            End Set
        End Property

        ''' <summary>Kept between Minimum and Maximum; a change raises ValueChanged.</summary>
        Public Property Value As Double
            Get
                Return _value
            End Get
            Set(value As Double)
                Dim old As Double = _value
                _value = Math.Min(Math.Max(value, _minimum), _maximum)
                If _value <> old Then RaiseEvent ValueChanged(Me, New RoutedPropertyChangedEventArgs(Of Double)(old, _value))
            End Set
        End Property
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)

    Public Class ListBox
        Inherits Control
        Private _selectedIndex As Integer = -1
        Public ReadOnly Property Items As New ObservableCollection(Of Object)
        Public Event SelectionChanged As SelectionChangedEventHandler

        Public Sub New()
            ' Clearing the rows drops the selection, as on the phone.
            AddHandler Items.CollectionChanged, Sub(sender, e) If SelectedIndex >= Items.Count Then SelectedIndex = -1
        End Sub

        Public Property SelectedIndex As Integer
            Get
                Return _selectedIndex
            End Get
            Set(value As Integer)
                If value <> _selectedIndex Then
                    _selectedIndex = value
                    RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs)
                End If
            End Set
        End Property

        Public ReadOnly Property SelectedItem As Object
            Get
                Return If(_selectedIndex = -1, Nothing, Items(_selectedIndex))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The phone's media player is not rebuilt: Play prints what it would play. As on the phone, the
    ''' source is read after the call returns, on the dispatcher; a closed source fails to play.
    ''' </summary>
    Public Class MediaElement
        Inherits FrameworkElement
        Private _source As Stream
        Public Property AutoPlay As Boolean = True

        Public Sub SetSource(stream As Stream)
            _source = stream
        End Sub

        Public Sub Play()
            Dim source As Stream = _source
            Threading.Dispatcher.Current.Post(
                Sub(state)
                    If Not source.CanRead Then
                        Console.WriteLine("[MediaElement] fails: its source is closed")
                        Return
                    End If
                    Using copy As New MemoryStream
                        source.CopyTo(copy)
                        Console.WriteLine("[MediaElement] plays " & copy.Length & " bytes")
                    End Using
                End Sub, Nothing)
        End Sub
    End Class

End Namespace
