' Stand-in for the phone's background transfer service: Add downloads the request's address over
' HTTP in the background into the isolated-store path that DownloadLocation names, and reports
' progress and status on the app's dispatcher.
Imports System.Collections.Generic
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Net.Http
Imports System.Windows.Threading

Namespace Microsoft.Phone.BackgroundTransfer

    Public Enum TransferStatus
        None
        Transferring
        Waiting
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
        Public Event TransferStatusChanged As EventHandler(Of BackgroundTransferEventArgs)
        Public Event TransferProgressChanged As EventHandler(Of BackgroundTransferEventArgs)

        ''' <summary>The service keeps the request; the app's object only lets go of it.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Sub ChangeStatus(status As TransferStatus)
            TransferStatus = status
            RaiseEvent TransferStatusChanged(Me, New BackgroundTransferEventArgs(Me))
        End Sub

        Friend Sub ChangeProgress(received As Long, total As Long)
            BytesReceived = received
            TotalBytesToReceive = total
            RaiseEvent TransferProgressChanged(Me, New BackgroundTransferEventArgs(Me))
        End Sub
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
        End Sub

        Public Shared Sub Add(request As BackgroundTransferRequest)
            _requests.Add(request)
            Dim dispatcher As Dispatcher = Dispatcher.Current
            dispatcher.OperationStarted()
            Task.Run(Async Function()
                         dispatcher.Post(Sub(state) request.ChangeStatus(TransferStatus.Transferring), Nothing)
                         Dim statusCode As Long, transferError As Exception = Nothing
                         Try
                             Using response = Await _client.SendAsync(New HttpRequestMessage(New HttpMethod(request.Method), request.RequestUri), HttpCompletionOption.ResponseHeadersRead),
                                   body = Await response.Content.ReadAsStreamAsync(),
                                   store = IsolatedStorageFile.GetUserStoreForApplication(),
                                   file = store.CreateFile(request.DownloadLocation.OriginalString)
                                 statusCode = response.StatusCode
                                 Dim total As Long = If(response.Content.Headers.ContentLength, -1L), received As Long = 0
                                 Dim buffer(8191) As Byte, count As Integer = Await body.ReadAsync(buffer, 0, buffer.Length)
                                 While count > 0
                                     file.Write(buffer, 0, count)
                                     received += count
                                     Dim soFar As Long = received
                                     dispatcher.Post(Sub(state) request.ChangeProgress(soFar, total), Nothing)
                                     count = Await body.ReadAsync(buffer, 0, buffer.Length)
                                 End While
                             End Using
                         Catch ex As Exception
                             transferError = ex
                         End Try
                         dispatcher.Post(Sub(state)
                                             request.StatusCode = statusCode
                                             request.TransferError = transferError
                                             request.ChangeStatus(TransferStatus.Completed)
                                         End Sub, Nothing)
                         dispatcher.OperationCompleted()
                     End Function)
        End Sub
    End Class

End Namespace
