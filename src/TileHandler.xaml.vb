' Opens the file named after "filename=" in a tile link, launching it through the root tools shell
' only if it exists and no path segment climbs out of the isolated store; otherwise, or on any
' navigation that is not a new one, it returns to the main page.
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Phone.Shell
Imports System.Windows.Resources
Imports Coding4Fun.Phone.Controls
Imports WP7RootToolsSDK

Partial Public Class TileHandler
    Inherits PhoneApplicationPage

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub

    'Used for Tile
    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        If e.NavigationMode = System.Windows.Navigation.NavigationMode.New Then
            Dim Link As String = System.Net.HttpUtility.UrlDecode(e.Uri.OriginalString)
            ' For "/TileHandler.xaml?filename=docs/a.txt" this yields "docs/a.txt", taking
            ' everything after the nine-character marker.
            Dim Filename As String = Link.Substring(Link.IndexOf("filename=") + 9)
            OpenFile(Filename)
        Else
            Me.NavigationService.Navigate(New Uri("/MainPage.xaml", UriKind.Relative))
        End If

    End Sub

    Private Sub OpenFile(ByVal FileName As String)
        ' Subfolders in the name carry through into this path.
        Dim FileLocation As String = "\applications\data\" + "BC4F319A-9A9A-DF11-A490-00237DE2DB9E" + "\Data\IsolatedStore\" + FileName

        If StaysInStore(FileName) AndAlso WP7RootToolsSDK.FileSystem.FileExists(FileLocation) Then
            WP7RootToolsSDK.Environment.ShellExecute(FileLocation)
        Else
            MessageBox.Show("cannot be loaded. It might have been deleted.", FileName, MessageBoxButton.OK)
            Me.NavigationService.Navigate(New Uri("/MainPage.xaml", UriKind.Relative))
        End If
    End Sub

    Private Shared Function StaysInStore(ByVal name As String) As Boolean
        For Each part As String In name.Split(New Char() {"\"c, "/"c})
            ' A segment made only of dots and spaces that contains "..", such as ".." or " ..", is
            ' rejected, while "a..b" passes.
            If part.Contains("..") AndAlso part.Trim(New Char() {"."c, " "c}).Length = 0 Then
                Return False
            End If
        Next
        Return True
    End Function



End Class
