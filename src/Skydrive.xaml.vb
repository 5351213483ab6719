' Lets the user sign in to SkyDrive through the Live SDK, browse its folders and download a
' selected XML word-list file into isolated storage as abc.xml. Navigation reuses App.session when
' one exists; otherwise a login is started, and its completion stores the session and lists the
' root. Every listing request, whether for the root or the folder held in App.UploadDestination,
' ends in client_getfolders_completed. That handler rebuilds both the list box and ReturnedData,
' so that list index i and ReturnedData(i) always describe the same entry. Selection and download
' handlers rely on that pairing to read an item's type, id and name.
Imports System
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports Microsoft.Phone.Controls
Imports System.Windows.Media.Imaging
Imports Microsoft.Live

Partial Public Class Skydrive
    Inherits PhoneApplicationPage

    Private ListBoxSelectedIndexes As New List(Of Integer)()
    ''' <summary>
    ''' Raw entries from the last listing, in the same order as the rows of SkydriveFolders; it is
    ''' replaced on every successful listing.
    ''' </summary>
    Private ReturnedData As New List(Of Object)()

    Private FilesToTransfer As New List(Of String)()

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' With an existing session the page reopens the folder in App.UploadDestination rather than
    ''' the root, so coming back to the page keeps the user's place.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(e As System.Windows.Navigation.NavigationEventArgs)
        If (App.session IsNot Nothing) Then
            ApplicationTitle.Text = "Skydrive: connected"
            openthisfolder()
            Return
        End If
        EstablishConnection()
    End Sub


    '######### Skydrive

    Private Sub client_getfolders_completed(sender As Object, e As LiveOperationCompletedEventArgs)
        progressbar1.IsIndeterminate = False
        ' The busy indicator and title are reset before the error check, so they change even when
        ' the listing failed.
        ApplicationTitle.Text = "Skydrive 就绪"
        If e.Error Is Nothing Then
            SkydriveFolders.Items.Clear()

            ' Each entry of the "data" list becomes exactly one row, added in order, which keeps
            ' row indexes aligned with ReturnedData.
            ReturnedData = DirectCast(e.Result("data"), List(Of Object))
            For Each item As Object In ReturnedData

                Dim folder As Dictionary(Of String, Object) = DirectCast(item, Dictionary(Of String, Object))

                'stackpanel
                Dim sp As New StackPanel()
                sp.Orientation = Orientation.Horizontal

                'item name
                Dim itemname As New TextBlock()
                itemname.Foreground = New SolidColorBrush(Colors.Black)
                itemname.FontSize = 26
                itemname.Width = 400
                itemname.Padding = New Thickness(15, 5, 0, 10)
                itemname.VerticalAlignment = Windows.VerticalAlignment.Center
                itemname.TextWrapping = TextWrapping.Wrap

                Dim item_name As String = folder("name").ToString()
                itemname.Text = item_name
                'icon
                If (item_name.Substring(item_name.LastIndexOf(".") + 1).ToLowerInvariant() = "xml") Then
                    sp.Children.Add(getPDFIcon())
                Else
                    sp.Children.Add(getIcon(folder("type").ToString()))
                End If
                'add name to sp
                sp.Children.Add(itemname)
                SkydriveFolders.Items.Add(sp)
            Next
        Else
            ' On failure the list stays empty, because the caller cleared it before the request.
            NotifyUser("Skydrive 加载失败", e.Error.Message)
        End If
    End Sub

    Private Sub LoadSkydriveRoot()
        SkydriveFolders.Items.Clear()
        If App.session IsNot Nothing Then
            Dim client As New LiveConnectClient(App.session)
            AddHandler client.GetCompleted, AddressOf client_getfolders_completed
            client.GetAsync("Me/skydrive/files")

            progressbar1.IsIndeterminate = True
            ApplicationTitle.Text = "Skydrive 正在加载内容..."
        End If
    End Sub

    'selected file in list is highlighted
    Private Sub SkydriveFolders_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles SkydriveFolders.SelectionChanged
        ' SelectedIndex is -1 when nothing is selected, for example after the list is cleared, and
        ' it cannot index ReturnedData.
        If SkydriveFolders.SelectedIndex <> -1 Then
            Dim returneditem As Dictionary(Of String, Object) = DirectCast(ReturnedData(SkydriveFolders.SelectedIndex), Dictionary(Of String, Object))

            Select Case returneditem("type").ToString()
                ' Container types become the current folder and are listed in place of the current
                ' rows.
                Case "folder", "album", "uploadalbum"
                    App.UploadDestination = returneditem("id").ToString()
                    openthisfolder()

            End Select

            ' Only files are highlighted. For a folder this test fails, because returneditem still
            ' holds the folder entry.
            If returneditem("type").ToString() = "file" Then

                ' Every name is reset to black first, so at most one row shows the highlight
                ' colour.
                For Each item As Object In SkydriveFolders.Items
                    Dim _returnedSP As StackPanel = DirectCast(item, StackPanel)
                    Dim itemname As TextBlock = DirectCast(_returnedSP.Children(1), TextBlock)
                    itemname.Foreground = New SolidColorBrush(Colors.Black)
                Next
                Dim sp As StackPanel = DirectCast(SkydriveFolders.SelectedItem, StackPanel)
                Dim itemname1 As TextBlock = DirectCast(sp.Children(1), TextBlock)
                itemname1.Foreground = New SolidColorBrush(Color.FromArgb(255, 9, 74, 178))
            End If

        End If
    End Sub
    ''' <summary>
    ''' Builds a 48 by 48 Grid whose background is the icon for the entry type. Stretch.None draws
    ''' the picture at its own size, and unknown types fall back to the file icon.
    ''' </summary>
    Private Function getIcon(itemtype As String)
        Dim _brush As New ImageBrush()
        _brush.Stretch = Stretch.None


        Select Case itemtype
            Case "folder"
                _brush.ImageSource = New BitmapImage(New Uri("Images/folder.png", UriKind.Relative))
            Case "album", "uploadalbum"
                _brush.ImageSource = New BitmapImage(New Uri("Images/album.png", UriKind.Relative))
            Case Else
                _brush.ImageSource = New BitmapImage(New Uri("Images/file.png", UriKind.Relative))
        End Select

        Dim _image = New Grid()
        _image.Width = 48
        _image.Height = 48
        _image.Background = _brush

        Return _image
    End Function
    Private Sub Cancel_click(sender As Object, e As EventArgs)

        LoadSkydriveRoot()
    End Sub
    ''' <summary>
    ''' Lists the children of the folder id in App.UploadDestination, using the same completion
    ''' handler as the root listing. Without a session it only changes the title.
    ''' </summary>
    Private Sub openthisfolder()
        If (App.session IsNot Nothing) Then
            SkydriveFolders.Items.Clear()
            Dim client As New LiveConnectClient(App.session)
            AddHandler client.GetCompleted, AddressOf client_getfolders_completed
            client.GetAsync(App.UploadDestination + "/files")

            progressbar1.IsIndeterminate = True
            ApplicationTitle.Text = "Skydrive 正在加载文件夹"

        Else
            ApplicationTitle.Text = "需要重新登录"
        End If
    End Sub
    ''' <summary>
    ''' Same 48 by 48 tile as getIcon, with a fixed picture; it is used for entries whose extension
    ''' is xml.
    ''' </summary>
    Private Function getPDFIcon()
        Dim _brush As New ImageBrush()
        _brush.Stretch = Stretch.None
        _brush.ImageSource = New BitmapImage(New Uri("Images/skydrive_pdf_icon.png", UriKind.Relative))

        Dim _image = New Grid()
        _image.Width = 48
        _image.Height = 48
        _image.Background = _brush

        Return _image
    End Function
    '토스트
    Private Sub NotifyUser(title As String, Msg As String)
        ' Toast shown for 3 seconds, pulled up 24 pixels by its negative top margin.
        Dim toast As New Coding4Fun.Phone.Controls.ToastPrompt()
        toast.Title = title
        toast.TextOrientation = Orientation.Vertical
        toast.Message = Msg
        toast.Background = New SolidColorBrush(Color.FromArgb(255, 9, 74, 178))
        toast.Foreground = New SolidColorBrush(Colors.White)
        toast.MillisecondsUntilHidden = 3000
        toast.Margin = New Thickness(0, -24, 0, 0)
        toast.Show()
    End Sub

    Private Sub refresh_click(sender As Object, e As EventArgs)
        openthisfolder()
    End Sub

    ''' <summary>
    ''' Starts an interactive Live login asking for the wl.skydrive and wl.signin scopes. The result
    ''' arrives in authclient_login_completed.
    ''' </summary>
    Private Sub EstablishConnection()
        Dim authclient As New Microsoft.Live.LiveAuthClient("YOUR_LIVE_CLIENT_ID")

        AddHandler authclient.LoginCompleted, AddressOf authclient_login_completed
        authclient.LoginAsync(New String() {"wl.skydrive", "wl.signin"})
    End Sub
    Private Sub authclient_login_completed(sender As Object, e As LoginCompletedEventArgs)
        If e.Status = LiveConnectSessionStatus.Connected Then
            ' Keeping the session on App lets OnNavigatedTo and the listing methods skip a new
            ' login later.
            App.session = e.Session
            LoadSkydriveRoot()
        Else
            ApplicationTitle.Text = "需要重新登录"
        End If
    End Sub
    Private Sub Connect_click(sender As Object, e As EventArgs)
        ApplicationTitle.Text = "Skydrive: 正在加载登录页面"
        EstablishConnection()
    End Sub


    ''' <summary>
    ''' Only a selected entry of type "file" whose extension is xml starts a download. Other
    ''' selected entries do nothing, and the toast appears only when nothing is selected.
    ''' </summary>
    Private Sub Download_click(sender As Object, e As EventArgs)
        If SkydriveFolders.SelectedIndex <> -1 Then
            Dim returneditem As Dictionary(Of String, Object) = DirectCast(ReturnedData(SkydriveFolders.SelectedIndex), Dictionary(Of String, Object))
            Select Case returneditem("type").ToString()
                Case "file"
                    Dim item_name As String = returneditem("name").ToString()
                    If (item_name.Substring(item_name.LastIndexOf(".") + 1).ToLowerInvariant() = "xml") Then

                        ' App.UploadDestination keeps the folder's id, for refresh and for coming back.
                        Dim file_id As String = returneditem("id").ToString()
                        If App.session IsNot Nothing Then
                            Dim client As New LiveConnectClient(App.session)
                            AddHandler client.DownloadCompleted, AddressOf DownloadCompleted
                            ' The request targets the file's content path with the
                            ' suppress_redirects query parameter. Completion is handled by
                            ' DownloadCompleted.
                            client.DownloadAsync(file_id + "/content?suppress_redirects=true ")
                            progressbar1.IsIndeterminate = True
                        End If
                    End If

            End Select
        Else
            NotifyUser("请先选中要下载的生词本文件", "如果你还没有上传到Skydrive请先上传。")
        End If
    End Sub

    ''' <summary>
    ''' Replaces abc.xml with the downloaded word list, but only once the download has parsed as
    ''' XML.
    ''' </summary>
    Private Sub DownloadCompleted(sender As Object, e As LiveDownloadCompletedEventArgs)
        progressbar1.IsIndeterminate = False
        If e.Result IsNot Nothing Then
            ' The download is parsed before anything local is touched. A file that is not
            ' well-formed XML is reported and the existing abc.xml is left unchanged.
            Dim xdoc As XDocument
            Try
                xdoc = XDocument.Load(e.Result)
            Catch ex As Xml.XmlException
                NotifyUser("生词本不是有效的XML文件", ex.Message)
                Return
            Finally
                ' Finally runs both after a successful parse and after the Return in the Catch, so
                ' the download stream is always disposed.
                e.Result.Dispose()
            End Try
            Using myiso As IO.IsolatedStorage.IsolatedStorageFile = IO.IsolatedStorage.IsolatedStorageFile.GetUserStoreForApplication()

                ' The old abc.xml is removed before the parsed document is written to a new file
                ' of the same name.
                If (myiso.FileExists("abc.xml")) Then
                    myiso.DeleteFile("abc.xml")
                End If

                Using sourceStream As New IO.IsolatedStorage.IsolatedStorageFileStream("abc.xml", IO.FileMode.Create, myiso)
                    xdoc.Save(sourceStream)
                End Using
            End Using
            NotifyUser("生词本已经成功下载", "去看看吧。")
        Else
            ' A null result is reported without touching the local abc.xml.
            NotifyUser("Hmm... nothing has been downloaded", "请确认生词本文件存在")
        End If
    End Sub

End Class
