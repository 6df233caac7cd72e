Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports Xunit

''' <summary>
''' Each test puts files in the reader's folder and in My Documents, runs a script of commands, and
''' checks the printed screens and the files left behind.
''' </summary>
Public Class MainPageTests
    Inherits PhoneTest

    <Fact>
    Public Sub StartListsOnlyTheReadersPdfsWithSizeAndSyncIcon()
        Put(Reader("a.pdf"), 2048)
        ' A size of 2048 bytes shows as 2048 / 1024 = "2.00KB", and 1572864 bytes shows as 1572864
        ' / 1048576 = "1.50MB".
        Put(Reader("B.PDF"), 1572864)
        ' The text file and the folder must not be listed, while the upper-case "B.PDF" is listed,
        ' so the extension is matched without regard to case.
        Put(Reader("notes.txt"), 10)
        Directory.CreateDirectory(Reader("folder"))
        ' This copy in My Documents is what gives a.pdf the Sync icon, while B.PDF, which has no
        ' copy, keeps the plain icon.
        Put(Docs("a.pdf"), 1)
        ' The two spaces after an index mean the item is not selected, and a "*" there means it
        ' is, as the later tests show.
        Assert.Contains("documents" & vbLf & "0  Sync_pdf_icon.png a.pdf 2.00KB" & vbLf & "1  pdf_icon.png B.PDF 1.50MB" & vbLf & "app bar: move", Run())
    End Sub

    <Fact>
    Public Sub WithoutRootAccessTheAppSaysSoAndCloses()
        ' This overrides the root the constructor set, so the app starts on a folder that does not
        ' exist.
        Environment.SetEnvironmentVariable("PHONE_ROOT", Path.Combine(PhoneRoot, "missing"))
        InOrder(Run("ok", "tap about"), "message: Root access required", "(the app has closed)")
    End Sub

    <Fact>
    Public Sub SelectedItemsTurnRedAndFiveOfSixGiveTheTip()
        ' Six files are needed, so that five selected items leave one unselected item to compare
        ' colours with.
        For Each name In {"a", "b", "c", "d", "e", "f"}
            Put(Reader(name & ".pdf"), 10)
        Next
        Assert.Contains("toast: Tip!", Run("select 0", "select 1", "select 2", "select 3", "select 4"))
        Dim list As ListBox = Page.FindName("ListBox")
        ' Takes the red channel of both text blocks in each item's second child: 248 for a
        ' selected item, 0 for the unselected "f".
        Dim colors = list.Items.Select(Function(item) CStr(item.Children(1).Children(0).Foreground.Color.R & "/" & item.Children(1).Children(1).Foreground.Color.R))
        Assert.Equal({"248/248", "248/248", "248/248", "248/248", "248/248", "0/0"}, colors)
        ' With all six selected, "Tip!" must still appear exactly once, so the tip is tied to the
        ' fifth selection and not repeated at the sixth.
        Assert.Single(Regex.Matches(Run("select 0", "select 1", "select 2", "select 3", "select 4", "select 5"), "Tip!"))
    End Sub

    <Fact>
    Public Sub TappingTheTitleSelectsAllThenNone()
        Put(Reader("a.pdf"), 10)
        Put(Reader("b.pdf"), 10)
        ' A 10-byte file shows as 10 / 1024 ≈ 0.0098, which rounds to "0.01KB"; one tap on the
        ' title marks both items.
        Assert.Contains("0* pdf_icon.png a.pdf 0.01KB" & vbLf & "1* ", LastScreen(Run("tap PageTitle")))
        ' A second tap on the title clears every mark; LastScreen keeps only the text from the
        ' final "--- " header.
        Assert.DoesNotContain("*", LastScreen(Run("tap PageTitle", "tap PageTitle")))
    End Sub

    <Fact>
    Public Sub HoldingAnItemSelectsItAlone()
        Put(Reader("a.pdf"), 10)
        Put(Reader("b.pdf"), 10)
        ' After holding item 1, item 0 loses the selection it got from "select 0".
        Assert.Contains("0  pdf_icon.png a.pdf 0.01KB" & vbLf & "1* ", LastScreen(Run("select 0", "hold 1")))
    End Sub

    <Fact>
    Public Sub MoveCopiesTheSelectedFilesToMyDocuments()
        Put(Reader("a.pdf"), 2048)
        Put(Reader("B.PDF"), 4096)
        Dim output = Run("select 0", "select 1", "tap move")
        ' Comparing bytes with the sources also shows that the sources are still in the reader's
        ' folder after the move.
        Assert.Equal(File.ReadAllBytes(Reader("a.pdf")), File.ReadAllBytes(Docs("a.pdf")))
        Assert.Equal(File.ReadAllBytes(Reader("B.PDF")), File.ReadAllBytes(Docs("B.PDF")))
        ' The confirmation toast comes before the redrawn list, in which both files now carry the
        ' Sync icon.
        InOrder(output, "toast: Tap here to open Office Hub The selected files are now available in Office hub", "0  Sync_pdf_icon.png a.pdf", "1  Sync_pdf_icon.png B.PDF")
    End Sub

    <Fact>
    Public Sub MoveAsksBeforeOverwritingAndADeclinedFileSkipsOnlyItself()
        Put(Reader("a.pdf"), 10)
        Put(Reader("b.pdf"), 10)
        Put(Reader("c.pdf"), 10)
        File.WriteAllText(Docs("a.pdf"), "old")
        ' "cancel" answers only the overwrite question for a.pdf, so b.pdf and c.pdf are still
        ' copied.
        Assert.Contains("message: a.pdf | is already in \My Documents folder", Run("select 0", "select 1", "select 2", "tap move", "cancel"))
        Assert.Equal("old", File.ReadAllText(Docs("a.pdf")))
        Assert.True(File.Exists(Docs("b.pdf")) AndAlso File.Exists(Docs("c.pdf")))
        ' This time "ok" allows the overwrite, so the new content replaces "old".
        Run("select 0", "tap move", "ok")
        Assert.Equal(File.ReadAllBytes(Reader("a.pdf")), File.ReadAllBytes(Docs("a.pdf")))
    End Sub

    <Fact>
    Public Sub FileJobsWithNothingSelectedOnlyRemind()
        Put(Reader("a.pdf"), 10)
        ' The rename reminder uses its own wording, unlike the move and delete reminders.
        InOrder(Run("tap move", "tap delete", "tap rename"), "Please select the files you want to move first.", "Please select the files you want to delete first.", "Please select a file first")
        Assert.False(File.Exists(Docs("a.pdf")))
        Assert.True(File.Exists(Reader("a.pdf")))
    End Sub

    <Fact>
    Public Sub OpenAndDoubleTapOpenTheSelectedFileInTheReader()
        Put(Reader("a.pdf"), 10)
        Put(Reader("b.pdf"), 10)
        ' The opened path is given relative to the phone root, with backslashes.
        Dim opens = "opens \applications\data\BC4F319A-9A9A-DF11-A490-00237DE2DB9E\Data\IsolatedStore\b.pdf"
        ' The same path must be printed twice: once for "tap open" and once for the double tap.
        InOrder(Run("select 1", "tap open", "doubletap"), opens, opens)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheFilesAndTheReadersRecordAndAsksAboutCopies()
        Put(Reader("a.pdf"), 10)
        Put(Reader("b.pdf"), 10)
        ' The test expects this record to be removed along with the selected files, which leaves
        ' the reader's folder empty.
        Put(Reader("ARFileOpenParms.xml"), 10)
        Put(Docs("a.pdf"), 10)
        Put(Docs("b.pdf"), 10)
        ' "ok" deletes the My Documents copy of a.pdf, and "cancel" keeps the copy of b.pdf.
        Dim output = Run("select 0", "select 1", "tap delete", "ok", "cancel")
        InOrder(output, "message: Delete the copy in Office hub? | a.pdf", "message: Delete the copy in Office hub? | b.pdf", "toast: Done!")
        Assert.Equal({Docs("b.pdf")}, Directory.GetFiles(Docs("")))
        Assert.Empty(Directory.GetFiles(Reader("")))
        Assert.DoesNotContain("pdf_icon", LastScreen(output))
        Put(Reader("c.pdf"), 10)
        Put(Reader("d.pdf"), 10)
        ' Making c.pdf read-only makes its delete fail; d.pdf is still deleted, and "Done!" still
        ' follows the error toast.
        File.SetAttributes(Reader("c.pdf"), FileAttributes.ReadOnly)
        InOrder(Run("select 0", "select 1", "tap delete"), "toast: Error An error occured, could not delete the file.", "toast: Done!")
        Assert.Equal({Reader("c.pdf")}, Directory.GetFiles(Reader("")))
    End Sub

    <Fact>
    Public Sub CleanDeletesOnlyNumberedCopiesOfTheSameSize()
        Put(Reader("report.pdf"), 10)
        ' File.Copy gives report-1.pdf the same 10 bytes, while memo-2.pdf has 20 bytes against
        ' memo.pdf's 10, so only report-1.pdf counts as a copy.
        File.Copy(Reader("report.pdf"), Reader("report-1.pdf"))
        Put(Reader("memo.pdf"), 10)
        Put(Reader("memo-2.pdf"), 20)
        ' The prompt lists report-1.pdf, and "cancel" leaves all four files in place.
        Assert.Contains("message: Will delete the following, OK? | report-1.pdf" & vbCrLf & " [ok/cancel]", Run("tap clean", "cancel"))
        Assert.Equal(4, Directory.GetFiles(Reader("")).Length)
        Run("tap clean", "ok")
        Assert.False(File.Exists(Reader("report-1.pdf")))
        Assert.True(File.Exists(Reader("memo-2.pdf")))
        ' Once report-1.pdf is gone, no pair is left to clean.
        Assert.Contains("toast: Hmm... It seems there is nothing to delete.", Run("tap clean"))
    End Sub

    <Fact>
    Public Sub RenameAddsTheExtensionKeepsAGivenOneAndRefusesBlanks()
        Put(Reader("a.pdf"), 10)
        Dim output = Run("select 0", "tap rename", "type report")
        ' The text box starts with the old name, and only the part before the extension, "a", is
        ' selected; the typed "report" gets ".pdf" added.
        InOrder(output, "Old name: a.pdf", "text box: a.pdf (focused, selected: a)", "toast: Great!")
        Assert.DoesNotContain("Old name", LastScreen(output))
        Assert.Contains("0  pdf_icon.png report.pdf 0.01KB" & vbLf & "app bar: move", LastScreen(output))
        ' "b.PDF" already ends in an extension (matched without regard to case), so no second
        ' ".pdf" is added.
        Run("select 0", "tap rename", "type b.PDF")
        Assert.True(File.Exists(Reader("b.PDF")))
        ' A name of only spaces is refused, and the file keeps the name b.PDF.
        Assert.Contains("toast: Invliad file name", Run("select 0", "tap rename", "type   "))
        Assert.Equal({Reader("b.PDF")}, Directory.GetFiles(Reader("")))
    End Sub

End Class
