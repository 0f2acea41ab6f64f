Imports System.Collections.ObjectModel
Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' The photos of the gallery's category, read from the photo server's XML list.
''' </summary>
Public Class MainViewModel
    ''' <summary>
    ''' One ItemViewModel, with its Pid, for each photo in the list.
    ''' </summary>
    Public ReadOnly Property Items As New ObservableCollection(Of ItemViewModel)

    ''' <summary>
    ''' Set once the list has been read into Items.
    ''' </summary>
    Public Property IsDataLoaded As Boolean

    Public Sub LoadData()
        Dim browser As New WebClient
        AddHandler browser.DownloadStringCompleted, AddressOf Me.ListDownloaded
        browser.DownloadStringAsync(New Uri("http://photo-server.example/category/11/?limit=24"))
    End Sub

    Private Sub ListDownloaded(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            For Each photo In XElement.Parse(e.Result).Elements("photo")
                Items.Add(New ItemViewModel() With {.Pid = photo.@id})
            Next
            IsDataLoaded = True
        End If
    End Sub
End Class
