Imports App.SignalDefaults
Imports App.Views
Imports AppGlobals

''' <summary>
''' The diagram draws each signal state in one of the three default colours. The starting
''' red-with-amber is amber only when the file asks for the starting amber time; without settings
''' it stays red.
''' </summary>
Public Class SignalColourTests

    <Fact>
    Public Sub StatesMapToTheirColours()
        Assert.Same(GlobalSettings.DefaultColorOne, ControllerStreamView.GetStatusColour(Status.Green, Nothing))
        Assert.Same(GlobalSettings.DefaultColorFive, ControllerStreamView.GetStatusColour(Status.RedAmber, Nothing))
        Assert.Same(GlobalSettings.DefaultColorThree, ControllerStreamView.GetStatusColour(Status.Red, Nothing))
        Assert.Same(GlobalSettings.DefaultColorThree, ControllerStreamView.GetStatusColour(Status.GoingFromRedToGreen, Nothing))
        Assert.Null(ControllerStreamView.GetStatusColour(Status.Unknown, Nothing))
        Assert.Null(ControllerStreamView.GetStatusColour(Nothing, Nothing))
    End Sub

End Class
