' Stand-in for the phone's Silverlight core (System.Windows): elements keep their state and raise
' their events; nothing is drawn. The phone's part (PhoneHost) touches them and prints them.
Imports System.Collections.Generic
Imports System.Windows.Input
Imports System.Windows.Media

Namespace System.Windows

    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum

    Public Enum TextWrapping
        NoWrap
        Wrap
    End Enum

    Public Enum MessageBoxButton
        OK
        OKCancel
    End Enum

    Public Enum MessageBoxResult
        OK = 1
        Cancel = 2
    End Enum

    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double
        Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
            Me.Left = left : Me.Top = top : Me.Right = right : Me.Bottom = bottom
        End Sub
    End Structure

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub RoutedEventHandler(sender As Object, e As RoutedEventArgs)

    Public Class RoutedPropertyChangedEventArgs(Of T)
        Inherits RoutedEventArgs
        Public Sub New(oldValue As T, newValue As T)
            Me.OldValue = oldValue
            Me.NewValue = newValue
        End Sub
        Public ReadOnly Property OldValue As T
        Public ReadOnly Property NewValue As T
    End Class

    Public Delegate Sub RoutedPropertyChangedEventHandler(Of T)(sender As Object, e As RoutedPropertyChangedEventArgs(Of T))

    ''' <summary>The application object: Current, the theme's resources, the root visual and the XAML loader.</summary>
    Public Class Application
        Public Shared Property Current As Application
        Public ReadOnly Property Resources As New Dictionary(Of Object, Object)
        Public Property RootVisual As UIElement

        Public Sub New()
            Current = Me
            Resources("PhoneAccentColor") = Color.FromArgb(255, 27, 161, 226)
        End Sub

        ''' <summary>Reads "/ASSEMBLY;component/NAME.xaml", embedded in the component's assembly, into the component.</summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            XamlLoader.Load(component, resourceLocator.OriginalString)
        End Sub
    End Class

    Public Class UIElement
        Public Property Visibility As Visibility = Visibility.Visible
        Public Property Opacity As Double = 1
        Public Event Tap As EventHandler(Of GestureEventArgs)
        Public Event ManipulationStarted As EventHandler(Of ManipulationStartedEventArgs)
        Public Event ManipulationCompleted As EventHandler(Of ManipulationCompletedEventArgs)
        Public Event GotFocus As RoutedEventHandler

        ''' <summary>The element that has the keyboard focus, on the phone there is one at a time.</summary>
        Public Shared Property FocusedElement As UIElement

        Public Function Focus() As Boolean
            If FocusedElement IsNot Me Then
                FocusedElement = Me
                RaiseEvent GotFocus(Me, New RoutedEventArgs)
            End If
            Return True
        End Function

        Public Sub RaiseTap()
            RaiseEvent Tap(Me, New GestureEventArgs)
        End Sub

        Public Sub RaiseManipulationStarted()
            RaiseEvent ManipulationStarted(Me, New ManipulationStartedEventArgs)
        End Sub

        Public Sub RaiseManipulationCompleted()
            RaiseEvent ManipulationCompleted(Me, New ManipulationCompletedEventArgs)
        End Sub
    End Class

    Public Class FrameworkElement
        Inherits UIElement
        Public Property Name As String
        Public Property Width As Double = Double.NaN
        Public Property Height As Double = Double.NaN
        Public Property MaxHeight As Double = Double.PositiveInfinity
        Public Property Margin As Thickness
        Public Property VerticalAlignment As VerticalAlignment = VerticalAlignment.Stretch

        ''' <summary>Names that the XAML loader met under the element it loaded, by x:Name.</summary>
        Friend NameScope As Dictionary(Of String, Object)

        Public Function FindName(name As String) As Object
            Dim found As Object = Nothing
            If NameScope IsNot Nothing Then NameScope.TryGetValue(name, found)
            Return found
        End Function
    End Class

    ''' <summary>Prints its caption and text; with OK and Cancel the answer (ok or cancel) is the next input line.</summary>
    Public NotInheritable Class MessageBox
        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Return Show(messageBoxText, "", MessageBoxButton.OK)
        End Function

        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Console.WriteLine("[MessageBox] " & caption & ": " & messageBoxText)
            If button = MessageBoxButton.OK Then Return MessageBoxResult.OK
            Console.WriteLine("[MessageBox] ok / cancel?")
            Dim answer As String = Console.ReadLine()
            Console.WriteLine("> " & answer)
            Return If(String.Equals(answer?.Trim(), "ok", StringComparison.OrdinalIgnoreCase), MessageBoxResult.OK, MessageBoxResult.Cancel)
        End Function
    End Class

End Namespace
