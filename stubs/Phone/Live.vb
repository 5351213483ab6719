' Stand-in for the Live SDK (Microsoft.Live). Sign-in is not rebuilt: LoginAsync always connects.
' The drive is the local folder that the environment variable LIVE_DRIVE names; calendars and their
' events are kept in memory. Each call prints what it was asked and what it answered, and its
' completion runs on the app's dispatcher after the call has returned.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Windows.Threading

Namespace Microsoft.Live

    Public Enum LiveConnectSessionStatus
        Unknown
        Connected
    End Enum

    Public Class LiveConnectSession
    End Class

    Public Class LoginCompletedEventArgs
        Inherits EventArgs
        Public Property Status As LiveConnectSessionStatus
        Public Property Session As LiveConnectSession
    End Class

    Public Class LiveOperationCompletedEventArgs
        Inherits EventArgs
        Public Property [Error] As Exception
        Public Property Result As IDictionary(Of String, Object)
    End Class

    Public Class LiveDownloadCompletedEventArgs
        Inherits EventArgs
        Public Property [Error] As Exception
        Public Property Result As Stream
    End Class

    Public Class LiveAuthClient
        Public Event LoginCompleted As EventHandler(Of LoginCompletedEventArgs)

        Public Sub New(clientId As String)
        End Sub

        Public Sub LoginAsync(scopes As IEnumerable(Of String))
            Console.WriteLine("[Live] sign-in (" & String.Join(", ", scopes) & ") -> Connected")
            Dim e As New LoginCompletedEventArgs With {.Status = LiveConnectSessionStatus.Connected, .Session = New LiveConnectSession}
            Dispatcher.Current.Post(Sub(state) RaiseEvent LoginCompleted(Me, e), Nothing)
        End Sub
    End Class

    Public Class LiveConnectClient
        Private Shared ReadOnly Calendars As New Dictionary(Of String, List(Of Object))
        Public Event GetCompleted As EventHandler(Of LiveOperationCompletedEventArgs)
        Public Event PostCompleted As EventHandler(Of LiveOperationCompletedEventArgs)
        Public Event DownloadCompleted As EventHandler(Of LiveDownloadCompletedEventArgs)

        Public Sub New(session As LiveConnectSession)
        End Sub

        Private Shared ReadOnly Property Drive As String
            Get
                Return Environment.GetEnvironmentVariable("LIVE_DRIVE")
            End Get
        End Property

        ''' <summary>An entry's id: its kind and its path under the drive's folder, escaped.</summary>
        Private Shared Function Entry(path As String, type As String) As Dictionary(Of String, Object)
            ' Only id, name and type are given, where the service's entries also carry fields such
            ' as size and upload_location; a file is always typed "file" here, while the service
            ' also answers photo, audio or video.
            Return New Dictionary(Of String, Object) From {
                {"id", type & "." & Uri.EscapeDataString(IO.Path.GetRelativePath(Drive, path))},
                {"name", IO.Path.GetFileName(path)},
                {"type", type}}
        End Function

        ''' <summary>The drive path of an id of the given kind, or Nothing for an unknown id.</summary>
        Private Shared Function PathOf(id As String, type As String) As String
            If Drive Is Nothing OrElse Not id.StartsWith(type & ".") Then Return Nothing
            Dim path As String = IO.Path.GetFullPath(IO.Path.Combine(Drive, Uri.UnescapeDataString(id.Substring(type.Length + 1))))
            Return If(File.Exists(path) OrElse Directory.Exists(path), path, Nothing)
        End Function

        Private Shared Function Answer(result As IDictionary(Of String, Object), e As LiveOperationCompletedEventArgs, asked As String) As LiveOperationCompletedEventArgs
            e.Result = result
            ' The Live SDK reports its errors as LiveConnectException with an error code; this
            ' stub gives an InvalidOperationException whose message starts with the code.
            If result Is Nothing Then e.Error = New InvalidOperationException("resource_not_found: " & asked)
            Return e
        End Function

        ''' <summary>"me/skydrive/files" lists the drive's root, "ID/files" a folder.</summary>
        Public Sub GetAsync(path As String)
            Dim folder As String = If(path.Equals("me/skydrive/files", StringComparison.OrdinalIgnoreCase), Drive,
                                      If(path.EndsWith("/files"), PathOf(path.Substring(0, path.Length - 6), "folder"), Nothing))
            Dim result As Dictionary(Of String, Object) = Nothing
            If Directory.Exists(folder) Then
                Dim data As List(Of Object) = Directory.GetDirectories(folder).OrderBy(Function(p) p).Select(Function(p) CObj(Entry(p, "folder"))).ToList()
                data.AddRange(Directory.GetFiles(folder).OrderBy(Function(p) p).Select(Function(p) CObj(Entry(p, "file"))))
                result = New Dictionary(Of String, Object) From {{"data", data}}
                Console.WriteLine("[Live] GET " & path & " -> " & String.Join(", ", data.Select(Function(d) CType(d, Dictionary(Of String, Object))("name"))))
            Else
                Console.WriteLine("[Live] GET " & path & " -> not found")
            End If
            Dim e = Answer(result, New LiveOperationCompletedEventArgs, path)
            Dispatcher.Current.Post(Sub(state) RaiseEvent GetCompleted(Me, e), Nothing)
        End Sub

        ''' <summary>"me/calendars" creates a calendar, "ID/events" adds an event to one.</summary>
        Public Sub PostAsync(path As String, body As IDictionary(Of String, Object))
            Dim result As New Dictionary(Of String, Object)(body)
            Dim calendar As String = If(path.EndsWith("/events"), path.Substring(0, path.Length - 7), Nothing)
            If path.Equals("me/calendars", StringComparison.OrdinalIgnoreCase) Then
                Dim id As String = "calendar." & (Calendars.Count + 1)
                result("id") = id
                Calendars.Add(id, New List(Of Object))
            ElseIf calendar IsNot Nothing AndAlso Calendars.ContainsKey(calendar) Then
                result("id") = "event." & (Calendars.Values.Sum(Function(events) events.Count) + 1)
                Calendars(calendar).Add(result)
            Else
                result = Nothing
            End If
            Console.WriteLine("[Live] POST " & path & " {" & String.Join(", ", body.Select(Function(p) p.Key & "=" & p.Value.ToString())) & "} -> " &
                              If(result Is Nothing, "not found", result("id").ToString()))
            Dim e = Answer(result, New LiveOperationCompletedEventArgs, path)
            Dispatcher.Current.Post(Sub(state) RaiseEvent PostCompleted(Me, e), Nothing)
        End Sub

        ''' <summary>"ID/content..." hands back that file's bytes.</summary>
        Public Sub DownloadAsync(path As String)
            Dim file As String = PathOf(path.Split("/"c)(0), "file")
            Dim e As New LiveDownloadCompletedEventArgs
            If file IsNot Nothing Then
                e.Result = New MemoryStream(IO.File.ReadAllBytes(file))
                Console.WriteLine("[Live] DOWNLOAD " & path & " -> " & e.Result.Length & " bytes")
            Else
                e.Error = New InvalidOperationException("resource_not_found: " & path)
                Console.WriteLine("[Live] DOWNLOAD " & path & " -> not found")
            End If
            Dispatcher.Current.Post(Sub(state) RaiseEvent DownloadCompleted(Me, e), Nothing)
        End Sub
    End Class

End Namespace
