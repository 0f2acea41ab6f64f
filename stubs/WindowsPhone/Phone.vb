' A stand-in of the phone's platform: navigation between pages, the application service and its lifetime
' events, the system tray, the application bar and the photo chooser.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports Microsoft.Phone.Shell
Imports Microsoft.Xna.Framework.Media

Namespace System.Windows.Navigation
    Public Class NavigationEventArgs
        Inherits EventArgs
    End Class

    Public Class NavigationFailedEventArgs
        Inherits EventArgs
        Public Property Exception As Exception
        Public Property Handled As Boolean
    End Class

    Public NotInheritable Class NavigationContext
        Public Property QueryString As IDictionary(Of String, String)
    End Class

    Public NotInheritable Class NavigationService
        Private ReadOnly frame As Microsoft.Phone.Controls.PhoneApplicationFrame

        Public Sub New(frame As Microsoft.Phone.Controls.PhoneApplicationFrame)
            Me.frame = frame
        End Sub

        Public Function Navigate(source As Uri) As Boolean
            Return frame.Navigate(source)
        End Function

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return frame.CanGoBack
            End Get
        End Property

        Public Sub GoBack()
            frame.GoBack()
        End Sub
    End Class
End Namespace

Namespace Microsoft.Phone.Controls
    Public Class PhoneApplicationPage
        Inherits UserControl
        Public Property NavigationContext As NavigationContext
        Public Property NavigationService As NavigationService
        Public Property ApplicationBar As ApplicationBar

        Protected Friend Overridable Sub OnNavigatedTo(e As NavigationEventArgs)
        End Sub
    End Class

    ''' <summary>Navigate creates the page of the XAML's x:Class and shows it; GoBack shows the page before again.</summary>
    Public Class PhoneApplicationFrame
        Inherits UserControl
        Private ReadOnly history As New Stack(Of PhoneApplicationPage)
        Public Event Navigated As EventHandler(Of NavigationEventArgs)
        Public Event NavigationFailed As EventHandler(Of NavigationFailedEventArgs)

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return history.Count > 0
            End Get
        End Property

        Public Function Navigate(source As Uri) As Boolean
            Dim parts = source.OriginalString.TrimStart("/"c).Split("?"c)
            Dim app = Application.Current.GetType().Assembly
            Try
                ' Navigation runs to its end before Navigate returns, with the page created, shown
                ' and its OnNavigatedTo called, while on the phone Navigate returns first and the
                ' page arrives later.
                Dim page As PhoneApplicationPage = Activator.CreateInstance(app.GetType(Application.XamlClass(app.GetManifestResourceStream(parts(0)))))
                page.NavigationService = New NavigationService(Me)
                page.NavigationContext = New NavigationContext With {
                    .QueryString = parts.Skip(1).SelectMany(Function(q) q.Split("&"c)).Select(Function(p) p.Split("="c)).ToDictionary(Function(p) p(0), Function(p) Uri.UnescapeDataString(p(1)))}
                If Content IsNot Nothing Then history.Push(Content)
                Show(page)
            Catch ex As Exception
                Dim e As New NavigationFailedEventArgs With {.Exception = ex}
                RaiseEvent NavigationFailed(Me, e)
                If Not e.Handled Then Throw
            End Try
            Return True
        End Function

        Public Sub GoBack()
            Show(history.Pop())
        End Sub

        Private Sub Show(page As PhoneApplicationPage)
            Content = page
            ' The page being left gets no OnNavigatedFrom, which the phone calls on it; this
            ' stub's PhoneApplicationPage has no such method.
            page.OnNavigatedTo(New NavigationEventArgs())
            RaiseEvent Navigated(Me, New NavigationEventArgs())
        End Sub
    End Class
End Namespace

Namespace Microsoft.Phone.Shell
    ''' <summary>Raises the app's lifetime events; the phone calls Launch, Activate, Deactivate and Close.</summary>
    Public Class PhoneApplicationService
        Public Shared Property Current As PhoneApplicationService
        Public Property UserIdleDetectionMode As IdleDetectionMode
        Public Event Launching As EventHandler(Of LaunchingEventArgs)
        Public Event Activated As EventHandler(Of ActivatedEventArgs)
        Public Event Deactivated As EventHandler(Of DeactivatedEventArgs)
        Public Event Closing As EventHandler(Of ClosingEventArgs)

        Public Sub New()
            Current = Me
        End Sub

        Public Sub Launch()
            RaiseEvent Launching(Me, New LaunchingEventArgs())
        End Sub

        Public Sub Activate()
            RaiseEvent Activated(Me, New ActivatedEventArgs())
        End Sub

        Public Sub Deactivate()
            RaiseEvent Deactivated(Me, New DeactivatedEventArgs())
        End Sub

        Public Sub Close()
            RaiseEvent Closing(Me, New ClosingEventArgs())
        End Sub
    End Class

    Public Enum IdleDetectionMode
        Enabled
        Disabled
    End Enum

    Public Class LaunchingEventArgs
        Inherits EventArgs
    End Class

    Public Class ActivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class DeactivatedEventArgs
        Inherits EventArgs
    End Class

    Public Class ClosingEventArgs
        Inherits EventArgs
    End Class

    ''' <summary>The tray at the top of the screen, with its one progress indicator.</summary>
    Public NotInheritable Class SystemTray
        Public Shared ReadOnly Property ProgressIndicator As New ProgressIndicator
        Public Shared Property IsVisible As Boolean

        ''' <summary>
        ''' The element is ignored and one shared flag is set, while on the phone
        ''' SystemTray.IsVisible is an attached property kept per page.
        ''' </summary>
        Public Shared Sub SetIsVisible(element As FrameworkElement, isVisible As Boolean)
            SystemTray.IsVisible = isVisible
        End Sub
    End Class

    Public Class ProgressIndicator
        Public Property IsVisible As Boolean
    End Class

    Public Class ApplicationBar
        Public ReadOnly Property Buttons As New List(Of ApplicationBarMenuItem)
        Public ReadOnly Property MenuItems As New List(Of ApplicationBarMenuItem)
    End Class

    Public Class ApplicationBarMenuItem
        Public Property Text As String
        Public Event Click As EventHandler

        ''' <summary>A finger pressing the item.</summary>
        Public Sub Press()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class ApplicationBarIconButton
        Inherits ApplicationBarMenuItem
    End Class
End Namespace

Namespace Microsoft.Phone.Tasks
    ''' <summary>Shows the pictures in Saved Pictures, by name.</summary>
    Public Class PhotoChooserTask
        Public Sub Show()
            ' Only lists the names: no chooser is shown and no Completed event with a chosen photo
            ' is raised, as the phone's PhotoChooserTask does.
            Dim pictures = Directory.CreateDirectory(MediaLibrary.SavedPictures).GetFiles()
            Console.WriteLine("photo chooser: " & String.Join(", ", pictures.Select(Function(picture) picture.Name).Order()))
        End Sub
    End Class
End Namespace
