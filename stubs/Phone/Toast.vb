' Stand-in for Coding4Fun's ToastPrompt: Show prints the toast's title and message.
Imports System.Windows.Controls

Namespace Coding4Fun.Phone.Controls

    Public Class ToastPrompt
        Inherits Control
        Public Property Title As String
        Public Property Message As String
        Public Property TextOrientation As Orientation
        Public Property MillisecondsUntilHidden As Integer

        Public Sub Show()
            Console.WriteLine("[Toast] " & Title & ": " & Message)
        End Sub
    End Class

End Namespace
