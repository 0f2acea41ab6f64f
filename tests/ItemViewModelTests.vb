Imports Xunit

Public Class ItemViewModelTests
    ''' <summary>Each property raises PropertyChanged under its own name for a new value, not for an equal one.</summary>
    <Theory>
    <InlineData("LineOne")>
    <InlineData("LineTwo")>
    <InlineData("LineThree")>
    <InlineData("Icon")>
    <InlineData("Pid")>
    Public Sub Property_RaisesPropertyChangedOnlyForANewValue(name As String)
        Dim item As New Wallpaper.ItemViewModel()
        Dim raised As New List(Of String)
        AddHandler item.PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)
        Dim member = GetType(Wallpaper.ItemViewModel).GetProperty(name)
        member.SetValue(item, "a")
        member.SetValue(item, "a")
        member.SetValue(item, "b")
        Assert.Equal({name, name}, raised)
    End Sub
End Class
