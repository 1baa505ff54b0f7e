' The part of MainPage that the XAML compiler generates from MainPage.xaml: a field for each x:Name,
' and InitializeComponent, which builds the page from the XAML that the app embeds.
Partial Class MainPage
    Friend WithEvents CMD_LAST As Button
    Friend WithEvents CMD_SETTINGS As Button
    Friend WithEvents CMD_FILES As Button
    Friend WithEvents CMD_SHOOT As Button
    Friend WithEvents IMG_PHOTO As Image
    Friend WithEvents TXT_INF As TextBlock
    Friend WithEvents CMD_DELAY As Button
    Friend WithEvents S_DELAY As Slider
    Friend WithEvents T_TIME As TextBlock
    Friend WithEvents T_COUNT As TextBlock
    Friend WithEvents CANVAS_SETTING As Canvas
    Friend WithEvents textBlock_Copy As TextBlock
    Friend WithEvents L_TV As ComboBox
    Friend WithEvents S_TV As Slider
    Friend WithEvents textBlock_Copy1 As TextBlock
    Friend WithEvents L_AV As ComboBox
    Friend WithEvents S_AV As Slider
    Friend WithEvents textBlock_Copy2 As TextBlock
    Friend WithEvents L_ISO As ComboBox
    Friend WithEvents textBlock_Copy3 As TextBlock
    Friend WithEvents L_XV As ComboBox
    Friend WithEvents S_XV As Slider
    Friend WithEvents S_ISO As Slider
    Friend WithEvents textBlock As TextBlock
    Friend WithEvents L_MODE As ComboBox
    Friend WithEvents textBlock_Copy4 As TextBlock
    Friend WithEvents L_AF As ToggleSwitch
    Friend WithEvents CMD_PARAM As Button
    Friend WithEvents CANVAS_FILES As Canvas
    Friend WithEvents L_FILES As ListBox

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Application.LoadComponent(Me, New Uri("ms-appx:///MainPage.xaml"))
        CMD_LAST = FindName("CMD_LAST")
        CMD_SETTINGS = FindName("CMD_SETTINGS")
        CMD_FILES = FindName("CMD_FILES")
        CMD_SHOOT = FindName("CMD_SHOOT")
        IMG_PHOTO = FindName("IMG_PHOTO")
        TXT_INF = FindName("TXT_INF")
        CMD_DELAY = FindName("CMD_DELAY")
        S_DELAY = FindName("S_DELAY")
        T_TIME = FindName("T_TIME")
        T_COUNT = FindName("T_COUNT")
        CANVAS_SETTING = FindName("CANVAS_SETTING")
        textBlock_Copy = FindName("textBlock_Copy")
        L_TV = FindName("L_TV")
        S_TV = FindName("S_TV")
        textBlock_Copy1 = FindName("textBlock_Copy1")
        L_AV = FindName("L_AV")
        S_AV = FindName("S_AV")
        textBlock_Copy2 = FindName("textBlock_Copy2")
        L_ISO = FindName("L_ISO")
        textBlock_Copy3 = FindName("textBlock_Copy3")
        L_XV = FindName("L_XV")
        S_XV = FindName("S_XV")
        S_ISO = FindName("S_ISO")
        textBlock = FindName("textBlock")
        L_MODE = FindName("L_MODE")
        textBlock_Copy4 = FindName("textBlock_Copy4")
        L_AF = FindName("L_AF")
        CMD_PARAM = FindName("CMD_PARAM")
        CANVAS_FILES = FindName("CANVAS_FILES")
        L_FILES = FindName("L_FILES")
    End Sub
End Class
