' Handles three groups of buttons on the Netcon options form, the text-set combo, and the lists of
' background pictures and 3D models. Each defaults button re-reads a fixed list of drawing-style
' settings through XmlHelpers, marks the diagram templates dirty, recalculates the world and
' repopulates the controls. The text-set combo keeps a prompt entry at index 0, and the _isDirty
' flag switches its handler off while the combo is being filled. The background and model lists
' wrap data nodes in BackgroundListItem and AppearanceState. Adding or removing an item edits the
' data model, notifies the diagram and refills the list.
Imports App.Common
Imports App.FileLoading
Imports App.Serialization
Imports App.Utilities
Imports App.Views
Imports BendContracts
Imports DataTypes
Imports DiagramRendering
Imports FlowOverlay
Imports SimulationSettings
Imports Utilities

Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetconOptions
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Re-reads the size of every link, arm and connector text setting named here. The templates
    ''' are then marked dirty and the world recalculated so the diagram redraws with the new values.
    ''' PopulateControls runs last so the form's controls show what was reloaded.
    ''' </summary>
    Private Sub ApplyGeneralOptions(sender As Object, e As EventArgs) Handles cmdDefaultsTEXTSIZES.Click
        Dim graphics As DrawingStyleSettings = NetconDataTransyt.GraphicsOptionsFileTransyt
        ReloadNumericOption(graphics.LinkTextASize)
        ReloadNumericOption(graphics.LinkTextBSize)
        ReloadNumericOption(graphics.LinkTextCSize)
        ReloadNumericOption(graphics.LinkTextDSize)
        ReloadNumericOption(graphics.LinkTextESize)
        ReloadNumericOption(graphics.ArmTextASize)
        ReloadNumericOption(graphics.ArmTextBSize)
        ReloadNumericOption(graphics.ArmTextCSize)
        ReloadNumericOption(graphics.ArmTextESize)
        ReloadNumericOption(graphics.ConnectorTextSize)
        _diagramData.Templates.MarkDirty()
        _diagramData.DiagramDataInternal.World.Recalculate()
        PopulateControls()
    End Sub

    ''' <summary>
    ''' Same sequence as the text sizes button, applied to the overlay settings. It uses a Boolean
    ''' reader for InterpolateValues and the colour reader for the two colour settings.
    ''' </summary>
    Private Sub ApplyOverlayOptions(sender As Object, e As EventArgs) Handles cmdDefaultsAPPEARANCEDATAOVERLAYS.Click
        Dim graphics As DrawingStyleSettings = NetconDataTransyt.GraphicsOptionsFileTransyt
        ReadSettingValue(graphics.InterpolateValues)
        ReloadNumericOption(graphics.LinkCtmOccupancyScaler)
        ReloadNumericOption(graphics.LinkCtmFlowScaler)
        ReloadNumericOption(graphics.LinkQueueWidth)
        ReloadNumericOption(graphics.OverlayBoxWidth)
        ReloadNumericOption(graphics.OverlayBoxAlpha)
        ReloadNumericOption(graphics.OverlayBoxPowScaler)
        ReloadDefaultValue(graphics.OverlayBoxRootColour)
        ReloadNumericOption(graphics.CtmBladeWidth)
        ReloadNumericOption(graphics.QuantityScalingHeight3D)
        ReloadNumericOption(graphics.QuantityScalingBaseSize3D)
        ReloadDefaultValue(graphics.QuantityBarColour3D)
        _diagramData.Templates.MarkDirty()
        _diagramData.DiagramDataInternal.World.Recalculate()
        PopulateControls()
    End Sub

    ''' <summary>
    ''' Same sequence again, for the colours, widths and arrow or tail sizes of link and location
    ''' connectors.
    ''' </summary>
    Private Sub ApplyLayerOptions(sender As Object, e As EventArgs) Handles cmdDefaultsAPPEARANCELINKSCONNECTORS.Click
        Dim graphics As DrawingStyleSettings = NetconDataTransyt.GraphicsOptionsFileTransyt
        ReloadDefaultValue(graphics.LinkConnectorColour)
        ReloadNumericOption(graphics.LinkConnectorWidth)
        ReloadNumericOption(graphics.LinkConnectorArrowSize)
        ReloadNumericOption(graphics.LinkConnectorTailSize)
        ReloadDefaultValue(graphics.LinkConnectorStubColour)
        ReloadDefaultValue(graphics.LocationConnectorColour)
        ReloadNumericOption(graphics.LocationConnectorWidth)
        ReloadNumericOption(graphics.LocationConnectorArrowSize)
        _diagramData.Templates.MarkDirty()
        _diagramData.DiagramDataInternal.World.Recalculate()
        PopulateControls()
    End Sub

    ''' <summary>
    ''' Reads the text that XmlHelpers holds for this item's id, parses it as a Boolean and writes
    ''' it back into the same item.
    ''' </summary>
    Private Sub ReadSettingValue(value As BoolDataItem)
        value.Value = XmlHelpers.UtilXmlIO.ParseBoolean(XmlHelpers.UtilXml.GetIdValue(value))
    End Sub

    ''' <summary>
    ''' Like ReadSettingValue, but the text is parsed as a Double.
    ''' </summary>
    Private Sub ReloadNumericOption(value As DoubleField)

        value.Value = XmlHelpers.UtilXmlIO.ParseDouble(XmlHelpers.UtilXml.GetIdValue(value))
    End Sub

    ''' <summary>
    ''' Colours are not parsed from an id value; they come from GetDefaultPoint applied to the
    ''' item's schema.
    ''' </summary>
    Private Sub ReloadDefaultValue(value As ColourDataItem)

        value.Value = XmlHelpers.UtilXml.GetDefaultPoint(value.Schema)
    End Sub

    ''' <summary>
    ''' Integer counterpart of the readers above.
    ''' </summary>
    Private Sub ReloadOptionValue(value As IntNode)
        value.Value = XmlHelpers.UtilXmlIO.ParseInteger(XmlHelpers.UtilXml.GetIdValue(value))
    End Sub


    ''' <summary>
    ''' Asks for a name with InputBox and passes the reply through SanitiseId. An empty result, such
    ''' as the reply from a cancelled InputBox, skips the add.
    ''' </summary>
    Private Sub OnAddTextSet(sender As Object, e As EventArgs) Handles cmdTextSetAdd.Click
        Dim newName As String = DataModelUtilities.UtilDataModelId.SanitiseId(InputBox(
                                                             Localisation.Translator.Translate(
                                                                 "Enter a name for new Text Set.  It will then be saved in your personal user preferences and can be applied to any file."),
                                                             Localisation.Translator.Translate("Add Text Set"),
                                                             Localisation.Translator.Translate("New Text Set")), False)
        ' The name goes through UtilDataModelId.SanitiseId before this check, and the new set is
        ' built from the current file's texts.
        If newName IsNot String.Empty Then
            ' The new set stores the texts of the open file's Netcon settings under the sanitised
            ' name, and the file then raises a refresh with this form as the second argument.
            NetconTextsRegistry.NetconTextsManager.AddLayout(newName, DataFileTransyt.TransytData.Netcon.Settings.Texts)
            dataFile.RaiseRefresh(True, Me)
        End If
    End Sub

    ''' <summary>
    ''' The handler OnTextSetChanged reacts to every selection change. _isDirty is held False while
    ''' the items are cleared, refilled and reset to index 0, so none of those changes loads a set.
    ''' Entry 0 is a translated prompt; the saved layouts follow it in the order AllLayouts gives
    ''' them.
    ''' </summary>
    Private Sub PopulateTextSets()
        _isDirty = False
        cmbTextSet.Items.Clear()
        cmbTextSet.Items.Add(Localisation.Translator.Translate("Load text set..."))
        For Each elem As String In NetconTextsRegistry.NetconTextsManager.AllLayouts
            cmbTextSet.Items.Add(elem)
        Next
        cmbTextSet.SelectedIndex = 0
        _isDirty = True
    End Sub

    ''' <summary>
    ''' Acts only when filling is finished and a real set is picked. Picking the prompt at index 0
    ''' does nothing.
    ''' </summary>
    Private Sub OnTextSetChanged(sender As Object, e As EventArgs) Handles cmbTextSet.SelectedValueChanged
        If _isDirty AndAlso
           Not cmbTextSet.SelectedIndex = 0 Then
            ' Copies the chosen layout's texts into the open file's text settings, replacing the
            ' texts the file had.
            NetconTextsRegistry.NetconTextsManager.ReadLayoutTexts(cmbTextSet.SelectedItem.ToString(),
                            DataFileTransyt.TransytData.Netcon.Settings.Texts)
            dataFile.RaiseRefresh(True, Me)
            ' Going back to the prompt lets the same set be picked again later. The selection
            ' change this causes re-enters the handler, which does nothing because the index is 0.
            cmbTextSet.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Throws NotSupportedException when no texts manager exists. Otherwise it shows the manager
    ''' dialog modally and centred on this form, then refills the combo so it lists the manager's
    ''' current layouts.
    ''' </summary>
    Private Sub OnManageTexts(sender As Object, e As EventArgs) Handles cmdTextManage.Click
        If NetconTextsRegistry.NetconTextsManager Is Nothing Then
            Throw New NotSupportedException(
                "Netcon texts are not supported - if support is required then create a NetCon View Manager.")
        End If

        Dim managerTexts As New TRANSYTNetcon.Netcon.frmManageTexts(NetconTextsRegistry.NetconTextsManager, DataFileTransyt) _
            With {.StartPosition = FormStartPosition.CenterParent}
        managerTexts.ShowDialog()
        managerTexts.Dispose()
        PopulateTextSets()
    End Sub

    ''' <summary>
    ''' Lets the user pick the 3D models folder, starting from the stored one.
    ''' </summary>
    Private Sub OnSelect3DModelFolder(sender As Object, e As EventArgs) Handles cmdSet3DModelsFolder.Click
        Dim folderDialog As FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        folderDialog.ShowNewFolderButton = True
        folderDialog.SelectedPath = AppHost.SettingsFramework.FolderFor3DModels
        folderDialog.Description = Localisation.Translator.Translate("Select the folder where 3D models are stored.")
        Dim result As DialogResult = folderDialog.ShowDialog
        ' Any result other than Cancel, not only OK, stores the selected path.
        If Not result = System.Windows.Forms.DialogResult.Cancel Then
            AppHost.SettingsFramework.FolderFor3DModels = (folderDialog.SelectedPath)
            dataFile.RaiseRefresh(False, Me)

        End If
        folderDialog.Dispose()
        ' The model list is refilled and the diagram notified whether or not the folder changed.
        ' The folder text box is refilled as part of FillModelList.
        FillModelList()

        Me.DataFileTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

#Region "Backgrounds and 3D models"

    ''' <summary>
    ''' Lists the diagram's backgrounds. Nothing is selected afterwards, so the tint and alpha
    ''' controls act on no background until one is picked.
    ''' </summary>
    Private Sub FillBackgroundList()
        listBkGnd.Items.Clear()
        For Each background As IBackground In DataFileTransyt.TransytData.Netcon.Backgrounds.Backgrounds
            ' Each entry is a BackgroundListItem, and its ToString supplies the background's
            ' description as the list text.
            listBkGnd.Items.Add(New BackgroundListItem(background))
        Next
        _linkAppearanceState = Nothing
        pictPrevBkGnd.Image = Nothing
    End Sub

    ''' <summary>
    ''' Lists the diagram's 3D models and shows the folder they are read from.
    ''' </summary>
    Private Sub FillModelList()
        txt3DModelsFolder.Text = AppHost.SettingsFramework.FolderFor3DModels
        listModels.Items.Clear()
        For Each model As IModel In DataFileTransyt.TransytData.Netcon.Models.Models
            ' AppearanceState.ToString returns the model's Filename value, so the list shows the
            ' stored path rather than the description.
            listModels.Items.Add(New AppearanceState(model))
        Next
        _appearanceState = Nothing
    End Sub

    ''' <summary>
    ''' The picked background is previewed, its tint and alpha are shown and it is selected on the
    ''' diagram.
    ''' </summary>
    Private Sub OnBackgroundSelected(sender As Object, e As EventArgs) Handles listBkGnd.SelectedIndexChanged
        ' TryCast yields Nothing when the selection is cleared, for example by Items.Clear in
        ' FillBackgroundList. In that case only the preview is emptied.
        _linkAppearanceState = TryCast(listBkGnd.SelectedItem, BackgroundListItem)
        If _linkAppearanceState Is Nothing Then
            pictPrevBkGnd.Image = Nothing
            Exit Sub
        End If
        ' Reading picture decodes the stored base64 into a new Bitmap on each call.
        pictPrevBkGnd.Image = _linkAppearanceState.picture
        clrBackgroundTint.ValueIn = _linkAppearanceState.colour
        sldBackgroundAlpha.ValueIn = _linkAppearanceState.alpha
        _linkAppearanceState.SelectInView(NetconDataTransyt)
    End Sub

    ''' <summary>
    ''' Keeps the picked model and, when there is one, selects it in the view and zooms to it.
    ''' </summary>
    Private Sub OnModelSelected(sender As Object, e As EventArgs) Handles listModels.SelectedIndexChanged
        _appearanceState = TryCast(listModels.SelectedItem, AppearanceState)
        If _appearanceState IsNot Nothing Then
            _appearanceState.SelectInView(NetconDataTransyt)
        End If
    End Sub

    ''' <summary>
    ''' Adds a picture as a background: the picture is kept in the data file, named after its file
    ''' and laid out at its pixel size around the centre of the view.
    ''' </summary>
    Private Sub OnAddBackground(sender As Object, e As EventArgs) Handles cmdAddBkGnd.Click
        Using openDialog As New OpenFileDialog()
            openDialog.Filter = Localisation.Translator.Translate("Pictures") & "|*.bmp;*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff|" & Localisation.Translator.Translate("All files") & "|*.*"
            openDialog.InitialDirectory = _cachedPath
            If openDialog.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            _cachedPath = IO.Path.GetDirectoryName(openDialog.FileName)

            ' The file's raw bytes are stored in the data file as a base64 string. The same string
            ' is decoded here only to learn the picture's pixel size.
            Dim image As String = Convert.ToBase64String(IO.File.ReadAllBytes(openDialog.FileName))
            Dim picture As Bitmap = FileIo.LoadBitmap(image)
            Dim backgrounds As TransytResults.BackgroundList = DataFileTransyt.TransytData.Netcon.Backgrounds
            ' The node is created under the background list and filled in before AttachNode adds
            ' it to the data file.
            Dim background As TransytResults.NetconBackground = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TransytResults.NetconBackground)(backgrounds)
            ' Pictures are cached by description, so each background gets a description of its own.
            Dim description As String = IO.Path.GetFileName(openDialog.FileName)
            ' Example: if "map.png" and "map.png (2)" already exist, the loop tries "map.png (2)"
            ' and then settles on "map.png (3)".
            Dim existing As List(Of String) = backgrounds.Backgrounds.Select(Function(item) item.Description.Value).ToList()
            Dim number As Integer = 1
            Dim uniqueDescription As String = description
            While existing.Contains(uniqueDescription)
                number += 1
                uniqueDescription = String.Format("{0} ({1})", description, number)
            End While
            background.Description.Value = uniqueDescription
            background.Image.Value = image
            background.width.Value = picture.Width
            background.height.Value = picture.Height
            ' LookAt is a direction: the centre of the view is where the line of sight meets the ground.
            Dim centre As Framework.GenericClasses.Geometry.Vector3D = NetconDataTransyt.Camera.Position - NetconDataTransyt.Camera.LookAt * (NetconDataTransyt.Camera.Position.z / NetconDataTransyt.Camera.LookAt.z)
            ' One world unit per pixel. An 800 by 600 picture centred at (0, 75) gets Start (-400,
            ' -225, 0) and End (400, 375, 0).
            Dim halfSize As New Framework.GenericClasses.Geometry.Vector3D(picture.Width / 2, picture.Height / 2, 0)
            background.Start.Value = New Framework.GenericClasses.Geometry.Vector3D(centre.x, centre.y, 0) - halfSize
            background.[End].Value = New Framework.GenericClasses.Geometry.Vector3D(centre.x, centre.y, 0) + halfSize
            DataModelUtilities.UtilDataModelModification.AttachNode(DataFileTransyt, background, True)
        End Using
        ' Runs after the dialog is disposed. It is not reached when the dialog is cancelled,
        ' because Exit Sub leaves the method first.
        DataFileTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        FillBackgroundList()
    End Sub

    ''' <summary>
    ''' Does nothing when no background is picked. Otherwise it removes the node, notifies the
    ''' diagram and refills the list, which leaves nothing selected.
    ''' </summary>
    Private Sub OnRemoveBackground(sender As Object, e As EventArgs) Handles cmdRemBkGnd.Click
        Dim selected As BackgroundListItem = TryCast(listBkGnd.SelectedItem, BackgroundListItem)
        If selected Is Nothing Then Exit Sub
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFileTransyt, selected.XBackground, True)
        DataFileTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        FillBackgroundList()
    End Sub

    Private Sub OnRemoveAllBackgrounds(sender As Object, e As EventArgs) Handles cmdRemAllBkGnd.Click
        ' Iterates a copy made by ToList so that each RemoveNode does not change the sequence
        ' being enumerated.
        For Each background As IBackground In DataFileTransyt.TransytData.Netcon.Backgrounds.Backgrounds.ToList()
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFileTransyt, background, True)
        Next
        DataFileTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        FillBackgroundList()
    End Sub

    ''' <summary>
    ''' Saves the picked background's picture to a file.
    ''' </summary>
    Private Sub OnExportBackground(sender As Object, e As EventArgs) Handles cmdExportBkGnd.Click
        Dim selected As BackgroundListItem = TryCast(listBkGnd.SelectedItem, BackgroundListItem)
        If selected Is Nothing Then Exit Sub
        Using saveDialog As New SaveFileDialog()
            saveDialog.Filter = "PNG|*.png"
            saveDialog.InitialDirectory = _cachedPath
            ' The suggested name is the description without its extension, plus ".png". Example:
            ' "map.png (2)" counts ".png (2)" as its extension, so the suggestion is "map.png".
            saveDialog.FileName = IO.Path.GetFileNameWithoutExtension(selected.description) & ".png"
            If saveDialog.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub
            _cachedPath = IO.Path.GetDirectoryName(saveDialog.FileName)
            ' The picture is decoded from the stored base64 and always written as PNG, whatever
            ' the source file's format was.
            selected.picture.Save(saveDialog.FileName, System.Drawing.Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' Adds a 3D model file from the models folder, laid out across the centre of the view.
    ''' </summary>
    Private Sub OnAddModel(sender As Object, e As EventArgs) Handles cmdAddModel.Click
        Using openDialog As New OpenFileDialog()
            openDialog.Filter = Localisation.Translator.Translate("3D models") & "|*.dae|" & Localisation.Translator.Translate("All files") & "|*.*"
            openDialog.InitialDirectory = AppHost.SettingsFramework.FolderFor3DModels
            If openDialog.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub

            Dim models As TransytResults.ModelList = DataFileTransyt.TransytData.Netcon.Models
            Dim model As TransytResults.NetconModel = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TransytResults.NetconModel)(models)
            model.Description.Value = IO.Path.GetFileNameWithoutExtension(openDialog.FileName)
            ' The full path chosen in the dialog is stored, so the file does not need to sit in
            ' the models folder.
            model.Filename.Value = openDialog.FileName
            Dim centre As Framework.GenericClasses.Geometry.Vector3D = NetconDataTransyt.Camera.Position - NetconDataTransyt.Camera.LookAt * (NetconDataTransyt.Camera.Position.z / NetconDataTransyt.Camera.LookAt.z)
            ' The model spans 20 units along x at ground level, centred on the view centre. A
            ' centre of (5, 75) gives Start (-5, 75, 0) and End (15, 75, 0).
            model.Start.Value = New Framework.GenericClasses.Geometry.Vector3D(centre.x - 10, centre.y, 0)
            model.[End].Value = New Framework.GenericClasses.Geometry.Vector3D(centre.x + 10, centre.y, 0)
            DataModelUtilities.UtilDataModelModification.AttachNode(DataFileTransyt, model, True)
        End Using
        DataFileTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        FillModelList()
    End Sub

    ''' <summary>
    ''' Mirrors OnRemoveBackground for the model list.
    ''' </summary>
    Private Sub OnRemoveModel(sender As Object, e As EventArgs) Handles cmdRemModel.Click
        Dim selected As AppearanceState = TryCast(listModels.SelectedItem, AppearanceState)
        If selected Is Nothing Then Exit Sub
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFileTransyt, selected.XModel, True)
        DataFileTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        FillModelList()
    End Sub

#End Region

    ''' <summary>
    ''' List entry for one 3D model data node. It links the entry to the matching ModelView in the
    ''' view world.
    ''' </summary>
    Private Class AppearanceState

        Public ReadOnly Property XModel As IModel

        Public Sub New(xModelIn As IModel)
            XModel = xModelIn
        End Sub

        Public Overrides Function ToString() As String
            Return XModel.Filename.Value
        End Function

        ''' <summary>
        ''' Finds the view whose data node equals XModel, makes it the only selection and fits the
        ''' camera to its two corner positions with a factor of 3.0. If no view matches, nothing
        ''' changes.
        ''' </summary>
        Public Sub SelectInView(netcon As TransytNetconView)
            Dim model3DDisplay As ModelView
            For Each model3DDisplay In netcon.ViewWorldTransyt.Models
                If model3DDisplay.Model.XDataNodeItem.Equals(XModel) Then
                    netcon.SelectionManager.SelectOne(model3DDisplay, True)
                    netcon.Camera.FitToBounds(model3DDisplay.CornerNodeA.Model3DNode.Position.Value,
                        model3DDisplay.CornerNodeB.Model3DNode.Position.Value, 3.0)
                    Exit For
                End If
            Next
        End Sub
        ''' <summary>
        ''' Recalculates only the first model view whose data node equals XModel.
        ''' </summary>
        Public Sub ActivateModel(netcon As TransytNetconView)
            Dim model3DDisplay As ModelView
            For Each model3DDisplay In netcon.ViewWorldTransyt.Models
                If model3DDisplay.Model.XDataNodeItem.Equals(XModel) Then
                    model3DDisplay.Model.Recalculate()
                    Exit For
                End If
            Next
        End Sub

    End Class


    ''' <summary>
    ''' List entry for one background data node. Every property reads or writes the node directly,
    ''' so the entry holds no copy of its own.
    ''' </summary>
    Private Class BackgroundListItem
        Public ReadOnly Property XBackground As IBackground


        Public ReadOnly Property description As String
            Get
                Return XBackground.Description.Value
            End Get
        End Property
        Public ReadOnly Property picture As Bitmap
            Get
                Return FileIo.LoadBitmap(XBackground.Image.Value)
            End Get
        End Property
        ''' <summary>
        ''' The setter replaces only red, green and blue and keeps the stored alpha. Example: stored
        ''' (10, 20, 30, 128), set to red gives (255, 0, 0, 128).
        ''' </summary>
        Public Property colour As Colour
            Get
                Return XBackground.BackgroundColour.Value
            End Get
            Set(value As Colour)
                XBackground.BackgroundColour.Value = New Colour(value.RedGdi,
                        value.GreenGdi, value.BlueGdi, XBackground.BackgroundColour.Value.AlphaGdi,
                        Colour.ColourSpace.Gdi)
            End Set
        End Property
        ''' <summary>
        ''' The setter keeps the stored red, green and blue and replaces only the GDI alpha.
        ''' </summary>
        Public Property alpha As Integer
            Get
                Return CInt(XBackground.BackgroundColour.Value.AlphaGdi)
            End Get
            Set(value As Integer)
                XBackground.BackgroundColour.Value = New Colour(XBackground.BackgroundColour.Value.RedGdi,
                           XBackground.BackgroundColour.Value.GreenGdi, XBackground.BackgroundColour.Value.BlueGdi,
                           value, Colour.ColourSpace.Gdi)
            End Set
        End Property

        Public Sub New(xbackgroundIn As IBackground)
            XBackground = xbackgroundIn
        End Sub

        Public Overrides Function ToString() As String
            Return description
        End Function

        ''' <summary>
        ''' Switches the view to the "BACKDROP_SELECTION" mode before selecting. It then selects the
        ''' matching overlay alone and fits the camera to its points with a factor of 2.0.
        ''' </summary>
        Public Sub SelectInView(netcon As TransytNetconView)
            netcon.NetconModes.CurrentMode = netcon.NetconModes.GetMode("BACKDROP_SELECTION")

            For Each b As BackgroundOverlay In netcon.ViewWorldTransyt.Backgrounds
                If b.Background.XDataNodeItem.
                        Equals(XBackground) Then
                    netcon.SelectionManager.SelectOne(b, True)
                    netcon.Camera.FitToPoints(b.Points, 2.0)
                    Exit For
                End If
            Next
        End Sub
        ''' <summary>
        ''' Recalculates only the first background overlay whose data node equals XBackground.
        ''' </summary>
        Public Sub ActivateBackground(netcon As TransytNetconView)

            For Each backgoundView As BackgroundOverlay In netcon.ViewWorldTransyt.Backgrounds
                If backgoundView.Background.XDataNodeItem.Equals(XBackground) Then
                    backgoundView.Background.Recalculate()
                    Exit For
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Parameterless callback type.
    ''' </summary>
    Public Delegate Sub ApplyHandler()

    ''' <summary>
    ''' Values run from 0 to 3 in increasing order, so they compare and convert to Integer in that
    ''' order.
    ''' </summary>
    Public Enum DisplayMode
        Off = 0
        Low = 1
        Medium = 2
        High = 3
    End Enum

    ''' <summary>
    ''' Six levels, numbered 0 to 5 to match their Integer values.
    ''' </summary>
    Public Enum LayerMode
        Level0 = 0
        Level1 = 1
        Level2 = 2
        Level3 = 3
        Level4 = 4
        Level5 = 5
    End Enum

End Class
End Namespace
