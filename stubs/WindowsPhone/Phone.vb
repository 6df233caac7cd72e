' Stand-in for the phone's own parts: Microsoft.Phone (the page, the frame that navigates between
' pages, the app bar, the Start screen's tiles and the JPEG extension) and XNA's Game, which the app
' uses to close itself. Nothing is drawn.
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Navigation
Imports Microsoft.Phone.Shell

Namespace Microsoft.Phone.Controls

    Public Class PhoneApplicationPage
        Friend ReadOnly Names As New Dictionary(Of String, Object)
        Friend Source As Uri
        Public Property Content As FrameworkElement
        Public Property ApplicationBar As ApplicationBar
        Public Property NavigationService As PhoneApplicationFrame

        Public Function FindName(name As String) As Object
            Return Names.GetValueOrDefault(name)
        End Function

        Protected Overridable Sub OnNavigatedTo(e As NavigationEventArgs)
        End Sub

        Friend Sub Arrive(frame As PhoneApplicationFrame, mode As NavigationMode)
            NavigationService = frame
            frame.Content = Me
            OnNavigatedTo(New NavigationEventArgs(Source, mode))
        End Sub
    End Class

    ' Shows one page at a time and keeps the pages left behind for Back.
    Public Class PhoneApplicationFrame
        Inherits FrameworkElement
        Private ReadOnly BackStack As New Stack(Of PhoneApplicationPage)
        Public Property Content As PhoneApplicationPage

        ' Creates the class that the page's XAML names, found by the page's name in any case.
        Public Sub Navigate(source As Uri)
            Dim xaml = XElement.Parse(Application.GetResourceText(source.OriginalString.Split("?"c)(0)))
            Dim name = xaml.Attribute(XNamespace.Get("http://schemas.microsoft.com/winfx/2006/xaml") + "Class").Value
            Dim page As PhoneApplicationPage = Activator.CreateInstance(Application.Current.GetType().Assembly.GetType(name))
            page.Source = source
            If Content IsNot Nothing Then BackStack.Push(Content)
            page.Arrive(Me, NavigationMode.New)
        End Sub

        ' Back from the first page closes the app.
        Public Sub GoBack()
            If BackStack.Count = 0 Then
                Application.Current.Terminate()
            Else
                BackStack.Pop().Arrive(Me, NavigationMode.Back)
            End If
        End Sub

        Public Sub RemoveBackEntry()
            If BackStack.Count > 0 Then BackStack.Pop()
        End Sub
    End Class

End Namespace

Namespace Microsoft.Phone.Shell

    Public Class ApplicationBar
        Public Property IsVisible As Boolean = True
        Public ReadOnly Property MenuItems As New List(Of ApplicationBarMenuItem)
    End Class

    Public Class ApplicationBarMenuItem
        Public Property Text As String
        Public Event Click As EventHandler

        Public Sub DeliverClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    ' Tiles pinned to Start stay while the phone runs.
    Public Class ShellTile
        Private Shared ReadOnly Pinned As New List(Of ShellTile)
        Public ReadOnly Property NavigationUri As Uri
        Public ReadOnly Property Data As StandardTileData

        Private Sub New(navigationUri As Uri, data As StandardTileData)
            Me.NavigationUri = navigationUri
            Me.Data = data
        End Sub

        Public Shared ReadOnly Property ActiveTiles As IEnumerable(Of ShellTile)
            Get
                Return Pinned
            End Get
        End Property

        Public Shared Sub Create(navigationUri As Uri, initialData As StandardTileData)
            Pinned.Add(New ShellTile(navigationUri, initialData))
        End Sub

        Public Sub Delete()
            Pinned.Remove(Me)
        End Sub
    End Class

    Public Class StandardTileData
        Public Property BackgroundImage As Uri
        Public Property Title As String
        Public Property Count As Integer
        Public Property BackTitle As String
        Public Property BackContent As String
        Public Property BackBackgroundImage As Uri
    End Class

End Namespace

Namespace System.Windows.Media.Imaging

    Public Module Extensions
        ' With no JPEG encoder, the bitmap's pixels are written as they are.
        <Runtime.CompilerServices.Extension>
        Public Sub SaveJpeg(bitmap As WriteableBitmap, targetStream As Stream, targetWidth As Integer, targetHeight As Integer, orientation As Integer, quality As Integer)
            For Each pixel In bitmap.Pixels
                targetStream.Write(BitConverter.GetBytes(pixel), 0, 4)
            Next
        End Sub
    End Module

End Namespace

Namespace Microsoft.Xna.Framework

    Public Class Game
        Public Sub [Exit]()
            Application.Current.Terminate()
        End Sub
    End Class

End Namespace
