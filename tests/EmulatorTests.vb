Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports SkiaSharp
Imports Xunit

''' <summary>
''' Each job of the app, run from the emulator as a user would, against the photo server replacement.
''' </summary>
Public Class EmulatorTests
    <Fact>
    Public Sub Launch_ShowsTheGalleryPageAfterTheFirstNavigation()
        Phone.Capture()
        Emulator.Start()
        ' Before the first navigation RootVisual is still Nothing, so Emulator.Show would print
        ' the splash screen line instead of a page.
        Assert.Null(Emulator.App.RootVisual)
        Emulator.Launch()
        Assert.Same(Emulator.App.RootFrame, Emulator.App.RootVisual)
        ' The start page, taken from the manifest's DefaultTask, has to be of class DetailsPage,
        ' which is the gallery.
        Assert.IsType(Of Wallpaper.DetailsPage)(Emulator.App.RootFrame.Content)
    End Sub

    <Fact>
    Public Sub Gallery_ListsCategory11InRowsOfFour()
        Dim output = Phone.Run()
        Assert.Contains("GET /category/11/?limit=24 200", output)
        Assert.StartsWith("page DetailsPage, progress hidden", Phone.LastScreen(output))
        For Each id In {101, 102, 103, 104, 105}
            Assert.Contains($"GET /thumbnail/{id}/112/112/ 200", output)
            ' Emulator.Show adds the size only when the Image's bitmap decoded with a width above
            ' zero, so this line proves each thumbnail arrived and decoded at the 112 by 112 that
            ' the server scaled it to.
            Assert.Contains($"image_{id} 112x112", output)
        Next
        Dim root As StackPanel = Emulator.App.RootFrame.Content.FindName("root")
        ' The server's folder holds five pictures in category 11, so rows of four give one full
        ' row and one row holding the fifth: {4, 1}.
        Assert.Equal({4, 1}, root.Children.Select(Function(row) CType(row, StackPanel).Children.Count))
    End Sub

    <Fact>
    Public Sub Reload_ShowsTheSameThumbnailsOnce()
        Dim output = Phone.Run("press next page")
        ' The category list is asked twice, once at launch and once for the press, yet image_101
        ' appears once on the last screen, so the reload replaces the old thumbnails rather than
        ' appending to them.
        Assert.Equal(2, Regex.Matches(output, "GET /category/11/").Count)
        Assert.Equal(1, Regex.Matches(Phone.LastScreen(output), "image_101 112x112").Count)
    End Sub

    <Fact>
    Public Sub OpenPicture_ShowsItsDetailAtScreenSize()
        Dim output = Phone.Run("tap image_102")
        Assert.Contains("GET /detail/102/480/728/ 200", output)
        Assert.StartsWith("page ImagePage, progress hidden", Phone.LastScreen(output))
        Assert.Contains("image 480x728", Phone.LastScreen(output))
    End Sub

    <Fact>
    Public Sub OpenPicture_ThatTheServerNoLongerHas_ShowsANetworkError_AndSaveAndNextKeepTheAppRunning()
        Dim screen = Phone.Launch()
        Dim picture = Path.Combine(Phone.Folder, "11", "105.jpg")
        Dim before = Phone.SavedFiles()
        ' With 105.jpg moved away the server finds 105 in no category, so every request naming 105
        ' gets 404; the Finally puts it back for the other tests.
        File.Move(picture, picture & ".away")
        Try
            Emulator.Command("tap image_105")
            ' Command returns False once an unhandled exception sets Crash, so True here means the
            ' failed save and next left the app running.
            Assert.True(Emulator.Command("press save"))
            Assert.True(Emulator.Command("press next"))
        Finally
            File.Move(picture & ".away", picture)
        End Try
        Assert.Contains("GET /getnext/105 404", screen.ToString())
        Assert.Equal(2, Regex.Matches(screen.ToString(), "message box: Network Error. Please check your internet connection").Count)
        ' The failed save must write no file into Saved Pictures.
        Assert.Equal(before, Phone.SavedFiles())
    End Sub

    <Fact>
    Public Sub NextPicture_ByTapAndByButton_ThenBackToTheGallery()
        Dim output = Phone.Run("tap image_104", "tap image", "press next", "back")
        ' The server's next id wraps: 105 is at index 4 of the five ids, (4 + 1) Mod 5 = 0, so
        ' after 105 comes 101.
        Assert.Matches("(?s)GET /getnext/104 200.*GET /detail/105/480/728/ 200.*GET /getnext/105 200.*GET /detail/101/480/728/ 200", output)
        Assert.StartsWith("page DetailsPage", Phone.LastScreen(output))
        ' Back shows the gallery page kept in the frame's history, and its thumbnails must not be
        ' added a second time.
        Assert.Equal(1, Regex.Matches(Phone.LastScreen(output), "image_101 112x112").Count)
    End Sub

    <Fact>
    Public Sub Save_PutsTheShownPictureIntoSavedPicturesAsJpeg()
        Dim before = Phone.SavedFiles()
        Dim output = Phone.Run("tap image_103", "press save")
        Assert.Contains("message box: Your selected picture has been saved into Pictures -> Album -> Saved Pictures.", output)
        Dim saved = Assert.Single(Phone.SavedFiles().Except(before))
        Assert.Matches("^wallpaper_\d{1,3}\.jpg$", Path.GetFileName(saved))
        Using codec = SKCodec.Create(saved)
            Assert.Equal(SKEncodedImageFormat.Jpeg, codec.EncodedFormat)
            ' The saved file is checked by its encoding, not its name: a JPEG of the 480 by 728
            ' picture that was shown.
            Assert.Equal(New SKSizeI(480, 728), codec.Info.Size)
        End Using
    End Sub

    <Fact>
    Public Sub OpenAlbum_ShowsTheSavedPictures()
        Directory.CreateDirectory(Phone.SavedPictures)
        ' The chooser lists file names only, so an empty file is enough to appear.
        File.WriteAllBytes(Path.Combine(Phone.SavedPictures, "album.jpg"), {})
        Dim output = Phone.Run("tap image_101", "press open album")
        Assert.Matches("photo chooser: .*album\.jpg", output)
    End Sub

    <Fact>
    Public Sub AboutAndMore_ShowTheirMessages()
        Dim output = Phone.Run("press about", "press more")
        Assert.Contains("message box: This app is brought to you by Brightway Studio.", output)
        Assert.Contains("message box: More Info", output)
    End Sub

    <Fact>
    Public Sub Resume_LoadsTheCategoryListIntoTheViewModelOnce()
        Phone.Run("deactivate", "activate")
        Assert.True(Wallpaper.App.ViewModel.IsDataLoaded)
        Assert.Equal({"101", "102", "103", "104", "105"}, Wallpaper.App.ViewModel.Items.Select(Function(item) item.Pid))
        Emulator.Command("activate")
        ' A second Activated must not read the list into Items again; the count stays at the five
        ' photos.
        Assert.Equal(5, Wallpaper.App.ViewModel.Items.Count)
    End Sub
End Class
