
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainPage
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''progressbar1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents progressbar1 As Global.System.Windows.Controls.ProgressBar
    
    '''<summary>
    '''PageTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents PageTitle As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ContentPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''ListBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ListBox As Global.System.Windows.Controls.ListBox
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/PDF_Move;component/MainPage.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.progressbar1 = CType(Me.FindName("progressbar1"),Global.System.Windows.Controls.ProgressBar)
        Me.PageTitle = CType(Me.FindName("PageTitle"),Global.System.Windows.Controls.TextBlock)
        Me.ContentPanel = CType(Me.FindName("ContentPanel"),Global.System.Windows.Controls.Grid)
        Me.ListBox = CType(Me.FindName("ListBox"),Global.System.Windows.Controls.ListBox)
    End Sub
End Class
