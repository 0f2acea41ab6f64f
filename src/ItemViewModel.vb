Imports System
Imports System.ComponentModel

''' <summary>
''' 代表資料項目對象的檢視模型。
'''
''' 將 INotifyPropertyChanged 用在這裡是為了將 UI 與這個項目狀態的改變同步化，譬如說隨著時間改變的更新媒體集。
'''
''' ItemViewModel 是此範例中唯一的資料模型，而 MainViewModel 主要是拿來給 XML 使用。
''' 在 Mango 中，您可以直接使用
''' System.Xml.Linq 來載入及管理 XML 資料。這個範例仍拿 ItemViewModel 來顯示
''' 一個有階層的資料源 (MainViewModel.Items 集合控制項)，這些資料是在以 MainViewModel 為對象進行查詢之後取得的。
''' </summary>
Public Class ItemViewModel
    Implements INotifyPropertyChanged
    Private _lineOne As String
    ''' <summary>
    ''' 範例頁面中第一個 Line 項目的範例屬性。
    ''' </summary>
    ''' <returns></returns>
    Public Property LineOne() As String
        Get
            Return _lineOne
        End Get
        Set(ByVal value As String)
            ' The setter calls Equals on the new value, so the value must not be Nothing.
            ' Assigning equal text raises no PropertyChanged.
            If Not value.Equals(_lineOne) Then
                _lineOne = value
                NotifyPropertyChanged("LineOne")
            End If
        End Set
    End Property

    Private _lineTwo As String
    ''' <summary>
    ''' 範例頁面中第二個 Line 項目的範例屬性。
    ''' </summary>
    ''' <returns></returns>
    Public Property LineTwo() As String
        Get
            Return _lineTwo
        End Get
        Set(ByVal value As String)
            If Not value.Equals(_lineTwo) Then
                _lineTwo = value
                NotifyPropertyChanged("LineTwo")
            End If
        End Set
    End Property

    Private _icon As String
    ''' <summary>
    ''' 範例頁面中的 Image 項目的範例屬性。
    ''' </summary>
    ''' <returns></returns>
    Public Property Icon() As String
        Get
            ' The stored value is a bare file name, and the getter adds the folder. For example,
            ' "a.png" reads back as "Images/a.png".
            Return "Images/" & _icon
        End Get
        Set(ByVal value As String)
            ' The comparison is against the bare stored name, not the prefixed value the getter
            ' returns.
            If Not value.Equals(_icon) Then
                _icon = value
                NotifyPropertyChanged("Icon")
            End If
        End Set
    End Property

    Private _pid As String
    Public Property Pid() As String
        Get
            Return _pid
        End Get
        Set(ByVal value As String)
            ' The same rule as the other setters applies: the value must not be Nothing, and an
            ' unchanged id raises no event.
            If Not value.Equals(_pid) Then
                _pid = value
                NotifyPropertyChanged("Pid")
            End If
        End Set
    End Property

    Private _lineThree As String
    ''' <summary>
    ''' 範例頁面中第三個 Line 項目的範例屬性。
    ''' </summary>
    ''' <returns></returns>
    Public Property LineThree() As String
        Get
            Return _lineThree
        End Get
        Set(ByVal value As String)
            If Not value.Equals(_lineThree) Then
                _lineThree = value
                NotifyPropertyChanged("LineThree")
            End If
        End Set
    End Property

#Region "通知屬性後即將變更"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised on the caller's thread. The name must match the property's spelling exactly, or
    ''' bindings will not refresh.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region
End Class
