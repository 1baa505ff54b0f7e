' Fetches the camera's property lists over HTTP, fills four list boxes from them, and keeps each
' list's selection in step with a slider. GetParamlist stores the raw reply and the parsed JSON in
' shared fields, so the click handler must await it before reading result. Each slider handler
' then turns its slider value into a list index.
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.Threading.Tasks
Imports Windows.Foundation
Imports Windows.Foundation.Collections
Imports Windows.UI.Core
Imports Windows.UI.Xaml
Imports Windows.UI.Xaml.Controls
Imports Windows.UI.Xaml.Controls.Primitives
Imports Windows.UI.Xaml.Data
Imports Windows.UI.Xaml.Input
Imports Windows.UI.Xaml.Media
Imports Windows.UI.Xaml.Navigation
Imports System.Net
Imports Newtonsoft.Json
Public NotInheritable Class MainPage
    Inherits Page
    Dim txt As String
    Dim isoCount As Single

    ''' <summary>
    ''' Holds the parsed JSON with no declared type, so lookups such as result("svList") are
    ''' late-bound and resolved at run time.
    ''' </summary>
    Dim result
    ' The camera's address: CAMERA_URL, else the camera's own Wi-Fi address.
    Dim cameraurl As String = If(Environment.GetEnvironmentVariable("CAMERA_URL"), "http://192.168.0.1")

    Protected Overrides Sub OnNavigatedTo(ByVal e As NavigationEventArgs)
    End Sub

    Public Async Function GetParamlist() As Task

        Dim Url As String = cameraurl & "/v1/props/camera"
        Dim request As WebRequest = WebRequest.Create(Url)
        'custom details for request
        request.Credentials = CredentialCache.DefaultCredentials
        request.Method = "GET"

        ' After ConfigureAwait(False) the rest of this method need not run on the UI thread, so it
        ' only sets fields and leaves control updates to the awaiting click handler.
        Dim response As WebResponse = Await request.GetResponseAsync().ConfigureAwait(False)

        Dim dataStream As Stream = response.GetResponseStream()
        Dim reader As New StreamReader(dataStream)

        'show reply
        txt = Await reader.ReadToEndAsync().ConfigureAwait(False)

        result = JsonConvert.DeserializeObject(txt)
        ' The number of entries in svList, which the click handler shows as the button's content.
        isoCount = result("svList").count
    End Function

    Private Async Sub CMD_PARAM_Click(sender As Object, e As RoutedEventArgs) Handles CMD_PARAM.Click
        Await GetParamlist()

        CMD_PARAM.Content = isoCount
        L_ISO.Items.Clear()
        L_AV.Items.Clear()
        L_TV.Items.Clear()
        L_XV.Items.Clear()

        For Each v In result("svList")
            L_ISO.Items.Add(v)
        Next
        ' Each slider's range runs from 0 to the last index, so a slider value maps straight to a
        ' list position.
        L_ISO.SelectedIndex = 0
        S_ISO.Maximum = L_ISO.Items.Count - 1
        S_ISO.Value = 0

        For Each v In result("avList")
            L_AV.Items.Add(v)
        Next
        L_AV.SelectedIndex = 0
        S_AV.Maximum = L_AV.Items.Count - 1
        S_AV.Value = 0

        For Each v In result("tvList")
            L_TV.Items.Add(v)
        Next
        L_TV.SelectedIndex = 0
        ' The shutter slider is negated: with 5 items it spans -4 to 0 and starts at -4, which its
        ' handler maps back to index 4.
        S_TV.Maximum = 0
        S_TV.Minimum = (L_TV.Items.Count - 1) * -1
        S_TV.Value = (L_TV.Items.Count - 1) * -1

        For Each v In result("xvList")
            L_XV.Items.Add(v)
        Next
        ' Starts near the middle: 7 items gives 3.5, rounded to 4; 5 items gives 2.5, which
        ' Math.Round takes to the even value 2.
        L_XV.SelectedIndex = Math.Round(L_XV.Items.Count / 2)
        S_XV.Maximum = L_XV.Items.Count - 1
        S_XV.Value = L_XV.SelectedIndex
    End Sub


    Private Sub S_ISO_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_ISO.ValueChanged
        ' Slider moves are ignored while the list has no selection, for example right after it is
        ' cleared.
        If L_ISO.SelectedIndex < 0 Then

        Else
            L_ISO.SelectedIndex = S_ISO.Value
        End If

    End Sub

    Private Sub S_AV_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_AV.ValueChanged
        If L_AV.SelectedIndex < 0 Then

        Else
            L_AV.SelectedIndex = S_AV.Value
        End If
    End Sub

    Private Sub S_TV_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_TV.ValueChanged
        If L_TV.SelectedIndex < 0 Then

        Else
            ' Undoes the negation from the click handler, turning a value of -3 into index 3.
            L_TV.SelectedIndex = S_TV.Value * -1
        End If
    End Sub

    Private Sub S_XV_ValueChanged(sender As Object, e As RangeBaseValueChangedEventArgs) Handles S_XV.ValueChanged
        If L_XV.SelectedIndex < 0 Then

        Else
            L_XV.SelectedIndex = S_XV.Value
        End If
    End Sub

    Private Sub MainPage_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
