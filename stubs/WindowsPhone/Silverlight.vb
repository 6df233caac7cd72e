' Stand-in for Silverlight for Windows Phone 7.1 (System.Windows and its namespaces): the types and
' members that the app calls, the loading of its XAML, the dispatcher queue, and the entry points
' through which the stand-in phone delivers taps, holds and keys. Nothing is drawn.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls

Namespace System.Windows

    Public Class Application
        Public Shared Property Current As Application
        Public Property RootVisual As FrameworkElement
        Public ReadOnly Property Terminated As Boolean

        Public Sub New()
            Current = Me
        End Sub

        Public Sub Terminate()
            _Terminated = True
        End Sub

        ' Reads a file embedded in the app by its file name, ignoring case as the phone does.
        Public Shared Function GetResourceText(path As String) As String
            Dim app = Current.GetType().Assembly
            ' Only the part after the last slash is matched, so folders in the path are ignored
            ' and, of two resources with the same file name, the first one listed wins.
            Dim name = path.Substring(path.LastIndexOf("/") + 1)
            Dim found = app.GetManifestResourceNames().FirstOrDefault(Function(n) n.EndsWith("." & name, StringComparison.OrdinalIgnoreCase))
            If found Is Nothing Then Throw New FileNotFoundException("No such page or file in the app", path)
            Using reader As New StreamReader(app.GetManifestResourceStream(found))
                Return reader.ReadToEnd()
            End Using
        End Function

        ' Creates the elements of the page's XAML, registers their x:Name and connects their event
        ' attributes to the page's methods of that name.
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim page As PhoneApplicationPage = component
            Fill(page, page, XElement.Parse(GetResourceText(resourceLocator.OriginalString)))
        End Sub

        Private Shared Sub Fill(page As PhoneApplicationPage, target As Object, element As XElement)
            For Each attribute In element.Attributes().Where(Function(a) Not a.IsNamespaceDeclaration AndAlso a.Name.LocalName <> "Class")
                Dim name = attribute.Name.LocalName
                Dim handled = target.GetType().GetEvent(name)
                Dim setting = target.GetType().GetProperty(name)
                If name = "Name" Then
                    page.Names(attribute.Value) = target
                ElseIf handled IsNot Nothing Then
                    handled.AddEventHandler(target, [Delegate].CreateDelegate(handled.EventHandlerType, page, attribute.Value))
                ElseIf setting.PropertyType.IsEnum Then
                    setting.SetValue(target, [Enum].Parse(setting.PropertyType, attribute.Value))
                Else
                    ' Values are converted only by Enum.Parse and Convert.ChangeType, so attribute
                    ' text that real XAML turns into a brush, a thickness or a resource through
                    ' its type converters and markup extensions fails here.
                    setting.SetValue(target, Convert.ChangeType(attribute.Value, setting.PropertyType, Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            For Each child In element.Elements()
                Dim parts = child.Name.LocalName.Split("."c)
                If parts.Length = 2 Then
                    ' A property element such as <ApplicationBar.MenuItems>: its elements fill a list
                    ' or become the property's value.
                    Dim setting = target.GetType().GetProperty(parts(1))
                    For Each item In child.Elements()
                        Dim made = Create(page, item)
                        Dim list = TryCast(setting.GetValue(target), IList)
                        If list Is Nothing Then setting.SetValue(target, made) Else list.Add(made)
                    Next
                ElseIf TypeOf target Is Panel Then
                    CType(target, Panel).Children.Add(Create(page, child))
                Else
                    page.Content = Create(page, child)
                End If
            Next
        End Sub

        Private Shared Function Create(page As PhoneApplicationPage, element As XElement) As Object
            ' Types are found by the element's local name among this assembly's types, ignoring
            ' XAML namespaces and prefixes, so only classes defined here can be created.
            Dim made = Activator.CreateInstance(GetType(Application).Assembly.GetTypes().First(Function(t) t.Name = element.Name.LocalName))
            Fill(page, made, element)
            Return made
        End Function
    End Class

    Public Class FrameworkElement
        Public Property Width As Double
        Public Property Height As Double
        Public Property Margin As Thickness
        Public Property Opacity As Double = 1
        Public Property HorizontalAlignment As HorizontalAlignment
        Public Property VerticalAlignment As VerticalAlignment
        Public Property Parent As FrameworkElement
        Public Event Tap As EventHandler(Of GestureEventArgs)
        Public Event DoubleTap As EventHandler(Of GestureEventArgs)
        Public Event Hold As EventHandler(Of GestureEventArgs)

        ''' <summary>
        ''' Each gesture is raised on this element only; in Silverlight, Tap, DoubleTap and Hold are
        ''' routed events that bubble up to each parent.
        ''' </summary>
        Public Sub DeliverTap()
            RaiseEvent Tap(Me, New GestureEventArgs())
        End Sub

        Public Sub DeliverDoubleTap()
            RaiseEvent DoubleTap(Me, New GestureEventArgs())
        End Sub

        Public Sub DeliverHold()
            RaiseEvent Hold(Me, New GestureEventArgs())
        End Sub
    End Class

    Public Structure Thickness
        Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub

        Public ReadOnly Property Left As Double
        Public ReadOnly Property Top As Double
        Public ReadOnly Property Right As Double
        Public ReadOnly Property Bottom As Double
    End Structure

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    ' Prints the box and reads the answer, "ok" or "cancel", as one line of standard input.
    Public NotInheritable Class MessageBox
        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton) As MessageBoxResult
            Console.WriteLine("message: " & caption & " | " & messageBoxText & If(button = MessageBoxButton.OK, " [ok]", " [ok/cancel]"))
            Dim answer = Console.ReadLine()
            ' Any answer but ok, including the end of input, cancels an OK/Cancel box; an OK box
            ' returns OK whatever the line says.
            If button = MessageBoxButton.OKCancel AndAlso If(answer, "cancel").Trim().ToLowerInvariant() <> "ok" Then Return MessageBoxResult.Cancel
            Return MessageBoxResult.OK
        End Function
    End Class

    Public Enum MessageBoxButton
        OK
        OKCancel
    End Enum

    Public Enum MessageBoxResult
        OK
        Cancel
    End Enum

    Public Enum VerticalAlignment
        Top
        Center
    End Enum

    Public Enum HorizontalAlignment
        Stretch
    End Enum

    Public Enum TextWrapping
        Wrap
    End Enum

End Namespace

Namespace System.Windows.Threading

    ' The phone's UI queue: what is queued runs after the handler that queued it has returned.
    Public NotInheritable Class Dispatcher
        Private Shared ReadOnly Pending As New Queue(Of Action)

        Public Shared Sub BeginInvoke(work As Action)
            Pending.Enqueue(work)
        End Sub

        ' Runs the queue until it is empty, as the phone does between two inputs.
        Public Shared Sub Run()
            Do While Pending.Count > 0
                Pending.Dequeue()()
            Loop
        End Sub
    End Class

End Namespace

Namespace System.Windows.Controls

    Public Class Control
        Inherits FrameworkElement
        Public Property Background As Brush
        Public Property Foreground As Brush
        Public Property BorderBrush As Brush
        Public Property FontSize As Double
        Public Event KeyDown As EventHandler(Of KeyEventArgs)
        Public Event GotFocus As EventHandler(Of RoutedEventArgs)
        Public Event LostFocus As EventHandler(Of RoutedEventArgs)

        ' The element that had the focus gets LostFocus, then this one GotFocus.
        Public Function Focus() As Boolean
            Dim previous As Control = FocusManager.GetFocusedElement()
            If previous IsNot Me Then
                FocusManager.Focused = Me
                previous?.Blur()
                RaiseEvent GotFocus(Me, New RoutedEventArgs())
            End If
            Return True
        End Function

        Private Sub Blur()
            RaiseEvent LostFocus(Me, New RoutedEventArgs())
        End Sub

        Public Sub DeliverKey(key As Key)
            RaiseEvent KeyDown(Me, New KeyEventArgs(key))
        End Sub
    End Class

    Public Class Panel
        Inherits FrameworkElement
        Public Property Background As Brush
        Public ReadOnly Property Children As New UIElementCollection(Me)
    End Class

    ' A panel's children: each knows the panel as its parent while it is in it.
    Public Class UIElementCollection
        Inherits Collection(Of FrameworkElement)
        Private ReadOnly Owner As FrameworkElement

        Public Sub New(owner As FrameworkElement)
            Me.Owner = owner
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As FrameworkElement)
            item.Parent = Owner
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class

    Public Class Canvas
        Inherits Panel
    End Class

    Public Class Image
        Inherits FrameworkElement
        Public Property Source As ImageSource
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String = ""
        Public Property Foreground As Brush
        Public Property FontSize As Double
        Public Property Padding As Thickness
        Public Property TextWrapping As TextWrapping
    End Class

    Public Class TextBox
        Inherits Control
        Private Typed As String = ""
        Public Property SelectionStart As Integer
        Public Property SelectionLength As Integer

        ' New text clears the selection.
        Public Property Text As String
            Get
                Return Typed
            End Get
            Set(value As String)
                Typed = value
                [Select](0, 0)
            End Set
        End Property

        Public Sub [Select](start As Integer, length As Integer)
            SelectionStart = start
            SelectionLength = length
        End Sub

        Public Sub SelectAll()
            [Select](0, Text.Length)
        End Sub
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Property IsIndeterminate As Boolean
    End Class

    Public Class ListBox
        Inherits Control
        Public ReadOnly Property Items As New ItemCollection(Me)
        Public ReadOnly Property SelectedItems As New List(Of Object)
        Public Property SelectionMode As SelectionMode
        Public Event SelectionChanged As EventHandler(Of SelectionChangedEventArgs)

        Public Property SelectedIndex As Integer
            Get
                Return If(SelectedItems.Count = 0, -1, Items.IndexOf(SelectedItems(0)))
            End Get
            Set(value As Integer)
                Choose(If(value = -1, {}, {Items(value)}))
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Return SelectedItems.FirstOrDefault()
            End Get
            Set(value As Object)
                Choose({value})
            End Set
        End Property

        Public Sub SelectAll()
            Choose(Items.ToList())
        End Sub

        ' A tap on an item: in Multiple mode it turns the item's selection on or off, else it
        ' selects the item alone.
        Public Sub DeliverItemTap(index As Integer)
            Dim item = Items(index)
            If SelectionMode <> SelectionMode.Multiple Then
                Choose({item})
            ElseIf SelectedItems.Contains(item) Then
                Choose(SelectedItems.Where(Function(i) i IsNot item))
            Else
                Choose(SelectedItems.Append(item))
            End If
        End Sub

        Friend Sub Choose(chosen As IEnumerable(Of Object))
            Dim selection = chosen.ToList()
            If selection.SequenceEqual(SelectedItems) Then Return
            SelectedItems.Clear()
            SelectedItems.AddRange(selection)
            RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
        End Sub
    End Class

    ' A list's items: clearing them clears the selection too.
    Public Class ItemCollection
        Inherits Collection(Of Object)
        Private ReadOnly Owner As ListBox

        Public Sub New(owner As ListBox)
            Me.Owner = owner
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Owner.Choose({})
        End Sub
    End Class

    ''' <summary>
    ''' Carries no added or removed items, unlike Silverlight's SelectionChangedEventArgs, so
    ''' handlers can only read the list's current selection.
    ''' </summary>
    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Enum SelectionMode
        [Single]
        Multiple
    End Enum

    Public Enum Orientation
        Vertical
        Horizontal
    End Enum

End Namespace

Namespace System.Windows.Media

    Public MustInherit Class Brush
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public Property Color As Color

        Public Sub New(color As Color)
            Me.Color = color
        End Sub
    End Class

    Public Class ImageBrush
        Inherits Brush
        Public Property ImageSource As ImageSource
        Public Property Stretch As Stretch
    End Class

    Public MustInherit Class ImageSource
    End Class

    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte

        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property White As Color = Color.FromArgb(255, 255, 255, 255)
        Public Shared ReadOnly Property Black As Color = Color.FromArgb(255, 0, 0, 0)
    End Class

    Public Enum Stretch
        None
    End Enum

    Public Class ScaleTransform
        Public Property ScaleX As Double
        Public Property ScaleY As Double
    End Class

    Public NotInheritable Class VisualTreeHelper
        Public Shared Function GetParent(reference As FrameworkElement) As FrameworkElement
            ' Only an element added to a panel's Children has a parent here, so a list's items and
            ' a page's root element give Nothing; the real visual tree has a parent for each, such
            ' as an item's ListBoxItem container.
            Return reference.Parent
        End Function
    End Class

End Namespace

Namespace System.Windows.Media.Imaging

    Public Class BitmapImage
        Inherits ImageSource
        Public Property UriSource As Uri

        Public Sub New(uriSource As Uri)
            Me.UriSource = uriSource
        End Sub
    End Class

    ' With no renderer, Render and Invalidate leave the pixels as they are.
    Public Class WriteableBitmap
        Inherits ImageSource
        Public ReadOnly Property Pixels As Integer()

        Public Sub New(pixelWidth As Integer, pixelHeight As Integer)
            Pixels = New Integer(pixelWidth * pixelHeight - 1) {}
        End Sub

        Public Sub Render(element As FrameworkElement, transform As ScaleTransform)
        End Sub

        Public Sub Invalidate()
        End Sub
    End Class

End Namespace

Namespace System.Windows.Navigation

    Public Class NavigationEventArgs
        Inherits EventArgs
        Public ReadOnly Property Uri As Uri
        Public ReadOnly Property NavigationMode As NavigationMode

        Public Sub New(uri As Uri, mode As NavigationMode)
            Me.Uri = uri
            NavigationMode = mode
        End Sub
    End Class

    Public Enum NavigationMode
        [New]
        Back
    End Enum

End Namespace

Namespace System.Windows.Input

    ''' <summary>
    ''' No position and no Handled flag, unlike Silverlight's GestureEventArgs.
    ''' </summary>
    Public Class GestureEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class KeyEventArgs
        Inherits RoutedEventArgs
        Public ReadOnly Property Key As Key

        Public Sub New(key As Key)
            Me.Key = key
        End Sub
    End Class

    Public Enum Key
        Enter
    End Enum

    Public NotInheritable Class FocusManager
        Friend Shared Focused As Control

        Public Shared Function GetFocusedElement() As Object
            Return Focused
        End Function
    End Class

End Namespace

Namespace System.Net

    Public NotInheritable Class HttpUtility
        Public Shared Function UrlDecode(url As String) As String
            Return WebUtility.UrlDecode(url)
        End Function
    End Class

End Namespace
