' An about box that, on each licence update, fills three labels with licence text: one for the
' main application and one each for two bundled modules. Both constructors reach the base form
' with a mode, then build and translate the controls.
Imports App.Common
Imports Licensing

Namespace TRANSYT_GUI.Forms
Partial Class frmAboutBoxTRANSYT

    Public Sub New()
        ' The parameterless constructor always opens in Standard mode.
        Me.New(FrameworkGui.Forms.frmAboutBox.AboutMode.Standard)
    End Sub 'New

    Public Sub New(mode As FrameworkGui.Forms.frmAboutBox.AboutMode)
        MyBase.New(mode)
        InitializeComponent()
        ' Runs after InitializeComponent so the labels added here are translated too.
        Localisation.Translator.TranslateFormAndComponents(Me, components)
    End Sub

    Protected Overrides Sub OnLicenceUpdated(licenceManager As LicenceManager)
        ' With the /quickload argument, the method returns before touching any label, so they keep
        ' their designer text.
        If My.Application.CommandLineArgs.Contains("/quickload") Then Exit Sub

        ' In demo mode every label shows the same translated notice and no licence is looked up.
        If AppHost.ElvitroApplication.Demo Then
            lblLicence.Text = Localisation.Translator.Translate("DEMO VERSION")
            lblLicenceARCADY.Text = Localisation.Translator.Translate("DEMO VERSION")
            lblLicencePICADY.Text = Localisation.Translator.Translate("DEMO VERSION")
            Exit Sub
        End If

        Dim textTransyt = AppHost.ElvitroApplication.Licences.GetLicenceText("TRANSYT 16")
        ' The label reads as the application title, a colon, a space and the licence text.
        lblLicence.Text = String.Format("{0}:{1}{2}", My.Application.Info.Title, " ", textTransyt)

        Dim textArc = AppHost.ElvitroApplication.Licences.GetLicenceText("ARCADY 7")
        ' Later checks overwrite earlier ones, so the last licensed module's text wins; with
        ' neither licensed, the base text stays.
        If AppHost.ElvitroApplication.Licences.IsLicensed("ARCADY 8 - Roundabout Module") Then
            textArc = AppHost.ElvitroApplication.Licences.GetLicenceText("ARCADY 8 - Roundabout Module")
        End If
        If AppHost.ElvitroApplication.Licences.IsLicensed("ARCADY 9 - Roundabout Module") Then
            textArc = AppHost.ElvitroApplication.Licences.GetLicenceText("ARCADY 9 - Roundabout Module")
        End If
        lblLicenceARCADY.Text = String.Format("ARCADY:{1}{2}", My.Application.Info.Title, " ", textArc)

        Dim textPic = AppHost.ElvitroApplication.Licences.GetLicenceText("PICADY 5")
        If AppHost.ElvitroApplication.Licences.IsLicensed("PICADY 8 - Priority Intersection Module") Then
            textPic = AppHost.ElvitroApplication.Licences.GetLicenceText("PICADY 8 - Priority Intersection Module")
        End If
        If AppHost.ElvitroApplication.Licences.IsLicensed("PICADY 9 - Priority Intersection Module") Then
            textPic = AppHost.ElvitroApplication.Licences.GetLicenceText("PICADY 9 - Priority Intersection Module")
        End If
        lblLicencePICADY.Text = String.Format("PICADY:{1}{2}", My.Application.Info.Title, " ", textPic)

    End Sub

End Class
End Namespace
