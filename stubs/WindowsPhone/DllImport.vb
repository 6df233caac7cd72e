' Stand-in for the DllImport Project (CSharp___DllImport), which calls the phone's native DLLs. The
' native side, here Office hub's launch, is not rebuilt: the call is printed.
Namespace CSharp___DllImport

    Public Class DllImportCaller
        Public Class [lib]
            Public Shared Function stringCall(dll As String, entryPoint As String, argument As String) As Integer
                Console.WriteLine("calls " & dll & " " & entryPoint & " " & argument)
                Return 0
            End Function
        End Class
    End Class

End Namespace
