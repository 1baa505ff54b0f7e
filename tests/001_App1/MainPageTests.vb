Imports System.IO
Imports Xunit

Public Class MainPageTests
    Private Shared ReadOnly App As Reflection.Assembly = GetType(App1.MainPage).Assembly

    <Fact>
    Public Sub StartsShowingThePageOfItsXaml()
        Dim pages = Screen.Run(App, Screen.FreePort())
        Assert.Equal("Visibility=Visible  Content=Button", Screen.Line(pages(0), "CMD_PARAM"))
        Assert.Equal("Visibility=Visible  Text=XV", Screen.Line(pages(0), "textBlock_Copy2"))
        Assert.Equal("Visibility=Visible  Minimum=0  Maximum=100  Value=0", Screen.Line(pages(0), "S_TV"))
    End Sub

    <Fact>
    Public Sub SliderMovedBeforeGetParametersSelectsNothing()
        ' No camera runs here, so the lists are still empty; the slider must move without an error
        ' and leave L_ISO unselected at -1.
        Dim pages = Screen.Run(App, Screen.FreePort(), "slide S_ISO 2")
        Assert.DoesNotContain("error", pages(1))
        Assert.Equal("Visibility=Visible  Minimum=0  Maximum=100  Value=2", Screen.Line(pages(1), "S_ISO"))
        Assert.Equal("Visibility=Visible  Items=[]  SelectedIndex=-1  SelectedValue=", Screen.Line(pages(1), "L_ISO"))
    End Sub

    <Fact>
    Public Sub GetParametersFillsTheListsThenTheSlidersSelect()
        Dim port = Screen.FreePort()
        Using Screen.Camera(port, New StringWriter())
            Dim pages = Screen.Run(App, port, "click CMD_PARAM", "slide S_TV -2", "slide S_XV 6")
            Assert.Equal("Visibility=Visible  Content=5", Screen.Line(pages(1), "CMD_PARAM"))
            Assert.Equal("Visibility=Visible  Items=[100, 200, 400, 800, 1600]  SelectedIndex=0  SelectedValue=100", Screen.Line(pages(1), "L_ISO"))
            Assert.Equal("Visibility=Visible  Items=[2.8, 4.0, 5.6, 8.0, 11.0]  SelectedIndex=0  SelectedValue=2.8", Screen.Line(pages(1), "L_AV"))
            ' Each slider's range follows its list: five apertures give Maximum 4, with index 0 at
            ' value 0.
            Assert.Equal("Visibility=Visible  Minimum=0  Maximum=4  Value=0", Screen.Line(pages(1), "S_AV"))
            Assert.Contains("SelectedIndex=5  SelectedValue=1.1000", Screen.Line(pages(1), "L_TV"))
            ' The TV slider runs negative, so Value -5 goes with SelectedIndex 5, and the later
            ' slide to -2 gives index 2 on pages(2).
            Assert.Equal("Visibility=Visible  Minimum=-5  Maximum=0  Value=-5", Screen.Line(pages(1), "S_TV"))
            ' Seven EV values: 3.5 rounds to even, index 4.
            Assert.Contains("SelectedIndex=4  SelectedValue=+0.3", Screen.Line(pages(1), "L_XV"))
            Assert.Equal("Visibility=Visible  Minimum=0  Maximum=6  Value=4", Screen.Line(pages(1), "S_XV"))
            Assert.Contains("SelectedIndex=2  SelectedValue=1.125", Screen.Line(pages(2), "L_TV"))
            ' Sliding XV to 6, its Maximum, selects the last of the seven values.
            Assert.Contains("SelectedIndex=6  SelectedValue=+1.0", Screen.Line(pages(3), "L_XV"))
        End Using
    End Sub

    <Fact>
    Public Sub WithNoCameraGetParametersLeavesTheListsAndTheAppGoesOn()
        ' With no camera listening, the click fails and the error is printed; the button and the
        ' lists stay as loaded, and the next command still runs.
        Dim pages = Screen.Run(App, Screen.FreePort(), "click CMD_PARAM", "slide S_ISO 1")
        Assert.Contains("error: ", pages(1))
        Assert.Equal("Visibility=Visible  Content=Button", Screen.Line(pages(1), "CMD_PARAM"))
        Assert.Equal("Visibility=Visible  Items=[]  SelectedIndex=-1  SelectedValue=", Screen.Line(pages(1), "L_ISO"))
        Assert.Contains("Value=1", Screen.Line(pages(2), "S_ISO"))
    End Sub
End Class
