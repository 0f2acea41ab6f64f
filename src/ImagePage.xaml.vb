' Shows one picture by id and lets the user step to the next one or save it. OnNavigatedTo reads
' the id from the query string and hands it to reloadImage, which downloads the picture;
' ImageDownloaded shows it and keeps the stream. Tapping the image or either next button calls
' getNextImage, whose reply is fed back into reloadImage as the next id. The methods share pid,
' imageData and the progress indicator, so OnNavigatedTo must run before any handler touches pi.
Imports System.Windows.Navigation
Imports System.Net
Imports System.Windows.Media.Imaging
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System
Imports System.Net.NetworkInformation

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Tasks
Imports Microsoft.Phone.Shell

Partial Public Class ImagePage
    Inherits PhoneApplicationPage
    ''' <summary>
    ''' Id of the picture last requested; getNextImage sends it so the server can answer with the id
    ''' that follows.
    ''' </summary>
    Private pid As String
    ''' <summary>
    ''' Stream from the last successful download, kept so saveFile_Click can decode the picture
    ''' again; Nothing until a picture arrives.
    ''' </summary>
    Private imageData As Stream
    ''' <summary>
    ''' System tray progress indicator, captured in OnNavigatedTo and shown or hidden by every load
    ''' and save path.
    ''' </summary>
    Private pi As ProgressIndicator
    ''' <summary>
    ''' Set by InitializeComponent so that the page's XAML is loaded only once.
    ''' </summary>
    Private _contentLoaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        pi = SystemTray.ProgressIndicator
        pi.IsVisible = True
        Dim id As String = ""
        ' Without an id in the query string no download starts and the indicator stays visible.
        If (Me.NavigationContext.QueryString.TryGetValue("id", id)) Then

            Me.reloadImage(id)
        End If
    End Sub

    Private Sub reloadImage(id As String)
        ' An empty bitmap clears the old picture while the new one loads.
        Dim nb As BitmapImage = New BitmapImage()
        Me.image.Source = nb
        pi.IsVisible = True
        SystemTray.SetIsVisible(Me, True)
        ' pid changes before the download finishes, so a later next request follows this id even
        ' if the download fails.
        Me.pid = id


        Dim uri As Uri
        Dim strUri As String
        Dim theBrowser As New WebClient()

        strUri = "http://photo-server.example/detail/" & id & "/480/728/"
        

        uri = New Uri(strUri, UriKind.Absolute)

        ' Each call uses a new WebClient with its own handler, so overlapping requests complete
        ' independently.
        AddHandler theBrowser.OpenReadCompleted, AddressOf Me.ImageDownloaded
        theBrowser.OpenReadAsync(uri)
    End Sub

    Private Sub getNextImage()
        Dim browser As New WebClient
        Dim targetUri As New UriBuilder("http://photo-server.example/getnext/" & Me.pid)
        AddHandler browser.DownloadStringCompleted, AddressOf Me.AlertStringDownloaded
        browser.DownloadStringAsync(targetUri.Uri)
    End Sub

    Private Sub image_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        pi.IsVisible = True
        SystemTray.SetIsVisible(Me, True)
        getNextImage()
    End Sub

    ''' <summary>
    ''' The whole reply text is taken as the next id, unchanged.
    ''' </summary>
    Private Sub AlertStringDownloaded(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        If e.Error Is Nothing Then
            Me.reloadImage(e.Result)
        Else
            MessageBox.Show("Network Error. Please check your internet connection")
        End If
    End Sub

    ''' <summary>
    ''' Reading e.Result throws when the download failed; the catch shows a message and leaves the
    ''' indicator visible.
    ''' </summary>
    Private Sub ImageDownloaded(ByVal sender As Object, ByVal e As OpenReadCompletedEventArgs)
        Try
            Dim bmp As BitmapImage = New BitmapImage()
            ' The same stream feeds the displayed bitmap and is kept for saving.
            imageData = e.Result
            bmp.SetSource(e.Result)
            image.Source = bmp
            pi.IsVisible = False
            SystemTray.SetIsVisible(Me, False)
        Catch ex As Exception
            MessageBox.Show("Network Error. Please check your internet connection")
        End Try
    End Sub

    Private Sub nextImage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        pi.IsVisible = True
        SystemTray.SetIsVisible(Me, True)
        getNextImage()
    End Sub

    Private Sub saveFile_Click()
        ' Before a picture has arrived there is nothing to save.
        If imageData Is Nothing Then Return
        Dim dt As DateTime = DateTime.Now()
        ' The name uses only the millisecond part of the current time, so at 12:00:05.347 it is
        ' wallpaper_347.jpg, giving 1000 possible names.
        Dim filename As String = "wallpaper_" & dt.Millisecond().ToString & ".jpg"

        Dim store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForApplication()
        Dim stream As IsolatedStorageFileStream = store.CreateFile(filename)

        Dim bmp As New BitmapImage()
        bmp.CreateOptions = BitmapCreateOptions.None
        ' Showing the picture read the stream to its end.
        imageData.Position = 0
        bmp.SetSource(imageData)

        ' The picture is re-encoded through a WriteableBitmap as a full-size JPEG at quality 85.
        Dim wbm = New WriteableBitmap(bmp)
        wbm.SaveJpeg(stream, wbm.PixelWidth, wbm.PixelHeight, 0, 85)
        stream.Close()

        ' The written file is closed and reopened for reading so the media library can copy it
        ' from the start.
        stream = store.OpenFile(filename, FileMode.Open, FileAccess.Read)
        Dim library As MediaLibrary = New MediaLibrary()
        library.SavePicture(filename, stream)

        MessageBox.Show("Your selected picture has been saved into Pictures -> Album -> Saved Pictures. Go there, hold your finger over the picture and choose [Use as Wallpaper]")
        stream.Close()

    End Sub

    Private Sub btnNextClick(ByVal sender As Object, ByVal e As EventArgs)
        pi.IsVisible = True
        SystemTray.SetIsVisible(Me, True)
        getNextImage()
    End Sub

    Private Sub btnSaveClick(ByVal sender As Object, ByVal e As EventArgs)
        saveFile_Click()
    End Sub

    ''' <summary>
    ''' Show can throw InvalidOperationException, which is caught and reported with a message.
    ''' </summary>
    Private Sub btnOpenAlbum(sender As Object, e As EventArgs)
        Dim photoChooserTask As New PhotoChooserTask

        Try
            photoChooserTask.Show()
        Catch ex As System.InvalidOperationException
            MessageBox.Show("An error occurred.")
        End Try

    End Sub

End Class
