' Stand-in of the UWP XAML framework (Windows.UI.Xaml): only what the apps' pages and starts call.
Imports System.Globalization
Imports System.Threading
Imports Windows.ApplicationModel.Activation
Imports Windows.UI.Xaml.Controls

Namespace Windows.UI.Xaml

    Public Enum Visibility
        Visible
        Collapsed
    End Enum

    Public Class RoutedEventArgs
    End Class

    Public Class UIElement
        Public Property Visibility As Visibility
    End Class

    Public Class FrameworkElement
        Inherits UIElement

        Public Property Name As String
        Public Property Tag As Object
        Public Event Loaded(sender As Object, e As RoutedEventArgs)

        ''' <summary>The named elements of the page this element is the root of, in XAML order.</summary>
        Friend ReadOnly NamedElements As New List(Of FrameworkElement)

        Public Function FindName(name As String) As Object
            Return NamedElements.Find(Function(element) element.Name = name)
        End Function

        Friend Sub RaiseLoaded()
            RaiseEvent Loaded(Me, New RoutedEventArgs())
        End Sub

        ''' <summary>The element's own properties as the text host prints them after Visibility.</summary>
        Friend Overridable Function Shown() As String
            Return ""
        End Function
    End Class

    ''' <summary>Ticks on the UI thread that started it, once every Interval.</summary>
    Public Class DispatcherTimer
        Private timer As Timer

        Public Property Interval As TimeSpan
        Public Event Tick As EventHandler(Of Object)

        Public Sub Start()
            [Stop]()
            Dim ui = SynchronizationContext.Current
            Dim started As Timer = Nothing
            started = New Timer(Sub() ui.Post(Sub() OnTick(started), Nothing), Nothing, Interval, Interval)
            timer = started
        End Sub

        Public Sub [Stop]()
            timer?.Dispose()
            timer = Nothing
        End Sub

        Private Sub OnTick(started As Timer)
            ' A tick posted before Stop is dropped.
            If timer Is started Then RaiseEvent Tick(Me, Nothing)
        End Sub
    End Class

    Public NotInheritable Class Window
        Public Shared Property Current As Window
        Public Property Content As UIElement

        ''' <summary>Shows the window: its page is loaded once the running handler has returned.</summary>
        Public Sub Activate()
            Dim page As FrameworkElement = DirectCast(Content, Frame).Content
            SynchronizationContext.Current.Post(Sub() page.RaiseLoaded(), Nothing)
        End Sub
    End Class

    Public Class ApplicationInitializationCallbackParams
    End Class

    Public Delegate Sub ApplicationInitializationCallback(p As ApplicationInitializationCallbackParams)

    Public Class Application
        Private Shared current As Application

        Public Sub New()
            current = Me
        End Sub

        Protected Overridable Sub OnLaunched(args As LaunchActivatedEventArgs)
        End Sub

        ''' <summary>Creates the app on the text host's UI thread, launches it and runs the host until input ends.</summary>
        Public Shared Sub Start(callback As ApplicationInitializationCallback)
            TextHost.Run(Sub()
                             Window.Current = New Window()
                             callback(New ApplicationInitializationCallbackParams())
                             current.OnLaunched(New LaunchActivatedEventArgs())
                         End Sub)
        End Sub

        ''' <summary>Builds the component from the XAML file that the app embeds under the locator's file name.</summary>
        Public Shared Sub LoadComponent(component As Object, resourceLocator As Uri)
            Using stream = component.GetType().Assembly.GetManifestResourceStream(resourceLocator.AbsolutePath.TrimStart("/"c))
                Build(XElement.Load(stream), component, component)
            End Using
        End Sub

        ''' <summary>
        ''' Gives the element the x:Name and those attributes of its XAML element that its stand-in type
        ''' has as a plain property, and builds its child elements; other attributes are ignored.
        ''' </summary>
        Private Shared Sub Build(xaml As XElement, element As FrameworkElement, root As FrameworkElement)
            For Each attribute In xaml.Attributes()
                If attribute.Name = XName.Get("Name", "http://schemas.microsoft.com/winfx/2006/xaml") Then
                    element.Name = attribute.Value
                    root.NamedElements.Add(element)
                    Continue For
                End If
                Dim target = element.GetType().GetProperty(attribute.Name.LocalName)
                If attribute.Name.Namespace <> XNamespace.None OrElse target Is Nothing OrElse Not target.CanWrite Then Continue For
                Dim type = If(target.PropertyType Is GetType(Object), GetType(String), target.PropertyType)
                If type.IsEnum Then
                    target.SetValue(element, [Enum].Parse(type, attribute.Value))
                ElseIf type.IsPrimitive OrElse type Is GetType(String) Then
                    target.SetValue(element, Convert.ChangeType(attribute.Value, type, CultureInfo.InvariantCulture))
                End If
            Next
            For Each child In xaml.Elements()
                Dim childElement As FrameworkElement = Activator.CreateInstance(GetType(Page).Assembly.GetType("Windows.UI.Xaml.Controls." & child.Name.LocalName, True))
                Build(child, childElement, root)
                If TypeOf element Is Panel Then
                    DirectCast(element, Panel).Children.Add(childElement)
                Else
                    DirectCast(element, Page).Content = childElement
                End If
            Next
        End Sub
    End Class

End Namespace
