<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Skydrive
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''TitlePanel control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents TitlePanel As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''ApplicationTitle control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ApplicationTitle As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''progressbar1 control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents progressbar1 As Global.System.Windows.Controls.ProgressBar
    
    '''<summary>
    '''ContentPanel control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''SkydriveFolders control.
    '''</summary>
    '''<remarks>
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents SkydriveFolders As Global.System.Windows.Controls.ListBox

    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent()
        If _contentLoaded Then
        Else
            _contentLoaded = True
            Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/PDF_Move;component/Skydrive.xaml", Global.System.UriKind.Relative))
            Me.LayoutRoot = CType(Me.FindName("LayoutRoot"), Global.System.Windows.Controls.Grid)
            Me.TitlePanel = CType(Me.FindName("TitlePanel"), Global.System.Windows.Controls.StackPanel)
            Me.ApplicationTitle = CType(Me.FindName("ApplicationTitle"), Global.System.Windows.Controls.TextBlock)
            Me.progressbar1 = CType(Me.FindName("progressbar1"), Global.System.Windows.Controls.ProgressBar)
            Me.ContentPanel = CType(Me.FindName("ContentPanel"), Global.System.Windows.Controls.Grid)
            Me.SkydriveFolders = CType(Me.FindName("SkydriveFolders"), Global.System.Windows.Controls.ListBox)
        End If
    End Sub
End Class
