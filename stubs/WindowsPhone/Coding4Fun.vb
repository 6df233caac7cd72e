' Stand-in for Coding4Fun's ToastPrompt (Coding4Fun.Phone.Controls): the toast is printed on one
' line instead of drawn, and the last one shown can be tapped.
Imports System.Windows.Controls

Namespace Coding4Fun.Phone.Controls

    Public Class ToastPrompt
        Inherits Control
        Public Shared Property LastShown As ToastPrompt
        Public Property Title As String
        Public Property Message As String
        Public Property TextOrientation As Orientation
        Public Property MillisecondsUntilHidden As Integer

        Public Sub Show()
            Console.WriteLine("toast: " & Title & " " & Message)
            LastShown = Me
        End Sub
    End Class

End Namespace
