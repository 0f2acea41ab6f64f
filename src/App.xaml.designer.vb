Partial Public Class App
    Inherits Global.System.Windows.Application
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Global.System.Windows.Application.LoadComponent(Me, New Global.System.Uri("/Wallpaper;component/App.xaml", Global.System.UriKind.Relative))
    End Sub
End Class
