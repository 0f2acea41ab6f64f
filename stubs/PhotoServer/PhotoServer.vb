' A small working replacement of the photo server that the app asks at photo-server.example. It serves the
' pictures in FOLDER/<category>/<id>.jpg or .png and prints each request that it answers:
'   GET /category/<n>/?limit=<k>        <photos limit="k"><photo id="101"/>...</photos>, the first k ids
'   GET /thumbnail/<id>/<w>/<h>/        the picture scaled to w by h, as JPEG
'   GET /detail/<id>/<w>/<h>/           the same
'   GET /getnext/<id>                   the id that follows in its category, after the last the first
' and 404 for an unknown category or id. Usage: PhotoServer FOLDER PORT
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports SkiaSharp

Public Module PhotoServer
    Sub Main(args As String())
        Start(args(0), Integer.Parse(args(1)))
        Console.WriteLine($"serving {args(0)} on port {args(1)}")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on the port, for any host name, so that requests in proxy form reach it.</summary>
    Public Function Start(folder As String, port As Integer) As HttpListener
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://+:{port}/")
        listener.Start()
        Task.Run(Sub()
                     Do
                         Dim context = listener.GetContext()
                         Task.Run(Sub() Answer(folder, context))
                     Loop
                 End Sub)
        Return listener
    End Function

    ''' <summary>The ids of a category's pictures, in ascending order.</summary>
    Private Function Ids(category As String) As List(Of String)
        Return Directory.GetFiles(category).Select(AddressOf Path.GetFileName).Where(Function(f) Regex.IsMatch(f, "^\d+\.(jpg|png)$")).
            Select(AddressOf Path.GetFileNameWithoutExtension).OrderBy(Function(id) Decimal.Parse(id)).ToList()
    End Function

    Private Sub Answer(folder As String, context As HttpListenerContext)
        Dim parts = context.Request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim category = Directory.GetDirectories(folder).FirstOrDefault(Function(d) If(parts(0) = "category", Path.GetFileName(d) = parts.ElementAtOrDefault(1), Ids(d).Contains(parts.ElementAtOrDefault(1))))
        Dim body As Byte() = Nothing
        If category IsNot Nothing Then
            Dim list = Ids(category)
            Select Case parts(0) & "/" & parts.Length
                Case "category/2"
                    Dim limit = context.Request.QueryString("limit")
                    body = Encoding.UTF8.GetBytes($"<photos limit=""{limit}"">" & String.Concat(list.Take(CInt(Val(limit))).Select(Function(id) $"<photo id=""{id}""/>")) & "</photos>")
                Case "thumbnail/4", "detail/4"
                    Using picture = SKBitmap.Decode(Directory.GetFiles(category, parts(1) & ".*").First()),
                          scaled = picture.Resize(New SKImageInfo(Integer.Parse(parts(2)), Integer.Parse(parts(3))), SKSamplingOptions.Default),
                          jpeg = scaled.Encode(SKEncodedImageFormat.Jpeg, 90)
                        body = jpeg.ToArray()
                    End Using
                Case "getnext/2"
                    body = Encoding.UTF8.GetBytes(list((list.IndexOf(parts(1)) + 1) Mod list.Count))
            End Select
        End If
        context.Response.StatusCode = If(body Is Nothing, 404, 200)
        Console.WriteLine($"{context.Request.HttpMethod} {context.Request.Url.PathAndQuery} {context.Response.StatusCode}")
        context.Response.Close(If(body, {}), False)
    End Sub
End Module
