Partial Public Class ImagePage
    Inherits Global.Microsoft.Phone.Controls.PhoneApplicationPage
    
    '''<summary>
    '''btnSave 控件。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動或重新命名欄位宣告，會造成設計工具無法再修改它。
    '''</remarks>
    Friend WithEvents btnSave As Global.Microsoft.Phone.Shell.ApplicationBarIconButton
    
    '''<summary>
    '''btnNext 控件。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動或重新命名欄位宣告，會造成設計工具無法再修改它。
    '''</remarks>
    Friend WithEvents btnNext As Global.Microsoft.Phone.Shell.ApplicationBarIconButton
    
    '''<summary>
    '''LayoutRoot 控件。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動或重新命名欄位宣告，會造成設計工具無法再修改它。
    '''</remarks>
    Friend WithEvents LayoutRoot As Global.System.Windows.Controls.Grid
    
    '''<summary>
    '''image 控件。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''移動或重新命名欄位宣告，會造成設計工具無法再修改它。
    '''</remarks>
    Friend WithEvents image As Global.System.Windows.Controls.Image
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/Wallpaper;component/ImagePage.xaml", Global.System.UriKind.Relative))
        Me.btnSave = CType(Me.FindName("btnSave"),Global.Microsoft.Phone.Shell.ApplicationBarIconButton)
        Me.btnNext = CType(Me.FindName("btnNext"),Global.Microsoft.Phone.Shell.ApplicationBarIconButton)
        Me.LayoutRoot = CType(Me.FindName("LayoutRoot"),Global.System.Windows.Controls.Grid)
        Me.image = CType(Me.FindName("image"),Global.System.Windows.Controls.Image)
    End Sub
End Class
