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
End Class
