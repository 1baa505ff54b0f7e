' Test helper: starts an app through its own Main on the text host, as a user at its screen, with
' CAMERA_URL pointing at a loopback port where a camera stand-in may listen.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public NotInheritable Class Screen
    Public Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>A camera stand-in on the port, from the sample state unless another is given.</summary>
    Public Shared Function Camera(port As Integer, log As TextWriter, Optional state As String = Nothing) As CameraStandIn
        Dim file = Path.Combine(AppContext.BaseDirectory, "state.json")
        If state IsNot Nothing Then
            file = Path.GetTempFileName()
            IO.File.WriteAllText(file, state)
        End If
        Return New CameraStandIn(port, file, TextWriter.Synchronized(log))
    End Function

    ''' <summary>
    ''' Runs the app with the commands as its input; returns the pages it printed: the first at the
    ''' start, then one after each command.
    ''' </summary>
    Public Shared Function Run(app As Reflection.Assembly, port As Integer, ParamArray commands As String()) As String()
        Environment.SetEnvironmentVariable("CAMERA_URL", "http://127.0.0.1:" & port)
        Dim input = Console.In
        Dim output = Console.Out
        Dim printed As New StringWriter()
        Console.SetIn(New StringReader(String.Join(vbLf, commands)))
        Console.SetOut(printed)
        Try
            app.EntryPoint.Invoke(Nothing, {New String() {}})
        Finally
            Console.SetIn(input)
            Console.SetOut(output)
        End Try
        Return printed.ToString().Split(vbLf & "> ")
    End Function

    ''' <summary>The element's line on the page, without its name.</summary>
    Public Shared Function Line(page As String, name As String) As String
        Return page.Split(vbLf).First(Function(l) l.StartsWith(name & ": ")).Substring(name.Length + 2)
    End Function
End Class
