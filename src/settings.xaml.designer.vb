Option Strict On
Option Explicit On

Imports System.Windows

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>  _
Partial Public Class settings
    Inherits Microsoft.Phone.Controls.PhoneApplicationPage
    
    '<summary>
    '字段用于 LayoutRoot 控件。
    '</summary>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '<summary>
    '字段用于 TitlePanel 控件。
    '</summary>
    Friend WithEvents TitlePanel As Global.System.Windows.Controls.StackPanel
    
    '<summary>
    '字段用于 ApplicationTitle 控件。
    '</summary>
    Friend WithEvents ApplicationTitle As Global.System.Windows.Controls.TextBlock
    
    '<summary>
    '字段用于 PageTitle 控件。
    '</summary>
    Friend WithEvents PageTitle As Global.System.Windows.Controls.TextBlock
    
    '<summary>
    '字段用于 ContentPanel 控件。
    '</summary>
    Friend WithEvents ContentPanel As Global.System.Windows.Controls.Grid
    
    '<summary>
    '字段用于 AutoRotate 控件。
    '</summary>
    Friend WithEvents AutoRotate As Global.Microsoft.Phone.Controls.ToggleSwitch
    
    '<summary>
    '字段用于 AutoSpeak 控件。
    '</summary>
    Friend WithEvents AutoSpeak As Global.Microsoft.Phone.Controls.ToggleSwitch
    
    '<summary>
    '字段用于 TextBlock1 控件。
    '</summary>
    Friend WithEvents TextBlock1 As Global.System.Windows.Controls.TextBlock
    
    '<summary>
    '字段用于 Slider1 控件。
    '</summary>
    Friend WithEvents Slider1 As Global.System.Windows.Controls.Slider
    
    '<summary>
    '字段用于 Import 控件。
    '</summary>
    Friend WithEvents Import As Global.System.Windows.Controls.Button
    
    '<summary>
    '字段用于 Skydrive 控件。
    '</summary>
    Friend WithEvents Skydrive As Global.System.Windows.Controls.Button
    
    '<summary>
    '字段用于 ApplicationBarIconButton1 控件。
    '</summary>
    Friend WithEvents ApplicationBarIconButton1 As Global.Microsoft.Phone.Shell.ApplicationBarIconButton
    
    Private _contentLoaded As Boolean
    
    '<summary>
    'InitializeComponent
    '</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Application.LoadComponent(Me, New System.Uri("/BingFlashCardVB;component/settings.xaml", UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.TitlePanel = CType(Me.FindName("TitlePanel"),Global.System.Windows.Controls.StackPanel)
        Me.ApplicationTitle = CType(Me.FindName("ApplicationTitle"),Global.System.Windows.Controls.TextBlock)
        Me.PageTitle = CType(Me.FindName("PageTitle"),Global.System.Windows.Controls.TextBlock)
        Me.ContentPanel = CType(Me.FindName("ContentPanel"),Global.System.Windows.Controls.Grid)
        Me.AutoRotate = CType(Me.FindName("AutoRotate"),Global.Microsoft.Phone.Controls.ToggleSwitch)
        Me.AutoSpeak = CType(Me.FindName("AutoSpeak"),Global.Microsoft.Phone.Controls.ToggleSwitch)
        Me.TextBlock1 = CType(Me.FindName("TextBlock1"),Global.System.Windows.Controls.TextBlock)
        Me.Slider1 = CType(Me.FindName("Slider1"),Global.System.Windows.Controls.Slider)
        Me.Import = CType(Me.FindName("Import"),Global.System.Windows.Controls.Button)
        Me.Skydrive = CType(Me.FindName("Skydrive"),Global.System.Windows.Controls.Button)
        Me.ApplicationBarIconButton1 = CType(Me.FindName("ApplicationBarIconButton1"),Global.Microsoft.Phone.Shell.ApplicationBarIconButton)
    End Sub
End Class
