' Builds a grid of thumbnails for one category and opens the picture page for a tapped one.
' OnNavigatedTo and LoadNextPage clear the panel and request the category list;
' AlertStringDownloaded takes every run of digits in the reply as an id and lays out thumbnails
' four to a row. Each thumbnail's name carries its id, which DisplayDetail splits out for
' navigation, and ImageLoaded hides the progress indicator. The pi field is set in OnNavigatedTo,
' which both later handlers rely on.
Imports System.Windows.Navigation
Imports System.Net
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.ComponentModel
Imports System.IO.IsolatedStorage
Imports System
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions

Imports System.Windows
Imports System.Windows.Controls

Imports Microsoft.Xna.Framework.Media
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Tasks
Imports Microsoft.Phone.Shell

Partial Public Class DetailsPage
    Inherits PhoneApplicationPage

    ''' <summary>
    ''' Set to 11 on every navigation; both load paths put it in the request URL.
    ''' </summary>
    Private category As Integer
    ''' <summary>
    ''' Sent as the limit in the list request.
    ''' </summary>
    Private perpage As Integer = 24
    Private pi As ProgressIndicator
    ''' <summary>
    ''' Set by InitializeComponent so that the page's XAML is loaded only once.
    ''' </summary>
    Private _contentLoaded As Boolean

    Public Sub New()
        InitializeComponent()
        Threading.Thread.Sleep(2000)
        ' Checked once, at construction; later requests still run and report failures through
        ' AlertStringDownloaded.
        Dim networkAvailable As Boolean = NetworkInterface.GetIsNetworkAvailable()
        If Not networkAvailable Then
            ' Display a message and go back where there is a page to go back to; the user leaves with Back
            MessageBox.Show("Please check your Internet connection settings and try again later...", _
                            "No Internet Connection", MessageBoxButton.OK)
            If NavigationService IsNot Nothing AndAlso NavigationService.CanGoBack Then NavigationService.GoBack()
        End If
        
    End Sub

    Protected Overrides Sub OnNavigatedTo(ByVal e As System.Windows.Navigation.NavigationEventArgs)
        pi = SystemTray.ProgressIndicator
        pi.IsVisible = True
        ' A return with Back arrives here too; the list then replaces the thumbnails shown before.
        root.Children.Clear()
        category = 11
        Dim browser As New WebClient
        Dim targetUri As New UriBuilder("http://photo-server.example/category/" & category.ToString & "/?limit=" & perpage.ToString)
        AddHandler browser.DownloadStringCompleted, AddressOf Me.AlertStringDownloaded
        browser.DownloadStringAsync(targetUri.Uri)

    End Sub

    Private Sub AlertStringDownloaded(ByVal sender As Object, ByVal e As DownloadStringCompletedEventArgs)
        If Not e.Cancelled AndAlso e.Error Is Nothing Then
            ' The reply is not parsed further; any run of digits counts as a match.
            Dim regex As New Regex("\d+")
            Dim ids As MatchCollection = regex.Matches(e.Result)
            Dim column As Integer = 0
            ' set the size of the row
            Dim stackHeight As Integer

            Dim docWidth As Integer
            Dim cols As Integer = 4
            Dim sp As StackPanel


            sp = New StackPanel()
            sp.Orientation = Orientation.Horizontal
            ' The first row is added before the loop, so an empty reply still leaves one empty
            ' row.
            root.Children.Add(sp)

            docWidth = Application.Current.Host.Content.ActualWidth() / cols
            stackHeight = (Application.Current.Host.Content.ActualHeight() / (20 / cols)) - cols + 2
            ' Both sizes end at 112, and these numbers go into the thumbnail URL as well as the
            ' Image size.
            docWidth = 112
            stackHeight = 112
            For a As Integer = 0 To ids.Count - 1
                ' The first match is skipped, so matches 24, 101 and 102 give thumbnails only for
                ' 101 and 102.
                If a > 0 Then

                    Dim url As String = "http://photo-server.example/thumbnail/" & ids(a).Value & "/" & docWidth.ToString & "/" & stackHeight.ToString & "/"

                    Dim uri As New Uri(url, UriKind.Absolute)
                    Dim thumbnail As Image = New Image()
                    ' A tap opens the detail page; an opened image hides the progress indicator.
                    AddHandler thumbnail.MouseLeftButtonDown, AddressOf Me.DisplayDetail
                    AddHandler thumbnail.ImageOpened, AddressOf Me.ImageLoaded


                    ' column counts the thumbnails in the current row. At 4 a new horizontal panel
                    ' starts, so 10 ids give rows of 4, 4 and 2.
                    If column = cols Then
                        column = 0
                        sp = New StackPanel()
                        sp.Orientation = Orientation.Horizontal
                        root.Children.Add(sp)
                    End If
                    sp.Children.Add(thumbnail)
                    ' With Stretch None the picture shows at its own pixel size inside the 112 by
                    ' 112 box.
                    thumbnail.Stretch = Stretch.None

                    thumbnail.HorizontalAlignment = System.Windows.HorizontalAlignment.Left
                    thumbnail.VerticalAlignment = System.Windows.VerticalAlignment.Top
                    If column > cols Then
                        column = 0
                    Else
                        column = column + 1
                    End If
                    thumbnail.Margin = New Thickness(0, 3, 10, 7)
                    ' Match.ToString gives the matched text, so id 101 names the image image_101,
                    ' which DisplayDetail splits.
                    thumbnail.Name = "image_" & ids(a).ToString()
                    Dim bi As New BitmapImage(uri)
                    thumbnail.Width = docWidth
                    thumbnail.Height = stackHeight
                    thumbnail.Source = bi
                End If
            Next

        Else
            MessageBox.Show("Network Error. Please check your internet connection")
        End If
    End Sub

    Private Sub LoadNextPage(ByVal sender As Object, ByVal e As EventArgs)
        pi.IsVisible = True
        SystemTray.SetIsVisible(Me, True)
        ' The request matches OnNavigatedTo's, so this reloads the same list into a cleared panel.
        root.Children.Clear()
        Dim browser As New WebClient
        Dim targetUri As New UriBuilder("http://photo-server.example/category/" & category.ToString & "/?limit=" & perpage.ToString)
        AddHandler browser.DownloadStringCompleted, AddressOf Me.AlertStringDownloaded
        browser.DownloadStringAsync(targetUri.Uri)
    End Sub

    Private Sub DisplayDetail(sender As Object, e As EventArgs)

        Dim im As Image = CType(sender, Image)
        ' For the name image_101, splitting on the underscore gives image and 101, and index 1 is
        ' the id.
        Dim id As String = im.Name.Split("_"c)(1)
        NavigationService.Navigate(New Uri("/ImagePage.xaml?id=" & id, UriKind.Relative))

    End Sub

    Private Sub ImageLoaded(sender As Object, e As RoutedEventArgs)
        ' The first thumbnail to open hides the indicator, even while others are still loading.
        pi.IsVisible = False
        SystemTray.SetIsVisible(Me, False)
    End Sub

    Private Sub btnAboutClick(sender As Object, e As EventArgs)
        MessageBox.Show("This app is brought to you by Brightway Studio. Visit http://www.brightway-studio.example/ for more details, please. You can follow us on Twitter(#brightwaystudio) as well.")
    End Sub

    Private Sub btnMoreClick(sender As Object, e As EventArgs)
        MessageBox.Show("More Info")
    End Sub
End Class
