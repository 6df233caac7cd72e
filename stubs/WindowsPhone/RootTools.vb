' Stand-in for WP7 Root Tools SDK, the phone's root access library: a small working replacement
' that works in the folder named by PHONE_ROOT, which stands for the phone's root "\". The async
' calls do the work at once and queue their callback; a failure throws at the call.
Imports System.IO
Imports System.Windows.Threading

Namespace WP7RootToolsSDK

    Public Class FileSystem
        Public Delegate Sub CopyFileCallBack()
        Public Delegate Sub DeleteFileCallBack()
        Public Delegate Sub RenameFileCallBack()

        ' The local path of a phone path such as "\My Documents\a.pdf".
        Friend Shared Function LocalPath(phonePath As String) As String
            Return Path.Combine(System.Environment.GetEnvironmentVariable("PHONE_ROOT"), phonePath.Replace("\"c, "/"c).TrimStart("/"c))
        End Function

        Public Shared Function FileExists(phonePath As String) As Boolean
            Return File.Exists(LocalPath(phonePath))
        End Function

        Public Shared Function GetFileSize(phonePath As String) As Long
            Return New FileInfo(LocalPath(phonePath)).Length
        End Function

        Public Shared Function GetFolder(phonePath As String) As Folder
            Return New Folder With {.Path = phonePath}
        End Function

        Public Shared Sub DeleteFile(phonePath As String)
            File.Delete(LocalPath(phonePath))
        End Sub

        Public Shared Sub CopyFileAsync(source As String, destination As String, callback As CopyFileCallBack)
            File.Copy(LocalPath(source), LocalPath(destination), True)
            Dispatcher.BeginInvoke(AddressOf callback.Invoke)
        End Sub

        ' A read-only file can't be deleted, as on the phone.
        Public Shared Sub DeleteFileAsync(phonePath As String, callback As DeleteFileCallBack)
            If File.GetAttributes(LocalPath(phonePath)).HasFlag(FileAttributes.ReadOnly) Then Throw New UnauthorizedAccessException(phonePath)
            File.Delete(LocalPath(phonePath))
            Dispatcher.BeginInvoke(AddressOf callback.Invoke)
        End Sub

        Public Shared Sub RenameFileAsync(oldPath As String, newPath As String, callback As RenameFileCallBack)
            File.Move(LocalPath(oldPath), LocalPath(newPath))
            Dispatcher.BeginInvoke(AddressOf callback.Invoke)
        End Sub
    End Class

    Public Class FileSystemEntry
        Public Property Name As String
        Public Property Path As String
        Public Property IsFile As Boolean
    End Class

    Public Class Folder
        Inherits FileSystemEntry

        ' Files and folders in name order; a missing folder lists empty.
        Public Function GetSubItems() As List(Of FileSystemEntry)
            Dim local = FileSystem.LocalPath(Path)
            If Not Directory.Exists(local) Then Return New List(Of FileSystemEntry)
            Return Directory.GetFileSystemEntries(local).
                Select(Function(entry) New FileSystemEntry With {.Name = IO.Path.GetFileName(entry), .Path = Path.TrimEnd("\"c) & "\" & IO.Path.GetFileName(entry), .IsFile = File.Exists(entry)}).
                OrderBy(Function(entry) entry.Name, StringComparer.OrdinalIgnoreCase).ToList()
        End Function
    End Class

    Public NotInheritable Class Environment
        Public Shared ReadOnly Property HasRootAccess As Boolean
            Get
                Return Directory.Exists(System.Environment.GetEnvironmentVariable("PHONE_ROOT"))
            End Get
        End Property

        ' The phone's reader is not rebuilt: the file it would open is printed.
        Public Shared Sub ShellExecute(phonePath As String)
            Console.WriteLine("opens " & phonePath)
        End Sub
    End Class

    Public Enum FileStreamMode
        OpenOrCreate
    End Enum

    Public Class FileStream
        Inherits IO.FileStream

        Public Sub New(phonePath As String, mode As FileStreamMode)
            MyBase.New(FileSystem.LocalPath(phonePath), [Enum].Parse(Of FileMode)(mode.ToString()))
        End Sub
    End Class

End Namespace
