' A vocabulary flashcard page. It reads a phrase list from abc.xml in isolated storage, or from
' the sample abc.xml bundled with the app, into ListOfPhrases, and shows one entry at a time at
' CurrentIndex. Navigation wraps around the list: previous/next buttons, a slider, a random or
' last-seen word, an autoplay timer, or a word passed in a tile URI. Pronunciations are cached as
' /audio/<word>.mp3 and fetched on demand, with PhraseToDownload carrying the file name from the
' request to its completion handler. The page can also pin a word as a tile with rendered images,
' delete a word by rewriting abc.xml, and post the word to a Live calendar.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports Microsoft.Phone.Controls
Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports System.Net.Browser
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Net
Imports System.Threading
Imports System.Windows.Media.Imaging
Imports Microsoft.Phone.Shell
Imports System.Net.NetworkInformation
Imports System.Xml
Imports System.Xml.Linq
Imports System.ComponentModel
Imports Microsoft.Phone.BackgroundTransfer
Imports Microsoft.Live
Imports Coding4Fun.Phone.Controls

Partial Public Class MainPage
    Inherits PhoneApplicationPage
    ''' <summary>
    ''' The document the list was built from; Delete_Click edits it in place and saves it back to
    ''' abc.xml.
    ''' </summary>
    Dim PhraseXML As XDocument
    ''' <summary>
    ''' Filled by PreparePhraseList, which only appends, so every reload clears it first; indexed by
    ''' CurrentIndex.
    ''' </summary>
    Dim ListOfPhrases As New List(Of Phrase)
    ''' <summary>
    ''' Index into ListOfPhrases of the shown word; ShowPhrase ignores values outside the list.
    ''' </summary>
    Dim CurrentIndex As Integer
    ''' <summary>
    ''' When True, ShowPhrase dims the definition for one second; PlayBtn_Click sets it only for
    ''' autoplay with an interval above 1 second.
    ''' </summary>
    Dim DelayShow As Boolean = False
    ''' <summary>
    ''' Autoplay timer; each tick calls TimeOver to advance one card.
    ''' </summary>
    Dim Timer As New DispatcherTimer
    ''' <summary>
    ''' One-shot timer; its tick restores the dimmed definition and stops it.
    ''' </summary>
    Dim DefiTimer As New DispatcherTimer
    ''' <summary>
    ''' Name of the .mp3 under /audio that client_openreadcompleted writes and plays. There is a
    ''' single slot, so overlapping downloads share it.
    ''' </summary>
    Dim PhraseToDownload As String = ""
    Dim AutoSpeak As Boolean
    ''' <summary>
    ''' Autoplay interval in seconds, read from settings with a default of 3.
    ''' </summary>
    Dim autoplayinterval As Integer
    
    ' Request collection.
    Private transferRequests As IEnumerable(Of BackgroundTransferRequest)
    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        ' Stops any autoplay and resets the play button, so coming back from another page starts
        ' idle.
        Timer.Stop()
        DefiTimer.Stop()
        ' App bar buttons are reached by position: 2 is play, 3 is speak. Reordering the bar
        ' breaks these indexes here and below.
        Dim PlayBtn As ApplicationBarIconButton = ApplicationBar.Buttons(2)
        PlayBtn.IconUri = New Uri("/images/play.png", UriKind.Relative)
        PlayBtn.Text = "自动播放"
        DelayShow = False

        ' Completed background downloads are moved into abc.xml before ReadISOStore, so a new list
        ' is loaded in this same pass.
        InitialTansferStatusCheck()
        ' Settings are read before any word is shown, so AutoSpeak already applies to the first
        ' card.
        loadSettings()
        ListOfPhrases.Clear()
        ReadISOStore()
        ' Only a new navigation (launch or tile) picks a word; on other modes the boxes keep their
        ' text and CurrentIndex is unchanged.
        If e.NavigationMode = Windows.Navigation.NavigationMode.New Then
            Dim LaunchUri As String = System.Net.HttpUtility.UrlDecode(e.Uri.OriginalString)
            If LaunchUri.LastIndexOf("q=") > 0 Then
                ' 17 is the length of the "/MainPage.xaml?q=" prefix that PinThisPhrase puts on
                ' tile URIs, so the rest is the pinned word.
                Dim LaunchWord As String = LaunchUri.Substring(17)
                ShowThisWord(LaunchWord)
            Else
                ShowLastword()
            End If
        End If
    End Sub
    Private Sub loadSettings()
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        ' For AutoRotate and AutoSpeak, only the presence of the key counts; their stored values
        ' are not read.
        If settings.Contains("AutoRotate") Then
            SupportedOrientations = SupportedPageOrientation.PortraitOrLandscape

        Else
            SupportedOrientations = SupportedPageOrientation.Portrait
        End If

        If settings.Contains("AutoSpeak") Then
            AutoSpeak = True
            MediaElement1.AutoPlay = True
        Else
            AutoSpeak = False
            MediaElement1.AutoPlay = False
        End If

        If Not settings.Contains("AutoPlayInterval") Then
            autoplayinterval = 3
        Else
            ' The interval is stored as a string and converted here.
            autoplayinterval = CInt(TryCast(IsolatedStorageSettings.ApplicationSettings("AutoPlayInterval"), String))
        End If
    End Sub
    ''' <summary>
    ''' Attaches a status handler to each pending request and also processes its current status at
    ''' once, so a request already finished is handled now.
    ''' </summary>
    Private Sub InitialTansferStatusCheck()

        UpdateRequestsList()
        For Each transfer As BackgroundTransferRequest In transferRequests
            ' Add an event handler named transfer_TransferStatusChanged to the TransferStatusChanged event.
            AddHandler transfer.TransferStatusChanged, _
            AddressOf transfer_TransferStatusChanged

            ProcessTransfer(transfer)


        Next

    End Sub


    ' Load the current download requests.
    Private Sub UpdateRequestsList()
        ' The previously fetched request objects are disposed before the collection is read again.
        If Me.transferRequests IsNot Nothing Then
            For Each request As BackgroundTransferRequest In transferRequests
                request.Dispose()
            Next
        End If

        Me.transferRequests = BackgroundTransferService.Requests

    End Sub

    Private Sub transfer_TransferStatusChanged(ByVal sender As Object, ByVal e As BackgroundTransferEventArgs)
        ProcessTransfer(e.Request)
    End Sub
    ' Update UI to reflect the latest request status.
    Private Sub ProcessTransfer(ByVal transfer As BackgroundTransferRequest)

        ' Only the Completed status is handled; other states wait for the next
        ' TransferStatusChanged.
        Select Case transfer.TransferStatus

            Case TransferStatus.Completed

                ' 200 and 206 (partial content) both count as success, and the downloaded file
                ' becomes the phrase list.
                If transfer.StatusCode = 200 OrElse transfer.StatusCode = 206 Then

                    ' Remove the completed transfer request.
                    ' If movefile() works fine, this completed transfer is useless.
                    ' Removing it here.

                    RemoveTransferRequest(transfer.RequestId)

                    Using currentIsolatedStore As IsolatedStorageFile =
                    IsolatedStorageFile.GetUserStoreForApplication()

                        ' Movefile() method of IsolatedStorageFile class, will overwrite the existing file,
                        ' if any, with the already downloaded file.
                        ' In this case, the abc.xml will be overwritten.

                        If currentIsolatedStore.FileExists("abc.xml") = True Then
                            ' The old list is deleted first so the downloaded file can take the
                            ' name abc.xml.
                            currentIsolatedStore.DeleteFile("abc.xml")

                        End If
                        currentIsolatedStore.MoveFile(transfer.DownloadLocation.OriginalString, "abc.xml")
                    End Using
                Else
                    ' This else section covers completed transfers with any other status code, i.e. failures.
                    ' In such cases, the abc.xml file will be left untouch.

                    RemoveTransferRequest(transfer.RequestId)
                End If
        End Select
    End Sub

    ' Handle the removal of the TransferRequest.
    Private Sub RemoveTransferRequest(ByVal transferID As String)
        ' Use Find to retrieve the request from the BackgroundTransferService.Requests collection.
        Dim toRemove As BackgroundTransferRequest = BackgroundTransferService.Find(transferID)

        ' Try to remove the request from the BackgroundTransferService.Requests collection.
        Try
            ' Any exception from Remove is swallowed, so the caller continues whether or not the
            ' request was removed.
            BackgroundTransferService.Remove(toRemove)
        Catch excep As Exception

        End Try
  

    End Sub
    Private Sub ShowPhrase(ByVal CurrentIndex As Integer)

        ' Hides the tile preview that Pin_Click opened and restores the content opacity it
        ' lowered.
        If StackPanel1.Visibility = Windows.Visibility.Visible Then
            StackPanel1.Visibility = Windows.Visibility.Collapsed
            Contents.Opacity = 1
        End If

        ' During autoplay the word shows with its definition faded to 0.1, and DefiTimer_Tick
        ' brings it back after one second.
        If DelayShow = True Then
            DefiBox.Opacity = 0.1
            DefiTimer.Interval = New TimeSpan(0, 0, 1)
            ' The handler is removed before it is added so each card attaches DefiTimer_Tick once.
            RemoveHandler DefiTimer.Tick, AddressOf DefiTimer_Tick
            AddHandler DefiTimer.Tick, AddressOf DefiTimer_Tick
            DefiTimer.Start()
        End If
        ' Outside the list, e.g. -1 or Count on an empty list, nothing below runs and the boxes
        ' keep their old text.
        If CurrentIndex > -1 And CurrentIndex < ListOfPhrases.Count Then
            Dim p As Phrase = ListOfPhrases(CurrentIndex)
            EngBox.Text = p.Eng
            PhoneticBox.Text = p.Phonetic
            DefiBox.Text = p.Defi
            ' The position is shown 1-based; index 4 of 20 words reads "共20 第5".
            DateBox.Text = "共" & ListOfPhrases.Count & " 第" & CurrentIndex + 1 & " 添加时间：" & p.RecordDate
            ' The slider is 1-based too, so index 4 sets it to 5; this also fires
            ' WordSlider_ValueChanged.
            WordSlider.Value = CurrentIndex + 1
            ' Runs after EngBox is set, so LastWord stores this card's word.
            SaveCurrentWord()

            ' Auto speak plays only audio already cached; it never starts a download.
            If AutoSpeak Then
                Using IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
                    If IsoStore.FileExists("/audio/" & p.Eng & ".mp3") Then
                        PlayAudio(p.Eng)
                    End If
                End Using
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same wrap as ShowNext: after the last word autoplay returns to index 0.
    ''' </summary>
    Private Sub TimeOver(ByVal sender As Object, ByVal e As EventArgs)
        If CurrentIndex < ListOfPhrases.Count - 1 Then
            CurrentIndex += 1
        Else
            CurrentIndex = 0
        End If
        ShowPhrase(CurrentIndex)
    End Sub
    ''' <summary>
    ''' Expects a root FCVocaPhraseList with Phrases children holding Eng, Phonetic, Defi, Date and
    ''' Audio.
    ''' </summary>
    Private Sub PreparePhraseList(ByVal PhraseXML As XDocument)
        Dim ns As XNamespace = ""
        Dim root As XName = ns.GetName("FCVocaPhraseList")
        Dim phrasesNode As XName = ns.GetName("Phrases")
        Dim EngNode As XName = ns.GetName("Eng")
        Dim PhoneticNode As XName = ns.GetName("Phonetic")
        Dim DefiNode As XName = ns.GetName("Defi")
        Dim DateNode As XName = ns.GetName("Date")
        Dim AudioTagNode As XName = ns.GetName("Audio")
        Dim results = From MyFavWords In PhraseXML.Elements(root).Elements(phrasesNode) Select MyFavWords
        For Each result In results
            Dim NewPhrase As New Phrase
            NewPhrase.Eng = result.Elements(EngNode).Value
            NewPhrase.Phonetic = result.Elements(PhoneticNode).Value
            ' A semicolon separates senses, and each one is put on its own line.
            NewPhrase.Defi = result.Elements(DefiNode).Value.Replace(";", vbCrLf)
            NewPhrase.RecordDate = result.Elements(DateNode).Value
            ' Value of an empty element sequence is Nothing, so a phrase with no Audio element
            ' gets "NONE" and later length checks never see Nothing.
            If result.Elements(AudioTagNode).Value IsNot Nothing Then
                NewPhrase.AudioTag = result.Elements(AudioTagNode).Value
            Else
                NewPhrase.AudioTag = "NONE"
            End If
            If NewPhrase IsNot Nothing Then
                ListOfPhrases.Add(NewPhrase)
            End If

        Next
        ' The slider's range 1..Count maps to indexes 0..Count-1.
        WordSlider.Maximum = ListOfPhrases.Count
    End Sub
    Private Sub ReadISOStore()
        Using IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
            ' Once any abc.xml exists in storage, the bundled sample is no longer read.
            If IsoStore.FileExists("abc.xml") Then
                Using isoFileStream As IsolatedStorageFileStream = IsoStore.OpenFile("abc.xml", _
                    FileMode.Open)
                    PhraseXML = XDocument.Load(isoFileStream)
                    PreparePhraseList(PhraseXML)


                End Using
            Else
                ' Shown on every load of the sample list; it tells the user the sample is in use
                ' and how to import their own list.
                Dim msgStr As String = "您可以通过HFS这个软件导入自己的生词本。"
                MessageBox.Show(msgStr, "正在使用示例生词本", MessageBoxButton.OK)
                ' The sample is not copied to storage, but Delete_Click saves PhraseXML to
                ' storage, and from then on that copy is read.
                PhraseXML = XDocument.Load("abc.xml")
                PreparePhraseList(PhraseXML)
            End If
        End Using
    End Sub
    Private Sub DefiTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' Stopping here makes the timer fire only once per card.
        DefiTimer.Stop()
        DefiBox.Opacity = 1
    End Sub
    Private Sub WordSlider_ManipulationCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Input.ManipulationCompletedEventArgs) Handles WordSlider.ManipulationCompleted
        ' The slider value is a Double; the assignment rounds it, so 7.6 gives 8 - 1 = index 7.
        CurrentIndex = WordSlider.Value - 1
        ShowPhrase(CurrentIndex)
        IndexBox.Text = ""
        IndexBox.Visibility = Windows.Visibility.Collapsed
        Contents.Opacity = 1
    End Sub
    Private Sub PreBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowPrevious()
    End Sub
    Private Sub NextBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowNext()
    End Sub
    Private Sub PlayBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim PlayBtn As ApplicationBarIconButton = sender
        ' The button text is the state: "自动播放" means idle, and anything else means playing.
        Select Case PlayBtn.Text
            Case "自动播放"
                ' With an interval of 1 second the definition would stay dimmed for the whole
                ' card, so dimming is used only above that.
                If autoplayinterval > 1 Then
                    DelayShow = True
                Else
                    DelayShow = False
                End If
                ' The current card is shown at once; the timer then advances from it.
                ShowPhrase(CurrentIndex)
                Timer.Interval = New TimeSpan(0, 0, autoplayinterval)
                Timer.Start()
                ' Removing before adding keeps exactly one TimeOver attached, however often play
                ' is pressed.
                RemoveHandler Timer.Tick, AddressOf TimeOver
                AddHandler Timer.Tick, AddressOf TimeOver
                PlayBtn.IconUri = New Uri("/images/pause.png", UriKind.Relative)
                PlayBtn.Text = "停止"
            Case Else
                If Timer IsNot Nothing Then
                    Timer.Stop()
                    PlayBtn.IconUri = New Uri("/images/play.png", UriKind.Relative)
                    PlayBtn.Text = "自动播放"
                    DelayShow = False
                End If
        End Select
    End Sub
    Private Sub SpeakBtn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim SpeakBtn As ApplicationBarIconButton = sender
        ' Disabled until PlayAudio or one of the failure paths below enables it again.
        SpeakBtn.IsEnabled = False
        ' AutoPlay stays on after a manual speak until loadSettings runs again.
        MediaElement1.AutoPlay = True
        Dim IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
        ' Looks for cached audio by the shown text, not the list entry, so words shown from a tile
        ' work too.
        If IsoStore.FileExists("/audio/" & EngBox.Text & ".mp3") Then
            PlayAudio(EngBox.Text)
        Else
            DownloadAndSpeakIt()
        End If
    End Sub
    Private Sub DownloadAndSpeakIt()
        ' Offline, the phonetic box shows a message that a network connection is needed, and the
        ' speak button is enabled again.
        If System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable Then
            Dim p As Phrase = ListOfPhrases.ElementAtOrDefault(CurrentIndex)
            ' The shown word may not be the list's word at CurrentIndex (a tile's word that is not in
            ' the list, or a word just deleted); it is then looked up on the dictionary page.
            If p Is Nothing OrElse p.Eng <> EngBox.Text Then p = New Phrase With {.Eng = EngBox.Text, .AudioTag = "NONE"}
            PhraseToDownload = p.Eng

            ' A 32-character AudioTag is used directly as the audio id; "NONE" or any other value
            ' falls back to reading the dictionary page.
            If p.AudioTag.Length = 32 Then ' No need to read html in this case
                Dim AudioLink As String = "http://media.engkoo.com:8129/en-uk/" & p.AudioTag & ".mp3"
                DownloadAudio(AudioLink)
            Else ' AudeoTag is lost due to lost sync with Bing dict
                Dim wc As New WebClient
                AddHandler wc.DownloadStringCompleted, AddressOf wc_downloadstringcompleted
                ' The word is URL-encoded into the touch view of the dictionary page; the reply
                ' goes to wc_downloadstringcompleted.
                wc.DownloadStringAsync(New Uri("http://dict.bing.com.cn/?view=touch&q=" & System.Net.HttpUtility.UrlEncode(p.Eng), UriKind.Absolute))
                ProgressBar1.IsIndeterminate = True
            End If
        Else
            PhoneticBox.Text = "获取新的发音需要联网"
            Dim SpeakBtn As ApplicationBarIconButton = ApplicationBar.Buttons(3)
            SpeakBtn.IsEnabled = True
        End If
    End Sub

    Private Sub wc_downloadstringcompleted(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        Dim AudioLink As String = "http://media.engkoo.com:8129/en-uk/"
        If e.Error Is Nothing Then
            Dim html As String = e.Result
            Try
                ' The offset 11 skips the 9-character "data-hmp3" plus `="`, landing on the first
                ' of the 32 id characters.
                Dim startIdx As Integer = html.IndexOf("data-hmp3") + 11
                Dim idString As String = html.Substring(startIdx, 32)

                AudioLink = AudioLink & idString & ".mp3"

                ' For `value="apple" />`, +7 skips `value="` to the "a", and the "/>" index minus
                ' 2 lands on the closing quote. That gives tlen 5 and "apple".
                Dim valueidx As Integer = html.LastIndexOf("value=") + 7
                Dim midx As Integer = html.IndexOf("/>", valueidx) - 2
                Dim tlen As Integer = midx - valueidx
                ' The audio file is then named after the word as the page spells it, replacing the
                ' name set in DownloadAndSpeakIt.
                PhraseToDownload = html.Substring(valueidx, tlen)

                DownloadAudio(AudioLink)
                Return
            Catch ex As ArgumentOutOfRangeException
                ' A page without these markers, as for a word the dictionary lacks, has no audio;
                ' that is told below, as a failed request is.
            End Try
        End If
        ' Reached after a failed request or a page the parsing could not handle; the user is told
        ' the audio may not exist and can retry.
        ProgressBar1.IsIndeterminate = False
        PhoneticBox.Text = "这个音频可能不存在"
        Dim SpeakBtn As ApplicationBarIconButton = ApplicationBar.Buttons(3)
        SpeakBtn.IsEnabled = True
    End Sub
    Private Sub ShowNext()
        ' Past the last word it wraps to 0; with an empty list Count - 1 is -1, so the index
        ' becomes 0.
        If CurrentIndex < ListOfPhrases.Count - 1 Then
            CurrentIndex += 1
        Else
            CurrentIndex = 0
        End If
        ShowPhrase(CurrentIndex)


    End Sub
    Private Sub ShowPrevious()
        ' Before the first word it wraps to the last; with an empty list that is -1, which
        ' ShowPhrase ignores.
        If CurrentIndex = 0 Then
            CurrentIndex = ListOfPhrases.Count - 1
        Else
            CurrentIndex -= 1
        End If
        ShowPhrase(CurrentIndex)
    End Sub
    Private Sub DownloadAudio(ByVal AudioLink As String)
        ProgressBar1.IsIndeterminate = True
        ' A new WebClient per download, each with its own completion handler.
        Dim client As New WebClient()
        AddHandler client.OpenReadCompleted, AddressOf client_openreadcompleted
        client.OpenReadAsync(New Uri(AudioLink))

    End Sub
    Private Sub client_openreadcompleted(ByVal sender As Object, ByVal e As OpenReadCompletedEventArgs)
        If e.Error Is Nothing Then
            ProgressBar1.IsIndeterminate = False
            
            Using IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
                ' The /audio folder is created on first download.
                If Not IsoStore.DirectoryExists("/audio") Then
                    IsoStore.CreateDirectory("/audio")
                End If
                ' FileMode.Create replaces any earlier file for the same word.
                Using myFileStream = New IsolatedStorageFileStream("/audio/" & PhraseToDownload & ".mp3", FileMode.Create, IsoStore)
                    ' The buffer is sized to the whole response stream, so most reads take it in
                    ' one pass.
                    Dim data(e.Result.Length - 1) As Byte
                    While e.Result.Read(data, 0, data.Length) > 0
                        myFileStream.Write(data, 0, data.Length)
                    End While
                End Using
            End Using
            'Practically speaking it here
            PlayAudio(PhraseToDownload)
        Else
            ' A failed download leaves no file, so a later speak tries the network again.
            ProgressBar1.IsIndeterminate = False
            PhoneticBox.Text = "这个音频可能不存在"
            Dim SpeakBtn As ApplicationBarIconButton = ApplicationBar.Buttons(3)
            SpeakBtn.IsEnabled = True
            Return
        End If
    End Sub
    Private Sub PlayAudio(ByVal Phrase As String)
        Using IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
            ' OpenFile fails if the file is absent, so callers check FileExists first or have just
            ' written it.
            Using isoFileStream As IsolatedStorageFileStream = _
                IsoStore.OpenFile("/audio/" & Phrase & ".mp3", _
                                  FileMode.Open, FileAccess.Read)


                ' The media element reads its source after this call returns, so it gets a copy
                ' that stays open once the file is closed here.
                Dim audio As New MemoryStream
                isoFileStream.CopyTo(audio)
                audio.Position = 0
                MediaElement1.SetSource(audio)
                MediaElement1.Play()

            End Using
        End Using

        ' Every successful play ends here, enabling the speak button that SpeakBtn_Click disabled.
        Dim SpeakBtn As ApplicationBarIconButton = ApplicationBar.Buttons(3)
        SpeakBtn.IsEnabled = True
    End Sub
    Private Sub PhoneApplicationPage_OrientationChanged(ByVal sender As System.Object, ByVal e As OrientationChangedEventArgs)
        If e.Orientation = PageOrientation.Landscape Then
            MessageBox.Show(e.Orientation.ToString)
            ScrollViewer1.MaxHeight = 50
        ElseIf e.Orientation = PageOrientation.Portrait Then
            MessageBox.Show(e.Orientation.ToString)
            ScrollViewer1.MaxHeight = 430
        End If
    End Sub
    Private Sub Pin_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Builds a tile preview in the accent colour with white text over the dimmed page; tapping
        ' it runs StackPanel1_Tap, which makes the tile.
        Contents.Opacity = 0.3
        StackPanel1.Background = New SolidColorBrush(CType(Application.Current.Resources("PhoneAccentColor"), Color))
        StackPanel1.Visibility = Windows.Visibility.Visible
        PhraseBox.Text = EngBox.Text
        ' An empty or "---" phonetic is hidden, so the tile shows no blank line.
        If PhoneticBox.Text = "" Or PhoneticBox.Text = "---" Then
            Symbox.Visibility = Windows.Visibility.Collapsed
        Else
            Symbox.Visibility = Windows.Visibility.Visible
            Symbox.Text = PhoneticBox.Text
        End If

        ' Line feeds are removed from the definition for the tile text.
        DefinitionBox.Text = DefiBox.Text.Replace(vbLf, "")


        PhraseBox.Foreground = New SolidColorBrush(Colors.White)
        Symbox.Foreground = New SolidColorBrush(Colors.White)
        DefinitionBox.Foreground = New SolidColorBrush(Colors.White)
        ' Removing before adding keeps one Tap handler, however often pin is pressed.
        RemoveHandler StackPanel1.Tap, AddressOf StackPanel1_Tap
        AddHandler StackPanel1.Tap, AddressOf StackPanel1_Tap

    End Sub
    Private Sub CreateTile(ByVal Phrase As String)
        ' An existing tile for the word is found by its URI ending in "?q=<word>".
        Dim phraseTile = ShellTile.ActiveTiles.FirstOrDefault(Function(x) x.NavigationUri.ToString().EndsWith("?q=" & Phrase))

        If phraseTile Is Nothing Then
            PinThisPhrase(Phrase)
        Else
            ' Replacing means deleting the old tile first, then creating the new one.
            Dim mbResult As MessageBoxResult = MessageBox.Show("Click 'OK' to replace it", "A host with the same name is already pined", MessageBoxButton.OKCancel)
            If mbResult = MessageBoxResult.OK Then
                phraseTile.Delete()
                PinThisPhrase(Phrase)
            End If
        End If
    End Sub
    Private Sub PinThisPhrase(ByVal Phrase As String)
        ' Both images come from Shared/ShellContent, where StackPanel1_Tap has just written
        ' <word>.jpg and <word>_bak.jpg; the front title is today's date.
        Dim TileData = New StandardTileData() With _
        {.BackgroundImage = New Uri("isostore:/Shared/ShellContent/" & Phrase & ".jpg", UriKind.Absolute), _
         .Title = DateTime.Now.Date.ToShortDateString, _
         .Count = 0, _
         .BackTitle = "", _
         .BackContent = "", _
         .BackBackgroundImage = New Uri("isostore:/Shared/ShellContent/" & Phrase & "_bak.jpg", UriKind.Absolute)}
        ' This URI is what OnNavigatedTo and CleanUp later cut after 17 characters.
        ShellTile.Create(New Uri("/MainPage.xaml?q=" & Phrase, UriKind.Relative), TileData)

    End Sub
    Private Sub SaveCurrentWord()
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        ' Adds the key the first time and overwrites it after that, saving at once so the word
        ' survives an exit.
        If Not settings.Contains("LastWord") Then
            settings.Add("LastWord", EngBox.Text)
            settings.Save()
        Else
            settings("LastWord") = EngBox.Text
            settings.Save()
        End If
    End Sub
    Private Sub ShowARandomWord()
        Dim upper As Integer = ListOfPhrases.Count
        Dim Rnd As New Random
        ' Random.Next excludes its upper bound, so any word can be picked. With an empty list it
        ' returns 0, which ShowPhrase ignores.
        Dim SelIndex As Integer = Rnd.Next(0, upper)
        ShowPhrase(SelIndex)
        CurrentIndex = SelIndex
    End Sub
    ''' <summary>
    ''' The word is written to EngBox before the search, so a word missing from the list still shows
    ''' and can be spoken.
    ''' </summary>
    Private Sub ShowThisWord(ByVal TileWord As String)
        EngBox.Text = TileWord
        Dim Found As Boolean
        ' A linear, case-sensitive search; the first exact match wins.
        For index = 0 To ListOfPhrases.Count - 1
            Dim CurrentPhrase As Phrase = ListOfPhrases(index)
            If CurrentPhrase.Eng = TileWord Then
                CurrentIndex = index
                ShowPhrase(index)
                Found = True
                Exit For
            End If
        Next
        ' Not found: CurrentIndex and the date line keep their old values, and the phonetic box
        ' says the word is not in the list.
        If Found = False Then
            DefiBox.Text = ""
            PhoneticBox.Text = "这个词没有收录啊"
        End If

    End Sub
    Private Sub PhoneApplicationPage_OrientationChanged_1(ByVal sender As Object, ByVal e As Microsoft.Phone.Controls.OrientationChangedEventArgs) Handles Me.OrientationChanged
        ' Masking with the Portrait flag also matches PortraitUp and PortraitDown, since both
        ' include it.
        If (e.Orientation And PageOrientation.Portrait) = PageOrientation.Portrait Then
            ' Portrait
            ScrollViewer1.MaxHeight = 440

        Else
            ' Landscape
            ScrollViewer1.MaxHeight = 300
        End If
    End Sub
    Private Sub Delete_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The current solution is to remover the word node from xml
        Dim ns As XNamespace = ""
        Dim root As XName = ns.GetName("FCVocaPhraseList")
        Dim phrasesNode As XName = ns.GetName("Phrases")
        Dim EngNode As XName = ns.GetName("Eng")
        ' Deletion asks for confirmation first and warns that a large list may take some seconds.
        Dim mbResult As MessageBoxResult = MessageBox.Show("如果生词本比较大，这个过程可能会持续若干秒钟", "确定删除这个词？", MessageBoxButton.OKCancel)
        If mbResult = MessageBoxResult.OK Then
            Dim WordToRemove As String = EngBox.Text
            ' Only the first Phrases node whose Eng equals the shown word is removed.
            Dim results = From MyFavWords In PhraseXML.Elements(root).Elements(phrasesNode) Select MyFavWords
            For Each result In results
                If WordToRemove = result.Elements(EngNode).Value Then
                    result.Remove()
                    'Saving to Isolated Storage
                    Using IsoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
                        '============== Delete xml ==============
                        If IsoStore.FileExists("abc.xml") Then
                            ' The stored abc.xml is replaced by the edited document.
                            IsoStore.DeleteFile("abc.xml")
                        End If
                        '=============== Save xml ===============
                        Using isoFileStream As IsolatedStorageFileStream = IsoStore.CreateFile("abc.xml")
                            PhraseXML.Save(isoFileStream)
                        End Using
                    End Using

                    ' Leaving the loop also ends the enumeration right after the node was removed
                    ' from the tree being enumerated.
                    Exit For
                End If
            Next
            ' The list is rebuilt from the saved file even when no node matched.
            ListOfPhrases.Clear()
            ReadISOStore()
            ' The same index now holds the word that followed the deleted one.
            ShowPhrase(CurrentIndex)

        End If
    End Sub
    Private Sub Settings_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Settings changes apply on return, because OnNavigatedTo calls loadSettings again.
        NavigationService.Navigate(New Uri("/settings.xaml", UriKind.Relative))
    End Sub
    Private Sub WordSlider_ValueChanged(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double)) Handles WordSlider.ValueChanged
        ' Shows the slider position without decimals while dragging, e.g. 7.6 shows "8".
        IndexBox.Text = WordSlider.Value.ToString("N0")
    End Sub
    Private Sub WordSlider_ManipulationStarted(ByVal sender As System.Object, ByVal e As System.Windows.Input.ManipulationStartedEventArgs) Handles WordSlider.ManipulationStarted
        ' Dims the card and shows the index box while dragging; ManipulationCompleted undoes this
        ' and shows the chosen word.
        Contents.Opacity = 0.4
        PhraseBox.Text = ""
        Symbox.Text = ""
        DefinitionBox.Text = ""
        IndexBox.Visibility = Windows.Visibility.Visible
    End Sub
    Private Sub ShowLastword()
        Dim LastWord As String = ""
        Dim settings As IsolatedStorageSettings = IsolatedStorageSettings.ApplicationSettings
        ' LastWord is written by SaveCurrentWord on every shown card; on the very first run there
        ' is none, so a random word is shown.
        If settings.Contains("LastWord") Then
            LastWord = TryCast(IsolatedStorageSettings.ApplicationSettings("LastWord"), String)
            ShowThisWord(LastWord)
        Else
            ShowARandomWord()
        End If
    End Sub
    Private Sub StackPanel1_Tap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)
        ' The panel is rendered twice: first without the definition for the tile front, then with
        ' it for the back.
        DefinitionBox.Visibility = Windows.Visibility.Collapsed
        ' 173 by 173 pixels, the size saved into both JPEGs below, at quality 90.
        Dim TileJpg As New WriteableBitmap(173, 173)
        TileJpg.Render(StackPanel1, Nothing)
        TileJpg.Invalidate()
        Dim PhraseShowed As String = EngBox.Text
        Using MyIsoSto As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
            ' Any earlier image for this word is deleted before the new one is written.
            If MyIsoSto.FileExists("/Shared/ShellContent/" & PhraseShowed & ".jpg") = True Then
                MyIsoSto.DeleteFile("/Shared/ShellContent/" & PhraseShowed & ".jpg")
            End If
            Using FileStream As IsolatedStorageFileStream = MyIsoSto.CreateFile("/Shared/ShellContent/" & PhraseShowed & ".jpg")
                TileJpg.SaveJpeg(FileStream, 173, 173, 0, 90)
                FileStream.Close()
            End Using
        End Using
        DefinitionBox.Visibility = Windows.Visibility.Visible
        ' The definition gets what is left of about 170 pixels after the phonetic line and a
        ' 30-pixel margin.
        DefinitionBox.Height = 170 - Symbox.Height - 30
        ' Rendering again into the same bitmap draws the panel, now with its definition, over the
        ' front image.
        TileJpg.Render(StackPanel1, Nothing)
        TileJpg.Invalidate()
        Using MyIsoSto As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication
            If MyIsoSto.FileExists("/Shared/ShellContent/" & PhraseShowed & "_bak.jpg") = True Then
                MyIsoSto.DeleteFile("/Shared/ShellContent/" & PhraseShowed & "_bak.jpg")
            End If
            Using FileStream As IsolatedStorageFileStream = MyIsoSto.CreateFile("/Shared/ShellContent/" & PhraseShowed & "_bak.jpg")
                TileJpg.SaveJpeg(FileStream, 173, 173, 0, 90)
                FileStream.Close()
            End Using
        End Using
        Contents.Opacity = 1
        ' Pins by PhraseBox, which Pin_Click set from the same shown word used for the file names.
        CreateTile(PhraseBox.Text)
    End Sub
    Private Sub CleanUp()
        Dim ActiveTileList As New List(Of String)
        Dim ApplicationTilesInfo As String = ""
        For Each ApplicationTile As ShellTile In ShellTile.ActiveTiles
            ' Tile URIs are decoded and cut after the 17-character "/MainPage.xaml?q=" prefix;
            ' URIs of 17 characters or fewer hold no word and are skipped.
            Dim ThisUri As String = System.Net.HttpUtility.UrlDecode(ApplicationTile.NavigationUri.OriginalString)
            If ThisUri.Length > 17 Then
                ThisUri = ThisUri.Substring(17)
                ActiveTileList.Add(ThisUri)
                ' Each pinned word contributes its two expected file names, e.g. "apple.jpg" and
                ' "apple_bak.jpg".
                ApplicationTilesInfo = ApplicationTilesInfo & vbCrLf & ThisUri & ".jpg"
                ApplicationTilesInfo = ApplicationTilesInfo & vbCrLf & ThisUri & "_bak.jpg"
            End If
        Next
        Using myIsoStor As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
            ' GetFileNames returns bare names, so the folder path is added back before deleting.
            Dim DeleteList As String() = myIsoStor.GetFileNames("Shared/ShellContent/*")
            For Each DeleteFile As String In DeleteList
                ' Both the list of tile file names and the file name are lowercased. A file is kept
                ' only if its name appears inside that text.
                If Not ApplicationTilesInfo.ToLowerInvariant.Contains(DeleteFile.ToLowerInvariant) Then
                    ' An image whose word has no tile, e.g. "pear.jpg" when only "apple" is
                    ' pinned, is deleted.
                    myIsoStor.DeleteFile("/Shared/ShellContent/" & DeleteFile)

                End If
            Next
        End Using
    End Sub

    Private Sub PhoneApplicationPage_BackKeyPress(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.BackKeyPress
        ' Tile images are pruned each time the back key leaves this page; the key press is not
        ' cancelled.
        CleanUp()
    End Sub
    Private Sub Calender_Click(ByVal sender As Object, ByVal e As EventArgs)
        AddToCalendar()
    End Sub
    Private Sub AddToCalendar()
        ' Without a session it logs in first, and the login handler calls back in here on success.
        If App.session Is Nothing Then
            EstablishConnection()
        Else
            Dim liveClient As New LiveConnectClient(App.session)
            Dim parameters As New Dictionary(Of String, Object)()
            ' Every call with a session posts a new calendar named "每日一词"; BingDictCal_Added then
            ' adds the word to it.
            parameters.Add("name", "每日一词")
            AddHandler liveClient.PostCompleted, AddressOf BingDictCal_Added
            liveClient.PostAsync("me/calendars", parameters)
        End If
    End Sub
    Private Sub EstablishConnection()
        Dim authClient As New LiveAuthClient("YOUR_LIVE_CLIENT_ID")
        AddHandler authClient.LoginCompleted, AddressOf authclient_login_completed
        ' The requested scopes include wl.calendars, which the calendar posts need.
        authClient.LoginAsync(New String() {"wl.skydrive", "wl.signin", "wl.calendars"})
    End Sub
    Private Sub authclient_login_completed(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)
        If e.Status = LiveConnectSessionStatus.Connected Then
            ' The session is kept in App.session, so later calendar requests skip the login.
            App.session = e.Session
            AddToCalendar()

        Else
            NotifyUser("登录失败，请重试", "请使用手机绑定的Microsoft Account登录")

        End If

    End Sub
    Private Sub NotifyUser(ByVal title As String, ByVal Msg As String)
        ' A toast with the title above the message, used for every outcome of the calendar flow.
        Dim Msgtoast As New ToastPrompt With _
            {.Title = title, _
            .TextOrientation = System.Windows.Controls.Orientation.Vertical, _
            .Message = Msg}
        Msgtoast.Show()
    End Sub
    Private Sub BingDictCal_Added(ByVal sender As Object, ByVal e As LiveOperationCompletedEventArgs)

        If e.Error Is Nothing Then

            ' The id of the calendar just created becomes the target of the word's event.
            AddThisPhraseToCalendar(e.Result("id").ToString())
        Else
            NotifyUser("An error occured while adding calender", "Please try again later")

        End If

    End Sub
    Private Sub AddThisPhraseToCalendar(ByVal calendarId As String)
        ' The shown word becomes an all-day event of today in the calendar whose id is calendarId.
        Dim liveClient As New LiveConnectClient(App.session)
        Dim calendarEvent As New Dictionary(Of String, Object)()
        calendarEvent.Add("name", EngBox.Text)
        calendarEvent.Add("description", PhoneticBox.Text & vbCrLf & DefiBox.Text)
        ' "s" is the sortable yyyy-MM-ddTHH:mm:ss format; start is today's midnight and end the
        ' next midnight.
        calendarEvent.Add("start_time", DateTime.Today.ToString("s"))
        calendarEvent.Add("end_time", DateTime.Today.AddDays(1).ToString("s"))
        calendarEvent.Add("is_all_day_event", True)
        AddHandler liveClient.PostCompleted, AddressOf PhraseEvent_Added
        liveClient.PostAsync(calendarId & "/events", calendarEvent)
    End Sub
    Private Sub PhraseEvent_Added(ByVal sender As Object, ByVal e As LiveOperationCompletedEventArgs)
        If e.Error Is Nothing Then
            ' Confirms using the event name returned by the service, which is the word.
            NotifyUser("已添加到日历", e.Result("name").ToString())
        Else
            NotifyUser("An error occured while adding the word", "Please try again later")
        End If
    End Sub
End Class
