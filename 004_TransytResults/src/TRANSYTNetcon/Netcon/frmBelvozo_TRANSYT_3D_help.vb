' Help dialog whose OK button closes it; its text is translated while it is built.
Namespace TRANSYTNetcon.Netcon
Friend Class frmBelvozo_TRANSYT_3D_help

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub frmBelvozo_TRANSYT_3D_help_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
        ' Runs after InitializeComponent, because the controls and components it translates exist
        ' only from then on.
        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)
    End Sub
End Class
End Namespace
