Imports System.Windows
Imports Microsoft.Live
Imports Microsoft.Phone.Controls

Partial Public Class App
    Inherits Application

    ' The Live session that MainPage (calendar) and Skydrive share; Nothing until the user signs in.
    Public Shared session As LiveConnectSession
    ' The id of the drive folder being browsed (the root at first).
    Public Shared UploadDestination As String = "me/skydrive"

    ' The root frame of the phone application.
    Public Property RootFrame As PhoneApplicationFrame

    ' Constructor
    Public Sub New()
        RootFrame = New PhoneApplicationFrame()
        RootVisual = RootFrame
    End Sub
End Class
