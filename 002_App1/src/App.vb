' The app's start, as the UWP template and the XAML compiler make it: Main hands App to
' Application.Start, and OnLaunched shows MainPage in the window.
NotInheritable Class App
    Inherits Application

    Protected Overrides Sub OnLaunched(e As LaunchActivatedEventArgs)
        Dim rootFrame As New Frame()
        Window.Current.Content = rootFrame
        rootFrame.Navigate(GetType(MainPage), e.Arguments)
        Window.Current.Activate()
    End Sub

    Shared Sub Main(args As String())
        Application.Start(Function(p) New App())
    End Sub
End Class
