' Lists the PDF files kept in another app's isolated-storage folder on a rooted phone. The user
' can copy them to \My Documents, delete, rename, open, pin or queue them for upload. loadFiles
' fills Files, and PopulateListBox builds one row per entry in the same order, so a ListBox index
' is also an index into Files. ListBoxSelectedIndexes is rebuilt on each selection change and is
' the work queue that the move and delete chains consume. Copy and delete run one file at a time:
' each Start method takes one index and starts an async operation, and the completion callback
' calls the Start method again until the queue is empty, after which the list is reloaded.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls
Imports WP7RootToolsSDK
Imports System.Linq
Imports Microsoft.Phone.Shell
Imports System.IO.IsolatedStorage
Imports System.IO
Imports System.Runtime.InteropServices
Imports CSharp___DllImport
Imports Coding4Fun.Phone.Controls

Partial Public Class MainPage
    Inherits PhoneApplicationPage
    ''' <summary>
    ''' Every sub-item of the scanned folder, including folders and non-PDF files; it is replaced on
    ''' each loadFiles call.
    ''' </summary>
    Private items As New List(Of FileSystemEntry)
    ''' <summary>
    ''' Only the PDF entries, in row order, so Files(i) is the entry shown in ListBox row i; any
    ''' code that reorders one must reorder the other.
    ''' </summary>
    Private Files As New List(Of FileSystemEntry)
    ''' <summary>
    ''' ListBox positions of the selected rows, in the order ListBox.SelectedItems reports them;
    ''' StartMoveFiles and StartDelete remove entries from the head as they work.
    ''' </summary>
    Private ListBoxSelectedIndexes As New List(Of Integer)
    Private ClearDocumentsCopy As Boolean

    ' Constructor
    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Runs on every navigation to this page, so returning from another page checks root again and
    ''' reloads the list.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        CheckRootStatus()
        ' Drops the previous page from the back stack, so Back from here does not return to it.
        Me.NavigationService.RemoveBackEntry()
    End Sub


    Private Sub MoveFile_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Checks the queue, not ListBox.SelectedIndex, because the chain consumes
        ' ListBoxSelectedIndexes.
        If ListBoxSelectedIndexes.Count > 0 Then
            StartMoveFiles()
        Else
            NotifyUser("Oops!", "Please select the files you want to move first.")
        End If

    End Sub

    ''' <summary>
    ''' Files are copied one at a time. The head index is dropped and then copied, and CopyCompleted
    ''' re-enters here for the next one. Once the list is empty, the list is reloaded so the sync
    ''' icons are refreshed.
    ''' </summary>
    Private Sub StartMoveFiles()
        If ListBoxSelectedIndexes.Count > 0 Then
            Dim FileIndex As Integer = ListBoxSelectedIndexes(0)
            ' The head is dropped before it is copied, so a declined overwrite can re-enter here
            ' at once for the next one.
            ListBoxSelectedIndexes.RemoveAt(0)
            ' The index refers to Files as it was when the selection was made; the list is
            ' reloaded only after the queue is empty.
            MoveThisFile(FileIndex)
        Else
            ' Reached once the last copy has called back, so the reload's IsSynced check sees
            ' every new copy in \My Documents.
            loadFiles()
            NotifyUser("Tap here to open Office Hub", "The selected files are now available in Office hub")
        End If

    End Sub

    ''' <summary>
    ''' Copies one entry to \My Documents under the same name. Each branch either starts an async
    ''' copy whose callback is CopyCompleted or calls CopyCompleted directly, so the chain keeps
    ''' moving after a decline or a synchronous error.
    ''' </summary>
    Private Sub MoveThisFile(ByVal FileIndex As Integer)
        Dim entry As FileSystemEntry = Files(FileIndex)
        If entry.IsFile Then
            Dim filename As String = entry.Name
            Dim callback As New FileSystem.CopyFileCallBack(AddressOf CopyCompleted)
            ' Only an existing file of the same name in \My Documents triggers the overwrite
            ' prompt; a new name copies straight away.
            If FileSystem.FileExists("\My Documents\" & filename) Then
                Dim result As MessageBoxResult = MessageBox.Show("is already in \My Documents folder，overwrite？", filename, MessageBoxButton.OKCancel)
                If result = MessageBoxResult.OK Then

                    Try
                        ' CopyFileAsync is given the destination path as well; the callback
                        ' returns control to StartMoveFiles once the copy is done.
                        FileSystem.CopyFileAsync(Files(FileIndex).Path, "\My Documents\" & filename, callback)
                    Catch ex As Exception
                        ' An exception raised while starting the copy is reported, and then the
                        ' chain moves to the next file instead of stopping.
                        NotifyUser("Error!", "An error occured, could not copy the file")
                        CopyCompleted()

                    End Try
                Else
                    ' A declined overwrite carries on with the next entry, as if the copy had
                    ' finished.
                    CopyCompleted()
                End If

            Else
                Try
                    FileSystem.CopyFileAsync(Files(FileIndex).Path, "\My Documents\" & filename, callback)
                Catch ex As Exception
                    NotifyUser("Error!", "An error occured, could not copy the file")
                    CopyCompleted()

                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Callback for both the copy and the skip paths; it re-enters the queue loop.
    ''' </summary>
    Private Sub CopyCompleted()
        StartMoveFiles()
    End Sub

    ''' <summary>
    ''' With several rows selected, SelectedIndex is the first selected one, so only that file is
    ''' opened.
    ''' </summary>
    Private Sub open_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ListBox.SelectedIndex <> -1 Then
            ' Hands the full path to the shell, which opens the file with whichever app handles
            ' it.
            Environment.ShellExecute(Files(ListBox.SelectedIndex).Path)
        End If
    End Sub

    Private Sub delete_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Like the move path, deletion needs at least one queued index; otherwise only a toast is
        ' shown.
        If ListBoxSelectedIndexes.Count > 0 Then
            StartDelete()
        Else
            NotifyUser("Oops!", "Please select the files you want to delete first.")
        End If

    End Sub
    ''' <summary>
    ''' Same head-first queue loop as StartMoveFiles: one index is removed, DeleteThisFile is
    ''' called, and DeleteCompleted re-enters here.
    ''' </summary>
    Private Sub StartDelete()
        If ListBoxSelectedIndexes.Count > 0 Then
            Dim FileIndex As Integer = ListBoxSelectedIndexes(0)
            ListBoxSelectedIndexes.RemoveAt(0)
            DeleteThisFile(FileIndex)
        Else
            ' Once the queue is empty, the record file in the scanned folder is removed before the
            ' list is rebuilt, so the rebuilt list reflects the folder after that deletion.
            DeleteARRecord()
            loadFiles()
            NotifyUser("Done!", "Selected files have been deleted.")
        End If

    End Sub
    ''' <summary>
    ''' Deletes the source PDF asynchronously and, while that runs, offers to delete a same-named
    ''' copy in \My Documents as well. That second delete is synchronous and does not affect the
    ''' chain.
    ''' </summary>
    Private Sub DeleteThisFile(ByVal FileIndex As Integer)
        Dim entry As FileSystemEntry = Files(FileIndex)
        Dim CopyInDocuments As String = "\My Documents\" & entry.Name
        If entry.IsFile Then
            Dim callback As New FileSystem.DeleteFileCallBack(AddressOf DeleteCompleted)
            ' The async delete starts only if the source still exists; its callback
            ' DeleteCompleted advances the queue.
            If FileSystem.FileExists(Files(FileIndex).Path) Then
                Try
                    FileSystem.DeleteFileAsync(Files(FileIndex).Path, callback)
                Catch ex As Exception
                    NotifyUser("Error", "An error occured, could not delete the file.")
                    ' A delete that fails to start is reported, and the loop moves on to the next
                    ' index.
                    StartDelete()
                End Try
            End If
            If FileSystem.FileExists(CopyInDocuments) Then
                ' The prompt appears only when a file with the same name exists in \My Documents,
                ' which is the same test IsSynced uses.
                Dim result As MessageBoxResult = MessageBox.Show(entry.Name & ControlChars.CrLf & "has been copied to office hub previously. ", "Delete the copy in Office hub?", MessageBoxButton.OKCancel)
                If result = MessageBoxResult.OK Then
                    Try
                        FileSystem.DeleteFile(CopyInDocuments)
                    Catch ex As Exception
                        NotifyUser("Error!", "Something bad happened the file may not be deleted.")
                    End Try
                End If
            End If


        Else
            ' Folder entries are not deleted; the loop just moves on to the next index.
            StartDelete()
        End If
    End Sub
    Private Sub DeleteCompleted()
        StartDelete()
    End Sub
    Private Sub DeleteARRecord()
        ' This is the Recent File List for Adobe reader.
        Dim apps As String = "\applications\data\"

        Dim guid = "BC4F319A-9A9A-DF11-A490-00237DE2DB9E"

        Dim ARStoreFolder As String = "\Data\IsolatedStore"
        ' Builds the path of the XML file inside the same folder that loadFiles lists, so it sits
        ' beside the PDFs.
        Dim ARFullPath As String = apps + guid + ARStoreFolder + "\ARFileOpenParms.xml"
        If FileSystem.FileExists(ARFullPath) Then
            Try
                FileSystem.DeleteFile(ARFullPath)
            Catch ex As Exception
                ' A failed delete is only reported; the caller goes on to reload the list either
                ' way.
                NotifyUser("Couldn't delete Adobe Reader's record.", "Quit Adobe Reader and try again, is it running in the background?")
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Rebuilds Files and the ListBox from scratch. ListBox.Items is cleared first so that old
    ''' rows, which would otherwise misalign with Files, are not left behind.
    ''' </summary>
    Private Sub loadFiles()
        ListBox.Items.Clear()
        Files.Clear()
        items.Clear()
        Dim apps As String = "\applications\data\"

        Dim guid = "BC4F319A-9A9A-DF11-A490-00237DE2DB9E"

        Dim ARStoreFolder As String = "\Data\IsolatedStore"
        ' Same folder path that DeleteARRecord builds, without the file name.
        Dim ARFullPath As String = apps + guid + ARStoreFolder

        Dim docs As Folder = FileSystem.GetFolder(ARFullPath)

        items = docs.GetSubItems()
        For Each currentFile As FileSystemEntry In items
            ' The extension test is case-insensitive, so "Report.PDF" is kept; folders are skipped
            ' even if their names end in ".pdf".
            If currentFile.IsFile And currentFile.Name.ToLowerInvariant().EndsWith(".pdf") Then

                Files.Add(currentFile)

            End If

        Next
        ' Rows are created in Files order, which keeps ListBox and Files indexes in step.
        PopulateListBox()

    End Sub
    ''' <summary>
    ''' Double-tap does the same as the open command and opens the first selected file.
    ''' </summary>
    Private Sub ListBox_DoubleTap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)
        If ListBox.SelectedIndex <> -1 Then
            Environment.ShellExecute(Files(ListBox.SelectedIndex).Path)
        End If
    End Sub

    Private Sub about_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MessageBox.Show("Author: Alex Sample" & ControlChars.NewLine & "Powered by WP7 Root Tools SDK and the DllImport Project by sampledev @ XDA." & ControlChars.NewLine & "WP7 Root Tools SDK is copyrighted and licensed under terms of " & "www.wp7roottools.com", "PDF Move V 1.3.1", MessageBoxButton.OK)

    End Sub

    ''' <summary>
    ''' Recolours every row and rebuilds the index queue from the current selection. The casts
    ''' depend on the row layout built in PopulateListBox: the icon grid is child 0, and a text
    ''' panel with the name at 0 and the size at 1 is child 1.
    ''' </summary>
    Private Sub ListBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBox.SelectionChanged
        ' Cleared first so that deselected rows leave the queue.
        ListBoxSelectedIndexes.Clear()
        'changed to a delicate way of showning selected items.
        Dim container As ItemCollection = ListBox.Items
        For Each item As Object In container
            Dim SelectedPanel As StackPanel = DirectCast(item, StackPanel)
            Dim TextPanel As StackPanel = DirectCast(SelectedPanel.Children(1), StackPanel)
            Dim FileName As TextBlock = DirectCast(TextPanel.Children(0), TextBlock)
            Dim FileSize As TextBlock = DirectCast(TextPanel.Children(1), TextBlock)
            ' Every row is reset to black before the selected rows are painted red.
            FileName.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
            FileSize.Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))
        Next
        For Each item As Object In ListBox.SelectedItems
            Dim SelectedPanel As StackPanel = DirectCast(item, StackPanel)
            ' IndexOf gives the row position, which is also the Files index.
            ListBoxSelectedIndexes.Add(ListBox.Items.IndexOf(item))
            Dim TextPanel As StackPanel = DirectCast(SelectedPanel.Children(1), StackPanel)
            Dim FileName As TextBlock = DirectCast(TextPanel.Children(0), TextBlock)
            Dim FileSize As TextBlock = DirectCast(TextPanel.Children(1), TextBlock)
            FileName.Foreground = New SolidColorBrush(Color.FromArgb(255, 248, 12, 12))
            FileSize.Foreground = New SolidColorBrush(Color.FromArgb(255, 248, 12, 12))

        Next

        ' Shown when more than four rows are selected but not all of them; for example, 5 of 8
        ' shows the tip, while 8 of 8 or 4 of 8 does not.
        If ListBoxSelectedIndexes.Count > 4 And ListBoxSelectedIndexes.Count < ListBox.Items.Count Then
            NotifyUser("Tip!", "Tap on the page title 'documents' to select all files.")
        End If
    End Sub

    ''' <summary>
    ''' A PDF counts as synced when any file with the same name exists in \My Documents; only names
    ''' are compared, not contents.
    ''' </summary>
    Private Function IsSynced(ByVal filename As String) As Boolean
        Return FileSystem.FileExists("\My Documents\" + filename)

    End Function

    ''' <summary>
    ''' Builds one horizontal row per Files entry, with a 64×64 icon on the left and a name-and-size
    ''' panel on the right. ListBox_SelectionChanged relies on this child order.
    ''' </summary>
    Private Sub PopulateListBox()
        For Each entry As FileSystemEntry In Files
            'create a new stackpanel containing a thumbnail at the left and a stackpanel at the right            
            Dim ItemPanel As New StackPanel()
            ItemPanel.Orientation = Orientation.Horizontal
            ItemPanel.Margin = New Thickness(0, 0, 0, 10)
            Dim IconBrush As New ImageBrush()
            ' The icon brush starts as the plain PDF icon, and the synced icon replaces it below
            ' when a copy exists.
            IconBrush.ImageSource = New Imaging.BitmapImage(New Uri("Images/pdf_icon.png", UriKind.Relative))
            IconBrush.Stretch = Stretch.None
            Dim GridContainer As New Grid
            GridContainer.Height = 64
            GridContainer.Width = 64
            GridContainer.Background = IconBrush

            ItemPanel.Children.Add(GridContainer)
            Dim TextPanel As New StackPanel()
            TextPanel.Orientation = Orientation.Vertical
            Dim newTextBlock As New TextBlock()
            newTextBlock.VerticalAlignment = VerticalAlignment.Top
            newTextBlock.TextWrapping = TextWrapping.Wrap
            newTextBlock.Width = 410
            newTextBlock.FontSize = 24
            newTextBlock.Foreground = New SolidColorBrush(Colors.Black)
            newTextBlock.Margin = New Thickness(10, 0, 3, 0)

            Dim filename = entry.Name
            newTextBlock.Text = filename
            If IsSynced(filename) Then
                IconBrush.ImageSource = New Imaging.BitmapImage(New Uri("Images/Sync_pdf_icon.png", UriKind.Relative))

            End If


            TextPanel.Children.Add(newTextBlock)
            Dim FileSize As New TextBlock
            ' Reads the size in bytes from the file system for each row, so building the list
            ' costs one size lookup per PDF.
            Dim FileSizeInBytes As Integer = FileSystem.GetFileSize(entry.Path)
            Dim FileSizeString As String
            ' Uses MB only above one binary megabyte. For example, 2,621,440 bytes gives 2.50MB,
            ' while exactly 1,048,576 bytes is not above the limit and shows as 1,024.00KB in a
            ' culture that groups with commas.
            If FileSizeInBytes > 1024 * 1024 Then
                FileSizeString = (FileSizeInBytes / (1024 * 1024)).ToString("N2") & "MB"
            Else
                ' Sizes up to one megabyte show in KB; for example, 512,000 bytes gives 500.00KB.
                FileSizeString = (FileSizeInBytes / 1024).ToString("N2") & "KB"

            End If

            FileSize.Text = FileSizeString
            FileSize.Margin = New Thickness(10, 0, 0, 0)
            FileSize.Foreground = New SolidColorBrush(Colors.Black)
            FileSize.Opacity = 0.6
            FileSize.FontSize = 16
            TextPanel.Children.Add(FileSize)
            ItemPanel.Children.Add(TextPanel)

            ' A long press selects the row, which gives the pin, rename and open commands a
            ' SelectedIndex to act on.
            AddHandler ItemPanel.Hold, AddressOf filename_hold
            ListBox.Items.Add(ItemPanel)

        Next

    End Sub
    ''' <summary>
    ''' Pins the first selected file. An existing tile whose navigation URI contains this file name
    ''' is deleted and recreated only if the user agrees.
    ''' </summary>
    Private Sub Pin_click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ListBox.SelectedIndex > -1 Then
            Dim FileName As String = Files(ListBox.SelectedIndex).Name
            ' Matching uses Contains on the URI text, so the file name alone identifies the tile.
            Dim tiles = From tile In ShellTile.ActiveTiles
                        Where tile.NavigationUri.ToString().Contains("/TileHandler.xaml?filename=" & FileName)

            Dim ExistingTile = tiles.FirstOrDefault()

            If ExistingTile Is Nothing Then
                PinThisFile(FileName)

            Else
                Dim result As MessageBoxResult = MessageBox.Show("Click 'OK' to replace it", "A file with the same name is already pined", MessageBoxButton.OKCancel)
                If result = MessageBoxResult.OK Then
                    ExistingTile.Delete()
                    PinThisFile(FileName)

                End If
            End If


        End If
    End Sub
    ''' <summary>
    ''' Draws a 173×173 tile image with the file name on a solid background, saves it as a JPEG
    ''' under /Shared/ShellContent, and creates a Start tile that points at TileHandler.xaml with
    ''' the file name in the query string.
    ''' </summary>
    Private Sub PinThisFile(ByVal filename As String)

        Dim viewModel As New Canvas()
        viewModel.Width = 173
        viewModel.Height = 173
        viewModel.Background = New SolidColorBrush(Color.FromArgb(255, 255, 60, 20))
        Dim titleTextBlock As New TextBlock()
        titleTextBlock.TextWrapping = TextWrapping.Wrap
        titleTextBlock.Foreground = New SolidColorBrush(Colors.White)
        titleTextBlock.FontSize = 24
        titleTextBlock.Padding = New Thickness(5, 5, 0, 0)
        titleTextBlock.Text = filename
        titleTextBlock.Width = 163


        ' Render the UI elements to a WriteableBitmap
        Dim viewModelImage As New WriteableBitmap(173, 173)
        Dim tileTransform As New ScaleTransform()
        tileTransform.ScaleX = 1
        tileTransform.ScaleY = 1
        ' The background canvas is rendered first and the text on top of it; Invalidate then
        ' commits both renders to the bitmap's pixels.
        viewModelImage.Render(viewModel, Nothing)
        viewModelImage.Render(titleTextBlock, tileTransform)
        viewModelImage.Invalidate()

        ' Add the WriteableBitmap to the visual tree
        Dim image As New Image()
        image.Width = 173
        image.Height = 173
        image.Source = viewModelImage
        ' The image is only kept in the visual tree while the JPEG is saved and is removed right
        ' after.
        ContentPanel.Children.Add(image)

        ' Save the WriteableBitmap to isolated storage
        Using storage = IsolatedStorageFile.GetUserStoreForApplication()
            ' Any earlier JPEG for the same name is deleted so that a re-pinned tile gets a fresh
            ' image.
            If storage.FileExists("/Shared/ShellContent/" & filename & ".jpg") Then
                storage.DeleteFile("/Shared/ShellContent/" & filename & ".jpg")
            End If
            Using stream = storage.CreateFile("/Shared/ShellContent/" & filename & ".jpg")
                ' Saves at the full 173×173 size with orientation 0 and quality 100.
                viewModelImage.SaveJpeg(stream, 173, 173, 0, 100)
                stream.Close()
            End Using
        End Using

        ' Remove the WriteableBitmap from the visual tree
        ContentPanel.Children.Remove(image)
        Dim cacheTileData = New StandardTileData()
        ' The isostore: URI points at the file just written, which the Start tile reads as its
        ' front image.
        cacheTileData.BackgroundImage = New Uri("isostore:/Shared/ShellContent/" & filename & ".jpg", UriKind.Absolute)
        ' The tile title is the current date in short form, not the file name; the file name
        ' appears only in the image.
        cacheTileData.Title = DateTime.Now.Date.ToShortDateString()
        cacheTileData.Count = 0
        cacheTileData.BackTitle = "PDF Move"
        cacheTileData.BackContent = ""
        cacheTileData.BackBackgroundImage = New Uri("/Background.png", UriKind.Relative)

        'Create the tile and pin to Start
        ShellTile.Create(New Uri("/TileHandler.xaml?filename=" & filename, UriKind.Relative), cacheTileData)

    End Sub

    ''' <summary>
    ''' Sender is the row StackPanel built in PopulateListBox, which is the ListBox item itself, so
    ''' it can be assigned to SelectedItem directly.
    ''' </summary>
    Private Sub filename_hold(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)
        Dim selectedlistboxItem As StackPanel = DirectCast(sender, StackPanel)
        ListBox.SelectedItem = selectedlistboxItem
    End Sub

    ''' <summary>
    ''' Shows a red toast for three seconds. Each toast gets the same tap handler, so tapping any of
    ''' them, error toasts included, runs toast_tap.
    ''' </summary>
    Private Sub NotifyUser(ByVal title As String, ByVal Msg As String)
        Dim toast As ToastPrompt = New ToastPrompt()
        toast.Title = title
        toast.TextOrientation = System.Windows.Controls.Orientation.Vertical
        toast.Message = Msg
        toast.Background = New SolidColorBrush(Color.FromArgb(255, 220, 20, 60))
        toast.Foreground = New SolidColorBrush(Colors.White)
        toast.Margin = New Thickness(0, -24, 0, 0)
        toast.MillisecondsUntilHidden = 3000
        AddHandler toast.Tap, AddressOf toast_tap
        toast.Show()
    End Sub


    Private Sub toast_tap(ByVal sender As Object, ByVal e As System.Windows.Input.GestureEventArgs)
        ' Calls the native SHLaunchSessionByUri through the DllImport helper with a fixed app URI;
        ' Office_click makes the same call.
        DllImportCaller.lib.stringCall("aygshell", "SHLaunchSessionByUri", "app://5B04B775-356B-4AA0-AAF8-6491FFEA561E/Default")

    End Sub

    Private Sub Office_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DllImportCaller.lib.stringCall("aygshell", "SHLaunchSessionByUri", "app://5B04B775-356B-4AA0-AAF8-6491FFEA561E/Default")

    End Sub


    Private Sub clean_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StartCleanUP()

    End Sub
    ''' <summary>
    ''' Finds PDFs named like "name-N.pdf" that have a same-sized "name.pdf" beside them, lists
    ''' them, and deletes them after one confirmation.
    ''' </summary>
    Private Sub StartCleanUP()
        Dim filesToBeDeleted As New List(Of String)
        ' Case-insensitive; "doc-1.pdf" matches because it has a printable character, a hyphen,
        ' digits and then ".pdf".
        Dim regex As New Regex("[\x21-\x7E]-\d*.pdf", RegexOptions.IgnoreCase)
        Dim BeingDeleted As String = ""
        Dim regexRep As New Regex("-\d*.pdf", RegexOptions.IgnoreCase)
        Dim ReplacedFileName As String = ""

        For Each item As FileSystemEntry In Files
            If regex.IsMatch(item.Name) Then
                ' The replacement runs on the full path. For example, "...\doc-1.pdf" becomes
                ' "...\doc.pdf", the file this one is compared against.
                ReplacedFileName = regexRep.Replace(item.Path, ".pdf")
                If FileSystem.FileExists(ReplacedFileName) Then
                    ' Files count as duplicates only when the two sizes are equal; names that
                    ' match but differ in size are kept.
                    If FileSystem.GetFileSize(ReplacedFileName) = FileSystem.GetFileSize(item.Path) Then
                        BeingDeleted += item.Name & ControlChars.NewLine
                        filesToBeDeleted.Add(item.Path)
                    End If
                End If
            End If
        Next

        If filesToBeDeleted.Count > 0 Then
            Dim result As MessageBoxResult = MessageBox.Show(BeingDeleted, "Will delete the following, OK?", MessageBoxButton.OKCancel)
            If result = MessageBoxResult.OK Then
                For Each item As String In filesToBeDeleted
                    ' These deletes are synchronous, so the reload that follows sees the result.
                    FileSystem.DeleteFile(item)
                Next
                loadFiles()
                DeleteARRecord()
                NotifyUser("Done!", "Duplicated files are deleted.")
            Else
                NotifyUser("Fine,", "you can do that manually in this app.")
            End If

        Else
            NotifyUser("Hmm...", "It seems there is nothing to delete.")
        End If

    End Sub

    ''' <summary>
    ''' Without root access the app shows a message and then exits by calling Exit on a new XNA Game
    ''' object; with root it loads the list.
    ''' </summary>
    Private Sub CheckRootStatus()
        If Environment.HasRootAccess = False Then
            MessageBox.Show("please grant root access to this PDF move and Adobe Reader in Root Manager, or make sure you have a fully unlocked ROM.", "Root access required", MessageBoxButton.OK)

            Dim g As Microsoft.Xna.Framework.Game = New Microsoft.Xna.Framework.Game()
            g.Exit()
        Else

            loadFiles()
        End If
    End Sub

    ''' <summary>
    ''' Writes the paths of the selected files into TransferTask.txt, one per line, and then opens
    ''' /skydrive.xaml. If nothing is selected, the file is deleted and not recreated, so the next
    ''' page finds no task file.
    ''' </summary>
    Private Sub skydrive_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        progressbar1.IsIndeterminate = True


        Using userStore = IsolatedStorageFile.GetUserStoreForApplication()
            'make sure an empty TransferTask file is Created.
            If userStore.FileExists("TransferTask.txt") Then
                ' Removing the old file first means no paths from an earlier upload are left in
                ' it.
                userStore.DeleteFile("TransferTask.txt")
            End If
            If ListBoxSelectedIndexes.Count > 0 Then
                Using file = userStore.CreateFile("TransferTask.txt")
                    file.Close()
                End Using
                If userStore.FileExists("TransferTask.txt") Then
                    'record paths of selected file into transfer task file one line by one
                    Using writer As StreamWriter = New StreamWriter(userStore.OpenFile("TransferTask.txt", FileMode.Open, FileAccess.Write))
                        For Each Index As Integer In ListBoxSelectedIndexes
                            Try
                                ' Each index is looked up in Files, and an exception on one line
                                ' is reported without stopping the remaining lines.
                                writer.WriteLine(Files(Index).Path)

                            Catch ex As Exception
                                NotifyUser("Oops!", "an error occured while preparing for upload.")
                            End Try
                        Next

                    End Using

                End If
            End If

        End Using

        progressbar1.IsIndeterminate = False

        ' The navigation happens whether or not a task file was written.
        Me.NavigationService.Navigate(New Uri("/skydrive.xaml", UriKind.Relative))


    End Sub

    ''' <summary>
    ''' Renames the first selected file in place. The target path replaces the old name text in the
    ''' path; for example, "...\IsolatedStore\a.pdf" with "b.pdf" becomes "...\IsolatedStore\b.pdf".
    ''' </summary>
    Private Sub ChangeFileName(ByVal NewFileName As String)
        Dim entry As FileSystemEntry = Files(ListBox.SelectedIndex)
        Dim callback As New FileSystem.RenameFileCallBack(AddressOf Rename_Completed)

        Try
            ' Rename_Completed is the callback; only exceptions thrown while starting the rename
            ' reach the handler below.
            FileSystem.RenameFileAsync(entry.Path, entry.Path.Replace(entry.Name, NewFileName), callback)
        Catch ex As Exception
            NotifyUser("Invliad file name", "A file name cannot be empty or same as existing files.")

        End Try
    End Sub

    ''' <summary>
    ''' Only Enter commits. It restores the page's opacity and app bar, trims the text, and makes
    ''' sure the new name ends in ".pdf".
    ''' </summary>
    Private Sub inputbox_keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ContentPanel.Opacity = 1
            ApplicationBar.IsVisible = True
            Dim TextBox As TextBox = DirectCast(sender, TextBox)
            Dim NewFileNameWithExtension As String = TextBox.Text.Trim()
            If NewFileNameWithExtension <> "" Then

                ' Takes the text after the last dot. "report.PDF" gives "PDF", which lowercases to
                ' "pdf" and is kept; "report" has no dot, so the whole text is compared and ".pdf"
                ' is appended.
                If NewFileNameWithExtension.Substring(NewFileNameWithExtension.LastIndexOf(".") + 1).ToLowerInvariant() <> "pdf" Then
                    NewFileNameWithExtension = NewFileNameWithExtension & ".pdf"
                End If
                ChangeFileName(NewFileNameWithExtension)

            Else
                NotifyUser("Invliad file name", "A file name cannot be empty or same as existing files.")
            End If
            ' Moving focus to the list raises LostFocus on the input box. inputbox_lostfocus is
            ' what removes the overlay.
            ListBox.Focus()

        End If
    End Sub
    ''' <summary>
    ''' Closes the rename overlay. Its parent is the StackPanel added to LayoutRoot in rename_click,
    ''' so removing it discards the overlay. Leaving the box without pressing Enter ends up here too
    ''' and cancels the rename.
    ''' </summary>
    Private Sub inputbox_lostfocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim TextBox As TextBox = DirectCast(sender, TextBox)
        Dim StackPanelToClose As StackPanel = TextBox.Parent
        ContentPanel.Opacity = 1
        LayoutRoot.Children.Remove(StackPanelToClose)
        ApplicationBar.IsVisible = True
    End Sub

    ''' <summary>
    ''' Builds a rename overlay in code: it dims the page, hides the app bar, and adds a red panel
    ''' with the old name and a text box to LayoutRoot.
    ''' </summary>
    Private Sub rename_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'there is no way to load native inputbox or windows.forms.textbox.
        'this is the first look up info: http://forums.create.msdn.com/forums/p/79667/490987.aspx
        If ListBox.SelectedIndex = -1 Then
            NotifyUser("Oops!", "Please select a file first ;-)")
        Else
            Dim entry As FileSystemEntry = Files(ListBox.SelectedIndex)
            ApplicationBar.IsVisible = False
            ContentPanel.Opacity = 0.1
            Dim CustomMessageBox As New StackPanel
            CustomMessageBox.Background = New SolidColorBrush(Color.FromArgb(255, 220, 20, 60))
            Dim OldFileNameTextBlock As New TextBlock
            OldFileNameTextBlock.Text = "Old name: " & entry.Name & ControlChars.NewLine & "Please give it a new name:"
            OldFileNameTextBlock.Foreground = New SolidColorBrush(Colors.White)
            OldFileNameTextBlock.FontSize = 20
            OldFileNameTextBlock.Margin = New Thickness(12, 0, 12, 6)
            CustomMessageBox.Children.Add(OldFileNameTextBlock)

            Dim InputBox As New TextBox
            InputBox.BorderBrush = New SolidColorBrush(Colors.White)
            InputBox.FontSize = 28
            InputBox.HorizontalAlignment = HorizontalAlignment.Stretch
            InputBox.VerticalAlignment = VerticalAlignment.Top
            InputBox.Text = entry.Name
            ' Preselects the name without its extension; for example, in "report.pdf" the first
            ' six characters are selected. Every listed file ends in ".pdf", so a dot is always
            ' present.
            InputBox.Select(0, InputBox.Text.LastIndexOf("."))
            InputBox.Opacity = 1
            AddHandler InputBox.KeyDown, AddressOf inputbox_keydown
            ' The LostFocus handler is what removes the overlay, whether the user pressed Enter or
            ' tapped elsewhere.
            AddHandler InputBox.LostFocus, AddressOf inputbox_lostfocus



            CustomMessageBox.Children.Add(InputBox)
            LayoutRoot.Children.Add(CustomMessageBox)
            CustomMessageBox.Opacity = 1
            ' Focusing the text box brings up the keyboard so the user can type right away.
            InputBox.Focus()


        End If
    End Sub

    ''' <summary>
    ''' Callback of the async rename; reloading gives Files and the rows the new name.
    ''' </summary>
    Private Sub Rename_Completed()
        NotifyUser("Great!", "Seems renaming file was successful.")
        loadFiles()
    End Sub

    ''' <summary>
    ''' Toggles between selecting all rows and selecting none. The title colour follows the state,
    ''' and the SelectionChanged handler rebuilds the queue either way.
    ''' </summary>
    Private Sub PageTitle_Tap(ByVal sender As System.Object, ByVal e As System.Windows.Input.GestureEventArgs) Handles PageTitle.Tap
        If ListBox.SelectedIndex = -1 Then
            ' Reached only when no row is selected; any selection, even a single row, makes the
            ' next tap clear it instead.
            ListBox.SelectAll()
            PageTitle.Foreground = New SolidColorBrush(Color.FromArgb(255, 248, 12, 12))
        Else
            ListBox.SelectedIndex = -1
            PageTitle.Foreground = New SolidColorBrush(Colors.Black)

        End If

    End Sub

End Class
