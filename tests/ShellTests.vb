Imports System.IO
Imports System.IO.IsolatedStorage
Imports Microsoft.Phone.Shell
Imports Xunit

Public Class ShellTests
    Inherits PhoneTest

    <Fact>
    Public Sub PinMakesOneTileAndAsksBeforeReplacingIt()
        Put(Reader("a.pdf"), 10)
        ' Pinning makes a tile whose link carries the file name.
        Run("select 0", "tap pin")
        Dim tile = ShellTile.ActiveTiles.Single()
        Assert.Equal("/TileHandler.xaml?filename=a.pdf", tile.NavigationUri.OriginalString)
        Assert.Equal(Date.Today.ToShortDateString(), tile.Data.Title)
        ' The tile image is stored under /Shared/ShellContent as the file name with ".jpg" added.
        Assert.True(IsolatedStorageFile.GetUserStoreForApplication().FileExists("/Shared/ShellContent/a.pdf.jpg"))
        Assert.Contains("message: A file with the same name is already pined", Run("select 0", "tap pin", "cancel"))
        ' "cancel" keeps the very same tile object, whereas "ok" below replaces it with a new one.
        Assert.Same(tile, ShellTile.ActiveTiles.Single())
        Run("select 0", "tap pin", "ok")
        Assert.NotSame(tile, ShellTile.ActiveTiles.Single())
        ' With nothing selected, pinning adds no tile.
        Run("tap pin")
        Assert.Single(ShellTile.ActiveTiles)
    End Sub

    <Fact>
    Public Sub ATileOpensItsFileInTheReader()
        Put(Reader("a.pdf"), 10)
        Dim output = Run("select 0", "tap pin", "tile 0")
        Assert.Contains("opens \applications\data\BC4F319A-9A9A-DF11-A490-00237DE2DB9E\Data\IsolatedStore\a.pdf", output)
        Assert.StartsWith("--- TileHandler", LastScreen(output))
        File.Delete(Reader("a.pdf"))
        ' After the file is deleted, the tile shows a message, and "ok" goes back to MainPage.
        output = Run("tile 0", "ok")
        Assert.Contains("message: a.pdf | cannot be loaded. It might have been deleted.", output)
        Assert.StartsWith("--- MainPage", LastScreen(output))
    End Sub

    <Fact>
    Public Sub ATileNameMayNotLeaveTheReadersFolder()
        ' The ".." puts x.pdf in the folder just above the reader's folder.
        Put(Reader("../x.pdf"), 10)
        Put(Reader("a..b.pdf"), 10)
        Put(Reader("my file.pdf"), 10)
        ' The tiles are used in the order they are created, so "tile 0" is "../x.pdf".
        For Each name In {"../x.pdf", ". ./x.pdf", "a..b.pdf", "my%20file.pdf"}
            ShellTile.Create(New Uri("/TileHandler.xaml?filename=" & name, UriKind.Relative), New StandardTileData())
        Next
        ' Both names that climb with ".." are refused, "a..b.pdf" opens because its ".." stays
        ' inside one name, and "%20" is decoded to a space.
        Dim output = Run("tile 0", "ok", "tile 1", "ok", "tile 2", "tile 3")
        InOrder(output, "message: ../x.pdf | cannot be loaded", "message: . ./x.pdf | cannot be loaded", "IsolatedStore\a..b.pdf", "IsolatedStore\my file.pdf")
        ' No printed line ends in x.pdf, so the file above the reader's folder is never opened.
        Assert.DoesNotContain("x.pdf" & vbLf, output)
    End Sub

    <Fact>
    Public Sub OfficeHubAndAnyToastLaunchOfficeHub()
        Put(Reader("a.pdf"), 10)
        Dim launch = "calls aygshell SHLaunchSessionByUri app://5B04B775-356B-4AA0-AAF8-6491FFEA561E/Default"
        ' A "tap move" with nothing selected shows an "Oops!" toast, and tapping that toast
        ' launches the same URI as the office hub button.
        InOrder(Run("tap office hub", "tap move", "toast"), launch, "toast: Oops!", launch)
    End Sub

    <Fact>
    Public Sub AboutShowsTheAboutBox()
        Assert.Contains("message: PDF Move V 1.3.1 | Author: Alex Sample", Run("tap about", "ok"))
    End Sub

End Class
