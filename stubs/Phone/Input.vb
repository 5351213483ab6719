' Stand-in for the phone's touch events (System.Windows.Input).
Namespace System.Windows.Input

    Public Class GestureEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class ManipulationStartedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class ManipulationCompletedEventArgs
        Inherits RoutedEventArgs
    End Class

End Namespace
