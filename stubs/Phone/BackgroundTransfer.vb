' Stand-in for the phone's background transfer service: Add downloads the request's address over
' HTTP in the background into the isolated-store path that DownloadLocation names, and refuses a
' request whose DownloadLocation a queued one has; Remove cancels the download. The request's
' state follows the download; its events run on the dispatcher of the app that handles them.
Imports System.Collections.Generic
Imports System.IO.IsolatedStorage
Imports System.Net.Http
Imports System.Windows.Threading

Namespace Microsoft.Phone.BackgroundTransfer

    ''' <summary>
    ''' The phone's TransferStatus also has waiting and paused states (such as Waiting,
    ''' WaitingForWiFi, WaitingForExternalPower and Paused), which this stub never reports: a
    ''' request here goes straight from None to Transferring to Completed.
    ''' </summary>
    Public Enum TransferStatus
        None
        Transferring
        Completed
    End Enum

    Public Class BackgroundTransferEventArgs
        Inherits EventArgs
        Public Sub New(request As BackgroundTransferRequest)
            Me.Request = request
        End Sub
        Public ReadOnly Property Request As BackgroundTransferRequest
    End Class

    Public NotInheritable Class BackgroundTransferRequest
        Implements IDisposable
        Private ReadOnly _statusHandlers As New List(Of (Dispatcher, EventHandler(Of BackgroundTransferEventArgs)))
        Private ReadOnly _progressHandlers As New List(Of (Dispatcher, EventHandler(Of BackgroundTransferEventArgs)))
        Friend ReadOnly Cancel As New Threading.CancellationTokenSource

        Public Sub New(requestUri As Uri)
            Me.RequestUri = requestUri
        End Sub

        Public ReadOnly Property RequestUri As Uri
        Public ReadOnly Property RequestId As String = Guid.NewGuid().ToString()
        Public Property Method As String = "GET"
        Public Property DownloadLocation As Uri
        Public Property TransferStatus As TransferStatus = TransferStatus.None
        Public Property StatusCode As Long
        Public Property TransferError As Exception
        Public Property BytesReceived As Long
        Public Property TotalBytesToReceive As Long = -1

        ' A handler runs on the dispatcher of the app that added it: once that app has closed, its
        ' handlers no longer run, as on the phone, where they end with the app's process.
        Public Custom Event TransferStatusChanged As EventHandler(Of BackgroundTransferEventArgs)
            AddHandler(value As EventHandler(Of BackgroundTransferEventArgs))
                SyncLock _statusHandlers
                    _statusHandlers.Add((Dispatcher.Current, value))
                End SyncLock
            End AddHandler
            RemoveHandler(value As EventHandler(Of BackgroundTransferEventArgs))
                SyncLock _statusHandlers
                    _statusHandlers.Remove((Dispatcher.Current, value))
                End SyncLock
            End RemoveHandler
            RaiseEvent(sender As Object, e As BackgroundTransferEventArgs)
                Raise(_statusHandlers)
            End RaiseEvent
        End Event

        Public Custom Event TransferProgressChanged As EventHandler(Of BackgroundTransferEventArgs)
            AddHandler(value As EventHandler(Of BackgroundTransferEventArgs))
                SyncLock _progressHandlers
                    _progressHandlers.Add((Dispatcher.Current, value))
                End SyncLock
            End AddHandler
            RemoveHandler(value As EventHandler(Of BackgroundTransferEventArgs))
                SyncLock _progressHandlers
                    _progressHandlers.Remove((Dispatcher.Current, value))
                End SyncLock
            End RemoveHandler
            RaiseEvent(sender As Object, e As BackgroundTransferEventArgs)
                Raise(_progressHandlers)
            End RaiseEvent
        End Event

        Private Sub Raise(handlers As List(Of (Dispatcher, EventHandler(Of BackgroundTransferEventArgs))))
            SyncLock handlers
                For Each pair In handlers
                    Dim handler = pair.Item2
                    pair.Item1.Post(Sub(state) handler(Me, New BackgroundTransferEventArgs(Me)), Nothing)
                Next
            End SyncLock
        End Sub

        ''' <summary>The service keeps the request; the app's object only lets go of it.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Downloads the address into the store, on a background thread.</summary>
        Friend Async Function Transfer(client As HttpClient) As Task
            TransferStatus = TransferStatus.Transferring
            RaiseEvent TransferStatusChanged(Me, Nothing)
            Try
                Using response = Await client.SendAsync(New HttpRequestMessage(New HttpMethod(Method), RequestUri), HttpCompletionOption.ResponseHeadersRead, Cancel.Token),
                      body = Await response.Content.ReadAsStreamAsync(),
                      store = IsolatedStorageFile.GetUserStoreForApplication(),
                      file = store.CreateFile(DownloadLocation.OriginalString)
                    StatusCode = response.StatusCode
                    TotalBytesToReceive = If(response.Content.Headers.ContentLength, -1L)
                    Dim buffer(8191) As Byte, count As Integer = Await body.ReadAsync(buffer, 0, buffer.Length, Cancel.Token)
                    While count > 0
                        file.Write(buffer, 0, count)
                        BytesReceived += count
                        RaiseEvent TransferProgressChanged(Me, Nothing)
                        count = Await body.ReadAsync(buffer, 0, buffer.Length, Cancel.Token)
                    End While
                End Using
            Catch ex As OperationCanceledException When Cancel.IsCancellationRequested
                Return
            Catch ex As Exception
                TransferError = ex
            End Try
            TransferStatus = TransferStatus.Completed
            RaiseEvent TransferStatusChanged(Me, Nothing)
        End Function
    End Class

    Public NotInheritable Class BackgroundTransferService
        Private Shared ReadOnly _requests As New List(Of BackgroundTransferRequest)
        Private Shared ReadOnly _client As New HttpClient

        Public Shared ReadOnly Property Requests As IEnumerable(Of BackgroundTransferRequest)
            Get
                Return _requests.ToArray()
            End Get
        End Property

        Public Shared Function Find(requestId As String) As BackgroundTransferRequest
            Return _requests.Find(Function(r) r.RequestId = requestId)
        End Function

        Public Shared Sub Remove(request As BackgroundTransferRequest)
            If Not _requests.Remove(request) Then Throw New InvalidOperationException("The request is not in the queue.")
            request.Cancel.Cancel()
        End Sub

        ''' <summary>Queues the request; its download starts after the work that added it.</summary>
        Public Shared Sub Add(request As BackgroundTransferRequest)
            ' Only a repeated DownloadLocation is refused here; the phone's service also throws
            ' for a DownloadLocation outside /shared/transfers and once the app's queue is at its
            ' limit, so a request this stub accepts can still fail on the phone.
            If _requests.Exists(Function(r) r.DownloadLocation = request.DownloadLocation) Then Throw New InvalidOperationException("A request with the same DownloadLocation is already queued.")
            _requests.Add(request)
            Dim dispatcher As Dispatcher = Dispatcher.Current
            dispatcher.OperationStarted()
            dispatcher.Post(Sub(state) Task.Run(Async Function()
                                                    Await request.Transfer(_client)
                                                    dispatcher.OperationCompleted()
                                                End Function), Nothing)
        End Sub
    End Class

End Namespace
