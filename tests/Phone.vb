Imports System.IO
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports SkiaSharp

''' <summary>
''' Runs the emulator in this process against the photo server replacement, on pictures made at run time,
''' with http_proxy pointing at the server and HOME at a folder of the tests' own.
''' </summary>
Public Module Phone
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "wallpaper-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly SavedPictures As String = Path.Combine(Folder, "home", "Pictures", "Saved Pictures")
    Private ReadOnly Server As New Lazy(Of Integer)(AddressOf StartServer)

    Private Function StartServer() As Integer
        Dim shade = 0
        For Each file In {"11/101.jpg", "11/102.png", "11/103.jpg", "11/104.jpg", "11/105.jpg", "12/201.jpg"}
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, file)))
            Using picture As New SKBitmap(300 + shade, 200), stream = System.IO.File.Create(Path.Combine(Folder, file))
                picture.Erase(New SKColor(CByte(shade), 90, 160))
                picture.Encode(stream, If(file.EndsWith(".png"), SKEncodedImageFormat.Png, SKEncodedImageFormat.Jpeg), 90)
            End Using
            shade += 40
        Next
        Dim free As New TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        PhotoServer.Start(Folder, port)
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port)
        Environment.SetEnvironmentVariable("HOME", Path.Combine(Folder, "home"))
        Return port
    End Function

    ''' <summary>Starts the server once; what the phone and the server print from now on goes to the writer returned.</summary>
    Public Function Capture() As StringWriter
        Dim port = Server.Value
        Dim screen As New StringWriter()
        Console.SetOut(screen)
        Return screen
    End Function

    ''' <summary>Starts and launches the app, its output captured.</summary>
    Public Function Launch() As StringWriter
        Dim screen = Capture()
        Emulator.Start()
        Emulator.Launch()
        Return screen
    End Function

    ''' <summary>Launches the app, carries out the commands and returns all that was printed.</summary>
    Public Function Run(ParamArray commands As String()) As String
        Dim screen = Launch()
        For Each line In commands
            If Not Emulator.Command(line) Then Exit For
        Next
        Return screen.ToString()
    End Function

    ''' <summary>The files in Saved Pictures now.</summary>
    Public Function SavedFiles() As String()
        Return Directory.GetFiles(Directory.CreateDirectory(SavedPictures).FullName)
    End Function

    ''' <summary>The screen printed last.</summary>
    Public Function LastScreen(output As String) As String
        Return Regex.Split(output, "(?m)^(?=page )").Last()
    End Function
End Module
