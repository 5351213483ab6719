' Stand-in for the phone's UI thread dispatcher (System.Windows.Threading): one queue of work on the
' app's thread, which is also that thread's SynchronizationContext, so the real WebClient's
' completions run on it; it counts the operations still running, and fires timers in real time.
Imports System.Collections.Generic
Imports System.Threading

Namespace System.Windows.Threading

    Public Class Dispatcher
        Inherits SynchronizationContext

        Public Shared Shadows Property Current As Dispatcher
        Private ReadOnly _work As New Queue(Of Action)
        Private ReadOnly _signal As New AutoResetEvent(False)
        Private _running As Integer
        Friend ReadOnly Timers As New List(Of DispatcherTimer)

        ''' <summary>Makes this dispatcher the app thread's: call it on that thread.</summary>
        Public Sub New()
            Current = Me
            SetSynchronizationContext(Me)
        End Sub

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            SyncLock _work
                _work.Enqueue(Sub() d(state))
            End SyncLock
            _signal.Set()
        End Sub

        Public Overrides Sub OperationStarted()
            Interlocked.Increment(_running)
        End Sub

        Public Overrides Sub OperationCompleted()
            Interlocked.Decrement(_running)
            _signal.Set()
        End Sub

        ''' <summary>
        ''' Runs posted work and due timer ticks for the given seconds; with untilIdle it stops
        ''' earlier, once no work is queued and no operation is running.
        ''' </summary>
        Public Sub Run(seconds As Double, untilIdle As Boolean)
            Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(seconds)
            Do
                Dim item As Action = Nothing
                SyncLock _work
                    If _work.Count > 0 Then item = _work.Dequeue()
                End SyncLock
                If item IsNot Nothing Then
                    item()
                    Continue Do
                End If
                Dim now As DateTime = DateTime.UtcNow
                Dim nextDue As DateTime = deadline
                For Each timer In Timers.ToArray()
                    If timer.Due <= now Then
                        timer.Fire()
                        Continue Do
                    End If
                    If timer.Due < nextDue Then nextDue = timer.Due
                Next
                If untilIdle AndAlso Volatile.Read(_running) = 0 Then Exit Do
                If now >= deadline Then Exit Do
                _signal.WaitOne(nextDue - now)
            Loop
        End Sub
    End Class

    Public Class DispatcherTimer
        Public Property Interval As TimeSpan
        Public Event Tick As EventHandler
        Friend Due As DateTime

        Public Sub Start()
            Due = DateTime.UtcNow + Interval
            If Not Dispatcher.Current.Timers.Contains(Me) Then Dispatcher.Current.Timers.Add(Me)
        End Sub

        Public Sub [Stop]()
            Dispatcher.Current.Timers.Remove(Me)
        End Sub

        Friend Sub Fire()
            Due = DateTime.UtcNow + Interval
            RaiseEvent Tick(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
