Imports System.Diagnostics
Imports System.Resources
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Navigation
Imports Microsoft.Phone.Controls
Imports Microsoft.Phone.Shell

Partial Public Class App
    Inherits Application

    ''' <summary>
    ''' Provides easy access to the root frame of the Phone Application.
    ''' </summary>
    ''' <returns>The root frame of the Phone Application.</returns>
    Public Property RootFrame() As PhoneApplicationFrame

    ''' <summary>
    ''' Shared across all pages for the life of the process. It is created on the first read of
    ''' ViewModel rather than at startup.
    ''' </summary>
    Private Shared _viewModel As MainViewModel = Nothing

    ''' <summary>
    ''' A static ViewModel used by the views to bind against.
    ''' </summary>
    ''' <returns>The MainViewModel object.</returns>
    Public Shared ReadOnly Property ViewModel() As MainViewModel
        Get
            ' Make sure the view model is initialized before returning it.
            If _viewModel Is Nothing Then
                ' Only the first read creates the instance. Every later read returns this same
                ' object, so state set by one page is seen by the others.
                _viewModel = New MainViewModel()
            End If

            Return _viewModel
        End Get
    End Property

    ''' <summary>
    ''' Constructor for the Application object.
    ''' </summary>
    Public Sub New()
        ' Standard Silverlight initialization
        InitializeComponent()

        ' Phone-specific initialization
        InitializePhoneApplication()

        ' Show graphics profiling information while debugging.
        If Debugger.IsAttached Then
            ' Display the current frame rate counters.
            Application.Current.Host.Settings.EnableFrameRateCounter = True

            ' Prevent the screen from turning off while under the debugger by disabling
            ' the application's idle detection.
            ' Caution:- Use this under debug mode only. Application that disables user idle detection will continue to run
            ' and consume battery power when the user is not using the phone.
            PhoneApplicationService.Current.UserIdleDetectionMode = IdleDetectionMode.Disabled
        End If
    End Sub

    ''' <summary>
    ''' Guards InitializePhoneApplication so that a second call neither builds a second frame nor
    ''' attaches the navigation handlers twice.
    ''' </summary>
    Private phoneApplicationInitialized As Boolean = False
    ''' <summary>
    ''' Set by InitializeComponent so that App.xaml is loaded only once.
    ''' </summary>
    Private _contentLoaded As Boolean

    ' Code to execute when the application is launching (eg, from Start)
    ' This code will not execute when the application is reactivated
    Private Sub Application_Launching(ByVal sender As Object, ByVal e As LaunchingEventArgs)
    End Sub

    ' Code to execute when the application is activated (brought to foreground)
    ' This code will not execute when the application is first launched
    Private Sub Application_Activated(ByVal sender As Object, ByVal e As ActivatedEventArgs)
        ' LoadData runs only while IsDataLoaded is false, so an activation does not repeat a load
        ' that has already completed.
        If Not ViewModel.IsDataLoaded Then
            ViewModel.LoadData()
        End If
    End Sub

    ' Code to execute when the application is deactivated (sent to background)
    ' This code will not execute when the application is closing
    Private Sub Application_Deactivated(ByVal sender As Object, ByVal e As DeactivatedEventArgs)
    End Sub

    ' Code to execute when the application is closing (eg, user hit Back)
    ' This code will not execute when the application is deactivated
    Private Sub Application_Closing(ByVal sender As Object, ByVal e As ClosingEventArgs)
    End Sub

    ' Code to execute if a navigation fails
    Private Sub RootFrame_NavigationFailed(ByVal sender As Object, ByVal e As NavigationFailedEventArgs)
        If Debugger.IsAttached Then
            ' A navigation has failed; break into the debugger
            Debugger.Break()
        End If
    End Sub

    ' Code to execute on Unhandled Exceptions
    Public Sub Application_UnhandledException(ByVal sender As Object, ByVal e As ApplicationUnhandledExceptionEventArgs) Handles MyBase.UnhandledException
        ' Without a debugger nothing here marks the exception handled, so the runtime's default
        ' handling applies.
        If Debugger.IsAttached Then
            ' An unhandled exception has occurred; break into the debugger
            Debugger.Break()
        End If
    End Sub

#Region "Phone application initialization"

    ' Avoid double-initialization
    Private Sub InitializePhoneApplication()
        If phoneApplicationInitialized Then
            Return
        End If

        ' Create the frame but don't set it as RootVisual yet; this allows the splash
        ' screen to remain active until the application is ready to render.
        RootFrame = New PhoneApplicationFrame()
        ' The frame becomes RootVisual only after its first navigation, which keeps the splash
        ' screen up until the first page can render.
        AddHandler RootFrame.Navigated, AddressOf CompleteInitializePhoneApplication

        ' Handle navigation failures
        AddHandler RootFrame.NavigationFailed, AddressOf RootFrame_NavigationFailed

        phoneApplicationInitialized = True
    End Sub

    ' Do not add any additional code to this method
    Private Sub CompleteInitializePhoneApplication(ByVal sender As Object, ByVal e As NavigationEventArgs)
        ' Set the root visual to allow the application to render
        If RootVisual IsNot RootFrame Then
            ' This is assigned once. The handler then detaches itself, so later navigations leave
            ' RootVisual unchanged.
            RootVisual = RootFrame
        End If

        ' Remove this handler since it is no longer needed
        RemoveHandler RootFrame.Navigated, AddressOf CompleteInitializePhoneApplication
    End Sub

#End Region
End Class
