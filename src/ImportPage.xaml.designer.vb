Partial Public Class ImportPage
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''TitlePanel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents TitlePanel As Global.System.Windows.Controls.StackPanel
    
    '''<summary>
    '''ApplicationTitle 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents ApplicationTitle As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ContentPanel 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''IP1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents IP1 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP2 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents IP2 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP3 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents IP3 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''IP4 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents IP4 As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''Port 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents Port As Global.System.Windows.Controls.TextBox
    
    '''<summary>
    '''DownloadProgress 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents DownloadProgress As Global.System.Windows.Controls.Slider
    
    '''<summary>
    '''InfoBoxViewer 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents InfoBoxViewer As Global.System.Windows.Controls.ScrollViewer
    
    '''<summary>
    '''InfoBox 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents InfoBox As Global.System.Windows.Controls.TextBlock
    
    '''<summary>
    '''ConnectBtn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents ConnectBtn As Global.Microsoft.Phone.Shell.ApplicationBarIconButton
    
    '''<summary>
    '''ImportBtn 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''修改字段的可访问性或将它更改为属性时，请移动
    '''该声明，从设计器文件到代码隐藏文件。
    '''</remarks>
    Friend WithEvents ImportBtn As Global.Microsoft.Phone.Shell.ApplicationBarIconButton
    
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
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/BingFlashCardVB;component/ImportPage.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.TitlePanel = CType(Me.FindName("TitlePanel"),Global.System.Windows.Controls.StackPanel)
        Me.ApplicationTitle = CType(Me.FindName("ApplicationTitle"),Global.System.Windows.Controls.TextBlock)
        Me.ContentPanel = CType(Me.FindName("ContentPanel"),Global.System.Windows.Controls.Grid)
        Me.IP1 = CType(Me.FindName("IP1"),Global.System.Windows.Controls.TextBox)
        Me.IP2 = CType(Me.FindName("IP2"),Global.System.Windows.Controls.TextBox)
        Me.IP3 = CType(Me.FindName("IP3"),Global.System.Windows.Controls.TextBox)
        Me.IP4 = CType(Me.FindName("IP4"),Global.System.Windows.Controls.TextBox)
        Me.Port = CType(Me.FindName("Port"),Global.System.Windows.Controls.TextBox)
        Me.DownloadProgress = CType(Me.FindName("DownloadProgress"),Global.System.Windows.Controls.Slider)
        Me.InfoBoxViewer = CType(Me.FindName("InfoBoxViewer"),Global.System.Windows.Controls.ScrollViewer)
        Me.InfoBox = CType(Me.FindName("InfoBox"),Global.System.Windows.Controls.TextBlock)
        Me.ConnectBtn = CType(Me.FindName("ConnectBtn"),Global.Microsoft.Phone.Shell.ApplicationBarIconButton)
        Me.ImportBtn = CType(Me.FindName("ImportBtn"),Global.Microsoft.Phone.Shell.ApplicationBarIconButton)
    End Sub
End Class
