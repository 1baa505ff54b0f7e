' Stand-in of the UWP host: a screen in text. Its one UI thread runs a single-threaded dispatcher as
' the SynchronizationContext; it prints the page, then reads the user's commands from standard input.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Threading
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Controls.Primitives

Namespace Windows.UI.Xaml

    Friend NotInheritable Class TextHost
        Inherits SynchronizationContext

        Private ReadOnly queue As New BlockingCollection(Of Action)
        ''' <summary>Async handlers (Async Sub) started on this thread and not yet finished.</summary>
        Private running As Integer

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            queue.Add(Sub() d(state))
        End Sub

        Public Overrides Sub OperationStarted()
            Interlocked.Increment(running)
        End Sub

        Public Overrides Sub OperationCompleted()
            Interlocked.Decrement(running)
        End Sub

        Friend Shared Function Text(value As Object) As String
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Launches the app on this thread, then acts on each line of input as the user.</summary>
        Friend Shared Sub Run(launch As Action)
            Dim previous = Current
            Dim host As New TextHost()
            SetSynchronizationContext(host)
            Try
                host.queue.Add(launch)
                host.Pump(0)
                host.Print()
                Dim line = Console.ReadLine()
                Do While line IsNot Nothing
                    Console.WriteLine("> " & line)
                    Try
                        Dim words = line.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
                        If words(0) = "wait" Then
                            host.Pump(Double.Parse(words(1), CultureInfo.InvariantCulture))
                        Else
                            host.queue.Add(host.Read(words))
                            host.Pump(0)
                        End If
                        host.Print()
                    Catch ex As Exception
                        Console.WriteLine("cannot read '" & line & "': " & ex.Message)
                    End Try
                    line = Console.ReadLine()
                Loop
            Finally
                SetSynchronizationContext(previous)
            End Try
        End Sub

        Private ReadOnly Property Page As FrameworkElement
            Get
                Return DirectCast(Window.Current.Content, Frame).Content
            End Get
        End Property

        ''' <summary>The user's action that a command names: click, select, tap, slide or toggle an element.</summary>
        Private Function Read(words As String()) As Action
            Dim element = Page.FindName(words(1))
            If element Is Nothing Then Throw New ArgumentException("the page has no element " & words(1))
            Select Case words(0)
                Case "click"
                    Dim button As Button = element
                    Return AddressOf button.RaiseClick
                Case "select"
                    Dim list As Selector = element
                    Dim index = Integer.Parse(words(2))
                    Return Sub() list.SelectedIndex = index
                Case "tap"
                    Dim list As ListBox = element
                    Dim index = Integer.Parse(words(2))
                    Return Sub() list.Tap(index)
                Case "slide"
                    Dim slider As RangeBase = element
                    Dim value = Double.Parse(words(2), CultureInfo.InvariantCulture)
                    Return Sub() slider.Value = value
                Case "toggle"
                    Dim switch As ToggleSwitch = element
                    Return Sub() switch.IsOn = Not switch.IsOn
            End Select
            Throw New ArgumentException("no such command")
        End Function

        ''' <summary>Runs posted work until the seconds have passed and every async handler has finished.</summary>
        Private Sub Pump(seconds As Double)
            Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
            Do
                Dim left = deadline - DateTime.UtcNow
                If left <= TimeSpan.Zero AndAlso Volatile.Read(running) = 0 AndAlso queue.Count = 0 Then Exit Do
                Dim work As Action = Nothing
                If queue.TryTake(work, If(left > TimeSpan.Zero, left, TimeSpan.FromMilliseconds(20))) Then
                    Try
                        work()
                    Catch ex As Exception
                        Console.WriteLine("error: " & ex.Message)
                    End Try
                End If
            Loop
        End Sub

        ''' <summary>One line per named element: its name, Visibility and its own properties.</summary>
        Private Sub Print()
            For Each element In Page.NamedElements
                Dim shown = element.Shown()
                Console.WriteLine(element.Name & ": Visibility=" & element.Visibility.ToString() & If(shown = "", "", "  " & shown))
            Next
        End Sub
    End Class

End Namespace
