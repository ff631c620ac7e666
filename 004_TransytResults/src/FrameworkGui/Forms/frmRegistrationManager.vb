' Builds a licence registration dialog from a LicenceManager passed to the constructor. The load
' handler places one registration control per major product in the main panel and one per
' remaining licence in the additional group. It records each ProductLicence data source it creates
' so the closing handler can release them. The close button asks for confirmation when no major
' product has a non-demo licence. A help button opens the registration PDF supplied by the
' application host.
Imports System.Windows.Forms
Imports FrameworkGui.Controls
Imports Licensing
Imports App.FileLoading
Imports App.Common
Imports Localisation

Namespace FrameworkGui.Forms
''' <summary>
'''     Registration form
''' </summary>
Friend Class frmRegistrationManager
    ''' <summary>
    '''     Licence manager
    ''' </summary>
    Private WithEvents _licences As LicenceManager

    ''' <summary>
    '''     List of registration components
    ''' </summary>
    Private ReadOnly list_0 As List(Of ProductLicence) = New List(Of ProductLicence)()

    ''' <summary>
    '''     Registration form
    ''' </summary>
    Public Sub New(licences As LicenceManager)
        MyBase.New()

        Me.InitializeComponent()

        ' Translation of the designer-created text and components runs before the host check, so
        ' it happens even when construction stops early.
        Translator.TranslateFormAndComponents(Me, components)

        ' With no application host, the constructor returns here, leaving _licences unset and
        ' skipping the translated title.
        If AppHost.ElvitroApplication Is Nothing Then
            Return
        End If


        _licences = licences

        Text = Translator.Translate("Manage Licences")
    End Sub

    ''' <summary>
    '''     Close button event will prevent lack of licence to close
    '''     registration form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' The flag becomes True as soon as any major product's type is not Tier.Demo. With one
        ' Demo and one other product, the form closes without a prompt. With no major products,
        ' the flag stays False and the prompt appears.
        Dim canContinue As Boolean = False

        For Each product As Licence In _licences.MajorProducts.Values
            If product.LicenceType <> Tier.Demo Then
                canContinue = True
            End If
        Next

        If Not canContinue Then
            'Message - main product is not registered
            Dim message As String = Translator.Translate("N/A")
            ' A count of exactly 1 picks the singular wording. A count of 0 or 2 or more picks the
            ' "No main products" wording.
            If _licences.MajorProducts.Count = 1 Then
                message = Translator.Translate(
                    "The main product is not registered.   If you continue, the program will run in demonstration mode.")
            Else
                message = Translator.Translate(
                    "No main products are registered.  If you continue, the program will run in demonstration mode.")
            End If

            Dim result As MsgBoxResult = MsgBox(message, MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Translator.Translate("Registration"))

            ' Any answer other than OK, such as Cancel, keeps the dialog open.
            If result <> MsgBoxResult.Ok Then
                Return
            End If
        End If

        Me.Close()
    End Sub

    ''' <summary>
    '''     Initialises form area components
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmRegistrationManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'change translation of form layout
        Text = Translator.Translate("Manage Licences")

        ' ord is never incremented, so every main-product control receives TabIndex 0.
        Dim ord As Integer = 0
        ' Both panels are emptied first, so the controls added below are the only ones present.
        flwMainProduct.Controls.Clear()
        flwAdditionalProducts.Controls.Clear()

        For Each product As Licence In _licences.MajorProducts.Values
            Dim dataSource As ProductLicence = New ProductLicence(_licences, product.ProductName)
            Dim reg As ProductRegistrationControl = New ProductRegistrationControl(_licences)
            reg.Padding = New Padding(0, 5, 0, 0)
            flwMainProduct.Controls.Add(reg)
            reg.DataSource = dataSource
            reg.TabIndex = ord
            ' Every data source is recorded so FormClosing can call ReleaseResources on it.
            Me.list_0.Add(dataSource)
        Next product

        If flwMainProduct.Controls.Count = 0 Then flwMainProduct.Visible = False

        For Each moduleLicence As Licence In _licences.Licences.Values
            ' Licences that are also major products are skipped, so each product appears in only
            ' one panel.
            If Not _licences.MajorProducts.ContainsKey(moduleLicence.ProductName) Then
                Dim dataSource As ProductLicence = New ProductLicence(_licences, moduleLicence.ProductName)
                Dim licence As ProductRegistrationControl = New ProductRegistrationControl(_licences)
                flwAdditionalProducts.Controls.Add(licence)
                licence.DataSource = dataSource
                ' The count is read after the add, so the first additional control gets TabIndex 1
                ' and the second gets 2.
                licence.TabIndex = flwAdditionalProducts.Controls.Count
                Me.list_0.Add(dataSource)
            End If
        Next moduleLicence

        ' When no additional licences remain, the panel and its surrounding group are both hidden.
        If (flwAdditionalProducts.Controls.Count = 0) Then
            flwAdditionalProducts.Visible = False
            grpAdditionalProducts.Visible = False
        End If

        Me.CenterToParent()
    End Sub


    ''' <summary>
    '''     Closing event
    '''     disposes of data sources
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmRegistrationManager_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' This runs on every close path, including after the OK answer in btnClose_Click.
        For Each dataSource As ProductLicence In Me.list_0
            dataSource.ReleaseResources()
        Next dataSource
    End Sub

    ''' <summary>
    '''     Shows PDF documentation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The PDF path comes from the application host, and the remaining arguments are fixed.
        HelpLauncher.OpenHelpFile(AppHost.ElvitroApplication.RegistrationHelpPdf, "help file", "", 0)
    End Sub
End Class
End Namespace
