Imports System.IO
Imports Xunit

Public Class SkydriveTests
    Inherits PhoneTest

    ''' <summary>
    ''' Maps a name to a path in the drive folder set up by the base class.
    ''' </summary>
    Private Function Drive(name As String) As String
        Return Path.Combine(DriveRoot, name)
    End Function

    <Fact>
    Public Sub SkydriveSignsInAndListsTheDrivesRoot()
        Put(Reader("a.pdf"), 10)
        Directory.CreateDirectory(Drive("Old"))
        Put(Drive("notes.txt"), 10)
        Put(Drive("x.PDF"), 10)
        Dim output = Run("select 0", "tap skydrive")
        ' The items are sorted by name without regard to case (n, O, x) and mixed across folders
        ' and files; the upper-case ".PDF" still gets the pdf icon.
        Assert.Contains("--- Skydrive" & vbLf & "Skydrive: ready for upload" & vbLf & "0  file.png notes.txt" & vbLf & "1  folder.png Old" & vbLf & "2  skydrive_pdf_icon.png x.PDF" & vbLf, output)
        Dim session = PDF_Move.App.Session
        Assert.NotNull(session)
        ' "connect" with nothing selected shows a reminder and then makes a new session object.
        output = Run("tap skydrive", "tap connect")
        InOrder(output, "toast: Reminder: You did not select any file.", "0  file.png notes.txt")
        Assert.NotSame(session, PDF_Move.App.Session)
    End Sub

    <Fact>
    Public Sub BrowsingChoosesFoldersOnly()
        Put(Reader("a.pdf"), 10)
        Put(Drive("Inbox/in.pdf"), 10)
        Put(Drive("notes.txt"), 10)
        ' The first "select 0" opens Inbox, and the second picks its file, which is refused.
        Dim output = Run("select 0", "tap skydrive", "select 0", "select 0", "tap cancel", "tap refresh", "back")
        InOrder(output, "0  skydrive_pdf_icon.png in.pdf", "toast: Oops! Please choose a folder, this is a file.", "0  folder.png Inbox" & vbLf & "1  file.png notes.txt",
                "0  skydrive_pdf_icon.png in.pdf" & vbLf & "app bar", "--- MainPage" & vbLf & "documents" & vbLf & "0  pdf_icon.png a.pdf")
        ' The upload destination stays at the folder that was opened, even after going back to the
        ' main page.
        Assert.Equal("folder.Inbox", PDF_Move.App.UploadDestination)
    End Sub

    <Fact>
    Public Sub NewFolderIsMadeInTheCurrentFolder()
        Directory.CreateDirectory(Drive("Inbox"))
        ' The blank name is refused, "ok" dismisses the message, the typed "Reports" is created,
        ' and the second "Reports" hits the name already in use.
        Dim output = Run("tap skydrive", "select 0", "tap new folder", "type  ", "ok", "type Reports", "tap new folder", "type Reports", "ok")
        InOrder(output, "text box: PDF files (focused, selected: PDF files)", "message: Invalid folder name, try again", "text box:", "0  folder.png Reports",
                "message: error calling API, please try again | The name 'Reports' is already in use.")
        ' The folder is created inside Inbox, the folder opened at the time, not at the root.
        Assert.True(Directory.Exists(Drive("Inbox/Reports")))
    End Sub

    <Fact>
    Public Sub UploadSendsTheQueuedFilesToTheChosenFolder()
        Put(Reader("a.pdf"), 2048)
        Put(Reader("B.PDF"), 4096)
        Put(Drive("Inbox/a.pdf"), 10)
        Dim old = File.ReadAllBytes(Drive("Inbox/a.pdf"))
        Dim output = Run("select 0", "select 1", "tap skydrive", "select 0", "tap upload")
        ' The existing a.pdf is left as it was, and the upload is stored as "a (1).pdf" instead.
        Assert.Equal(old, File.ReadAllBytes(Drive("Inbox/a.pdf")))
        Assert.Equal(File.ReadAllBytes(Reader("a.pdf")), File.ReadAllBytes(Drive("Inbox/a (1).pdf")))
        Assert.Equal(File.ReadAllBytes(Reader("B.PDF")), File.ReadAllBytes(Drive("Inbox/B.PDF")))
        Assert.Contains("0  skydrive_pdf_icon.png a (1).pdf" & vbLf & "1  skydrive_pdf_icon.png a.pdf" & vbLf & "2  skydrive_pdf_icon.png B.PDF", LastScreen(output))
        Directory.Delete(Drive("Inbox"), True)
        ' The destination from the first Run still names the deleted folder, so opening the drive
        ' reports it as not found, and each queued file fails separately.
        InOrder(Run("select 0", "select 1", "tap skydrive", "ok", "tap upload", "ok", "ok", "ok"), "message: error calling API, please try again | The resource 'folder.Inbox' was not found.",
                "message: Failed to upload:  | a.pdf", "message: Failed to upload:  | B.PDF")
        ' With no file selected, nothing is queued to upload.
        Assert.Contains("toast: Nothing to upload", Run("tap skydrive", "ok", "tap upload"))
    End Sub

    <Fact>
    Public Sub QuotaShowsTheFreeAndTotalSpace()
        ' With no quota variable set, both the free and the total space show as 25.00GB.
        Assert.Contains("toast: Available storage: 25.00GB Total storage space: 25.00GB", Run("tap skydrive", "tap quota"))
        Environment.SetEnvironmentVariable("SKYDRIVE_QUOTA", "3145728")
        Put(Drive("big.pdf"), 1048576)
        ' A quota of 3145728 bytes (3 MB) minus the 1048576-byte file leaves 2097152 = "2.00MB",
        ' and 3145728 / 1073741824 ≈ 0.003 shows as "0.00GB".
        Assert.Contains("toast: Available storage: 2.00MB Total storage space: 0.00GB", Run("tap skydrive", "tap quota"))
    End Sub

End Class
