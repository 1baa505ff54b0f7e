' Stand-in of the camera, a device: its Wi-Fi HTTP API (props, params, shoot, photos) on an
' HttpListener bound to 127.0.0.1. It answers from a state that starts from a JSON file and that
' requests change, and writes each request it serves (method, path, body) to its log.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports Newtonsoft.Json.Linq

Public NotInheritable Class CameraStandIn
    Implements IDisposable

    ''' <summary>One blank image (a 1x1 GIF) serves for every photo.</summary>
    Private Shared ReadOnly Placeholder As Byte() = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==")

    Private ReadOnly listener As New HttpListener()
    Private ReadOnly log As TextWriter
    ''' <summary>The properties as the pages read them: svList, sv, avList, av, tvList, tv, ...</summary>
    Private ReadOnly props As JObject
    ''' <summary>The photos: each dir has a name and a files array, the newest dir last.</summary>
    Private ReadOnly dirs As JArray
    Private closing As Boolean

    Public Sub New(port As Integer, stateFile As String, log As TextWriter)
        Dim state = JObject.Parse(File.ReadAllText(stateFile))
        props = state("props")
        dirs = state("dirs")
        Me.log = log
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim server As New Thread(AddressOf Serve) With {.IsBackground = True}
        server.Start()
    End Sub

    Private Sub Serve()
        Try
            Do
                Answer(listener.GetContext())
            Loop
        Catch ex As Exception When closing
        End Try
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim request = context.Request
        Dim body = New StreamReader(request.InputStream).ReadToEnd()
        log.WriteLine(request.HttpMethod & " " & request.Url.AbsolutePath & " " & body)
        Dim reply As JToken = Nothing
        Dim image As Byte() = Nothing
        Select Case request.HttpMethod & " " & request.Url.AbsolutePath
            Case "GET /v1/props/camera"
                reply = props
            Case "PUT /v1/params/camera"
                ' The value is taken as the app sends it, not URL-decoded: "+0.3" stays "+0.3".
                Dim pair = body.Split("="c, 2)
                props(pair(0)) = pair(1)
                reply = New JObject()
            Case "POST /v1/camera/shoot"
                Shoot()
                reply = New JObject()
            Case "GET /v1/photos/latest/info"
                Dim newest = dirs.LastOrDefault(Function(dir) dir("files").Any())
                If newest IsNot Nothing Then reply = New JObject From {{"dir", newest("name")}, {"file", newest("files").Last()}}
            Case "GET /v1/photos"
                reply = New JObject From {{"dirs", dirs}}
            Case Else
                Dim path = request.Url.AbsolutePath.Split("/"c)
                If request.HttpMethod = "GET" AndAlso path.Length = 5 AndAlso path(2) = "photos" AndAlso
                    dirs.Any(Function(dir) dir("name").ToString() = path(3) AndAlso dir("files").Any(Function(file) file.ToString() = path(4))) Then
                    image = Placeholder
                End If
        End Select
        If reply IsNot Nothing Then
            context.Response.ContentType = "application/json"
            image = Text.Encoding.UTF8.GetBytes(reply.ToString())
        ElseIf image Is Nothing Then
            context.Response.StatusCode = 404
        Else
            context.Response.ContentType = "image/gif"
        End If
        context.Response.Close(If(image, Array.Empty(Of Byte)()), False)
    End Sub

    ''' <summary>Adds a new photo file to the newest folder, making a folder when there is none.</summary>
    Private Sub Shoot()
        If dirs.Count = 0 Then dirs.Add(New JObject From {{"name", "100_0101"}, {"files", New JArray()}})
        Dim files As JArray = dirs.Last()("files")
        Dim number = dirs.Sum(Function(dir) dir("files").Count())
        Dim name As String
        Do
            number += 1
            name = $"IMG_{number:0000}.JPG"
        Loop While files.Any(Function(file) file.ToString() = name)
        files.Add(name)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closing = True
        listener.Close()
    End Sub
End Class

Module Program
    ''' <summary>dotnet run --project stubs/Camera -- PORT STATE.json</summary>
    Sub Main(args As String())
        Using camera As New CameraStandIn(CInt(args(0)), args(1), Console.Out)
            Console.WriteLine("camera stand-in on http://127.0.0.1:" & args(0) & "/")
            Thread.Sleep(Timeout.Infinite)
        End Using
    End Sub
End Module
