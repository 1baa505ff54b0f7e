Imports System.IO
Imports Xunit

''' <summary>
''' Each test runs the app's own entry point with console commands as its input. Page 0 is the
''' screen at start, and page n is the screen after command n.
''' </summary>
Public Class MainPageTests
    ''' <summary>
    ''' Screen.Run invokes this assembly's entry point, so the app runs exactly as it would when
    ''' started on its own.
    ''' </summary>
    Private Shared ReadOnly App As Reflection.Assembly = GetType(App1.MainPage).Assembly

    <Fact>
    Public Sub StartsShowingThePageOfItsXaml()
        ' No camera listens on the fresh port and no command is given, so only the start page is
        ' read.
        Dim pages = Screen.Run(App, Screen.FreePort())
        Assert.Equal("Visibility=Collapsed", Screen.Line(pages(0), "CANVAS_FILES"))
        Assert.Equal("Visibility=Visible", Screen.Line(pages(0), "CANVAS_SETTING"))
        Assert.Equal("Visibility=Visible  Content=Get Parameters", Screen.Line(pages(0), "CMD_PARAM"))
        Assert.Equal("Visibility=Visible  IsOn=True", Screen.Line(pages(0), "L_AF"))
        Assert.Equal("Visibility=Collapsed  Minimum=0  Maximum=30  Value=0", Screen.Line(pages(0), "S_DELAY"))
        Assert.Equal("Visibility=Collapsed  Text=0s", Screen.Line(pages(0), "T_TIME"))
        Assert.Equal("Visibility=Collapsed  Text=0", Screen.Line(pages(0), "T_COUNT"))
    End Sub

    <Fact>
    Public Sub SliderMovedBeforeGetParametersSelectsNothing()
        ' pages(1) follows the slide. Moving a slider with no camera values loaded must leave the
        ' list empty, with index -1 and no error text.
        Dim pages = Screen.Run(App, Screen.FreePort(), "slide S_AV 1")
        Assert.DoesNotContain("error", pages(1))
        Assert.Equal("Visibility=Visible  Items=[]  SelectedIndex=-1  SelectedValue=", Screen.Line(pages(1), "L_AV"))
    End Sub

    <Fact>
    Public Sub GetParametersSelectsTheCurrentValuesAndSendsNothing()
        Dim port = Screen.FreePort()
        Dim log As New StringWriter()
        Using Screen.Camera(port, log)
            Dim pages = Screen.Run(App, port, "click CMD_PARAM")
            Assert.Equal("Visibility=Visible  Content=Get Parameters ... OK", Screen.Line(pages(1), "CMD_PARAM"))
            ' The sample state's current value sits at index 3 of the list. The slider carries the
            ' negated index (-3), while the AV and ISO sliders below carry the index itself.
            Assert.Equal("Visibility=Visible  Items=[1/30, 1/60, 1/125, 1/250, 1/500, 1/1000]  SelectedIndex=3  SelectedValue=1/250", Screen.Line(pages(1), "L_TV"))
            Assert.Equal("Visibility=Visible  Minimum=-5  Maximum=0  Value=-3", Screen.Line(pages(1), "S_TV"))
            Assert.Contains("SelectedIndex=2  SelectedValue=5.6", Screen.Line(pages(1), "L_AV"))
            Assert.Equal("Visibility=Visible  Minimum=0  Maximum=4  Value=2", Screen.Line(pages(1), "S_AV"))
            Assert.Contains("SelectedIndex=1  SelectedValue=200", Screen.Line(pages(1), "L_ISO"))
            Assert.Equal("Visibility=Visible  Minimum=0  Maximum=4  Value=1", Screen.Line(pages(1), "S_ISO"))
            Assert.Contains("SelectedIndex=3  SelectedValue=0.0", Screen.Line(pages(1), "L_XV"))
            Assert.Equal("Visibility=Visible  Minimum=-6  Maximum=0  Value=-3", Screen.Line(pages(1), "S_XV"))
            Assert.Contains("SelectedIndex=0  SelectedValue=auto", Screen.Line(pages(1), "L_MODE"))
        End Using
        ' The trimmed log holds a single GET. Reading the parameters must not PUT anything back.
        Assert.Equal("GET /v1/props/camera", log.ToString().Trim())
    End Sub

    <Fact>
    Public Sub ChosenValuesAreSentAndReadBack()
        Dim port = Screen.FreePort()
        Dim log As New StringWriter()
        Using Screen.Camera(port, log)
            ' Pages: 1 after the first read, 2 to 4 after each choice, 5 after the second read.
            ' Sliding S_XV to -4 selects index 4 (+0.3), matching the negated mapping.
            Dim pages = Screen.Run(App, port, "click CMD_PARAM", "select L_TV 4", "slide S_XV -4", "select L_MODE 2", "click CMD_PARAM")
            ' Selecting an item sends it straight away, so TXT_INF already shows OK on the page
            ' after the choice.
            Assert.Equal("Visibility=Visible  Text=OK", Screen.Line(pages(2), "TXT_INF"))
            Assert.Contains("SelectedIndex=4  SelectedValue=1/500", Screen.Line(pages(5), "L_TV"))
            Assert.Contains("SelectedIndex=4  SelectedValue=+0.3", Screen.Line(pages(5), "L_XV"))
            Assert.Contains("SelectedIndex=2  SelectedValue=shade", Screen.Line(pages(5), "L_MODE"))
        End Using
        ' Log line expected for the 1/500 choice.
        Assert.Contains("PUT /v1/params/camera tv=1.500", log.ToString())
        Assert.Contains("PUT /v1/params/camera xv=+0.3", log.ToString())
        Assert.Contains("PUT /v1/params/camera WBMode=shade", log.ToString())
    End Sub

    <Fact>
    Public Sub CurrentValueMissingFromItsListSelectsNothing()
        Dim port = Screen.FreePort()
        ' Changes the sample's ISO value from 200 to 320, which is absent from the five-item ISO
        ' list.
        Dim state = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "state.json")).Replace("""sv"": ""200""", """sv"": ""320""")
        Using Screen.Camera(port, New StringWriter(), state)
            Dim pages = Screen.Run(App, port, "click CMD_PARAM")
            Assert.Equal("Visibility=Visible  Items=[100, 200, 400, 800, 1600]  SelectedIndex=-1  SelectedValue=", Screen.Line(pages(1), "L_ISO"))
            Assert.Contains("SelectedIndex=2  SelectedValue=5.6", Screen.Line(pages(1), "L_AV"))
        End Using
    End Sub

    <Fact>
    Public Sub FilesListsEveryPhotoAndATapShowsIt()
        Dim port = Screen.FreePort()
        Using Screen.Camera(port, New StringWriter())
            ' Pages: 1 after listing, 2 after tapping item 0, 3 after returning to settings.
            Dim pages = Screen.Run(App, port, "click CMD_FILES", "tap L_FILES 0", "click CMD_SETTINGS")
            ' After listing, the last photo (index 2) is selected.
            Assert.Equal("Visibility=Visible  Items=[100_0101/IMG_0001.JPG, 100_0101/IMG_0002.JPG, 101_0102/IMG_0003.JPG]  SelectedIndex=2  SelectedValue=101_0102/IMG_0003.JPG", Screen.Line(pages(1), "L_FILES"))
            Assert.Equal("Visibility=Visible", Screen.Line(pages(1), "CANVAS_FILES"))
            Assert.Equal("Visibility=Collapsed", Screen.Line(pages(1), "CANVAS_SETTING"))
            ' The photo URL is built from CAMERA_URL's host and port plus the file path, asking
            ' for the view size.
            Assert.Equal($"Visibility=Visible  Source=http://127.0.0.1:{port}/v1/photos/100_0101/IMG_0001.JPG?size=view", Screen.Line(pages(2), "IMG_PHOTO"))
            Assert.Equal("Visibility=Visible  Text=100_0101/IMG_0001.JPG", Screen.Line(pages(2), "TXT_INF"))
            Assert.Equal("Visibility=Collapsed", Screen.Line(pages(3), "CANVAS_FILES"))
            Assert.Equal("Visibility=Visible", Screen.Line(pages(3), "CANVAS_SETTING"))
        End Using
    End Sub

    <Fact>
    Public Sub ShootWithAutofocusOffShowsThePhotoJustTaken()
        Dim port = Screen.FreePort()
        Dim log As New StringWriter()
        Using Screen.Camera(port, log)
            ' L_AF starts on, so one toggle turns autofocus off, and the shot is sent with af=off.
            Dim pages = Screen.Run(App, port, "toggle L_AF", "click CMD_SHOOT")
            Dim photo = $"http://127.0.0.1:{port}/v1/photos/101_0102/IMG_0004.JPG?size=view"
            Assert.Equal("Visibility=Visible  Source=" & photo, Screen.Line(pages(2), "IMG_PHOTO"))
            Assert.Equal("Visibility=Visible  Text=" & photo, Screen.Line(pages(2), "TXT_INF"))
        End Using
        Assert.Contains("POST /v1/camera/shoot af=off", log.ToString())
    End Sub

    <Fact>
    Public Sub LastShowsTheNewestPhoto()
        Dim port = Screen.FreePort()
        Using Screen.Camera(port, New StringWriter())
            ' CMD_LAST picks IMG_0003, the newest of the three sample photos.
            Dim pages = Screen.Run(App, port, "click CMD_LAST")
            Assert.Equal($"Visibility=Visible  Source=http://127.0.0.1:{port}/v1/photos/101_0102/IMG_0003.JPG?size=view", Screen.Line(pages(1), "IMG_PHOTO"))
        End Using
    End Sub

    <Fact>
    Public Sub SelfTimerCountsDownAndShootsAtZero()
        Dim port = Screen.FreePort()
        Dim log As New StringWriter()
        Using Screen.Camera(port, log)
            ' Pages: 1 after DELAY shows the slider, 2 to 4 after each slide, 5 after SHOOT starts
            ' a countdown from 2, 6 after 1.5 seconds, 7 after 3 more.
            Dim pages = Screen.Run(App, port, "click CMD_DELAY", "slide S_DELAY 3", "slide S_DELAY 0", "slide S_DELAY 2", "click CMD_SHOOT", "wait 1.5", "wait 3")
            Assert.Equal("Visibility=Visible  Minimum=0  Maximum=30  Value=0", Screen.Line(pages(1), "S_DELAY"))
            Assert.Equal("Visibility=Visible  Text=3s", Screen.Line(pages(2), "T_TIME"))
            ' A non-zero delay highlights the DELAY button. Sliding back to 0 (page 3) removes the
            ' highlight.
            Assert.Equal("Visibility=Visible  Content=DELAY  Background=#FF228B22  Opacity=0.5", Screen.Line(pages(2), "CMD_DELAY"))
            Assert.Equal("Visibility=Visible  Content=DELAY", Screen.Line(pages(3), "CMD_DELAY"))
            Assert.Equal("Visibility=Visible  Text=2", Screen.Line(pages(5), "T_COUNT"))
            ' Once the countdown starts, the delay slider is hidden and the remaining count is
            ' shown.
            Assert.StartsWith("Visibility=Collapsed", Screen.Line(pages(5), "S_DELAY"))
            Assert.Equal("Visibility=Visible  Text=1", Screen.Line(pages(6), "T_COUNT"))
            Assert.Equal("Visibility=Collapsed  Text=0", Screen.Line(pages(7), "T_COUNT"))
            Assert.Contains("/v1/photos/101_0102/IMG_0004.JPG?size=view", Screen.Line(pages(7), "IMG_PHOTO"))
        End Using
        ' L_AF was never toggled, so the timed shot uses autofocus.
        Assert.Contains("POST /v1/camera/shoot af=on", log.ToString())
    End Sub

    <Fact>
    Public Sub ShootPressedDuringTheCountdownStopsItAndShootsAtOnce()
        Dim port = Screen.FreePort()
        Dim log As New StringWriter()
        Using Screen.Camera(port, log)
            ' The delay is set without first opening it with DELAY. The second SHOOT press falls
            ' during the countdown.
            Dim pages = Screen.Run(App, port, "slide S_DELAY 2", "click CMD_SHOOT", "click CMD_SHOOT", "wait 3")
            ' The second press hides the count, which stays frozen at 2 instead of reaching 0.
            Assert.Equal("Visibility=Collapsed  Text=2", Screen.Line(pages(3), "T_COUNT"))
            Assert.Contains("/v1/photos/101_0102/IMG_0004.JPG?size=view", Screen.Line(pages(3), "IMG_PHOTO"))
            ' Three seconds later the photo is unchanged, so the stopped countdown does not fire
            ' again.
            Assert.Contains("/v1/photos/101_0102/IMG_0004.JPG?size=view", Screen.Line(pages(4), "IMG_PHOTO"))
        End Using
        ' Exactly one POST line must appear in the log: the shot taken at the second press.
        Assert.Single(log.ToString().Split(vbLf), Function(line) line.StartsWith("POST"))
    End Sub
End Class
