' A stand-in of the phone's platform (System.Windows of Silverlight for Windows Phone 7.1): the application,
' its XAML loading, its one UI thread, message boxes and the elements that the pages build on.
Imports System.Windows.Input
Imports System.Windows.Interop

Namespace System.Windows

    Public Class Application
        Private Shared ReadOnly XamlNamespace As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"

        Public Shared Property Current As Application
        Public ReadOnly Property ApplicationLifetimeObjects As New List(Of Object)
        Public ReadOnly Property Host As New SilverlightHost
        Public Property RootVisual As FrameworkElement
        Public Event UnhandledException As EventHandler(Of ApplicationUnhandledExceptionEventArgs)

        Shared Sub New()
            WebRequest.RegisterPrefix("http://", New BufferedHttp())
        End Sub

        Public Sub New()
            Current = Me
        End Sub

        ''' <summary>As on the phone, a download arrives whole, so that its stream can be read again.</summary>
        Private Class BufferedHttp
            Implements IWebRequestCreate

            Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
                Dim request = WebRequest.CreateHttp(uri)
                request.AllowReadStreamBuffering = True
                Return request
            End Function
        End Class

        Friend Sub OnUnhandledException(e As ApplicationUnhandledExceptionEventArgs)
            RaiseEvent UnhandledException(Me, e)
        End Sub

        ''' <summary>Reads "/Assembly;component/File.xaml" onto the component: elements become objects, attributes
        ''' set properties or join events to the component's methods, and x:Name'd objects are what FindName returns.</summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Dim parts = resourceLocator.OriginalString.TrimStart("/"c).Split(";component/")
            Using stream = Assembly.Load(parts(0)).GetManifestResourceStream(parts(1))
                Fill(component, XElement.Load(stream), component)
            End Using
        End Sub

        Friend Shared Function XamlClass(xaml As Stream) As String
            Return XElement.Load(xaml).Attribute(XamlNamespace + "Class").Value
        End Function

        Private Shared Sub Fill(target As Object, element As XElement, component As Object)
            For Each attribute In element.Attributes()
                If attribute.Name = XamlNamespace + "Name" Then
                    CType(component, FrameworkElement).Names(attribute.Value) = target
                    target.GetType().GetProperty("Name")?.SetValue(target, attribute.Value)
                ElseIf attribute.Name.Namespace = XNamespace.None AndAlso Not attribute.IsNamespaceDeclaration Then
                    Dim handler = target.GetType().GetEvent(attribute.Name.LocalName)
                    Dim member = target.GetType().GetProperty(attribute.Name.LocalName)
                    If handler IsNot Nothing Then
                        handler.AddEventHandler(target, [Delegate].CreateDelegate(handler.EventHandlerType, component, attribute.Value))
                    ElseIf member.PropertyType.IsEnum Then
                        member.SetValue(target, [Enum].Parse(member.PropertyType, attribute.Value))
                    Else
                        ' Values are set only by enum parsing or Convert.ChangeType, so a
                        ' Thickness attribute such as Margin throws here, where Silverlight's XAML
                        ' parser converts it, and markup extensions stay literal text.
                        member.SetValue(target, Convert.ChangeType(attribute.Value, member.PropertyType, Globalization.CultureInfo.InvariantCulture))
                    End If
                End If
            Next
            For Each child In element.Elements()
                Dim dot = child.Name.LocalName.IndexOf("."c)
                If dot > 0 Then
                    Dim member = target.GetType().GetProperty(child.Name.LocalName.Substring(dot + 1))
                    For Each item In child.Elements()
                        If TypeOf member.GetValue(target) Is IList Then member.GetValue(target).Add(Create(item, component)) Else member.SetValue(target, Create(item, component))
                    Next
                ElseIf TypeOf target Is Controls.Panel Then
                    target.Children.Add(Create(child, component))
                ElseIf TypeOf target Is Microsoft.Phone.Shell.ApplicationBar Then
                    target.Buttons.Add(Create(child, component))
                Else
                    target.Content = Create(child, component)
                End If
            Next
        End Sub

        Private Shared Function Create(element As XElement, component As Object) As Object
            ' Types are picked by class name alone among this stub assembly's exported types,
            ' ignoring the XML namespace that real XAML resolves; a class name the stub lacks
            ' makes First throw.
            Dim created = Activator.CreateInstance(GetType(Application).Assembly.GetExportedTypes().First(Function(t) t.Name = element.Name.LocalName))
            Fill(created, element, component)
            Return created
        End Function
    End Class

    Public Class ApplicationUnhandledExceptionEventArgs
        Inherits EventArgs
        Public Property ExceptionObject As Exception
        Public Property Handled As Boolean
    End Class

    ''' <summary>The phone's one UI thread: app code, XAML events and the completed events of web requests all run
    ''' here. Pending counts the web requests still out and the work queued, so that the phone can wait until all is done.</summary>
    Public Class PhoneThread
        Inherits SynchronizationContext
        Private ReadOnly queue As New BlockingCollection(Of Action)
        Private pending As Integer

        ''' <summary>The exception that nothing handled, which closed the app.</summary>
        Public Property Crash As Exception

        Public Sub New()
            Dim thread As New Thread(AddressOf Pump) With {.IsBackground = True}
            thread.Start()
        End Sub

        Private Sub Pump()
            SetSynchronizationContext(Me)
            For Each work In queue.GetConsumingEnumerable()
                Try
                    work()
                Catch ex As Exception
                    Dim e As New ApplicationUnhandledExceptionEventArgs With {.ExceptionObject = ex}
                    Application.Current?.OnUnhandledException(e)
                    ' An unhandled exception only sets Crash and the thread goes on taking work,
                    ' while on the phone it ends the app.
                    If Not e.Handled Then Crash = ex
                Finally
                    Interlocked.Decrement(pending)
                End Try
            Next
        End Sub

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            Interlocked.Increment(pending)
            queue.Add(Sub() d(state))
        End Sub

        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            Dim done As New ManualResetEventSlim()
            Post(Sub(s)
                     Try
                         d(s)
                     Finally
                         done.Set()
                     End Try
                 End Sub, state)
            done.Wait()
        End Sub

        Public Overrides Sub OperationStarted()
            Interlocked.Increment(pending)
        End Sub

        Public Overrides Sub OperationCompleted()
            Interlocked.Decrement(pending)
        End Sub

        ''' <summary>Runs the action on the UI thread and returns once no web request is outstanding.</summary>
        Public Sub Run(action As Action)
            Send(Sub(s) action(), Nothing)
            Do While Volatile.Read(pending) > 0
                Thread.Sleep(10)
            Loop
        End Sub
    End Class

    Public NotInheritable Class MessageBox
        Public Shared Sub Show(messageBoxText As String, Optional caption As String = Nothing, Optional button As MessageBoxButton = MessageBoxButton.OK)
            ' Prints the text and returns at once, while Silverlight's MessageBox.Show waits for
            ' the user and returns a MessageBoxResult.
            Console.WriteLine("message box: " & If(caption Is Nothing, "", caption & ": ") & messageBoxText)
        End Sub
    End Class

    Public Enum MessageBoxButton
        OK
        OKCancel
    End Enum

    Public Class RoutedEventArgs
        Inherits EventArgs
    End Class

    Public Enum HorizontalAlignment
        Left
        Center
        Right
        Stretch
    End Enum

    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum

    Public Structure Thickness
        Public Left, Top, Right, Bottom As Double

        Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
            Me.Left = left
            Me.Top = top
            Me.Right = right
            Me.Bottom = bottom
        End Sub
    End Structure

    Public Class FrameworkElement
        Friend ReadOnly Names As New Dictionary(Of String, Object)
        Public Property Name As String
        Public Property Width As Double
        Public Property Height As Double
        Public Property Margin As Thickness
        Public Property HorizontalAlignment As HorizontalAlignment
        Public Property VerticalAlignment As VerticalAlignment
        Public Event MouseLeftButtonDown As EventHandler(Of MouseButtonEventArgs)

        Public Function FindName(name As String) As Object
            ' Only names that LoadComponent registered on this element as the loaded component are
            ' found; Silverlight searches the element's XAML namescope.
            Return Names.GetValueOrDefault(name)
        End Function

        ''' <summary>A finger touching the element.</summary>
        Public Sub Touch()
            RaiseEvent MouseLeftButtonDown(Me, New MouseButtonEventArgs())
        End Sub
    End Class
End Namespace

Namespace System.Windows.Interop
    ''' <summary>The phone's screen: 480 by 800.</summary>
    Public Class SilverlightHost
        Public ReadOnly Property Content As New Content
        Public ReadOnly Property Settings As New Settings
    End Class

    Public Class Content
        Public ReadOnly Property ActualWidth As Double = 480
        Public ReadOnly Property ActualHeight As Double = 800
    End Class

    Public Class Settings
        Public Property EnableFrameRateCounter As Boolean
    End Class
End Namespace
