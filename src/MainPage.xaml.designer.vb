Partial Public Class MainPage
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
    '''ContentPanel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''Contents 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents Contents As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''EngBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents EngBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''PhoneticBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents PhoneticBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''MediaElement1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents MediaElement1 As Global.System.Windows.Controls.MediaElement
    
    '''<summary>
    '''ProgressBar1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents ProgressBar1 As Global.System.Windows.Controls.ProgressBar
    
    '''<summary>
    '''ScrollViewer1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents ScrollViewer1 As Global.System.Windows.Controls.ScrollViewer
    
    '''<summary>
    '''DefiBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents DefiBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''DateBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents DateBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''WordSlider 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents WordSlider As Global.System.Windows.Controls.Slider
    
    '''<summary>
    '''Inputbox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents Inputbox As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''StackPanel1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents StackPanel1 As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''PhraseBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents PhraseBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''Symbox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents Symbox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''DefinitionBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents DefinitionBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''IndexBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改此字段向上转移到代码隐藏文件中的关联声明。
    '''</remarks>
    Friend WithEvents IndexBox As Global.System.Windows.Controls.TextBlock
    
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
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/BingFlashCardVB;component/MainPage.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.ContentPanel = CType(Me.FindName("ContentPanel"),Global.System.Windows.Controls.Grid)
        Me.Contents = CType(Me.FindName("Contents"),Global.System.Windows.Controls.StackPanel)
        Me.EngBox = CType(Me.FindName("EngBox"),Global.System.Windows.Controls.TextBlock)
        Me.PhoneticBox = CType(Me.FindName("PhoneticBox"),Global.System.Windows.Controls.TextBlock)
        Me.MediaElement1 = CType(Me.FindName("MediaElement1"),Global.System.Windows.Controls.MediaElement)
        Me.ProgressBar1 = CType(Me.FindName("ProgressBar1"),Global.System.Windows.Controls.ProgressBar)
        Me.ScrollViewer1 = CType(Me.FindName("ScrollViewer1"),Global.System.Windows.Controls.ScrollViewer)
        Me.DefiBox = CType(Me.FindName("DefiBox"),Global.System.Windows.Controls.TextBlock)
        Me.DateBox = CType(Me.FindName("DateBox"),Global.System.Windows.Controls.TextBlock)
        Me.WordSlider = CType(Me.FindName("WordSlider"),Global.System.Windows.Controls.Slider)
        Me.Inputbox = CType(Me.FindName("Inputbox"),Global.System.Windows.Controls.TextBox)
        Me.StackPanel1 = CType(Me.FindName("StackPanel1"),Global.System.Windows.Controls.StackPanel)
        Me.PhraseBox = CType(Me.FindName("PhraseBox"),Global.System.Windows.Controls.TextBlock)
        Me.Symbox = CType(Me.FindName("Symbox"),Global.System.Windows.Controls.TextBlock)
        Me.DefinitionBox = CType(Me.FindName("DefinitionBox"),Global.System.Windows.Controls.TextBlock)
        Me.IndexBox = CType(Me.FindName("IndexBox"),Global.System.Windows.Controls.TextBlock)
    End Sub
End Class
