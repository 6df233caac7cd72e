' The stand-in phone: starts the app as the phone does and shows its screen as text after each
' input. Commands, one a line on standard input: tap TEXT (an app bar item, or the element of that
' x:Name), select N, hold N, doubletap, type TEXT, toast, tiles, tile N, back, quit. A message box
' takes the next line as its answer. It ends when the app closes.
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Coding4Fun.Phone.Controls
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Public Module Program

    Public Sub Main()
        Run(Sub() Start(Nothing))
        Do Until Application.Current.Terminated
            Dim line = Console.ReadLine()
            If line Is Nothing OrElse line = "quit" Then Exit Do
            Run(Sub() Perform(line))
        Loop
    End Sub

    ' Delivers one input, runs what it queued, and shows the screen.
    Private Sub Run(input As Action)
        Try
            input()
            Dispatcher.Run()
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        End Try
        Show()
    End Sub

    ' Starts the app at a page, or at the default page of its manifest.
    Private Sub Start(page As Uri)
        Using store = IsolatedStorageFile.GetUserStoreForApplication()
            store.CreateDirectory("/Shared/ShellContent")
        End Using
        Dim app As New PDF_Move.App()
        If page Is Nothing Then
            Dim task = XElement.Parse(Application.GetResourceText("WMAppManifest.xml")).Descendants().First(Function(e) e.Name.LocalName = "DefaultTask")
            page = New Uri("/" & task.Attribute("NavigationPage").Value, UriKind.Relative)
        End If
        app.RootFrame.Navigate(page)
    End Sub

    Private ReadOnly Property Frame As PhoneApplicationFrame
        Get
            Return Application.Current.RootVisual
        End Get
    End Property

    Private Sub Perform(line As String)
        Dim command = line.Split(" "c)(0)
        Dim argument = line.Substring(Math.Min(line.Length, command.Length + 1))
        Dim page = Frame.Content
        Dim list = Lists(page.Content).FirstOrDefault()
        Select Case command
            Case "tap"
                Dim bar = page.ApplicationBar
                Dim item = If(bar IsNot Nothing AndAlso bar.IsVisible, bar.MenuItems.FirstOrDefault(Function(i) i.Text = argument), Nothing)
                If item IsNot Nothing Then
                    item.DeliverClick()
                ElseIf TypeOf page.FindName(argument) Is FrameworkElement Then
                    CType(page.FindName(argument), FrameworkElement).DeliverTap()
                Else
                    Console.WriteLine("nothing to tap: " & argument)
                End If
            Case "select"
                list.DeliverItemTap(CInt(argument))
            Case "hold"
                CType(list.Items(CInt(argument)), FrameworkElement).DeliverHold()
            Case "doubletap"
                list.DeliverDoubleTap()
            Case "type"
                Dim box = TryCast(FocusManager.GetFocusedElement(), TextBox)
                If box Is Nothing Then
                    Console.WriteLine("no text box has the focus")
                Else
                    box.Text = argument
                    box.DeliverKey(Key.Enter)
                End If
            Case "toast"
                ToastPrompt.LastShown?.DeliverTap()
            Case "tiles"
                For Each tile In ShellTile.ActiveTiles
                    Console.WriteLine("tile: " & tile.Data.Title & " " & tile.NavigationUri.OriginalString)
                Next
            Case "tile"
                Start(ShellTile.ActiveTiles(CInt(argument)).NavigationUri)
            Case "back"
                Frame.GoBack()
            Case Else
                Console.WriteLine("unknown command: " & line)
        End Select
    End Sub

    ' Prints the page: its texts, list items (index, * when selected, texts and icons), text boxes,
    ' "working..." while a progress bar runs, and the app bar while it is visible.
    Private Sub Show()
        If Application.Current.Terminated Then
            Console.WriteLine("(the app has closed)")
            Return
        End If
        Dim page = Frame.Content
        Console.WriteLine("--- " & page.GetType().Name)
        Print(page.Content)
        If page.ApplicationBar IsNot Nothing AndAlso page.ApplicationBar.IsVisible Then
            Console.WriteLine("app bar: " & String.Join(" | ", page.ApplicationBar.MenuItems.Select(Function(i) i.Text)))
        End If
    End Sub

    Private Sub Print(element As FrameworkElement)
        If element Is Nothing OrElse element.Opacity = 0 Then Return
        Select Case True
            Case TypeOf element Is TextBlock
                If CType(element, TextBlock).Text <> "" Then Console.WriteLine(CType(element, TextBlock).Text)
            Case TypeOf element Is TextBox
                Dim box As TextBox = element
                Dim focused = If(FocusManager.GetFocusedElement() Is box, " (focused, selected: " & box.Text.Substring(box.SelectionStart, box.SelectionLength) & ")", "")
                Console.WriteLine("text box: " & box.Text & focused)
            Case TypeOf element Is ProgressBar
                If CType(element, ProgressBar).IsIndeterminate Then Console.WriteLine("working...")
            Case TypeOf element Is ListBox
                Dim list As ListBox = element
                For i = 0 To list.Items.Count - 1
                    Dim mark = If(list.SelectedItems.Contains(list.Items(i)), "*", " ")
                    Console.WriteLine(i & mark & " " & String.Join(" ", Describe(list.Items(i))))
                Next
            Case TypeOf element Is Panel
                For Each child In CType(element, Panel).Children
                    Print(child)
                Next
        End Select
    End Sub

    ' The texts and icon files of a list item.
    Private Function Describe(element As FrameworkElement) As IEnumerable(Of String)
        Dim panel = TryCast(element, Panel)
        If panel Is Nothing Then Return If(TypeOf element Is TextBlock, {CType(element, TextBlock).Text}, {})
        Dim icon = TryCast(TryCast(panel.Background, ImageBrush)?.ImageSource, BitmapImage)
        Dim own = If(icon Is Nothing, {}, {IO.Path.GetFileName(icon.UriSource.OriginalString)})
        Return own.Concat(panel.Children.SelectMany(AddressOf Describe))
    End Function

    Private Function Lists(element As FrameworkElement) As IEnumerable(Of ListBox)
        If TypeOf element Is ListBox Then Return {CType(element, ListBox)}
        If TypeOf element Is Panel Then Return CType(element, Panel).Children.SelectMany(AddressOf Lists)
        Return {}
    End Function

End Module
