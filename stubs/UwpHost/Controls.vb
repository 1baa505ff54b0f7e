' Stand-in of the UWP XAML controls (Windows.UI.Xaml.Controls and .Primitives): only what the apps' pages call.
Imports Windows.UI.Xaml.Controls.Primitives
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Xaml.Navigation

Namespace Windows.UI.Xaml.Controls

    Public Class Page
        Inherits FrameworkElement

        Public Property Content As UIElement

        Protected Overridable Sub OnNavigatedTo(e As NavigationEventArgs)
        End Sub

        Friend Sub NavigatedTo(e As NavigationEventArgs)
            OnNavigatedTo(e)
        End Sub
    End Class

    Public Class Frame
        Inherits FrameworkElement

        Public Property Content As Object

        Public Function Navigate(sourcePageType As Type, parameter As Object) As Boolean
            ' The parameter is ignored, the page gets empty NavigationEventArgs, and True is
            ' returned every time, while UWP passes the parameter on to the page as e.Parameter.
            Dim page As Page = Activator.CreateInstance(sourcePageType)
            Content = page
            page.NavigatedTo(New NavigationEventArgs())
            Return True
        End Function
    End Class

    Public Class Panel
        Inherits FrameworkElement

        Public ReadOnly Property Children As New List(Of UIElement)
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class Canvas
        Inherits Panel
    End Class

    Public Class Button
        Inherits FrameworkElement

        Public Property Content As Object
        ''' <summary>
        ''' This stays Nothing until the page sets it, so Shown prints no Background, while a UWP
        ''' Button gets a brush from its default style.
        ''' </summary>
        Public Property Background As Brush
        Public Event Click(sender As Object, e As RoutedEventArgs)

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, New RoutedEventArgs())
        End Sub

        Friend Overrides Function Shown() As String
            Return "Content=" & TextHost.Text(Content) &
                If(Background Is Nothing, "", "  Background=" & Background.ToString() & "  Opacity=" & TextHost.Text(Background.Opacity))
        End Function
    End Class

    Public Class TextBlock
        Inherits FrameworkElement

        Public Property Text As String = ""

        Friend Overrides Function Shown() As String
            Return "Text=" & Text
        End Function
    End Class

    Public Class ToggleSwitch
        Inherits FrameworkElement

        Public Property IsOn As Boolean

        Friend Overrides Function Shown() As String
            Return "IsOn=" & IsOn
        End Function
    End Class

    Public Class Image
        Inherits FrameworkElement

        Public Property Source As ImageSource
        Public Property Stretch As Stretch = Stretch.Uniform

        Friend Overrides Function Shown() As String
            Return "Source=" & TextHost.Text(Source)
        End Function
    End Class

    Public Class Slider
        Inherits RangeBase
    End Class

    Public Class ComboBox
        Inherits Selector
    End Class

    Public Class ListBox
        Inherits Selector

        Public Event Tapped(sender As Object, e As TappedRoutedEventArgs)

        ''' <summary>There is nothing to scroll on the text host's screen.</summary>
        Public Sub ScrollIntoView(item As Object)
        End Sub

        ''' <summary>The user's tap on an item: it is selected, then Tapped is raised.</summary>
        Friend Sub Tap(index As Integer)
            SelectedIndex = index
            RaiseEvent Tapped(Me, New TappedRoutedEventArgs())
        End Sub
    End Class

    ''' <summary>A selector's items; clearing them drops the selection to -1.</summary>
    Public NotInheritable Class ItemCollection
        Inherits ObjectModel.Collection(Of Object)

        Private ReadOnly owner As Selector

        Friend Sub New(owner As Selector)
            Me.owner = owner
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            owner.SelectedIndex = -1
        End Sub
    End Class

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
    End Class

End Namespace

Namespace Windows.UI.Xaml.Controls.Primitives

    ''' <summary>Value stays within Minimum..Maximum, and ValueChanged is raised only when it really changes.</summary>
    Public Class RangeBase
        Inherits FrameworkElement

        Private lowest As Double
        Private highest As Double = 100
        Private current As Double

        Public Event ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs)

        Public Property Minimum As Double
            Get
                Return lowest
            End Get
            Set(newMinimum As Double)
                lowest = newMinimum
                highest = Math.Max(highest, lowest)
                Value = current
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return highest
            End Get
            Set(newMaximum As Double)
                highest = Math.Max(newMaximum, lowest)
                Value = current
            End Set
        End Property

        Public Property Value As Double
            Get
                Return current
            End Get
            Set(newValue As Double)
                newValue = Math.Min(Math.Max(newValue, lowest), highest)
                If newValue <> current Then
                    current = newValue
                    RaiseEvent ValueChanged(Me, New RangeBaseValueChangedEventArgs())
                End If
            End Set
        End Property

        Friend Overrides Function Shown() As String
            Return "Minimum=" & TextHost.Text(Minimum) & "  Maximum=" & TextHost.Text(Maximum) & "  Value=" & TextHost.Text(Value)
        End Function
    End Class

    Public Class RangeBaseValueChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    ''' <summary>SelectedIndex is -1 when nothing is selected; SelectionChanged is raised when it changes.</summary>
    Public Class Selector
        Inherits FrameworkElement

        Private index As Integer = -1

        Public ReadOnly Property Items As New ItemCollection(Me)
        Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)

        Public Property SelectedIndex As Integer
            Get
                Return index
            End Get
            Set(newIndex As Integer)
                If newIndex < -1 OrElse newIndex >= Items.Count Then Throw New ArgumentOutOfRangeException(NameOf(SelectedIndex))
                If newIndex <> index Then
                    index = newIndex
                    RaiseEvent SelectionChanged(Me, New SelectionChangedEventArgs())
                End If
            End Set
        End Property

        Public ReadOnly Property SelectedItem As Object
            Get
                Return If(index < 0, Nothing, Items(index))
            End Get
        End Property

        Public ReadOnly Property SelectedValue As Object
            Get
                ' This is always the selected item, while UWP's Selector would apply
                ' SelectedValuePath, which this stub does not have.
                Return SelectedItem
            End Get
        End Property

        Friend Overrides Function Shown() As String
            Return "Items=[" & String.Join(", ", Items.Select(AddressOf TextHost.Text)) & "]  SelectedIndex=" & index & "  SelectedValue=" & TextHost.Text(SelectedValue)
        End Function
    End Class

End Namespace
