' Carries changes made in the Netcon appearance options dialog into
' NetconDataTransyt.GraphicsOptionsFileTransyt, then recalculates the diagram world so the drawing
' picks them up. Shared handlers for colour pickers, sliders and checkboxes find the changed
' control by its Name and write the matching setting; some controls write a link and an arm
' setting together. Each link or arm text slot has two buttons: one applies a field selection and
' the other opens a field menu. Both use a DisplayXPathBinding that GetTextLabel builds from a
' schema element pair and that slot's XPath and Show settings. ApplyAllOptions reloads a fixed set
' of general options and then repopulates the controls.
Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetconOptions
 Inherits FrameworkGui.Forms.frmTemplateMDIChild

#Region "Private Methods"

  ''' <summary>
  ''' Shared handler for every colour picker on the form. strName is the picker's control Name, and
  ''' each Case compares it with a picker's Name at run time. A picker that raises this event
  ''' without a matching Case reaches Case Else and throws, so adding a picker also means adding its
  ''' Case here.
  ''' </summary>
  Private Sub OnColourOptionChanged(sender As Object, strName As String, _clrNew As App.Utilities.Colour)

    ' Process change:
    With NetconDataTransyt.GraphicsOptionsFileTransyt
      Select Case strName
        ' The background tint goes to _linkAppearanceState, not to the options file. When that
        ' state is Nothing, the new colour is dropped, but both worlds below are still
        ' recalculated.
        Case clrBackgroundTint.Name : If Not (_linkAppearanceState Is Nothing) Then _linkAppearanceState.colour = _clrNew

        ' Links
        Case clrLinkID.Name : .LinkIdColour.Value = _clrNew : .ArmIdColour.Value = _clrNew
        ' The link ID colour is also written to ArmIdColour, so picking a link ID colour
        ' overwrites whatever clrArmID last set. Choosing clrArmID afterwards changes only the arm
        ' colour.
        Case clrLinkNormalArrow.Name : .LinkStdArrowsColour.Value = _clrNew
        ' The link pedestrian arrow colour is written to ArmPedArrowsColour as well;
        ' clrArmPedArrow sets only the arm value.
        Case clrLinkPedArrow.Name : .LinkPedArrowsColour.Value = _clrNew : .ArmPedArrowsColour.Value = _clrNew
        Case clrLinkConnector.Name : .LinkConnectorColour.Value = _clrNew
        Case clrLocationConnector.Name : .LocationConnectorColour.Value = _clrNew
        Case clrLinkConnectorStub.Name : .LinkConnectorStubColour.Value = _clrNew
        Case clrLinkConFlowCone.Name : .LinkConnectorFlowConeColour.Value = _clrNew

        'Arms
        Case clrArmID.Name : .ArmIdColour.Value = _clrNew
        Case clr3dBars.Name : .QuantityBarColour3D.Value = _clrNew
        Case clrOtherOverlays.Name : .OverlayBoxRootColour.Value = _clrNew
        Case clrArmArrow.Name : .ArmStdArrowsColour.Value = _clrNew
        Case clrArmPedArrow.Name : .ArmPedArrowsColour.Value = _clrNew
        Case clrArmFlowConeColour.Name : .LinkConnectorFlowConeColour.Value = _clrNew


        ' Nodes
        Case clrNodeTrafficCone.Name : .NodeTrafficConeColour.Value = _clrNew
        Case clrNodeSignalsCone.Name : .NodeSignalsConeColour.Value = _clrNew

        ' Dialog
        Case clrBackground.Name : .BackgroundColour.Value = _clrNew
        Case clrForeground.Name : .ForegroundColour.Value = _clrNew
        Case clrStoplineOverride.Name : .StoplineColour.Value = _clrNew
        Case Else : Throw New NotImplementedException(String.Format(Localisation.Translator.Translate("Colour - Missing option! ( {0} )"), strName))
      End Select
    End With

    ' Refresh World:
    NetconDataTransyt.ViewWorldTransyt.WorldTransyt.Recalculate()
    ' Both the TRANSYT view world and the diagram's internal world are recalculated, so either
    ' view redraws with the new colour.
    _diagramData.DiagramDataInternal.World.Recalculate()
  End Sub

  ''' <summary>
  ''' Shared handler for every slider, identified by control Name just as in OnColourOptionChanged.
  ''' Most cases copy dblValueNew into a Double option unchanged. The two alpha cases round it with
  ''' CInt, which uses banker's rounding: 127.5 becomes 128 and 126.5 becomes 126.
  ''' </summary>
  Private Sub OnSliderOptionChanged(sender As Object, strName As String, dblValueNew As Double)

    ' Process change:
    With NetconDataTransyt.GraphicsOptionsFileTransyt
      Select Case strName

        ' Background
        Case sldBackgroundAlpha.Name : If Not (_linkAppearanceState Is Nothing) Then _linkAppearanceState.alpha = CInt(dblValueNew)

        ' Links
        Case sldLinkWidth.Name : .LinkWidth.Value = dblValueNew
        Case sldLinkIDSize.Name : .LinkIdSize.Value = dblValueNew
        Case sldLinkArrowSize.Name : .LinkArrowSize.Value = dblValueNew
        Case sldLocationSize.Name : .LocationSize.Value = dblValueNew
        Case sldLocationIDSize.Name : .LocationIdSize.Value = dblValueNew

        ' Arms
        Case sldArmWidth.Name : .ArmWidth.Value = dblValueNew
        Case sldArmArrowSize.Name : .ArmArrowSize.Value = dblValueNew

        ' Connectors
        Case sldLinkConArrowSize.Name : .LinkConnectorArrowSize.Value = dblValueNew
        Case sldLocationConArrowSize.Name : .LocationConnectorArrowSize.Value = dblValueNew
        Case sldLinkConTailSize.Name : .LinkConnectorTailSize.Value = dblValueNew
        Case sldStoplineSize.Name : .StoplineThickness.Value = dblValueNew

        ' Nodes
        Case sldNodeSize.Name : .NodeSize.Value = dblValueNew
        Case sldNodeIDSize.Name : .NodeIdSize.Value = dblValueNew

        ' Overlays
        Case sldOverlayBoxAlpha.Name : .OverlayBoxAlpha.Value = dblValueNew

        ' Text
        Case sldLinkTextSizeA.Name : .LinkTextASize.Value = dblValueNew
        Case sldLinkTextSizeB.Name : .LinkTextBSize.Value = dblValueNew
        Case sldLinkTextSizeC.Name : .LinkTextCSize.Value = dblValueNew
        Case sldLinkTextSizeD.Name : .LinkTextDSize.Value = dblValueNew
        Case sldLinkTextSizeE.Name : .LinkTextESize.Value = dblValueNew
        Case sldConnectorTextSize.Name : .ConnectorTextSize.Value = dblValueNew
        ' The link name text size also drives ArmIdSize. After moving this slider, the arm ID size
        ' matches it until sldArmIDSize is moved again.
        Case sldLinkTextSizeName.Name : .LinkTextNameSize.Value = dblValueNew : .ArmIdSize.Value = dblValueNew
        Case sldArmIDSize.Name : .ArmIdSize.Value = dblValueNew
        Case sldArmTextSizeA.Name : .ArmTextASize.Value = dblValueNew
        Case sldArmTextSizeB.Name : .ArmTextBSize.Value = dblValueNew
        Case sldArmTextSizeC.Name : .ArmTextCSize.Value = dblValueNew
        Case sldArmTextSizeE.Name : .ArmTextESize.Value = dblValueNew

        ' Doubles
        Case sldLinkQueueWidth.Name : .LinkQueueWidth.Value = dblValueNew
        Case sldLinkCtmOccupancyScaler.Name : .LinkCtmOccupancyScaler.Value = dblValueNew
        Case sldLinkCtmFlowScaler.Name : .LinkCtmFlowScaler.Value = dblValueNew
        Case sldOverlayBoxWidth.Name : .OverlayBoxWidth.Value = dblValueNew
        Case sldOverlayBoxPowscaler.Name : .OverlayBoxPowScaler.Value = dblValueNew
        Case sldLinkConWidth.Name : .LinkConnectorWidth.Value = dblValueNew
        Case sldLocationConWidth.Name : .LocationConnectorWidth.Value = dblValueNew
        Case sldBladeWidth.Name : .CtmBladeWidth.Value = dblValueNew
        Case sld3dQuantityScalingHeight.Name : .QuantityScalingHeight3D.Value = dblValueNew
        Case sld3dQuantityScalingBasesize.Name : .QuantityScalingBaseSize3D.Value = dblValueNew
        ' The selection highlight alpha is stored as a whole number first. It is then read back
        ' from the option, so the two shared colours below receive exactly the rounded value that
        ' was saved.
        Case sldSelectionHighlightAlpha.Name
          .SelectionHighlightAlpha.Value = CInt(dblValueNew)
          ' Both shared colours are null-checked because either may not exist yet. A missing one
          ' is skipped and keeps its old alpha.
          If Not App.Common.AppState.KeyTextColor Is Nothing Then App.Common.AppState.KeyTextColor.AlphaGdi = .SelectionHighlightAlpha.Value
          If Not AppGlobals.GlobalSettings.DefaultColorSeven Is Nothing Then AppGlobals.GlobalSettings.DefaultColorSeven.AlphaGdi = .SelectionHighlightAlpha.Value

        ' Unknown slider names throw instead of being ignored, so a slider added to the form
        ' without a Case fails on its first move.
        Case Else : Throw New NotImplementedException(String.Format(Localisation.Translator.Translate("Slider - Missing option! ( {0} )"), strName))
      End Select
    End With

    ' Refresh World:
    _diagramData.DiagramDataInternal.World.Recalculate()
    ' Unlike the colour handler, this recalculates only the diagram's internal world and then
    ' calls MarkDirty on the templates.
    _diagramData.Templates.MarkDirty()
  End Sub

  ''' <summary>
  ''' Shared handler for the checkboxes. The whole body runs only while _isInitialized is False;
  ''' when it is True, a click changes nothing and raises no menu refresh. The sender must be a
  ''' CheckBox, or the CType call throws InvalidCastException.
  ''' </summary>
  Private Sub OnCheckboxOptionChanged(sender As Object, e As System.EventArgs)

    ' Process change:
    If Not _isInitialized Then

      Dim bln_boolNew As CheckBox = CType(sender, CheckBox)
      Dim bln_isChecked As Boolean = bln_boolNew.Checked
      Dim bln_name As String = bln_boolNew.Name

      With NetconDataTransyt.GraphicsOptionsFileTransyt
        Select Case bln_name

        ' Links
          Case chkLinkIdShow.Name : .LinkIdShow.Value = bln_isChecked : .ArmIdShow.Value = bln_isChecked
          Case chkLinkNameShow.Name : .LinkTextNameShow.Value = bln_isChecked : .ArmTextNameShow.Value = bln_isChecked
          Case chkLinkArrowsShow.Name : .LinkArrowsShow.Value = bln_isChecked

        ' Arms
          Case chkArmShowID.Name : .ArmIdShow.Value = bln_isChecked
          Case chkArmShowName.Name : .ArmTextNameShow.Value = bln_isChecked
          ' This direction is reversed for arrows: the arm arrows box sets both the arm and link
          ' settings, while chkLinkArrowsShow sets only the link one.
          Case chkArmShowArrows.Name : .ArmArrowsShow.Value = bln_isChecked : .LinkArrowsShow.Value = bln_isChecked
          Case chkShowUserArrows.Name : .ArmUserArrowsShow.Value = bln_isChecked : .LinkUserArrowsShow.Value = bln_isChecked

        ' Link - Text
          Case chkLinkTextAEnabled.Name : .LinkTextAShow.Value = bln_isChecked
          Case chkLinkTextBEnabled.Name : .LinkTextBShow.Value = bln_isChecked
          Case chkLinkTextDEnabled.Name : .LinkTextDShow.Value = bln_isChecked
          Case chkLinkTextCEnabled.Name : .LinkTextCShow.Value = bln_isChecked
          Case chkLinkTextEEnabled.Name : .LinkTextEShow.Value = bln_isChecked
          Case chkLinkTextConnectorEnabled.Name : .LinkTextConnectorShow.Value = bln_isChecked

        ' Link - 3D stats
          Case chk3DLinkA.Name : .LinkTextA3D.Value = bln_isChecked
          Case chk3DLinkB.Name : .LinkTextB3D.Value = bln_isChecked
          Case chk3DLinkC.Name : .LinkTextC3D.Value = bln_isChecked
          Case chk3DLinkD.Name : .LinkTextD3D.Value = bln_isChecked
          Case chk3DLinkE.Name : .LinkTextE3D.Value = bln_isChecked

        ' Arm Text
          Case chkArmTextAEnabled.Name : .ArmTextAShow.Value = bln_isChecked
          Case chkArmTextBEnabled.Name : .ArmTextBShow.Value = bln_isChecked
          Case chkArmTextCEnabled.Name : .ArmTextCShow.Value = bln_isChecked
          Case chkArmTextEEnabled.Name : .ArmTextEShow.Value = bln_isChecked
          Case chkArmTextConnectorEnabled.Name : .ArmTextConnectorShow.Value = bln_isChecked

        ' Arm - 3D stats
          Case chk3DStreamA.Name : .ArmTextA3D.Value = bln_isChecked
          Case chk3DStreamB.Name : .ArmTextB3D.Value = bln_isChecked
          Case chk3DStreamC.Name : .ArmTextC3D.Value = bln_isChecked
          Case chk3DStreamE.Name : .ArmTextE3D.Value = bln_isChecked

        ' LinkText
          Case chkLinkTextAUnits.Name : .LinkTextAUnits.Value = bln_isChecked
          Case chkLinkTextBUnits.Name : .LinkTextBUnits.Value = bln_isChecked
          Case chkLinkTextDUnits.Name : .LinkTextDUnits.Value = bln_isChecked
          Case chkLinkTextCUnits.Name : .LinkTextCUnits.Value = bln_isChecked
          Case chkLinkTextEUnits.Name : .LinkTextEUnits.Value = bln_isChecked
          Case chkLinkTextConnectorUnits.Name : .LinkTextConnectorUnits.Value = bln_isChecked

        ' ArmText
          Case chkArmTextAUnits.Name : .ArmTextAUnits.Value = bln_isChecked
          Case chkArmTextBUnits.Name : .ArmTextBUnits.Value = bln_isChecked
          Case chkArmTextCUnits.Name : .ArmTextCUnits.Value = bln_isChecked
          Case chkArmTextEUnits.Name : .ArmTextEUnits.Value = bln_isChecked
          Case chkArmTextConnectorUnits.Name : .ArmTextConnectorUnits.Value = bln_isChecked

        ' Display
          Case chkShowLanesOpaque.Name : .ArmLaneOpaque.Value = bln_isChecked
          Case chkShowLanesWhite.Name : .ArmLaneColourWhite.Value = bln_isChecked
          ' The override colour picker is enabled only while the override is on. This keeps the
          ' stopline colour editable only when it will actually be used.
          Case chkStoplineColourOverride.Name : .OverrideStoplineColour.Value = bln_isChecked : clrStoplineOverride.Enabled = bln_isChecked
          Case chkInterpolateValues.Name : .InterpolateValues.Value = bln_isChecked
          ' These two boxes mirror each other and write the same ScaleBackgroundWithDrawing2
          ' setting. In WinForms, setting Checked raises CheckedChanged only when the value
          ' changes. So if the partner box is wired to this handler, its echo finds the value
          ' already matching, and the mirroring stops after one round.
          Case chkScaleBackgroundWithDiagram.Name : chkScale3DModelsWithDiagram.Checked = bln_isChecked : .ScaleBackgroundWithDrawing2.Value = bln_isChecked
          Case chkScale3DModelsWithDiagram.Name : chkScaleBackgroundWithDiagram.Checked = bln_isChecked : .ScaleBackgroundWithDrawing2.Value = bln_isChecked
          Case Else : Throw New NotImplementedException(String.Format("Checkbox - Missing option! ( {0} )", bln_name))
        End Select

        ' Refresh World:
        NetconDataTransyt.ViewWorldTransyt.WorldTransyt.Recalculate()
        _diagramData.DiagramDataInternal.World.Recalculate()
        _diagramData.Templates.MarkDirty()
      End With
      ' Raised after the world recalculation, so subscribers that rebuild the Netcon menus see the
      ' updated option values.
      RaiseEvent RefreshNetconMenus()

    End If

  End Sub

  ''' <summary>
  ''' Each Save handler passes dataFile and its slot's binding to ApplyDisplayTextSelection. The
  ''' slot is chosen by the LayerMode and DisplayMode pair that GetTextLabel maps: link slots A to E
  ''' use Level0 to Level4 with Off, and the link connector uses Level5 with Medium.
  ''' </summary>
  Private Sub SaveLinkTextA(sender As Object, e As EventArgs) Handles cmdLinkTextAXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level0, DisplayMode.Off))
  End Sub
  Private Sub SaveLinkTextB(sender As Object, e As EventArgs) Handles cmdLinkTextBXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level1, DisplayMode.Off))
  End Sub
  Private Sub SaveLinkTextC(sender As Object, e As EventArgs) Handles cmdLinkTextCXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level2, DisplayMode.Off))
  End Sub
  Private Sub SaveLinkTextD(sender As Object, e As EventArgs) Handles cmdLinkTextDXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level3, DisplayMode.Off))
  End Sub
  Private Sub SaveLinkTextE(sender As Object, e As EventArgs) Handles cmdLinkTextEXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level4, DisplayMode.Off))
  End Sub
  Private Sub SaveLinkConnectorText(sender As Object, e As EventArgs) Handles cmdLinkTextConnectorXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level5, DisplayMode.Medium))
  End Sub

  ''' <summary>
  ''' Each Show handler opens FieldSelectContextMenu1 for the same binding as its Save twin. The
  ''' menu appears at the mouse position, which PointToClient converts from screen coordinates to
  ''' this form's client coordinates.
  ''' </summary>
  Private Sub ShowLinkTextAMenu(sender As Object, e As EventArgs) Handles cmdDropLinkTextAXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level0, DisplayMode.Off), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowLinkTextBMenu(sender As Object, e As EventArgs) Handles cmdDropLinkTextBXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level1, DisplayMode.Off), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowLinkTextCMenu(sender As Object, e As EventArgs) Handles cmdDropLinkTextCXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level2, DisplayMode.Off), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowLinkTextDMenu(sender As Object, e As EventArgs) Handles cmdDropLinkTextDXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level3, DisplayMode.Off), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowLinkTextEMenu(sender As Object, e As EventArgs) Handles cmdDropLinkTextEXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level4, DisplayMode.Off), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowLinkConnectorTextMenu(sender As Object, e As EventArgs) Handles cmdDropLinkTextConnectorXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level5, DisplayMode.Medium), Me, Me.PointToClient(Cursor.Position))
  End Sub

  ''' <summary>
  ''' Arm slots use DisplayMode.Low with the same level numbers as the link slots. Level3 is skipped
  ''' because the arm side has no D slot. The arm connector uses Level5 with High.
  ''' </summary>
  Private Sub SaveArmTextA(sender As Object, e As EventArgs) Handles cmdArmTextAXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level0, DisplayMode.Low))
  End Sub
  Private Sub SaveArmTextB(sender As Object, e As EventArgs) Handles cmdArmTextBXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level1, DisplayMode.Low))
  End Sub
  Private Sub SaveArmTextC(sender As Object, e As EventArgs) Handles cmdArmTextCXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level2, DisplayMode.Low))
  End Sub
  Private Sub SaveArmTextE(sender As Object, e As EventArgs) Handles cmdArmTextEXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level4, DisplayMode.Low))
  End Sub
  Private Sub SaveArmConnectorText(sender As Object, e As EventArgs) Handles cmdArmTextConnectorXpath.Click
    Global.Diagram.Menus.FieldSelectionMenu.ApplyDisplayTextSelection(dataFile, GetTextLabel(LayerMode.Level5, DisplayMode.High))
  End Sub

  Private Sub ShowArmTextAMenu(sender As Object, e As EventArgs) Handles cmdDropArmTextAXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level0, DisplayMode.Low), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowArmTextBMenu(sender As Object, e As EventArgs) Handles cmdDropArmTextBXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level1, DisplayMode.Low), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowArmTextCMenu(sender As Object, e As EventArgs) Handles cmdDropArmTextCXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level2, DisplayMode.Low), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowArmTextEMenu(sender As Object, e As EventArgs) Handles cmdDropArmTextEXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level4, DisplayMode.Low), Me, Me.PointToClient(Cursor.Position))
  End Sub
  Private Sub ShowArmConnectorTextMenu(sender As Object, e As EventArgs) Handles cmdDropArmTextConnectorXpath.Click
    FieldSelectContextMenu1.ShowForField(dataFile, GetTextLabel(LayerMode.Level5, DisplayMode.High), Me, Me.PointToClient(Cursor.Position))
  End Sub

  ''' <summary>
  ''' Builds the binding for one text slot. ActType chooses the element family: Off means link
  ''' results, Low means traffic stream results, Medium means link sources, and High means traffic
  ''' stream sources. nSelection picks the A to E slot, but only for Off and Low. For example,
  ''' (Level2, Low) yields the arm stream Results element paired with ArmTextCXPath and
  ''' ArmTextCShow.
  ''' </summary>
  Private Function GetTextLabel(nSelection As LayerMode, ActType As DisplayMode) As App.Interaction.DisplayXPathBinding
    With NetconDataTransyt.GraphicsOptionsFileTransyt
      Dim fmt As String = "{0}"
      ' All eight schema lookups run on every call, even though only one pair is used by the
      ' chosen branch.
      Dim SrcPathLink As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Results")
      Dim ElemPathLink As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link")

      Dim SrcPathArm As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Results")
      Dim ElemPathArm As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream")

      ' For the connector text, the source and element paths are the same Sources/Source node, so
      ' the text is read from the node it is drawn on.
      Dim SrcPathSource As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Sources/Source")
      Dim ElemPathSource As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Sources/Source")

      Dim SrcPathStreamSource As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Sources/Source")
      Dim ElemPathStreamSource As SchemaModel.SchemaElement = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Sources/Source")

      Select Case ActType
        Case DisplayMode.Off
          Select Case nSelection
            Case LayerMode.Level0 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathLink, ElemPathLink, .LinkTextAXPath, .LinkTextAShow)
            Case LayerMode.Level1 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathLink, ElemPathLink, .LinkTextBXPath, .LinkTextBShow)
            Case LayerMode.Level2 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathLink, ElemPathLink, .LinkTextCXPath, .LinkTextCShow)
            Case LayerMode.Level3 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathLink, ElemPathLink, .LinkTextDXPath, .LinkTextDShow)
            Case LayerMode.Level4 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathLink, ElemPathLink, .LinkTextEXPath, .LinkTextEShow)
            Case Else : Throw New NotImplementedException(String.Format("Unknown Link Text Position"))
          End Select
        Case DisplayMode.Low
          Select Case nSelection
            Case LayerMode.Level0 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathArm, ElemPathArm, .ArmTextAXPath, .ArmTextAShow)
            Case LayerMode.Level1 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathArm, ElemPathArm, .ArmTextBXPath, .ArmTextBShow)
            Case LayerMode.Level2 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathArm, ElemPathArm, .ArmTextCXPath, .ArmTextCShow)
            ' Level3 has no arm case, so asking for arm slot D falls to Case Else and throws.
            Case LayerMode.Level4 : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathArm, ElemPathArm, .ArmTextEXPath, .ArmTextEShow)
            Case Else : Throw New NotImplementedException(String.Format("Unknown Arm Text Position"))
          End Select
        ' Medium and High ignore nSelection entirely; their callers pass Level5, but any level
        ' gives the same connector binding.
        Case DisplayMode.Medium : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathSource, ElemPathSource, .LinkTextConnectorXPath, .LinkTextConnectorShow)
        Case DisplayMode.High : Return New App.Interaction.DisplayXPathBinding(fmt, SrcPathStreamSource, ElemPathStreamSource, .ArmTextConnectorXPath, .ArmTextConnectorShow)
        ' Any other DisplayMode value returns Nothing. That Nothing is then passed straight on to
        ' ApplyDisplayTextSelection or ShowForField.
        Case Else : Return Nothing
      End Select

    End With
  End Function

  ''' <summary>
  ''' Handler for the general appearance defaults button. It calls ReadSettingValue on the Boolean
  ''' options, ReloadNumericOption on the sizes, ReloadDefaultValue on the colours and
  ''' ReloadOptionValue on the highlight alpha. Only the options listed here are reloaded; text
  ''' slots, overlays, connectors and 3D settings keep their current values.
  ''' </summary>
  Private Sub ApplyAllOptions(sender As Object, e As EventArgs) Handles cmdDefaultsAPPEARANCEGENERAL.Click

    With NetconDataTransyt.GraphicsOptionsFileTransyt

      ' Links
      ReadSettingValue(.LinkIdShow)
      ReadSettingValue(.ArmIdShow)
      ReadSettingValue(.LinkTextNameShow)
      ReadSettingValue(.ArmTextNameShow)
      ReloadNumericOption(.LinkIdSize)
      ReloadNumericOption(.ArmIdSize)
      ReloadNumericOption(.LinkTextNameSize)
      ReloadNumericOption(.LocationSize)
      ReloadNumericOption(.LocationIdSize)
      ReloadDefaultValue(.LinkIdColour)
      ReloadDefaultValue(.ArmIdColour)
      ReloadNumericOption(.LinkWidth)
      ReloadNumericOption(.ArmWidth)
      ReadSettingValue(.ArmLaneColourWhite)
      ReadSettingValue(.ArmLaneOpaque)
      ReloadDefaultValue(.LinkPedArrowsColour)
      ReloadDefaultValue(.ArmPedArrowsColour)
      ReloadDefaultValue(.StoplineColour)
      ReloadNumericOption(.StoplineThickness)
      ReadSettingValue(.OverrideStoplineColour)
      ReloadNumericOption(.NodeIdSize)
      ReloadNumericOption(.NodeSize)
      ReloadDefaultValue(.NodeSignalsConeColour)
      ReloadDefaultValue(.NodeTrafficConeColour)
      ReadSettingValue(.LinkUserArrowsShow)
      ReadSettingValue(.ArmUserArrowsShow)
      ReloadDefaultValue(.BackgroundColour)
      ReloadDefaultValue(.ForegroundColour)
      ReloadOptionValue(.SelectionHighlightAlpha)
      ' Repeats the slider handler's propagation so that both shared colours follow the reloaded
      ' highlight alpha, not the value set before the reset.
      If Not App.Common.AppState.KeyTextColor Is Nothing Then App.Common.AppState.KeyTextColor.AlphaGdi = .SelectionHighlightAlpha.Value
      If Not AppGlobals.GlobalSettings.DefaultColorSeven Is Nothing Then AppGlobals.GlobalSettings.DefaultColorSeven.AlphaGdi = .SelectionHighlightAlpha.Value

    End With

    ' Update world data / templates:
    NetconDataTransyt.ViewWorldTransyt.WorldTransyt.Recalculate()
    _diagramData.Templates.MarkDirty()
    _diagramData.DiagramDataInternal.World.Recalculate()

    ' Runs last, after every option has been reloaded and the worlds recalculated, so the controls
    ' are refilled from the final values.
    PopulateControls()
  End Sub

#End Region

End Class
End Namespace
