Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell
Imports Xunit

' Each test starts the stand-in phone as a user of the emulator would, on a new phone folder and
' drive, and types a script of commands and answers.
Public MustInherit Class PhoneTest
    ''' <summary>
    ''' Every test object gets its own new temp folders, so files from one test never appear in
    ''' another.
    ''' </summary>
    Protected ReadOnly PhoneRoot As String = Directory.CreateTempSubdirectory("phone").FullName
    Protected ReadOnly DriveRoot As String = Directory.CreateTempSubdirectory("drive").FullName

    ''' <summary>
    ''' Environment variables, isolated storage, tiles and the App's shared fields outlive a single
    ''' test, so the constructor resets each of them; tests run one at a time because of the
    ''' assembly setting.
    ''' </summary>
    Protected Sub New()
        Directory.CreateDirectory(Path.Combine(PhoneRoot, "My Documents"))
        Environment.SetEnvironmentVariable("PHONE_ROOT", PhoneRoot)
        Environment.SetEnvironmentVariable("SKYDRIVE_ROOT", DriveRoot)
        ' With no quota set, the app uses its default, which the quota test reads as 25.00GB.
        Environment.SetEnvironmentVariable("SKYDRIVE_QUOTA", Nothing)
        IsolatedStorageFile.GetUserStoreForApplication().Remove()
        For Each tile In ShellTile.ActiveTiles.ToList()
            tile.Delete()
        Next
        PDF_Move.App.Session = Nothing
        PDF_Move.App.UploadDestination = "me/skydrive"
    End Sub

    ' Runs the emulator on the lines and gives what it printed.
    Protected Function Run(ParamArray lines As String()) As String
        ' The script lines are joined with line feeds, and Main reads them until the input runs
        ' out.
        Console.SetIn(New StringReader(String.Join(vbLf, lines)))
        Dim screen As New StringWriter()
        Console.SetOut(screen)
        Emulator.Program.Main()
        Return screen.ToString()
    End Function

    Protected Shared Function LastScreen(output As String) As String
        ' Throws if the output has no "--- " header, because LastIndexOf then returns -1.
        Return output.Substring(output.LastIndexOf("--- "))
    End Function

    ' Fails unless the output holds the parts in this order.
    Protected Shared Sub InOrder(output As String, ParamArray parts As String())
        Dim at = 0
        For Each part In parts
            at = output.IndexOf(part, at)
            Assert.True(at >= 0, "Not found in order: " & part & vbLf & output)
            ' Searching again past the end of each match means a text listed twice must appear
            ' twice.
            at += part.Length
        Next
    End Sub

    Protected ReadOnly Property Page As PhoneApplicationPage
        Get
            ' The page is read after Run returns, so it shows the state the script left.
            Return CType(Application.Current.RootVisual, PhoneApplicationFrame).Content
        End Get
    End Property

    Protected Function Reader(name As String) As String
        Return Path.Combine(PhoneRoot, "applications/data/BC4F319A-9A9A-DF11-A490-00237DE2DB9E/Data/IsolatedStore", name)
    End Function

    Protected Function Docs(name As String) As String
        Return Path.Combine(PhoneRoot, "My Documents", name)
    End Function

    Protected Shared Sub Put(file As String, size As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        ' An upper bound of size - 1 gives exactly size bytes, and a size of 0 gives an empty
        ' file.
        Dim bytes = New Byte(size - 1) {}
        ' Random content lets the tests tell copies apart by comparing bytes.
        Random.Shared.NextBytes(bytes)
        IO.File.WriteAllBytes(file, bytes)
    End Sub
End Class
