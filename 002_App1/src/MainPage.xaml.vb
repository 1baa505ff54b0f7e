' Holds the page's shared state and the UI handlers that make no camera request: sliders that move
' list selections, the delay control, photo display and panel switching. The fields hold the
' camera address, parsed JSON replies and the idle and sendChanges flags used by the camera
' requests in the partial class. Loaded wires the one-second countdown timer.
Imports Windows.Foundation
Imports Windows.Foundation.Collections
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Media.Imaging
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Controls.Primitives
Imports Windows.UI.Xaml.Data
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Xaml.Navigation

Imports Newtonsoft.Json

Public NotInheritable Class MainPage
    Inherits Page

    ''' <summary>
    ''' Raw JSON of the last settings reply.
    ''' </summary>
    Dim tmptxt As String
    Dim isoCount As Single
    ''' <summary>
    ''' Late-bound parsed settings reply, indexed by key in CMD_PARAM_Click.
    ''' </summary>
    Dim result
    ''' <summary>
    ''' URL of the photo to show, or the XXX marker while a new shot is being polled for.
    ''' </summary>
    Dim lastfile As String
    ''' <summary>
    ''' The camera's address: CAMERA_URL, else the camera's own Wi-Fi address.
    ''' </summary>
    Dim cameraurl As String = If(Environment.GetEnvironmentVariable("CAMERA_URL"), "http://192.168.0.1")
    ''' <summary>
    ''' Late-bound parsed photo list whose dirs array feeds L_FILES.
    ''' </summary>
    Dim filelist
    ''' <summary>
    ''' False while a camera request runs. Shooting, the countdown shot and LAST only act while it
    ''' is True.
    ''' </summary>
    Dim idle As Boolean = True
    ''' <summary>
    ''' Starts False, so list changes send nothing until the first parameter load has finished.
    ''' </summary>
    Dim sendChanges As Boolean

    ''' <summary>
    ''' A DispatcherTimer ticks on the UI thread, so Timer1_Tick can touch controls directly.
    ''' </summary>
    Dim Timer1 As New DispatcherTimer

    Protected Overrides Sub OnNavigatedTo(e As NavigationEventArgs)

    End Sub

    Private Sub MainPage_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        S_DELAY.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        T_TIME.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        T_COUNT.Visibility = Windows.UI.Xaml.Visibility.Collapsed

        ' One-second ticks make T_COUNT count down in whole seconds.
        Timer1.Interval = TimeSpan.FromSeconds(1)
        AddHandler Timer1.Tick, AddressOf Timer1_Tick
    End Sub

    Private Sub S_AV_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_AV.ValueChanged
        ' Moves the list only once loading has selected something, so a slider change before that
        ' creates no selection. The new index then goes out through the list's SelectionChanged
        ' handler.
        If L_AV.SelectedIndex >= 0 Then
            L_AV.SelectedIndex = S_AV.Value
        End If
    End Sub

    Private Sub S_TV_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_TV.ValueChanged
        If L_TV.SelectedIndex >= 0 Then
            ' Negated back from the slider's 0 to -(count-1) range, so Value -2 selects index 2.
            L_TV.SelectedIndex = S_TV.Value * -1
        End If
    End Sub

    Private Sub S_XV_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_XV.ValueChanged
        If L_XV.SelectedIndex >= 0 Then
            L_XV.SelectedIndex = S_XV.Value * -1
        End If
    End Sub

    Private Sub S_ISO_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_ISO.ValueChanged
        If L_ISO.SelectedIndex >= 0 Then
            L_ISO.SelectedIndex = S_ISO.Value
        End If
    End Sub

    Sub showimage()
        Try
            ' The URL is also shown as text. A value that is not an absolute URI throws in the Uri
            ' constructor and is ignored, leaving the old image.
            TXT_INF.Text = lastfile
            Dim bitmap As New BitmapImage()
            bitmap.UriSource = New Uri(lastfile, UriKind.Absolute)
            IMG_PHOTO.Stretch = Stretch.Uniform
            IMG_PHOTO.Source = bitmap
        Catch ex As Exception

        End Try

    End Sub

    Private Sub CMD_SETTINGS_Click(sender As Object, e As RoutedEventArgs) Handles CMD_SETTINGS.Click
        CANVAS_SETTING.Visibility = Windows.UI.Xaml.Visibility.Visible
        CANVAS_FILES.Visibility = Windows.UI.Xaml.Visibility.Collapsed
    End Sub

    Private Sub L_FILES_Tapped(sender As Object, e As TappedRoutedEventArgs) Handles L_FILES.Tapped
        TXT_INF.Text = CStr(L_FILES.SelectedValue)
        Try
            Dim bitmap As New BitmapImage()
            ' Entries have the form dir/file, so this builds the same view URL as GetLast.
            bitmap.UriSource = New Uri(cameraurl & "/v1/photos/" & L_FILES.SelectedValue & "?size=view", UriKind.Absolute)
            IMG_PHOTO.Stretch = Stretch.Uniform
            IMG_PHOTO.Source = bitmap
        Catch ex As Exception

        End Try
    End Sub

    Private Sub S_DELAY_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_DELAY.ValueChanged
        T_TIME.Text = S_DELAY.Value & "s"
        If S_DELAY.Value > 0 Then
            CMD_DELAY.Content = "DELAY"
            ' A half-transparent green button marks an active delay. At zero it copies CMD_FILES's
            ' background to look like the other buttons.
            CMD_DELAY.Background = New SolidColorBrush(Windows.UI.Colors.ForestGreen)
            CMD_DELAY.Background.Opacity = 0.5
        Else
            CMD_DELAY.Content = "DELAY"
            CMD_DELAY.Background = CMD_FILES.Background
        End If
    End Sub

    Private Sub CMD_DELAY_Click(sender As Object, e As RoutedEventArgs) Handles CMD_DELAY.Click
        ' Toggles the delay slider and its seconds label together.
        If S_DELAY.Visibility = Windows.UI.Xaml.Visibility.Visible Then
            S_DELAY.Visibility = Windows.UI.Xaml.Visibility.Collapsed
            T_TIME.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        Else
            S_DELAY.Visibility = Windows.UI.Xaml.Visibility.Visible
            T_TIME.Visibility = Windows.UI.Xaml.Visibility.Visible
        End If
    End Sub


End Class
