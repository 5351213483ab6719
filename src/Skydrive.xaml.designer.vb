Partial Public Class Skydrive
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''TitlePanel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents TitlePanel As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''ApplicationTitle 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents ApplicationTitle As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''progressbar1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents progressbar1 As Global.System.Windows.Controls.ProgressBar
    
    '''<summary>
    '''ContentPanel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''SkydriveFolders 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents SkydriveFolders As Global.System.Windows.Controls.ListBox
    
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
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/BingFlashCardVB;component/Skydrive.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.TitlePanel = CType(Me.FindName("TitlePanel"),Global.System.Windows.Controls.StackPanel)
        Me.ApplicationTitle = CType(Me.FindName("ApplicationTitle"),Global.System.Windows.Controls.TextBlock)
        Me.progressbar1 = CType(Me.FindName("progressbar1"),Global.System.Windows.Controls.ProgressBar)
        Me.ContentPanel = CType(Me.FindName("ContentPanel"),Global.System.Windows.Controls.Grid)
        Me.SkydriveFolders = CType(Me.FindName("SkydriveFolders"),Global.System.Windows.Controls.ListBox)
    End Sub
End Class
