Imports System.Collections.Generic
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Imports System
Imports System.Net
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Media.Animation
Imports System.Windows.Shapes


Imports System.IO '为了导入IsolatedStorageFile

Imports System.IO.IsolatedStorage '为了存储IP设置
Imports Microsoft.Phone.BackgroundTransfer
Imports Microsoft.Phone.Tasks
Partial Public Class ImportPage
    Inherits PhoneApplicationPage
    '这个页面用来下载必应词典的生词本。
    Dim transferRequests As IEnumerable(Of BackgroundTransferRequest)
    Dim IsExplorerStarted As Boolean
    '没有任何关于OnNavigatedTo的方法
    Public Sub New()
        InitializeComponent()
        InfoBox.Text = "您需要在电脑端下载HFS这个软件。将必应词典的生词本导出，重命名为 abc.xml，放入HFS的根目录。导入过程应该小于3秒钟。关于HFS的具体使用方法，参考 PC File Download 这个App。"
        ' Saved values overwrite the XAML defaults only for the keys that exist.
        LoadIP()
    End Sub
    Private Sub StartImport_Click(sender As Object, e As EventArgs)
        ' This disposes earlier request objects and re-reads the list; transfers still queued from
        ' an earlier import are then removed, so the new one can take the same download location.
        InitialTansferStatusCheck()
        ' Moves focus off the IP and port boxes before the request starts.
        DownloadProgress.Focus()
        Using store = IsolatedStorageFile.GetUserStoreForApplication()
            ' Background transfers can only write under /shared/transfers in isolated storage, so
            ' that folder must exist before a request is queued.
            If store.DirectoryExists("/shared/transfers") = False Then store.CreateDirectory("/shared/transfers")
            '先删掉临时文件夹中已有的abc.xml
            If store.FileExists("/shared/transfers/abc.xml") Then
                ' Clearing the temp path means the file moved later can only be the one from this
                ' download.
                store.DeleteFile("/shared/transfers/abc.xml")
            End If

        End Using

        ' This does not queue the download directly. It first probes the server root, and the
        ' background request is created only when that probe succeeds.
        AddTransferRequest()

    End Sub
    ''' <summary>
    ''' Removes every outstanding transfer the service still holds for this app.
    ''' </summary>
    Private Sub InitialTansferStatusCheck()
        ' Clean up disposed requests.
        UpdateRequestsList()

        ' Remove any outstanding transfer requests.
        For Each transfer In transferRequests
            RemoveTransferRequest(transfer.RequestId)
        Next
    End Sub
    ''' <summary>
    ''' Disposes the previously fetched request objects before replacing them with a fresh list from
    ''' the service.
    ''' </summary>
    Private Sub UpdateRequestsList()
        ' Dispose the requests to free resources.
        If transferRequests IsNot Nothing Then
            For Each request In transferRequests
                request.Dispose()
            Next
        End If

        ' Look for current transfer requests.
        transferRequests = BackgroundTransferService.Requests

    End Sub
    Private Sub transfer_TransferStatusChanged(sender As Object, e As BackgroundTransferEventArgs)

        ProcessTransfer(e.Request)
    End Sub
    Private Sub ProcessTransfer(transfer As BackgroundTransferRequest)

        Select Case transfer.TransferStatus

            Case TransferStatus.Completed
                ' If the status code of a completed transfer is 200 or 206, the 
                ' transfer was successful
                If transfer.StatusCode = 200 OrElse transfer.StatusCode = 206 Then
                    ' Remove the transfer request in order to make room in the 
                    ' queue for more transfers. Transfers are not automatically
                    ' removed by the system.
                    RemoveTransferRequest(transfer.RequestId)

                    ' The downloaded file is moved into the root 
                    ' Isolated Storage directory
                    Using isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()

                        '先找有没有旧的abc.xml，如果有，删掉
                        If isoStore.FileExists("abc.xml") Then
                            ' MoveFile does not overwrite, so any older word list at the root must
                            ' go first.
                            isoStore.DeleteFile("abc.xml")
                            InfoBox.Text &= vbCrLf & vbCrLf & "旧的生词本已经删除"
                        End If

                        '再把新的abc.xml转移过来
                        isoStore.MoveFile(transfer.DownloadLocation.OriginalString, "abc.xml")

                        InfoBox.Text &= vbCrLf & vbCrLf & "新的生词本已经导入"


                    End Using

                Else
                    ' Failed transfers are removed as well, so they don't stay in the service
                    ' queue.
                    RemoveTransferRequest(transfer.RequestId)
                    Dim reason = transfer.TransferError
                    ' The user is told of the failure, with the server's status code or the transfer's error.
                    InfoBox.Text &= vbCrLf & vbCrLf & "导入生词本失败。" & If(reason Is Nothing, "HTTP " & transfer.StatusCode, reason.Message)
                End If

        End Select
    End Sub
    Private Sub RemoveTransferRequest(transferID As String)
        ' Use Find to retrieve the request from the service.
        Dim transferToRemove As BackgroundTransferRequest = BackgroundTransferService.Find(transferID)

        ' Try to remove the transfer from the background transfer service.
        Try
            ' Any failure to remove is caught and shown as a retry message rather than propagated.
            BackgroundTransferService.Remove(transferToRemove)

        Catch e As Exception
            MessageBox.Show("请重试，如果仍然无法解决，只能卸载App重新安装。", "导入生词本失败。", MessageBoxButton.OK)

        End Try

    End Sub
    '以防在IP输入框中写数字时会自动把原有数字删掉的体验不好的情况
    Private Sub IP1_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP1.GotFocus
        ' Selecting everything lets the first keystroke replace the old number.
        IP1.SelectAll()
    End Sub
    Private Sub IP2_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP2.GotFocus
        IP2.SelectAll()
    End Sub
    Private Sub IP3_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP3.GotFocus
        IP3.SelectAll()
    End Sub
    Private Sub IP4_GotFocus(sender As Object, e As RoutedEventArgs) Handles IP4.GotFocus
        IP4.SelectAll()
    End Sub
    Private Sub Port_GotFocus(sender As Object, e As RoutedEventArgs) Handles Port.GotFocus
        Port.SelectAll()
    End Sub


    Private Sub transferrequest_progressChanged(sender As Object, e As BackgroundTransferEventArgs)
        Dim request = e.Request

        ' The maximum is set in bytes, so 1024 of 2048 bytes received puts the slider halfway.
        DownloadProgress.Maximum = request.TotalBytesToReceive

        DownloadProgress.Value = request.BytesReceived

    End Sub
    Private Sub SaveIP()
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        ' Each key is saved as a trimmed string as soon as it is written. LoadIP reads the values
        ' back with the same key names.
        If settings.Contains("IP1") = False Then '如果本地存储中没有IP1这个Key
            settings.Add("IP1", IP1.Text.Trim(" ")) '那么添加
            settings.Save()
            '如果有的话
        Else
            settings.Item("IP1") = IP1.Text.Trim(" ") '直接更新这个key的value为当前控件中的值
            settings.Save() '保存
        End If

        If settings.Contains("IP2") = False Then
            settings.Add("IP2", IP2.Text.Trim(" "))
            settings.Save()
        Else
            settings.Item("IP2") = IP2.Text.Trim(" ")
            settings.Save()
        End If

        If settings.Contains("IP3") = False Then
            settings.Add("IP3", IP3.Text.Trim(" "))
            settings.Save()
        Else
            settings.Item("IP3") = IP3.Text.Trim(" ")
            settings.Save()
        End If

        If settings.Contains("IP4") = False Then
            settings.Add("IP4", IP4.Text.Trim(" "))
            settings.Save()
        Else
            settings.Item("IP4") = IP4.Text.Trim(" ")
            settings.Save()
        End If

        If settings.Contains("Port") = False Then
            settings.Add("Port", Port.Text.Trim(" "))
            settings.Save()
        Else
            settings.Item("Port") = Port.Text.Trim(" ")
            settings.Save()
        End If
        '存储信息存储完毕
    End Sub
    Private Sub LoadIP()
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        '加载存储中的IP
        If settings.Contains("IP1") Then
            ' TryCast yields Nothing if the stored value is not a String.
            IP1.Text = TryCast(IsolatedStorageSettings.ApplicationSettings.Item("IP1"), String)
        End If
        If settings.Contains("IP2") Then
            IP2.Text = TryCast(IsolatedStorageSettings.ApplicationSettings.Item("IP2"), String)
        End If
        If settings.Contains("IP3") Then
            IP3.Text = TryCast(IsolatedStorageSettings.ApplicationSettings.Item("IP3"), String)
        End If
        If settings.Contains("IP4") Then
            IP4.Text = TryCast(IsolatedStorageSettings.ApplicationSettings.Item("IP4"), String)
        End If
        If settings.Contains("Port") Then
            Port.Text = TryCast(IsolatedStorageSettings.ApplicationSettings.Item("Port"), String)
        End If
        '加载完毕
    End Sub
    Private Sub ClearDownloadQ()
        ' Clean up disposed requests.

        If transferRequests IsNot Nothing Then
            For Each request In transferRequests
                request.Dispose()
            Next
        End If

        ' Look for current transfer requests.
        transferRequests = BackgroundTransferService.Requests

    End Sub
    Private Sub AddTransferRequest()
        '第一步是构建Uri，这个在下载软件和导入页面都有
        Dim WC As New WebClient() '创建实例
        Dim FileUri As String = "http://" + IP1.Text.Trim(" ") + "." + IP2.Text.Trim(" ") + "." + IP3.Text.Trim(" ") + "." + IP4.Text.Trim(" ") + ":" + Port.Text.Trim(" ")

        AddHandler WC.OpenReadCompleted, AddressOf WC_openreadCompleted '添加openReadCompleted事件处理程序
        InfoBox.Text &= vbCrLf & vbCrLf & "正在检测设备与电脑之间的连接..." '加一个info Box
        WC.OpenReadAsync(New System.Uri(FileUri)) '真正开始下载
    End Sub
    Private Sub ConnectionTest()
        Dim WC As New WebClient() '创建实例
        Dim FileUri As String = "http://" + IP1.Text.Trim(" ") + "." + IP2.Text.Trim(" ") + "." + IP3.Text.Trim(" ") + "." + IP4.Text.Trim(" ") + ":" + Port.Text.Trim(" ")

        AddHandler WC.OpenReadCompleted, AddressOf WC2_openreadCompleted '添加openReadCompleted事件处理程序
        InfoBox.Text &= vbCrLf & vbCrLf & "正在检测设备与电脑之间的连接..." '加一个info Box
        WC.OpenReadAsync(New System.Uri(FileUri)) '真正开始下载
    End Sub
    Private Sub removeTempFile()
        Using store = IsolatedStorageFile.GetUserStoreForApplication()
            '先删掉临时文件夹中已有的abc.xml
            If store.FileExists("/shared/transfers/abc.xml") Then
                store.DeleteFile("/shared/transfers/abc.xml")

            End If
        End Using

    End Sub
    Private Sub WC_openreadCompleted(sender As Object, e As OpenReadCompletedEventArgs)
        If e.Error Is Nothing Then '如果没有连接错误
            InfoBox.Text &= vbCrLf & "设备与电脑之间连接正常！正在导入..."
            e.Result.Close()

            Dim FileUri As String = "http://" + IP1.Text.Trim(" ") + "." + IP2.Text.Trim(" ") + "." + IP3.Text.Trim(" ") + "." + IP4.Text.Trim(" ") + ":" + Port.Text.Trim(" ") + "/abc.xml" '获得Uri
            ' The address is saved only after the server answered the probe, so an unreachable
            ' address is never remembered.
            SaveIP() '把IP存到isolatedStorage中
            '开始获得本地uri并创建下载任务

            Dim DownloadFromUri As Uri = New Uri(FileUri, UriKind.Absolute)

            ' Create the new transfer request, passing in the URI of the file to 
            ' be transferred.
            Dim transferRequest = New BackgroundTransferRequest(DownloadFromUri)

            ' Set the transfer method. GET and POST are supported.
            transferRequest.Method = "GET"

            ' Get the URI to use for the downloaded file. The new file must be
            ' in isolated storage and the specified path is relative to the 
            ' root of isolated storage. This URI should not be disposed or 
            ' reused.
            Dim DownloadToUri = New Uri("shared/transfers/abc.xml", UriKind.RelativeOrAbsolute)

            ' Set the URI for the downloaded file.
            transferRequest.DownloadLocation = DownloadToUri
            '添加下载任务
            Try
                BackgroundTransferService.Add(transferRequest)
                ' Handlers are attached only after Add succeeds. A rejected request never reports
                ' status or progress.
                AddHandler transferRequest.TransferStatusChanged, AddressOf transfer_TransferStatusChanged
                AddHandler transferRequest.TransferProgressChanged, AddressOf transferrequest_progressChanged
            Catch ex As InvalidOperationException
                MessageBox.Show("请确认您输入了正确的IP及端口。" + vbCrLf + ex.Message, "添加导入任务失败", MessageBoxButton.OK)
            End Try
        Else '如果连接失败，那么跳到网页
            ' When the probe fails, the same address is opened in the phone browser so the user
            ' can see what it returns.
            Dim WT As New WebBrowserTask()
            Dim BrowserUri As String = "http://" + IP1.Text.Trim(" ") + "." + IP2.Text.Trim(" ") + "." + IP3.Text.Trim(" ") + "." + IP4.Text.Trim(" ") + ":" + Port.Text.Trim(" ")
            WT.Uri = New System.Uri(BrowserUri, UriKind.Absolute)
            WT.Show()
        End If
    End Sub


    Private Sub TestConnection_Click(sender As Object, e As EventArgs)
        ' Resets the info box to the intro text so each test starts from a clean log.
        InfoBox.Text = "您需要在电脑端下载HFS这个软件。将必应词典的生词本导出，重命名为 abc.xml，放入HFS的根目录。导入过程应该小于3秒钟。关于HFS的具体使用方法，参考 PC File Download 这个App。"
        DownloadProgress.Focus()
        ConnectionTest()
    End Sub
    ''' <summary>
    ''' The test only reports reachability. It neither saves the address nor starts a download.
    ''' </summary>
    Private Sub WC2_openreadCompleted(sender As Object, e As OpenReadCompletedEventArgs)
        If e.Error Is Nothing Then '如果没有连接错误
            InfoBox.Text &= vbCrLf & "设备与电脑之间连接正常!"
            e.Result.Close()

        Else '如果连接失败

            InfoBox.Text &= vbCrLf & "无法创建与电脑之间的连接，请检查IP地址和端口号" & vbCrLf

        End If
    End Sub


End Class
