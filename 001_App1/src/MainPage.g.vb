' The part of MainPage that the XAML compiler generates from MainPage.xaml: a field for each x:Name,
' and InitializeComponent, which builds the page from the XAML that the app embeds.
Partial Class MainPage
    Friend WithEvents CMD_PARAM As Button
    Friend WithEvents CMD_PARAM_Copy As Button
    Friend WithEvents L_ISO As ComboBox
    Friend WithEvents L_AV As ComboBox
    Friend WithEvents L_TV As ComboBox
    Friend WithEvents S_ISO As Slider
    Friend WithEvents textBlock As TextBlock
    Friend WithEvents S_AV As Slider
    Friend WithEvents textBlock_Copy As TextBlock
    Friend WithEvents textBlock_Copy1 As TextBlock
    Friend WithEvents S_TV As Slider
    Friend WithEvents L_XV As ComboBox
    Friend WithEvents S_XV As Slider
    Friend WithEvents textBlock_Copy2 As TextBlock

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
        CMD_PARAM = FindName("CMD_PARAM")
        CMD_PARAM_Copy = FindName("CMD_PARAM_Copy")
        L_ISO = FindName("L_ISO")
        L_AV = FindName("L_AV")
        L_TV = FindName("L_TV")
        S_ISO = FindName("S_ISO")
        textBlock = FindName("textBlock")
        S_AV = FindName("S_AV")
        textBlock_Copy = FindName("textBlock_Copy")
        textBlock_Copy1 = FindName("textBlock_Copy1")
        S_TV = FindName("S_TV")
        L_XV = FindName("L_XV")
        S_XV = FindName("S_XV")
        textBlock_Copy2 = FindName("textBlock_Copy2")
    End Sub
End Class
