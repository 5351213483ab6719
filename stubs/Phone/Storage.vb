' Stand-in for the phone's IsolatedStorageSettings and System.Net.HttpUtility.
Imports System.Collections.Generic
Imports System.Xml.Linq

Namespace System.IO.IsolatedStorage

    ''' <summary>
    ''' The app's settings, kept as text in the file __ApplicationSettings of the app's isolated store.
    ''' Save writes them; a value set without Save reaches the file when the app closes, as on the phone.
    ''' </summary>
    Public NotInheritable Class IsolatedStorageSettings
        Private Const FileName As String = "__ApplicationSettings"
        Private Shared _applicationSettings As IsolatedStorageSettings
        Private ReadOnly _values As New Dictionary(Of String, Object)

        Public Shared ReadOnly Property ApplicationSettings As IsolatedStorageSettings
            Get
                If _applicationSettings Is Nothing Then
                    _applicationSettings = New IsolatedStorageSettings
                    Using store = IsolatedStorageFile.GetUserStoreForApplication()
                        If store.FileExists(FileName) Then
                            Using stream = store.OpenFile(FileName, FileMode.Open)
                                For Each setting In XDocument.Load(stream).Root.Elements()
                                    ' Each value read back from the file is the element's text, so
                                    ' an Integer or Boolean saved in an earlier run comes back as
                                    ' a String. The phone's settings keep each value's type.
                                    _applicationSettings._values(setting.Attribute("Key").Value) = setting.Value
                                Next
                            End Using
                        End If
                    End Using
                End If
                Return _applicationSettings
            End Get
        End Property

        Public Function Contains(key As String) As Boolean
            Return _values.ContainsKey(key)
        End Function

        Public Sub Add(key As String, value As Object)
            _values.Add(key, value)
        End Sub

        Public Function Remove(key As String) As Boolean
            Return _values.Remove(key)
        End Function

        Default Public Property Item(key As String) As Object
            Get
                Return _values(key)
            End Get
            Set(value As Object)
                _values(key) = value
            End Set
        End Property

        Public Sub Save()
            Dim document As New XDocument(New XElement("Settings"))
            For Each pair In _values
                document.Root.Add(New XElement("Setting", New XAttribute("Key", pair.Key), pair.Value))
            Next
            Using store = IsolatedStorageFile.GetUserStoreForApplication(), stream = store.CreateFile(FileName)
                document.Save(stream)
            End Using
        End Sub
    End Class

End Namespace

Namespace System.Net

    Public NotInheritable Class HttpUtility
        Public Shared Function UrlDecode(url As String) As String
            Return WebUtility.UrlDecode(url)
        End Function

        Public Shared Function UrlEncode(url As String) As String
            Return WebUtility.UrlEncode(url)
        End Function
    End Class

End Namespace
