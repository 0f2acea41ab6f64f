' A stand-in of the phone itself: it starts the app on the page that WMAppManifest.xml names, hands it the
' user's commands from standard input (tap NAME, press TEXT, back, deactivate, activate) and, once no web
' request is outstanding, prints the screen. The end of input closes the app.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Public Module Emulator
    Public Phone As PhoneThread
    Public App As Wallpaper.App

    Sub Main()
        Start()
        Launch()
        Dim line = Console.ReadLine()
        Do While line IsNot Nothing AndAlso Command(line)
            line = Console.ReadLine()
        Loop
        If line Is Nothing Then Command("close")
    End Sub

    ''' <summary>Creates the app on the phone's UI thread.</summary>
    Public Sub Start()
        Phone = New PhoneThread()
        Phone.Run(Sub() App = New Wallpaper.App())
    End Sub

    ''' <summary>Navigates to the start page, raises Launching and prints the screen.</summary>
    Public Sub Launch()
        Dim manifest = XElement.Load(App.GetType().Assembly.GetManifestResourceStream("WMAppManifest.xml"))
        Dim start = manifest.Descendants("DefaultTask").First().@NavigationPage
        Phone.Run(Sub()
                      App.RootFrame.Navigate(New Uri("/" & start, UriKind.Relative))
                      PhoneApplicationService.Current.Launch()
                  End Sub)
        Show()
    End Sub

    ''' <summary>Carries out one command and prints the screen; False once the app has closed.</summary>
    Public Function Command(line As String) As Boolean
        Dim words = line.Trim().Split(" "c, 2)
        Dim page As PhoneApplicationPage = App.RootFrame.Content
        Dim closing = words(0) = "close" OrElse (words(0) = "back" AndAlso Not App.RootFrame.CanGoBack)
        Phone.Run(Sub()
                      Select Case words(0)
                          Case "tap"
                              Named(page.Content).FirstOrDefault(Function(e) e.Name = words(1))?.Touch()
                          Case "press"
                              page.ApplicationBar.Buttons.Concat(page.ApplicationBar.MenuItems).FirstOrDefault(Function(i) i.Text = words(1))?.Press()
                          Case "back", "close"
                              If closing Then PhoneApplicationService.Current.Close() Else App.RootFrame.GoBack()
                          Case "deactivate"
                              PhoneApplicationService.Current.Deactivate()
                          Case "activate"
                              PhoneApplicationService.Current.Activate()
                      End Select
                  End Sub)
        If Phone.Crash IsNot Nothing Then
            Console.WriteLine("app closed: " & Phone.Crash.GetBaseException().Message)
            Return False
        End If
        If closing Then
            Console.WriteLine("app closed")
            Return False
        End If
        Show()
        Return True
    End Function

    ''' <summary>Prints the page's class, the progress indicator, each named element and the bar's texts.</summary>
    Public Sub Show()
        Phone.Run(Sub()
                      Dim page As PhoneApplicationPage = TryCast(App.RootVisual, PhoneApplicationFrame)?.Content
                      If page Is Nothing Then
                          Console.WriteLine("splash screen")
                          Return
                      End If
                      Console.WriteLine("page " & page.GetType().Name & ", progress " & If(SystemTray.ProgressIndicator.IsVisible, "shown", "hidden"))
                      For Each element In Named(page.Content)
                          Dim picture = TryCast(TryCast(element, Image)?.Source, BitmapSource)
                          Console.WriteLine(element.Name & If(picture?.PixelWidth > 0, $" {picture.PixelWidth}x{picture.PixelHeight}", ""))
                      Next
                      Console.WriteLine("bar: " & String.Join(" | ", page.ApplicationBar.Buttons.Concat(page.ApplicationBar.MenuItems).Select(Function(i) i.Text)))
                  End Sub)
    End Sub

    Private Iterator Function Named(element As FrameworkElement) As IEnumerable(Of FrameworkElement)
        If element.Name <> "" Then Yield element
        For Each child In If(TryCast(element, Panel)?.Children, New List(Of FrameworkElement))
            For Each found In Named(child)
                Yield found
            Next
        Next
    End Function
End Module
