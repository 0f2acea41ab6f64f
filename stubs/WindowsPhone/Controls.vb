' A stand-in of the phone's platform: the controls, input, imaging and media library that the pages use.
' Pictures are decoded, scaled and encoded with SkiaSharp.
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Namespace System.Windows.Controls
    Public Class Panel
        Inherits FrameworkElement
        Public ReadOnly Property Children As New List(Of FrameworkElement)
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class StackPanel
        Inherits Panel
        Public Property Orientation As Orientation
    End Class

    Public Enum Orientation
        Vertical
        Horizontal
    End Enum

    Public Class UserControl
        Inherits FrameworkElement
        Public Property Content As FrameworkElement
    End Class

    ''' <summary>An image whose Source is a BitmapImage with a URI downloads it, decodes it and raises ImageOpened.</summary>
    Public Class Image
        Inherits FrameworkElement
        Private _source As ImageSource
        Public Property Stretch As Stretch
        Public Event ImageOpened As EventHandler(Of RoutedEventArgs)

        Public Property Source As ImageSource
            Get
                Return _source
            End Get
            Set(value As ImageSource)
                _source = value
                Dim bitmap = TryCast(value, BitmapImage)
                If bitmap?.UriSource Is Nothing Then Return
                Dim client As New WebClient()
                AddHandler client.OpenReadCompleted, Sub(sender, e)
                                                         If e.Error IsNot Nothing Then Return
                                                         ' A failed download raises nothing, and a stream
                                                         ' SkiaSharp cannot decode leaves Bitmap as Nothing
                                                         ' yet still raises ImageOpened; Silverlight's Image
                                                         ' raises ImageFailed in both cases.
                                                         bitmap.SetSource(e.Result)
                                                         RaiseEvent ImageOpened(Me, New RoutedEventArgs())
                                                     End Sub
                client.OpenReadAsync(bitmap.UriSource)
            End Set
        End Property
    End Class
End Namespace

Namespace System.Windows.Input
    Public Class MouseButtonEventArgs
        Inherits RoutedEventArgs
    End Class
End Namespace

Namespace System.Windows.Media
    Public MustInherit Class ImageSource
    End Class

    Public Enum Stretch
        None
        Fill
        Uniform
        UniformToFill
    End Enum
End Namespace

Namespace System.Windows.Media.Imaging
    Public Class BitmapSource
        Inherits ImageSource
        Friend Bitmap As SKBitmap

        Public ReadOnly Property PixelWidth As Integer
            Get
                Return If(Bitmap?.Width, 0)
            End Get
        End Property

        Public ReadOnly Property PixelHeight As Integer
            Get
                Return If(Bitmap?.Height, 0)
            End Get
        End Property

        ''' <summary>Decodes the picture in the stream, read from where the stream stands.</summary>
        Public Sub SetSource(streamSource As Stream)
            Bitmap = SKBitmap.Decode(New SKManagedStream(streamSource, False))
        End Sub
    End Class

    Public Class BitmapImage
        Inherits BitmapSource
        Public Property UriSource As Uri
        Public Property CreateOptions As BitmapCreateOptions

        Public Sub New()
        End Sub

        Public Sub New(uriSource As Uri)
            Me.UriSource = uriSource
        End Sub
    End Class

    Public Enum BitmapCreateOptions
        None
        DelayCreation
    End Enum

    Public Class WriteableBitmap
        Inherits BitmapSource

        Public Sub New(source As BitmapSource)
            Bitmap = source.Bitmap.Copy()
        End Sub

        Public Sub SaveJpeg(targetStream As Stream, targetWidth As Integer, targetHeight As Integer, orientation As Integer, quality As Integer)
            Using scaled = Bitmap.Resize(New SKImageInfo(targetWidth, targetHeight), SKSamplingOptions.Default)
                scaled.Encode(targetStream, SKEncodedImageFormat.Jpeg, quality)
            End Using
        End Sub
    End Class
End Namespace

Namespace Microsoft.Xna.Framework.Media
    ''' <summary>The device's pictures: Saved Pictures is the folder "Saved Pictures" in the user's Pictures folder.</summary>
    Public Class MediaLibrary
        Friend Shared ReadOnly Property SavedPictures As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures, Environment.SpecialFolderOption.Create), "Saved Pictures")
            End Get
        End Property

        Public Function SavePicture(name As String, source As Stream) As Picture
            Dim folder = Directory.CreateDirectory(SavedPictures)
            Using file = IO.File.Create(Path.Combine(folder.FullName, name))
                source.CopyTo(file)
            End Using
            Return New Picture With {.Name = name}
        End Function
    End Class

    Public Class Picture
        Public Property Name As String
    End Class
End Namespace
