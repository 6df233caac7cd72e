Imports System.Windows
Imports Microsoft.Live
Imports Microsoft.Phone.Controls

Partial Public Class App
    Inherits Application

    ' The Live session, kept while the app runs.
    Public Shared Session As LiveConnectSession
    ' The drive folder that uploads and new folders go to: the drive's root until a folder is chosen.
    Public Shared UploadDestination As String = "me/skydrive"

    Public Property RootFrame As PhoneApplicationFrame

    Public Sub New()
        RootFrame = New PhoneApplicationFrame()
        RootVisual = RootFrame
    End Sub
End Class
