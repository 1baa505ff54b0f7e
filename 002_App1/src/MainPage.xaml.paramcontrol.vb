' Talks to the camera's HTTP interface. It reads the current settings into five lists and their
' sliders, sends single setting changes back with PUT, triggers a shot with POST, and fetches the
' latest photo or the full photo list for display. Each request builds a WebRequest from
' cameraurl, parses the JSON reply with Newtonsoft and stores it in a page field, which the click
' handlers then read. The idle flag stops a shot, a countdown shot or a LAST fetch from starting
' while another request runs. sendChanges blocks PUTs while the lists are being filled from the
' camera.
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

Partial Public NotInheritable Class MainPage
    Inherits Page

    ''' <summary>
    ''' Errors are passed on to the caller, so it can tell a failure from a success. ConfigureAwait(False)
    ''' is allowed because only fields are touched here, not controls.
    ''' </summary>
    Public Async Function GetParamlist() As Task
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(cameraurl & "/v1/props/camera")
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
            request.Method = "GET"
            Dim response As System.Net.WebResponse = Await request.GetResponseAsync().ConfigureAwait(False)
            Dim dataStream As System.IO.Stream = response.GetResponseStream()
            Dim reader As System.IO.StreamReader = New System.IO.StreamReader(dataStream)
            ' tmptxt keeps the raw body, and result holds the parsed, late-bound JSON object that
            ' CMD_PARAM_Click indexes by key after this returns.
            tmptxt = Await reader.ReadToEndAsync().ConfigureAwait(False)
            response.Dispose()
            result = JsonConvert.DeserializeObject(tmptxt)
            ' A reply without svList fails here and reaches the caller like any network error.
            isoCount = result("svList").count
        Catch ex As Exception
            ' Throw without an argument passes the exception on with its original stack trace.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' sendChanges stays False while the lists are cleared and refilled, so these selections and
    ''' slider moves are not PUT back. It is set True again even if loading fails.
    ''' </summary>
    Private Async Sub CMD_PARAM_Click(sender As Object, e As RoutedEventArgs) Handles CMD_PARAM.Click
        sendChanges = False
        Try
            ' If the fetch throws, the catch below skips every list refresh, so the lists keep
            ' their old entries and the button text stays as it was.
            Await GetParamlist()
            CMD_PARAM.Content = "Get Parameters ... OK"
            ' Clearing fires SelectionChanged on each list, but sendChanges is False, so nothing
            ' is sent.
            L_ISO.Items.Clear()
            L_AV.Items.Clear()
            L_TV.Items.Clear()
            L_XV.Items.Clear()
            L_MODE.Items.Clear()
            For Each o In result("svList")
                L_ISO.Items.Add(o)
            Next
            Dim tmp As String = result("sv").ToString
            ' Every item is compared, so with duplicate entries the last match is selected. With
            ' no match, SelectedIndex stays -1 after the Clear.
            For i = 0 To L_ISO.Items.Count - 1
                If L_ISO.Items(i) = tmp Then
                    L_ISO.SelectedIndex = i
                End If
            Next
            ' The slider range is 0 to count-1, so a slider position is a list index. Setting
            ' Value raises S_ISO_ValueChanged, which sets the same index again.
            S_ISO.Maximum = L_ISO.Items.Count - 1
            S_ISO.Value = L_ISO.SelectedIndex
            '---------------------------------------------------------------
            For Each o In result("avList")
                L_AV.Items.Add(o)
            Next
            tmp = result("av").ToString
            For i = 0 To L_AV.Items.Count - 1
                If L_AV.Items(i) = tmp Then
                    L_AV.SelectedIndex = i
                End If
            Next
            S_AV.Maximum = L_AV.Items.Count - 1
            S_AV.Value = L_AV.SelectedIndex
            '---------------------------------------------------------------
            For Each o In result("tvList")
                ' Shutter values are shown with '/' in place of '.', so 1.60 becomes 1/60.
                ' L_TV_SelectionChanged turns them back before sending.
                L_TV.Items.Add(CStr(o).Replace(".", "/"))
            Next
            tmp = result("tv").ToString
            For i = 0 To L_TV.Items.Count - 1
                ' The camera's current value gets the same replacement so it can match the
                ' displayed text.
                If L_TV.Items(i) = tmp.Replace(".", "/") Then
                    L_TV.SelectedIndex = i
                End If
            Next
            ' The TV slider runs from -(count-1) to 0 and holds the negated index, so it moves
            ' opposite to the list order. With 5 entries and index 2 selected, the range is -4 to
            ' 0 and Value is -2, which S_TV_ValueChanged negates back.
            S_TV.Maximum = 0
            S_TV.Minimum = (L_TV.Items.Count - 1) * -1
            S_TV.Value = L_TV.SelectedIndex * -1
            '---------------------------------------------------------------
            For Each o In result("xvList")
                L_XV.Items.Add(o)
            Next
            tmp = result("xv").ToString
            For i = 0 To L_XV.Items.Count - 1
                If L_XV.Items(i) = tmp Then
                    L_XV.SelectedIndex = i
                End If
            Next
            ' Same negated mapping as the TV slider.
            S_XV.Maximum = 0
            S_XV.Minimum = (L_XV.Items.Count - 1) * -1
            S_XV.Value = L_XV.SelectedIndex * -1
            '---------------------------------------------------------------
            For Each o In result("WBModeList")
                L_MODE.Items.Add(o)
            Next
            ' The mode list has no slider, so only its selection is restored.
            tmp = result("WBMode").ToString
            For i = 0 To L_MODE.Items.Count - 1
                If L_MODE.Items(i) = tmp Then
                    L_MODE.SelectedIndex = i
                End If
            Next
        Catch ex As Exception

        End Try
        ' From here on, any change to a list, including one made through its slider, is PUT to the
        ' camera.
        sendChanges = True
    End Sub


    Public Async Function Snap() As Task
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(cameraurl & "/v1/camera/shoot")
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
            request.Method = "POST"
            ' The form body carries one field whose value follows the L_AF toggle.
            Dim postData As String = "af=on"
            If Not L_AF.IsOn Then
                postData = "af=off"
            End If
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(postData)
            request.ContentType = "application/x-www-form-urlencoded"

            ' These awaits keep the UI context, so the status text can be set below once the
            ' response arrives.
            Dim dataStream As System.IO.Stream = Await request.GetRequestStreamAsync()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Dispose()

            Dim response As System.Net.WebResponse = Await request.GetResponseAsync()
            ' The status line shows the HTTP status description. Errors are swallowed, so callers
            ' go on to poll for the photo regardless.
            TXT_INF.Text = DirectCast(response, System.Net.HttpWebResponse).StatusDescription
            response.Dispose()
        Catch ex As Exception

        End Try
    End Function


    Public Async Function GetLast() As Task
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(cameraurl & "/v1/photos/latest/info")
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
            request.Method = "GET"
            ' Only the field lastfile is written, so the continuations may run off the UI thread.
            ' The caller shows the image after awaiting.
            Dim response As System.Net.WebResponse = Await request.GetResponseAsync().ConfigureAwait(False)
            Dim dataStream As System.IO.Stream = response.GetResponseStream()
            Dim reader As System.IO.StreamReader = New System.IO.StreamReader(dataStream)
            Dim txt As String = Await reader.ReadToEndAsync().ConfigureAwait(False)
            response.Dispose()
            Dim res
            res = JsonConvert.DeserializeObject(txt)
            Dim tdir As String = res("dir").ToString
            Dim tfile As String = res("file").ToString
            ' The view URL joins the reply's dir and file: dir 100A and file B.JPG give
            ' cameraurl/v1/photos/100A/B.JPG?size=view. On any failure lastfile keeps its previous
            ' value, which the shoot polling loop relies on.
            lastfile = cameraurl & "/v1/photos/" & tdir & "/" & tfile & "?size=view"
        Catch ex As Exception

        End Try
    End Function


    Public Async Function Getfilelist() As Task
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(cameraurl & "/v1/photos")
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
            request.Method = "GET"
            Dim response As System.Net.WebResponse = Await request.GetResponseAsync().ConfigureAwait(False)
            Dim dataStream As System.IO.Stream = response.GetResponseStream()
            Dim reader As System.IO.StreamReader = New System.IO.StreamReader(dataStream)
            Dim filelisttxt As String = Await reader.ReadToEndAsync().ConfigureAwait(False)
            response.Dispose()
            ' filelist is replaced only on success. On failure it keeps the previous reply, or
            ' Nothing before the first one.
            filelist = JsonConvert.DeserializeObject(filelisttxt)
        Catch ex As Exception

        End Try
    End Function

    Private Async Sub CMD_FILES_Click(sender As Object, e As RoutedEventArgs) Handles CMD_FILES.Click
        Try
            Await Getfilelist()
            L_FILES.Items.Clear()
            ' Each dir's files become entries of the form dirname/file, so dir A with files 1 and
            ' 2 gives A/1 and A/2, the shape L_FILES_Tapped puts into the photo URL.
            For Each o In filelist("dirs")
                For Each x In o("files")
                    L_FILES.Items.Add(CStr(o("name")) & "/" & x)
                Next
            Next
        Catch ex As Exception

        End Try

        ' The panels switch even if the list could not be loaded.
        CANVAS_SETTING.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        CANVAS_FILES.Visibility = Windows.UI.Xaml.Visibility.Visible
        Try
            ' Selects and scrolls to the newest, last entry. On an empty list the index is -1, and
            ' the catch absorbs a failing scroll.
            L_FILES.SelectedIndex = L_FILES.Items.Count - 1
            L_FILES.ScrollIntoView(L_FILES.SelectedItem)
        Catch ex As Exception

        End Try
    End Sub


    Private Async Sub CMD_LAST_Click(sender As Object, e As RoutedEventArgs) Handles CMD_LAST.Click
        ' idle stops a second click, a shot or a countdown shot from starting while this fetch
        ' runs.
        If idle Then
            idle = False
            Await GetLast()
            showimage()
            idle = True
        End If
    End Sub


    Private Async Sub CMD_SHOOT_Click(sender As Object, e As RoutedEventArgs) Handles CMD_SHOOT.Click

        ' Pressing shoot always hides the delay slider and its label.
        S_DELAY.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        T_TIME.Visibility = Windows.UI.Xaml.Visibility.Collapsed
        If idle Then
            ' A press during a running countdown cancels the countdown and then falls through to
            ' shoot at once.
            If T_COUNT.Visibility = Windows.UI.Xaml.Visibility.Visible Then
                Timer1.Stop()
                T_COUNT.Visibility = Windows.UI.Xaml.Visibility.Collapsed
            Else
                ' With a delay set, only the countdown starts here, and Timer1_Tick takes the shot
                ' when it reaches zero.
                If S_DELAY.Value > 0 Then
                    T_COUNT.Text = S_DELAY.Value
                    T_COUNT.Visibility = Windows.UI.Xaml.Visibility.Visible
                    Timer1.Start()
                    Exit Sub
                End If
            End If

            idle = False
            Await Snap()
            ' XXX is a marker that GetLast overwrites once the camera reports a photo. The loop
            ' polls every 2 seconds for at most 5 tries, about 10 seconds plus request time.
            lastfile = "XXX"
            Dim triesLeft As Single = 5
            While lastfile = "XXX" And triesLeft > 0
                Await Task.Delay(2000)
                Await GetLast()
                triesLeft -= 1
            End While
            ' If every try fails, lastfile still holds the marker, the Uri constructor in
            ' showimage rejects it and the image stays as it was.
            showimage()
            idle = True
        End If

    End Sub


    ''' <summary>
    ''' idle is cleared during the PUT so that shooting and LAST wait until it finishes.
    ''' </summary>
    Private Async Sub L_MODE_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles L_MODE.SelectionChanged
        Try
            If sendChanges Then
                idle = False
                ' The list's Tag supplies the parameter name and the selected entry supplies the
                ' value.
                Await Setparam(L_MODE.Tag, L_MODE.SelectedValue)
                idle = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Async Function Setparam(field As String, value As String) As Task
        Try
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(cameraurl & "/v1/params/camera")
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
            request.Method = "PUT"
            ' Sent as a single name=value form field, so field iso and value 200 give iso=200.
            Dim postData As String = field & "=" & value
            Dim byteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(postData)
            request.ContentType = "application/x-www-form-urlencoded"
            Dim dataStream As System.IO.Stream = Await request.GetRequestStreamAsync()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Dispose()
            Dim response As System.Net.WebResponse = Await request.GetResponseAsync()
            TXT_INF.Text = DirectCast(response, System.Net.HttpWebResponse).StatusDescription
            response.Dispose()
        Catch ex As Exception
            ' Errors go to the status line instead of the caller, so the handlers reach idle =
            ' True after awaiting this.
            TXT_INF.Text = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as L_MODE: it sends only after the first parameter load has finished.
    ''' </summary>
    Private Async Sub L_XV_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles L_XV.SelectionChanged
        Try
            If sendChanges Then
                idle = False
                Await Setparam(L_XV.Tag, L_XV.SelectedValue)
                idle = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Async Sub L_ISO_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles L_ISO.SelectionChanged
        Try
            If sendChanges Then
                idle = False
                Await Setparam(L_ISO.Tag, L_ISO.SelectedValue)
                idle = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Async Sub L_AV_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles L_AV.SelectionChanged
        Try
            If sendChanges Then
                idle = False
                Await Setparam(L_AV.Tag, L_AV.SelectedValue)
                idle = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Async Sub L_TV_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles L_TV.SelectionChanged
        Try
            If sendChanges Then
                idle = False
                ' Turns the displayed 1/60 form back into the camera's 1.60 form.
                Await Setparam(L_TV.Tag, L_TV.SelectedValue.ToString.Replace("/", "."))
                idle = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Async Sub Timer1_Tick(sender As Object, e As EventArgs)
        ' Runs each second, and the text itself is the counter: a 3 s delay shows 3, 2, 1 and
        ' shoots on the tick that reaches 0.
        T_COUNT.Text = CStr(CInt(T_COUNT.Text) - 1)
        If T_COUNT.Text = "0" Then
            Timer1.Stop()
            T_COUNT.Visibility = Windows.UI.Xaml.Visibility.Collapsed
            ' If another request is still running when the count ends, the shot is skipped.
            If idle Then
                idle = False
                Await Snap()
                lastfile = "XXX"
                Dim triesLeft As Single = 5
                While lastfile = "XXX" And triesLeft > 0
                    Await Task.Delay(2000)
                    Await GetLast()
                    triesLeft -= 1
                End While
                showimage()
                idle = True
            End If
        End If
    End Sub
End Class
