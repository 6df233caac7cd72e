' Lets the user sign in to SkyDrive through Live Connect, browse folders, pick an upload
' destination, create folders and upload a queue of local files one after another. On a new
' navigation the queue is read from TransferTask.txt in isolated storage into FilesToTransfer and
' the file is deleted. The page then lists the current destination, or signs in first; sign-in
' completion loads the root listing. Every listing returns through client_getfolders_completed,
' which keeps the raw item dictionaries in ReturnedData in the same order as the list rows, so a
' selected row index maps back to its item. Uploads run one at a time: StartUpload takes the front
' path, and client_UploadCompleted closes the shared UploadStream and calls StartUpload again
' until the queue is empty. The session and destination live in App.Session and
' App.UploadDestination, which this page both reads and writes.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.MessageBox
Imports Microsoft.Phone.Controls
Imports Microsoft.Live
Imports System.IO.IsolatedStorage
Imports System.IO
Imports Microsoft.Phone.Shell
Imports WP7RootToolsSDK
Imports Coding4Fun.Phone.Controls

Public Class PDFFileInfo
    Public Property Name As String
    Public Property TimeStamp As String
    Public Property FileSize As String

End Class

Partial Public Class Skydrive
    Inherits PhoneApplicationPage
    ''' <summary>
    ''' Item dictionaries from the last listing, in the same order as the rows of SkydriveFolders;
    ''' the selection handler indexes this list by SelectedIndex, so both must be refilled together.
    ''' </summary>
    Dim ReturnedData As New List(Of Object)
    ''' <summary>
    ''' Queue of local file paths to upload, filled from TransferTask.txt and consumed from the
    ''' front by StartUpload.
    ''' </summary>
    Dim FilesToTransfer As New List(Of String)
    ''' <summary>
    ''' This holds the stream of the file being uploaded, closed when its upload completes.
    ''' </summary>
    Dim UploadStream As Stream
    ' Constructor
    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The queue is loaded only on a New navigation, so coming back to this page does not read it
    ''' again. With a session the current destination is listed; without one, sign-in runs and its
    ''' completion loads the root.
    ''' </summary>
    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        If e.NavigationMode = System.Windows.Navigation.NavigationMode.New Then

            LoadTransferTask()
        End If
        If Not App.Session Is Nothing Then
            ApplicationTitle.Text = "Skydrive: connected"
            openthisfolder()

        Else
            EstablishConnection()
        End If
    End Sub
    ''' <summary>
    ''' Handles every folder listing: it turns each item in the result's "data" list into a row
    ''' holding an icon and the wrapped name, and stops the progress bar whether the call failed or
    ''' not.
    ''' </summary>
    Private Sub client_getfolders_completed(ByVal sender As Object, ByVal e As LiveOperationCompletedEventArgs)
        progressbar1.IsIndeterminate = False
        ApplicationTitle.Text = "Skydrive: ready for upload"
        If e.Error Is Nothing Then
            ' Cleared before refilling so row positions keep matching the entries of ReturnedData.
            SkydriveFolders.Items.Clear()

            ReturnedData = e.Result.Item("data")
            For Each d As Dictionary(Of String, Object) In ReturnedData
                Dim t As New TextBlock
                t.Foreground = New SolidColorBrush(Colors.Black)
                t.FontSize = 26
                t.Width = 400
                t.Padding = New Thickness(15, 5, 0, 10)
                t.VerticalAlignment = Windows.VerticalAlignment.Center
                t.TextWrapping = TextWrapping.Wrap

                Dim listbx_item As New StackPanel
                listbx_item.Orientation = Orientation.Horizontal
                Dim txt As String = d("name").ToString
                t.Text = txt
                ' The text after the last dot is the extension, so "Report.PDF" gives "PDF", which
                ' the lowercase test sends to the PDF icon. A name without a dot gives -1 + 1 = 0,
                ' so the whole name is compared.
                Dim ext As String = txt.Substring(txt.LastIndexOf(".") + 1)
                If ext.ToLowerInvariant = "pdf" Then
                    listbx_item.Children.Add(getPDFIcon())
                Else
                    listbx_item.Children.Add(getIcon(d("type").ToString))
                End If
                listbx_item.Children.Add(t)
                SkydriveFolders.Items.Add(listbx_item)

            Next
        Else
            System.Windows.MessageBox.Show(e.Error.Message, "error calling API, please try again", System.Windows.MessageBoxButton.OK)
        End If
    End Sub
    ''' <summary>
    ''' Lists the root through "Me/skydrive/files" with the same completion handler as
    ''' openthisfolder; it leaves App.UploadDestination unchanged and does nothing without a
    ''' session.
    ''' </summary>
    Private Sub LoadSkydriveRoot()
        SkydriveFolders.Items.Clear()

        If Not App.Session Is Nothing Then
            Dim client As New LiveConnectClient(App.Session)
            AddHandler client.GetCompleted, AddressOf client_getfolders_completed
            client.GetAsync("Me/skydrive/files")
            progressbar1.IsIndeterminate = True
            ApplicationTitle.Text = "Skydrive: loading contents"

        End If
    End Sub

    Private Sub SkydriveFolders_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles SkydriveFolders.SelectionChanged
        ' The guard skips the -1 index reported when nothing is selected, for example after the
        ' list has been cleared.
        If SkydriveFolders.SelectedIndex <> -1 Then
            Dim d As Dictionary(Of String, Object) = ReturnedData(SkydriveFolders.SelectedIndex)
            Dim itemtype As String = d("type").ToString
            Select Case itemtype
                ' Folder-like items become the upload destination and are opened at once, so each
                ' selection descends one level.
                Case "folder", "album", "uploadalbum"
                    App.UploadDestination = d("id").ToString
                    openthisfolder()
                Case "file"
                    NotifyUser("Oops!", "Please choose a folder, this is a file.")
                Case Else
                    NotifyUser("Oops!", "I am not sure this is a folder.")

            End Select


        End If

    End Sub
    ''' <summary>
    ''' Maps an item type to its icon, with any unknown type shown as a file. Stretch.None draws the
    ''' image at its own size inside the fixed 48 by 48 grid.
    ''' </summary>
    Private Function getIcon(itemtype As String) As Grid
        Dim iconbrush As New ImageBrush()

        iconbrush.Stretch = Stretch.None
        Select Case itemtype
            Case "folder"
                iconbrush.ImageSource = New BitmapImage(New Uri("Images/folder.png", UriKind.Relative))
            Case "album", "uploadalbum"
                iconbrush.ImageSource = New BitmapImage(New Uri("Images/album.png", UriKind.Relative))
            Case Else
                iconbrush.ImageSource = New BitmapImage(New Uri("Images/file.png", UriKind.Relative))
        End Select
        Dim icon As New Grid
        icon.Width = 48
        icon.Height = 48
        icon.Background = iconbrush
        Return icon
    End Function

#Region "create folder"
    ''' <summary>
    ''' This builds the name prompt as an overlay in code and dims the page behind it. The overlay
    ''' is removed again in inputbox_lostfocus.
    ''' </summary>
    Private Sub creat_folder(sender As Object, e As System.EventArgs)
        ApplicationBar.IsVisible = False
        ContentPanel.Opacity = 0.1
        TitlePanel.Opacity = 0

        Dim inputbox As TextBox
        Dim sp As New StackPanel
        sp.Background = New SolidColorBrush(Color.FromArgb(255, 9, 74, 178))
        Dim tb As New TextBlock
        tb.Text = "Please give the folder a name"
        tb.Foreground = New SolidColorBrush(Colors.White)
        tb.FontSize = 26
        tb.Margin = New Thickness(12, 24, 12, 6)
        sp.Children.Add(tb)
        inputbox = New TextBox
        inputbox.BorderBrush = New SolidColorBrush(Colors.White)
        inputbox.FontSize = 28
        inputbox.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        inputbox.VerticalAlignment = Windows.VerticalAlignment.Top
        inputbox.Text = "PDF files"
        inputbox.Opacity = 1
        ' Focus() at the end raises GotFocus, whose SelectAll lets typing replace the default
        ' name. Enter submits the name, and losing focus removes the prompt.
        AddHandler inputbox.KeyDown, AddressOf inputbox_keydown
        AddHandler inputbox.GotFocus, AddressOf inputbox_focus
        AddHandler inputbox.LostFocus, AddressOf inputbox_lostfocus
        sp.Children.Add(inputbox)
        LayoutRoot.Children.Add(sp)
        sp.Opacity = 1
        inputbox.Focus()

    End Sub
    ''' <summary>
    ''' On success the destination is listed again, which shows the new folder and stops the
    ''' progress bar. On failure only the progress bar is stopped here.
    ''' </summary>
    Private Sub client_createfolder_completed(ByVal sender As Object, ByVal e As LiveOperationCompletedEventArgs)
        If e.Error Is Nothing Then

            openthisfolder()

        Else
            progressbar1.IsIndeterminate = False
            System.Windows.MessageBox.Show(e.Error.Message, "error calling API, please try again", System.Windows.MessageBoxButton.OK)
        End If
    End Sub

    ''' <summary>
    ''' Only Enter acts. Page opacity and the app bar are restored before the name is checked, so
    ''' they are back even on the early returns.
    ''' </summary>
    Private Sub inputbox_keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then

            ContentPanel.Opacity = 1
            TitlePanel.Opacity = 1

            ApplicationTitle.Text = "Skydrive: applying changes"
            ApplicationBar.IsVisible = True
            Dim inputbox As TextBox = CType(sender, TextBox)
            Dim txt As String = inputbox.Text.Trim
            If txt = "" Then
                MessageBox.Show("A folder name can not be empty or the same as an existing folder", "Invalid folder name, try again", System.Windows.MessageBoxButton.OK)
                Return
            End If

            If App.Session Is Nothing Then
                MessageBox.Show("click the 'connect' button and wait until your skydrive folders are loaded.", "You must connect to skydrive first.", System.Windows.MessageBoxButton.OK)
                Return
            End If
            ' Moving focus to the list makes the text box lose focus, so inputbox_lostfocus
            ' removes the overlay.
            SkydriveFolders.Focus()

            Dim values As New Dictionary(Of String, Object)
            values.Add("name", txt)

            Dim client As New LiveConnectClient(App.Session)
            AddHandler client.PostCompleted, AddressOf client_createfolder_completed
            progressbar1.IsIndeterminate = True
            ' Posting a name to the current destination's id creates a child folder there. The
            ' completion handler then reloads that destination.
            client.PostAsync(App.UploadDestination, values)



        End If
    End Sub
    Private Sub inputbox_focus(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim inputbox As TextBox = CType(sender, TextBox)
        inputbox.SelectAll()

    End Sub
    ''' <summary>
    ''' Any loss of focus closes the prompt by removing the text box's parent panel from LayoutRoot
    ''' and undoing the dimming.
    ''' </summary>
    Private Sub inputbox_lostfocus(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim inputbox As TextBox = CType(sender, TextBox)
        Dim pane As StackPanel = CType(inputbox.Parent, StackPanel)
        ContentPanel.Opacity = 1
        TitlePanel.Opacity = 1
        LayoutRoot.Children.Remove(pane)
        ApplicationBar.IsVisible = True

    End Sub
    ''' <summary>
    ''' Shows the root listing again but keeps the chosen App.UploadDestination.
    ''' </summary>
    Private Sub Cancel_click(sender As Object, e As System.EventArgs)
        LoadSkydriveRoot()
    End Sub
    Private Sub OK_click(sender As Object, e As System.EventArgs)

        ' An empty queue gives a reminder toast instead of starting StartUpload.
        If FilesToTransfer.Count > 0 Then

            StartUpload()

        Else
            NotifyUser("Nothing to upload", "Go back to select the files you want to upload.")
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Takes one path from the front per call and is called again by client_UploadCompleted. For a
    ''' queue of [a, b], it uploads a and leaves [b], then uploads b and leaves []. The next call
    ''' finds the queue empty and reloads the folder to show the uploads. A path is removed before
    ''' its upload finishes, so a failed file is not retried.
    ''' </summary>
    Private Sub StartUpload()
        If FilesToTransfer.Count > 0 Then

            ApplicationTitle.Text = "Please don't navigate away, uploading in progress!"

            UploadThisFile(FilesToTransfer(0))
            FilesToTransfer.RemoveAt(0)
        Else
            openthisfolder()
        End If


    End Sub
    ''' <summary>
    ''' Opens the file through WP7RootToolsSDK and keeps the stream in UploadStream until the upload
    ''' completes. If there is no session it returns before any upload starts, so no completion
    ''' arrives and the queue stops.
    ''' </summary>
    Private Sub UploadThisFile(filepath As String)

        If App.Session Is Nothing Then
            MessageBox.Show("App.Session is Nothing", "you must sign in first", MessageBoxButton.OK)
            Exit Sub
        End If
        UploadStream = New WP7RootToolsSDK.FileStream(filepath, FileStreamMode.OpenOrCreate)
        ' The name after the last backslash is used, so "\Docs\a.pdf" becomes "a.pdf"; a path
        ' without a backslash is used whole.
        Dim filename As String = filepath.Substring(filepath.LastIndexOf("\") + 1)

        Dim client As New LiveConnectClient(App.Session)
        AddHandler client.UploadProgressChanged, AddressOf client_UploadProgressChanged
        AddHandler client.UploadCompleted, AddressOf client_UploadCompleted
        ' The file name is also passed as the user state, which the progress and completion
        ' handlers read back for their messages. OverwriteOption.Rename keeps both files when a
        ' file of that name already exists.
        client.UploadAsync(App.UploadDestination, filename, UploadStream, OverwriteOption.Rename, filename)


    End Sub
    ''' <summary>
    ''' Lists the contents of App.UploadDestination by appending "/files" to its id, and depends on
    ''' that destination having been set.
    ''' </summary>
    Private Sub openthisfolder()
        If Not App.Session Is Nothing Then
            SkydriveFolders.Items.Clear()

            Dim client As New LiveConnectClient(App.Session)
            AddHandler client.GetCompleted, AddressOf client_getfolders_completed
            client.GetAsync(App.UploadDestination + "/files")
            progressbar1.IsIndeterminate = True
            ApplicationTitle.Text = "Skydrive: loading folders"
        Else
            ApplicationTitle.Text = "You need to sign in again."
        End If
    End Sub
    ''' <summary>
    ''' Builds the same 48 by 48 icon layout as getIcon, using the PDF image.
    ''' </summary>
    Private Function getPDFIcon() As Grid
        Dim iconbrush As New ImageBrush()
        iconbrush.Stretch = Stretch.None
        iconbrush.ImageSource = New BitmapImage(New Uri("Images/skydrive_pdf_icon.png", UriKind.Relative))

        Dim icon As New Grid
        icon.Width = 48
        icon.Height = 48
        icon.Background = iconbrush
        Return icon
    End Function

    ''' <summary>
    ''' Reads the queue file one path per line, appending each line to FilesToTransfer. A Nothing
    ''' line marks the end of the file and ends the loop.
    ''' </summary>
    Private Sub LoadTransferTask()
        Dim isoStore As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
        Using (isoStore)

            If isoStore.FileExists("TransferTask.txt") Then
                Try
                    Using istream As New StreamReader(isoStore.OpenFile("TransferTask.txt", FileMode.Open, FileAccess.Read))

                        Dim strLine As String

                        Do
                            strLine = istream.ReadLine

                            If strLine IsNot Nothing Then
                                FilesToTransfer.Add(strLine)
                            Else
                                Exit Do
                            End If
                        Loop Until strLine Is Nothing

                        istream.Close()

                    End Using
                Catch ex As Exception
                    MessageBox.Show("Please go back and try again.", "Could not load transfer tasks", MessageBoxButton.OK)

                End Try
                ' The file is deleted whether or not reading succeeded, and any error from the
                ' delete is ignored, so one navigation uses up the stored queue.
                Try
                    isoStore.DeleteFile("TransferTask.txt")

                Catch ex As Exception

                End Try


            Else
                ' With no queue file the page still loads, and this toast reminds the user that
                ' nothing was selected.
                NotifyUser("Reminder: You did not select any file.", "")

            End If
        End Using


    End Sub
    ''' <summary>
    ''' Shows a short toast for three seconds in the same blue as the folder name prompt.
    ''' </summary>
    Private Sub NotifyUser(title As String, Msg As String)

        Dim toast As New ToastPrompt
        toast.Title = title
        toast.TextOrientation = Windows.Controls.Orientation.Vertical
        toast.Message = Msg
        toast.Background = New SolidColorBrush(Color.FromArgb(255, 9, 74, 178))
        toast.Foreground = New SolidColorBrush(Colors.White)
        toast.MillisecondsUntilHidden = 3000
        toast.Margin = New Thickness(0, -24, 0, 0)
        toast.Show()

    End Sub
#Region "Button event"
    Private Sub quota_click(sender As Object, e As System.EventArgs)
        If App.Session Is Nothing Then
            NotifyUser("Oops!", "You must sign in first.")

            Exit Sub
        End If

        Dim client As New LiveConnectClient(App.Session)
        AddHandler client.GetCompleted, AddressOf GetQuota_Completed
        client.GetAsync("me/skydrive/quota")

    End Sub
    ''' <summary>
    ''' Turns byte counts into text. A quota of 26843545600 gives 26843545600 / 1024 / 1024 / 1024 =
    ''' 25.00GB.
    ''' </summary>
    Private Sub GetQuota_Completed(sender As Object, e As LiveOperationCompletedEventArgs)
        If e.Error Is Nothing Then
            Dim result As IDictionary(Of String, Object) = e.Result
            Dim totalbytes As String = result("quota").ToString
            Dim availbytes As String = result("available").ToString

            Dim gbs As Double = (CDbl(totalbytes) / 1024 / 1024 / 1024)
            totalbytes = gbs.ToString("N2") + "GB"

            ' Available space above 1073741824 bytes (1024^3) is shown in GB, otherwise in MB. For
            ' example, 536870912 gives 536870912 / 1024 / 1024 = 512.00MB.
            If CDbl(availbytes) > 1073741824 Then
                gbs = (CDbl(availbytes) / 1024 / 1024 / 1024)
                availbytes = gbs.ToString("N2") + "GB"
            Else
                gbs = (CDbl(availbytes) / 1024 / 1024)
                availbytes = gbs.ToString("N2") + "MB"
            End If

            NotifyUser("Available storage: " + availbytes, "Total storage space: " + totalbytes)

        Else
            System.Windows.MessageBox.Show(e.Error.Message, "error calling API, please try again", System.Windows.MessageBoxButton.OK)


        End If
    End Sub

#Region " Upload Progress Changed"
    Private Sub client_UploadProgressChanged(sender As Object, e As LiveUploadProgressChangedEventArgs)
        Dim filename As String = CType(e.UserState, String)
        ' While bytes remain, the title shows the percentage, so 512 of 2048 bytes shows "25%".
        ' Once everything is sent, the title shows "Finalising" while the server completes the
        ' upload.
        If Not e.BytesSent = e.TotalBytesToSend Then
            ApplicationTitle.Text = "Uploading: " + ((e.BytesSent / e.TotalBytesToSend) * 100).ToString("N0") + "% of " + filename
        Else
            ApplicationTitle.Text = "Finalising: " + filename

        End If
    End Sub

    ''' <summary>
    ''' Closes the stream from UploadThisFile and moves on to the next queued file whether this
    ''' upload failed or not.
    ''' </summary>
    Private Sub client_UploadCompleted(sender As Object, e As LiveOperationCompletedEventArgs)
        Dim filename As String = CType(e.UserState, String)
        UploadStream.Close()
        If Not (e.Error Is Nothing) Then
            MessageBox.Show(filename + vbCrLf + e.Error.Message + vbCrLf + "will try upload the rest of the files, if there is any.", "Failed to upload: ", MessageBoxButton.OK)
        End If
        StartUpload()

    End Sub
#End Region


    Private Sub refresh_click(sender As Object, e As System.EventArgs)
        openthisfolder()

    End Sub

    Private Sub EstablishConnection()
        ' Requests sign-in with the SkyDrive update and sign-in scopes. The result arrives in
        ' authclient_login_completed.
        Dim authclient = New LiveAuthClient("YOUR_LIVE_CLIENT_ID")
        AddHandler authclient.LoginCompleted, AddressOf authclient_login_completed
        authclient.LoginAsync(New String() {"wl.skydrive_update", "wl.signin"})
    End Sub
    Private Sub authclient_login_completed(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)
        ' Only a Connected status stores the session for the whole app and triggers the root
        ' listing; any other status just updates the title.
        If e.Status = LiveConnectSessionStatus.Connected Then
            App.Session = e.Session

            LoadSkydriveRoot()

        Else

            ApplicationTitle.Text = "You need to sign in again"
        End If
    End Sub
    ''' <summary>
    ''' Shows a loading title, then starts the same sign-in used when the page opens without a
    ''' session.
    ''' </summary>
    Private Sub Connect_click(sender As Object, e As System.EventArgs)

        ApplicationTitle.Text = "Skydrive: loading login page"
        EstablishConnection()

    End Sub
#End Region
End Class
