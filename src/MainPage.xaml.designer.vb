Partial Public Class DetailsPage
    Inherits Global.Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''LayoutRoot 控件。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動或重新命名欄位宣告，會造成設計工具無法再修改它。
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''root 控件。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動或重新命名欄位宣告，會造成設計工具無法再修改它。
    '''</remarks>
    Friend WithEvents root As Global.System.Windows.Controls.StackPanel
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/Wallpaper;component/MainPage.xaml", Global.System.UriKind.Relative))
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.root = CType(Me.FindName("root"),Global.System.Windows.Controls.StackPanel)
    End Sub
End Class
