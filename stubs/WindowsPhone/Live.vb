' Stand-in for the Live SDK (Microsoft.Live). The sign-in service is not rebuilt: signing in always
' connects. LiveConnectClient is a small working replacement for the online drive, whose files are
' kept in the folder named by SKYDRIVE_ROOT, of SKYDRIVE_QUOTA bytes (25 GB when unset).
' "me/skydrive" is the drive's root and "folder.<path>" a folder in it. Every result comes as a
' queued event.
Imports System.IO
Imports System.Windows.Threading

Namespace Microsoft.Live

    Public Enum LiveConnectSessionStatus
        Connected
    End Enum

    Public Class LiveConnectSession
    End Class

    Public Class LoginCompletedEventArgs
        Inherits EventArgs
        Public Property Status As LiveConnectSessionStatus
        Public Property Session As LiveConnectSession
    End Class

    Public Class LiveAuthClient
        Public Event LoginCompleted As EventHandler(Of LoginCompletedEventArgs)

        Public Sub New(clientId As String)
        End Sub

        ''' <summary>
        ''' The scopes are ignored and no consent is asked for, so any scope a caller lists is
        ''' treated as granted.
        ''' </summary>
        Public Sub LoginAsync(scopes As IEnumerable(Of String))
            Dim args As New LoginCompletedEventArgs With {.Status = LiveConnectSessionStatus.Connected, .Session = New LiveConnectSession()}
            Dispatcher.BeginInvoke(Sub() RaiseEvent LoginCompleted(Me, args))
        End Sub
    End Class

    Public Enum OverwriteOption
        Rename
    End Enum

    Public Class LiveOperationCompletedEventArgs
        Inherits EventArgs
        Public Property [Error] As Exception
        Public Property Result As IDictionary(Of String, Object)
        Public Property UserState As Object
    End Class

    Public Class LiveUploadProgressChangedEventArgs
        Inherits EventArgs
        Public Property BytesSent As Long
        Public Property TotalBytesToSend As Long
        Public Property UserState As Object
    End Class

    Public Class LiveConnectClient
        Public Event GetCompleted As EventHandler(Of LiveOperationCompletedEventArgs)
        Public Event PostCompleted As EventHandler(Of LiveOperationCompletedEventArgs)
        Public Event UploadCompleted As EventHandler(Of LiveOperationCompletedEventArgs)
        Public Event UploadProgressChanged As EventHandler(Of LiveUploadProgressChangedEventArgs)

        Public Sub New(session As LiveConnectSession)
        End Sub

        ' "<id>/files" lists a folder; "me/skydrive/quota" gives the account's size and free space.
        Public Sub GetAsync(path As String)
            Dim args = Attempt(Function()
                                   If path.ToLowerInvariant() = "me/skydrive/quota" Then
                                       Dim quota = CLng(If(System.Environment.GetEnvironmentVariable("SKYDRIVE_QUOTA"), "26843545600"))
                                       Dim used = New DirectoryInfo(DriveRoot()).EnumerateFiles("*", SearchOption.AllDirectories).Sum(Function(f) f.Length)
                                       Return New Dictionary(Of String, Object) From {{"quota", quota}, {"available", quota - used}}
                                   End If
                                   ' Only the quota request and folder listings are answered; any
                                   ' other path, such as a bare folder id that the real Live API
                                   ' would describe, ends in an error.
                                   If Not path.EndsWith("/files") Then Throw New Exception("The request '" & path & "' is not supported.")
                                   Dim data = Directory.GetFileSystemEntries(FolderOf(path.Substring(0, path.Length - 6))).
                                       OrderBy(Function(p) IO.Path.GetFileName(p), StringComparer.OrdinalIgnoreCase).
                                       Select(Function(p) CObj(Entry(p))).ToList()
                                   Return New Dictionary(Of String, Object) From {{"data", data}}
                               End Function, Nothing)
            Dispatcher.BeginInvoke(Sub() RaiseEvent GetCompleted(Me, args))
        End Sub

        ' Makes a folder of the body's "name" in the folder of that id.
        Public Sub PostAsync(path As String, body As IDictionary(Of String, Object))
            Dim args = Attempt(Function()
                                   Dim folder = IO.Path.Combine(FolderOf(path), CStr(body("name")))
                                   If Directory.Exists(folder) OrElse File.Exists(folder) Then Throw New Exception("The name '" & CStr(body("name")) & "' is already in use.")
                                   Directory.CreateDirectory(folder)
                                   Return Entry(folder)
                               End Function, Nothing)
            Dispatcher.BeginInvoke(Sub() RaiseEvent PostCompleted(Me, args))
        End Sub

        ' Stores the stream's bytes in the folder of that id, under a free name when the name is taken.
        Public Sub UploadAsync(path As String, fileName As String, inputStream As Stream, overwrite As OverwriteOption, userState As Object)
            Dim size = inputStream.Length
            Dim args = Attempt(Function()
                                   Dim folder = FolderOf(path)
                                   Dim target = IO.Path.Combine(folder, fileName)
                                   Dim copy = 0
                                   Do While File.Exists(target) OrElse Directory.Exists(target)
                                       copy += 1
                                       target = IO.Path.Combine(folder, IO.Path.GetFileNameWithoutExtension(fileName) & " (" & copy & ")" & IO.Path.GetExtension(fileName))
                                   Loop
                                   Using output = File.Create(target)
                                       inputStream.CopyTo(output)
                                   End Using
                                   Return Entry(target)
                               End Function, userState)
            If args.Error Is Nothing Then
                ' Progress is reported once, with every byte already sent, after the file is
                ' written; the real client reports it while sending goes on.
                Dim progress As New LiveUploadProgressChangedEventArgs With {.BytesSent = size, .TotalBytesToSend = size, .UserState = userState}
                Dispatcher.BeginInvoke(Sub() RaiseEvent UploadProgressChanged(Me, progress))
            End If
            Dispatcher.BeginInvoke(Sub() RaiseEvent UploadCompleted(Me, args))
        End Sub

        Private Shared Function Attempt(work As Func(Of IDictionary(Of String, Object)), userState As Object) As LiveOperationCompletedEventArgs
            Dim args As New LiveOperationCompletedEventArgs With {.UserState = userState}
            Try
                args.Result = work()
            Catch ex As Exception
                args.Error = ex
            End Try
            Return args
        End Function

        Private Shared Function DriveRoot() As String
            Return Directory.CreateDirectory(System.Environment.GetEnvironmentVariable("SKYDRIVE_ROOT")).FullName
        End Function

        Private Shared Function FolderOf(id As String) As String
            If id.ToLowerInvariant() = "me/skydrive" Then Return DriveRoot()
            Dim folder = If(id.StartsWith("folder."), Path.Combine(DriveRoot(), id.Substring(7)), "")
            If Not Directory.Exists(folder) Then Throw New Exception("The resource '" & id & "' was not found.")
            Return folder
        End Function

        Private Shared Function Entry(path As String) As Dictionary(Of String, Object)
            Dim kind = If(Directory.Exists(path), "folder", "file")
            Return New Dictionary(Of String, Object) From {{"id", kind & "." & IO.Path.GetRelativePath(DriveRoot(), path)}, {"name", IO.Path.GetFileName(path)}, {"type", kind}}
        End Function
    End Class

End Namespace
