' Runs the licence manager on settings whose registration data is an empty Registration element.
' The first test runs a full check and asserts three things: progress ends at 100, the finished
' event is raised, and every product (listed or unknown) stays unlicensed at the demo tier. The
' second test sets network mode, sees it refused, then builds a new manager on the same settings
' object. A fresh check there still reports network mode, so the mode was kept in those settings.
Imports Licensing

''' <summary>
''' The licence engine finds no licence: every product stays unregistered, and in network mode the
''' licence server refuses.
''' </summary>
Public Class LicenceManagerTests

    ''' <summary>
    ''' Each call gives a new options object, so tests do not share registration state; the second
    ''' test reuses one object on purpose, to read back what the first manager wrote.
    ''' </summary>
    Private Shared Function NewSettings() As Framework.Utilities.App_Options
        Dim settings As New Framework.Utilities.App_Options
        settings.Registration_Settings = "<Registration />"
        Return settings
    End Function

    <Fact>
    Public Sub CheckFindsEveryProductUnregistered()
        Dim licences As New LicenceManager(NewSettings(), New NetworkLicenceServer, {"Main"}, {"Module"})
        Dim lastProgress As Integer = -1
        Dim finished As Boolean = False
        ' The handler keeps only the latest value, so the assertion checks where progress ended,
        ' not each step on the way.
        AddHandler licences.LicenceCheckStatusChanges, Sub(progress) lastProgress = progress
        AddHandler licences.LicenceCheckFinished, Sub() finished = True

        licences.CheckLicences()

        Assert.Equal(100, lastProgress)
        Assert.True(finished)
        Assert.False(licences.IsLicensed("Main"))
        Assert.False(licences.IsLicensed("Module"))
        Assert.False(licences.IsLicensed("Unknown product"))
        Assert.Equal(Tier.Demo, licences.MajorProducts("Main").LicenceType)
        Assert.Equal(RegisterState.Unregistered, licences.Registered)
    End Sub

    <Fact>
    Public Sub NetworkModeIsRefusedAndKeptInTheSettings()
        Dim settings As Framework.Utilities.App_Options = NewSettings()
        Dim licences As New LicenceManager(settings, New NetworkLicenceServer, {"Main"}, {})

        licences.SetRegistrationMode("Main", Scope.Network)

        Assert.False(licences.IsLicensed("Main", False, True))
        Assert.Equal(RegisterState.Unregistered, licences.Registered)

        Dim restarted As New LicenceManager(settings, New NetworkLicenceServer, {"Main"}, {})
        restarted.CheckLicences()
        Assert.Equal(Scope.Network, restarted.GetRegistrationMode("Main"))
        Assert.False(restarted.IsLicensed("Main"))
    End Sub

End Class
