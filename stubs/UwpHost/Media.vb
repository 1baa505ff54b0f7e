' Stand-in of the small UWP types that the apps' pages and starts use: colours, brushes, images,
' event arguments of input, navigation and launch.
Imports Windows.UI

Namespace Windows.UI
    Public Structure Color
        Public A As Byte
        Public R As Byte
        Public G As Byte
        Public B As Byte

        Public Overrides Function ToString() As String
            Return $"#{A:X2}{R:X2}{G:X2}{B:X2}"
        End Function
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property ForestGreen As New Color With {.A = 255, .R = 34, .G = 139, .B = 34}
    End Class
End Namespace

Namespace Windows.UI.Xaml.Media
    Public Enum Stretch
        None
        Fill
        Uniform
        UniformToFill
    End Enum

    Public Class Brush
        Public Property Opacity As Double = 1
    End Class

    Public Class SolidColorBrush
        Inherits Brush

        Public Property Color As Color

        Public Sub New(color As Color)
            Me.Color = color
        End Sub

        Public Overrides Function ToString() As String
            Return Color.ToString()
        End Function
    End Class

    Public Class ImageSource
    End Class
End Namespace

Namespace Windows.UI.Xaml.Media.Imaging
    ''' <summary>Nothing is downloaded: the text host shows the image by its address.</summary>
    Public Class BitmapImage
        Inherits ImageSource

        Public Property UriSource As Uri

        Public Overrides Function ToString() As String
            Return UriSource?.ToString()
        End Function
    End Class
End Namespace

Namespace Windows.UI.Xaml.Input
    Public Class TappedRoutedEventArgs
        Inherits RoutedEventArgs
    End Class
End Namespace

Namespace Windows.UI.Xaml.Navigation
    ''' <summary>
    ''' This carries no Parameter, unlike UWP, so a page's OnNavigatedTo cannot read what Navigate
    ''' was given.
    ''' </summary>
    Public Class NavigationEventArgs
    End Class
End Namespace

Namespace Windows.ApplicationModel.Activation
    Public Class LaunchActivatedEventArgs
        Public Property Arguments As String = ""
    End Class
End Namespace
