' Validates the options for a merge that copies chosen object types from one TRANSYT data file
' into another, and provides a tool that mirrors one file's layout. ValidateMergeInputs reads the
' form's copy checkboxes and prefix/suffix boxes, has MergeStringsFromData fill per-type ID lists,
' and passes those lists to CheckIdLength, CheckDuplicateIds and CheckMaxOccurs; each check shows
' its own message box when it fails. UpdatePrefixSuffixState keeps the per-type prefix and suffix
' boxes in step with the shared boxes and the copy-all checkbox, according to the bSameForAllTypes
' field. MirrorLayoutAndSwapDrivingSide reflects a file's drawing coordinates about their centre
' and swaps its driving side.
Imports Core
Imports App.Utilities
Imports Framework.DataModel.Types
Imports FrameworkGui.Forms
Imports Localisation
Imports SchemaModel
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace TRANSYT_GUI.Forms
    Partial Public Class frmFileMerge
        Inherits frmTemplateMDIChild

#Region "Methods"

        ''' <summary>
        ''' Returns True only if every check passes for every object type whose copy checkbox is
        ''' ticked; unticked types skip all checks. The checks run in a fixed order: prefix and
        ''' suffix text, then generated ID length, then duplicate IDs, then the combined object
        ''' count against the schema limit. The terms are joined with And rather than AndAlso, so a
        ''' failing check does not stop the later ones. One call can therefore show several error
        ''' boxes.
        ''' </summary>
        Private Function ValidateMergeInputs() As Boolean
            'Checks FileObject 2 is not going to start clashing with FileObject 1
            'Checks FileObject 1 has enough free object slots for objects from FileObject 2
            'Checks the length of the IDs of the objects in FileObject 2 are not too long

#Region "Instantiate and populate list so all IDs from FileObject 2 can be renamed"

            ' Eleven object types, with three lists each. The second list of each type is later
            ' passed to CheckDuplicateIds and the third to CheckIdLength. Whatever
            ' MergeStringsFromData puts in those two lists is therefore reported as clashing or
            ' overlong IDs, and any single entry fails that type.
            Dim lstControllerIDs1 = New List(Of String)()
            Dim lstControllerIDs2 = New List(Of String)()
            Dim lstControllerIDs3 = New List(Of String)()

            Dim lstTrafficnodeIDs1 = New List(Of String)()
            Dim lstTrafficnodeIDs2 = New List(Of String)()
            Dim lstTrafficnodeIDs3 = New List(Of String)()

            Dim lstLinkIDs1 = New List(Of String)()
            Dim lstLinkIDs2 = New List(Of String)()
            Dim lstLinkIDs3 = New List(Of String)()

            Dim lstRouteIDs1 = New List(Of String)()
            Dim lstRouteIDs2 = New List(Of String)()
            Dim lstRouteIDs3 = New List(Of String)()

            Dim lstArmIDs1 = New List(Of String)()
            Dim lstArmIDs2 = New List(Of String)()
            Dim lstArmIDs3 = New List(Of String)()

            Dim lstTjunctionIDs1 = New List(Of String)()
            Dim lstTjunctionIDs2 = New List(Of String)()
            Dim lstTjunctionIDs3 = New List(Of String)()

            Dim lstRoundaboutIDs1 = New List(Of String)()
            Dim lstRoundaboutIDs2 = New List(Of String)()
            Dim lstRoundaboutIDs3 = New List(Of String)()

            Dim lstCrossroadIDs1 = New List(Of String)()
            Dim lstCrossroadIDs2 = New List(Of String)()
            Dim lstCrossroadIDs3 = New List(Of String)()

            Dim lstOdmatrixIDs1 = New List(Of String)()
            Dim lstOdmatrixIDs2 = New List(Of String)()
            Dim lstOdmatrixIDs3 = New List(Of String)()

            Dim lstWamatrixIDs1 = New List(Of String)()
            Dim lstWamatrixIDs2 = New List(Of String)()
            Dim lstWamatrixIDs3 = New List(Of String)()
            Dim lstCrossingIDs1 = New List(Of String)()
            Dim lstCrossingIDs2 = New List(Of String)()
            Dim lstCrossingIDs3 = New List(Of String)()

#End Region

            ' Each term is True when its type is not being copied, because OrElse skips
            ' ValidatePrefix or ValidateSuffix for unticked types. The outer And still evaluates
            ' every remaining term, so every ticked type's prefix and suffix reach the validators
            ' even after one has returned False. All prefixes are validated before any suffix.
            Dim bOkayPrefixSuffix =
                (Not chkCopyNodes.Checked OrElse ValidatePrefix(txtControllerPrefix.Text,
                    Translator.Translate("Controller Stream"))) And
                (Not chkCopyTrafficnodes.Checked OrElse ValidatePrefix(txtTrafficnodePrefix.Text,
                    Translator.Translate("Traffic Node"))) And
                (Not chkCopyLinks.Checked OrElse ValidatePrefix(txtLinkPrefix.Text,
                    Translator.Translate("Link"))) And
                (Not chkCopyRoutes.Checked OrElse ValidatePrefix(txtRoutePrefix.Text,
                    Translator.Translate("Collection"))) And
                (Not chkCopyArms.Checked OrElse ValidatePrefix(txtArmPrefix.Text,
                    Translator.Translate("Arm"))) And
                (Not chkCopyTjunctions.Checked OrElse ValidatePrefix(txtTjunctionPrefix.Text,
                    Translator.Translate("T-Junction"))) And
                (Not chkCopyRoundabouts.Checked OrElse ValidatePrefix(txtRoundaboutPrefix.Text,
                    Translator.Translate("Roundabout"))) And
                (Not chkCopyCrossroads.Checked OrElse ValidatePrefix(txtCrossroadPrefix.Text,
                    Translator.Translate("Crossroad"))) And
                (Not chkCopyOdmatrices.Checked OrElse ValidatePrefix(txtOdmatrixPrefix.Text,
                    Translator.Translate("Local Matrix"))) And
                (Not chkCopyWamatrices.Checked OrElse ValidatePrefix(txtWamatrixPrefix.Text,
                    Translator.Translate("Wide-Area Matrix"))) And
                (Not chkCopyCrossings.Checked OrElse ValidatePrefix(txtCrossingPrefix.Text,
                    Translator.Translate("PedestrianCrossing"))) And
                (Not chkCopyNodes.Checked OrElse ValidateSuffix(txtControllerSuffix.Text,
                    Translator.Translate("Controller Stream"))) And
                (Not chkCopyTrafficnodes.Checked OrElse ValidateSuffix(txtTrafficnodeSuffix.Text,
                    Translator.Translate("Traffic Node"))) And
                (Not chkCopyLinks.Checked OrElse ValidateSuffix(txtLinkSuffix.Text,
                    Translator.Translate("Link"))) And
                (Not chkCopyRoutes.Checked OrElse ValidateSuffix(txtRouteSuffix.Text,
                    Translator.Translate("Collection"))) And
                (Not chkCopyArms.Checked OrElse ValidateSuffix(txtArmSuffix.Text,
                    Translator.Translate("Arm"))) And
                (Not chkCopyTjunctions.Checked OrElse ValidateSuffix(txtTjunctionSuffix.Text,
                    Translator.Translate("T-Junction"))) And
                (Not chkCopyRoundabouts.Checked OrElse ValidateSuffix(txtRoundaboutSuffix.Text,
                    Translator.Translate("Roundabout"))) And
                (Not chkCopyCrossroads.Checked OrElse ValidateSuffix(txtCrossroadSuffix.Text,
                    Translator.Translate("Crossroad"))) And
                (Not chkCopyOdmatrices.Checked OrElse ValidateSuffix(txtOdmatrixSuffix.Text,
                    Translator.Translate("Local Matrix"))) And
                (Not chkCopyWamatrices.Checked OrElse ValidateSuffix(txtWamatrixSuffix.Text,
                    Translator.Translate("Wide-Area Matrix"))) And
                (Not chkCopyCrossings.Checked OrElse ValidateSuffix(txtCrossingSuffix.Text,
                    Translator.Translate("Pedestrian Crossing")))

            ' The texts are read into locals after the validation above, so MergeStringsFromData
            ' receives the same values that were just validated.
            Dim controllerPrefix = txtControllerPrefix.Text
            Dim controllerSuffix = txtControllerSuffix.Text
            Dim trafficnodePrefix = txtTrafficnodePrefix.Text
            Dim trafficnodeSuffix = txtTrafficnodeSuffix.Text
            Dim linkPrefix = txtLinkPrefix.Text
            Dim linkSuffix = txtLinkSuffix.Text
            Dim routePrefix = txtRoutePrefix.Text
            Dim routeSuffix = txtRouteSuffix.Text
            Dim armPrefix = txtArmPrefix.Text
            Dim armSuffix = txtArmSuffix.Text
            Dim tjunctionPrefix = txtTjunctionPrefix.Text
            Dim tjunctionSuffix = txtTjunctionSuffix.Text
            Dim roundaboutPrefix = txtRoundaboutPrefix.Text
            Dim roundaboutSuffix = txtRoundaboutSuffix.Text
            Dim crossroadPrefix = txtCrossroadPrefix.Text
            Dim crossroadSuffix = txtCrossroadSuffix.Text
            Dim odmatrixPrefix = txtOdmatrixPrefix.Text
            Dim odmatrixSuffix = txtOdmatrixSuffix.Text
            Dim wamatrixPrefix = txtWamatrixPrefix.Text
            Dim wamatrixSuffix = txtWamatrixSuffix.Text
            Dim crossingPrefix = txtCrossingPrefix.Text
            Dim crossingSuffix = txtCrossingSuffix.Text

            ' MergeStringsFromData is called for every type, ticked or not. Each call passes a
            ' selector that takes a file's data and yields that type's UniqueIDs, together with
            ' the type's three lists and its prefix and suffix. Casting each item to
            ' IUniquelyIdentified gives all eleven types the same UniqueID access, so one helper
            ' serves them all.
            MergeStringsFromData(Function(fileData) fileData.Network.ControllerStreams.ControllerStreams.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstControllerIDs1, lstControllerIDs2, lstControllerIDs3, controllerPrefix, controllerSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.TrafficNodes.TrafficNodes.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstTrafficnodeIDs1, lstTrafficnodeIDs2, lstTrafficnodeIDs3, trafficnodePrefix, trafficnodeSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.Links.Links.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstLinkIDs1, lstLinkIDs2, lstLinkIDs3, linkPrefix, linkSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.Collections.Collections.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstRouteIDs1, lstRouteIDs2, lstRouteIDs3, routePrefix, routeSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.Arms.Arms.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstArmIDs1, lstArmIDs2, lstArmIDs3, armPrefix, armSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.Priority.TJunctions.TJunctions.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstTjunctionIDs1, lstTjunctionIDs2, lstTjunctionIDs3, tjunctionPrefix, tjunctionSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.Priority.Roundabouts.Roundabouts.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstRoundaboutIDs1, lstRoundaboutIDs2, lstRoundaboutIDs3, roundaboutPrefix, roundaboutSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.Priority.CrossRoads.CrossRoads.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstCrossroadIDs1, lstCrossroadIDs2, lstCrossroadIDs3, crossroadPrefix, crossroadSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.ODMatrices.ODMatrixs.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstOdmatrixIDs1, lstOdmatrixIDs2, lstOdmatrixIDs3, odmatrixPrefix, odmatrixSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.AssignmentMatrices.AssignmentMatrixs.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstWamatrixIDs1, lstWamatrixIDs2, lstWamatrixIDs3, wamatrixPrefix, wamatrixSuffix)
            MergeStringsFromData(Function(fileData) fileData.Network.PedestrianCrossings.PedestrianCrossings.Select(Function(item) CType(item, IUniquelyIdentified).UniqueID),
                lstCrossingIDs1, lstCrossingIDs2, lstCrossingIDs3, crossingPrefix, crossingSuffix)

            ' Combines the prefix/suffix result with three checks per ticked type: overlong IDs
            ' from the third list, clashing IDs from the second list, and the total count from
            ' both files against MaxOccurs of that type's schema element taken from
            ' dataFileTransyt. Example: if only Links is ticked and one link ID would be too long,
            ' CheckIdLength returns False. The duplicate and count checks for Links still run, and
            ' the method returns False.
            Return bOkayPrefixSuffix And
                (Not chkCopyTrafficnodes.Checked OrElse CheckIdLength(lstTrafficnodeIDs3, Translator.Translate("Traffic Nodes"))) And
                (Not chkCopyNodes.Checked OrElse CheckIdLength(lstControllerIDs3, Translator.Translate("Controller Streams"))) And
                (Not chkCopyLinks.Checked OrElse CheckIdLength(lstLinkIDs3, Translator.Translate("Links"))) And
                (Not chkCopyRoutes.Checked OrElse CheckIdLength(lstRouteIDs3, Translator.Translate("Collections"))) And
                (Not chkCopyArms.Checked OrElse CheckIdLength(lstArmIDs3, Translator.Translate("Arms"))) And
                (Not chkCopyTjunctions.Checked OrElse CheckIdLength(lstTjunctionIDs3, Translator.Translate("Priority T-Junctions"))) And
                (Not chkCopyRoundabouts.Checked OrElse CheckIdLength(lstRoundaboutIDs3, Translator.Translate("Priority Roundabouts"))) And
                (Not chkCopyCrossroads.Checked OrElse CheckIdLength(lstCrossroadIDs3, Translator.Translate("Priority Crossroads"))) And
                (Not chkCopyOdmatrices.Checked OrElse CheckIdLength(lstOdmatrixIDs3, Translator.Translate("Local Matrices"))) And
                (Not chkCopyWamatrices.Checked OrElse CheckIdLength(lstWamatrixIDs3, Translator.Translate("Wide-Area Matrices"))) And
                (Not chkCopyCrossings.Checked OrElse CheckIdLength(lstCrossingIDs3, Translator.Translate("PedestrianCrossings"))) And
                (Not chkCopyNodes.Checked OrElse CheckDuplicateIds(lstControllerIDs2, Translator.Translate("Controller Stream"),
                    Translator.Translate("Controller Streams"))) And
                (Not chkCopyTrafficnodes.Checked OrElse CheckDuplicateIds(lstTrafficnodeIDs2, Translator.Translate("Traffic Node"),
                    Translator.Translate("Traffic Nodes"))) And
                (Not chkCopyLinks.Checked OrElse CheckDuplicateIds(lstLinkIDs2, Translator.Translate("Link"),
                    Translator.Translate("Links"))) And
                (Not chkCopyRoutes.Checked OrElse CheckDuplicateIds(lstRouteIDs2, Translator.Translate("Collection"),
                    Translator.Translate("Collections"))) And
                (Not chkCopyArms.Checked OrElse CheckDuplicateIds(lstArmIDs2, Translator.Translate("Arm"),
                    Translator.Translate("Arms"))) And
                (Not chkCopyTjunctions.Checked OrElse CheckDuplicateIds(lstTjunctionIDs2, Translator.Translate("T Junction"),
                    Translator.Translate("Priority T-Junctions"))) And
                (Not chkCopyRoundabouts.Checked OrElse CheckDuplicateIds(lstRoundaboutIDs2, Translator.Translate("Roundabout"),
                    Translator.Translate("Priority Roundabouts"))) And
                (Not chkCopyCrossroads.Checked OrElse CheckDuplicateIds(lstCrossroadIDs2, Translator.Translate("Crossroad"),
                    Translator.Translate("Priority Crossroads"))) And
                (Not chkCopyOdmatrices.Checked OrElse CheckDuplicateIds(lstOdmatrixIDs2, Translator.Translate("Local Matrix"),
                    Translator.Translate("Local Matrices"))) And
                (Not chkCopyWamatrices.Checked OrElse CheckDuplicateIds(lstWamatrixIDs2, Translator.Translate("Wide-Area Matrix"),
                    Translator.Translate("Wide-Area Matrices"))) And
                (Not chkCopyCrossings.Checked OrElse CheckDuplicateIds(lstCrossingIDs2, Translator.Translate("PedestrianCrossing"),
                    Translator.Translate("PedestrianCrossings"))) And
                (Not chkCopyNodes.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.ControllerStreams.ControllerStreams,
                    dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams,
                    dataFileTransyt.TransytData.Network.ControllerStreams.Schema.Children("ControllerStream"),
                    Translator.Translate("Controller Streams"))) And
                (Not chkCopyTrafficnodes.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.TrafficNodes.TrafficNodes,
                    dataFileTransyt.TransytData.Network.TrafficNodes.TrafficNodes,
                    dataFileTransyt.TransytData.Network.TrafficNodes.Schema.Children("TrafficNode"),
                    Translator.Translate("Traffic Nodes"))) And
                (Not chkCopyLinks.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.Links.Links,
                    dataFileTransyt.TransytData.Network.Links.Links,
                    dataFileTransyt.TransytData.Network.Links.Schema.Children("Link"),
                    Translator.Translate("Links"))) And
                (Not chkCopyRoutes.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.Collections.Collections,
                    dataFileTransyt.TransytData.Network.Collections.Collections,
                    dataFileTransyt.TransytData.Network.Collections.Schema.Children("Collection"),
                    Translator.Translate("Collections"))) And
                (Not chkCopyArms.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.Arms.Arms,
                    dataFileTransyt.TransytData.Network.Arms.Arms,
                    dataFileTransyt.TransytData.Network.Arms.Schema.Children("Arm"),
                    Translator.Translate("Arms"))) And
                (Not chkCopyTjunctions.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.Priority.TJunctions.TJunctions,
                    dataFileTransyt.TransytData.Network.Priority.TJunctions.TJunctions,
                    dataFileTransyt.TransytData.Network.Priority.TJunctions.Schema.Children("TJunction"),
                    Translator.Translate("Priority T-Junctions"))) And
                (Not chkCopyRoundabouts.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.Priority.Roundabouts.Roundabouts,
                    dataFileTransyt.TransytData.Network.Priority.Roundabouts.Roundabouts,
                    dataFileTransyt.TransytData.Network.Priority.Roundabouts.Schema.Children("Roundabout"),
                    Translator.Translate("Priority Roundabouts"))) And
                (Not chkCopyCrossroads.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.Priority.CrossRoads.CrossRoads,
                    dataFileTransyt.TransytData.Network.Priority.CrossRoads.CrossRoads,
                    dataFileTransyt.TransytData.Network.Priority.CrossRoads.Schema.Children("CrossRoad"),
                    Translator.Translate("Priority Crossroads"))) And
                (Not chkCopyOdmatrices.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.ODMatrices.ODMatrixs,
                    dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs,
                    dataFileTransyt.TransytData.Network.ODMatrices.Schema.Children("ODMatrix"),
                    Translator.Translate("Local Matrices"))) And
                (Not chkCopyWamatrices.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs,
                    dataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs,
                    dataFileTransyt.TransytData.Network.AssignmentMatrices.Schema.Children("AssignmentMatrix"),
                    Translator.Translate("Wide-Area Matrices"))) And
                (Not chkCopyCrossings.Checked OrElse CheckMaxOccurs(
                    _transytDataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings,
                    dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings,
                    dataFileTransyt.TransytData.Network.PedestrianCrossings.Schema.Children("PedestrianCrossing"),
                    Translator.Translate("PedestrianCrossings")))
        End Function

        ''' <summary>
        ''' Fails when the two collections together hold more objects than the schema element
        ''' allows. The counts are simply summed, so it makes no difference which file holds more of
        ''' them. The items are only counted, never read, and the IModelObject constraint just fixes
        ''' the element type.
        ''' </summary>
        Private Function CheckMaxOccurs(Of IO_Object As IModelObject)(lstIDs1 As ICollection(Of IO_Object), lstIDs2 As ICollection(Of IO_Object), schemaNode As SchemaElement, type As String) As Boolean
            Dim countAll = lstIDs1.Count + lstIDs2.Count
            ' The test is strictly greater than, so reaching the limit exactly is allowed.
            ' Example: 40 plus 24 with MaxOccurs 64 gives 64 and passes; 40 plus 25 gives 65 and
            ' shows the error with 65 and 64 filled in.
            If countAll > schemaNode.MaxOccurs Then
                MsgBox(
                    String.Format(Translator.Translate("Error: Too many {0} for one file: {1} (max is {2})"), type, countAll, schemaNode.MaxOccurs),
                    MsgBoxStyle.Critical)
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Fails if the list has any entry, and lists every entry in the message. type is the
        ''' singular name placed before "IDs" and type2 is the plural name of the group. Unlike the
        ''' other checks it uses an Exclamation box rather than a Critical one; an empty list
        ''' returns True with no message.
        ''' </summary>
        Private Function CheckDuplicateIds(list As List(Of String), type As String, type2 As String) As Boolean
            Dim countAll = list.Count
            ' The string is built before the count test, so it is made even for an empty list, but
            ' it is shown only when the count is positive.
            Dim tooLongIDs = New CommaSeparatedList(list, False).ToString
            If countAll > 0 Then
                ' The message puts one line break before the ID list and two after it, so the hint
                ' about entering a prefix or suffix stands as its own paragraph.
                MsgBox(
                    String.Format(Translator.Translate("Error: There will be duplicate {0} IDs for these {1}: {2}{3}{4} Please enter a prefix and/or suffix to uniquely identify the new IDs."),
                        type, type2, vbCrLf, tooLongIDs, vbCrLf & vbCrLf),
                    MsgBoxStyle.Exclamation)
                Return False
            End If
            Return True
        End Function


        ''' <summary>
        ''' Follows the same pattern as CheckDuplicateIds but takes one plural type name and shows a
        ''' Critical box. Any entry in the list fails, and the entries are listed after a line
        ''' break.
        ''' </summary>
        Private Function CheckIdLength(list As List(Of String), type As String) As Boolean
            Dim countAll = list.Count
            Dim tooLongIDs = New CommaSeparatedList(list, False).ToString
            If countAll > 0 Then
                MsgBox(
                    String.Format(Translator.Translate("Error: The IDs for these {0} will be too long: {1}{2}"), type, vbCrLf, tooLongIDs),
                    MsgBoxStyle.Critical)
                Return False
            End If
            Return True
        End Function

#End Region


        ''' <summary>
        ''' Applies the shared mode held in bSameForAllTypes. In that mode the eleven per-type
        ''' prefix and suffix boxes become read-only and are overwritten with the shared values.
        ''' Otherwise only the shared boxes become read-only and the per-type texts are left as they
        ''' are. The copy happens only when this runs, so the per-type boxes show the shared text as
        ''' of the last call.
        ''' </summary>
        Private Sub UpdatePrefixSuffixState()
            txtLinkPrefix.ReadOnly = bSameForAllTypes
            txtLinkSuffix.ReadOnly = bSameForAllTypes
            txtControllerPrefix.ReadOnly = bSameForAllTypes
            txtControllerSuffix.ReadOnly = bSameForAllTypes
            txtRoutePrefix.ReadOnly = bSameForAllTypes
            txtRouteSuffix.ReadOnly = bSameForAllTypes
            txtArmPrefix.ReadOnly = bSameForAllTypes
            txtArmSuffix.ReadOnly = bSameForAllTypes
            txtOdmatrixPrefix.ReadOnly = bSameForAllTypes
            txtOdmatrixSuffix.ReadOnly = bSameForAllTypes
            txtWamatrixPrefix.ReadOnly = bSameForAllTypes
            txtWamatrixSuffix.ReadOnly = bSameForAllTypes
            txtTrafficnodePrefix.ReadOnly = bSameForAllTypes
            txtTrafficnodeSuffix.ReadOnly = bSameForAllTypes
            txtTjunctionPrefix.ReadOnly = bSameForAllTypes
            txtTjunctionSuffix.ReadOnly = bSameForAllTypes
            txtRoundaboutPrefix.ReadOnly = bSameForAllTypes
            txtRoundaboutSuffix.ReadOnly = bSameForAllTypes
            txtCrossroadPrefix.ReadOnly = bSameForAllTypes
            txtCrossroadSuffix.ReadOnly = bSameForAllTypes
            txtCrossingPrefix.ReadOnly = bSameForAllTypes
            txtCrossingSuffix.ReadOnly = bSameForAllTypes
            ' The shared boxes take the inverse setting, editable only in shared mode, so exactly
            ' one set of boxes is editable at a time.
            txtPrefixAll.ReadOnly = Not bSameForAllTypes
            txtSuffixAll.ReadOnly = Not bSameForAllTypes

            ' ValidateMergeInputs reads only the per-type boxes, so copying the shared values into
            ' them is what makes validation and merging use those values. Leaving shared mode does
            ' not restore earlier per-type text; the copied values stay.
            If bSameForAllTypes Then
                txtLinkPrefix.Text = txtPrefixAll.Text
                txtControllerPrefix.Text = txtPrefixAll.Text
                txtRoutePrefix.Text = txtPrefixAll.Text
                txtArmPrefix.Text = txtPrefixAll.Text
                txtOdmatrixPrefix.Text = txtPrefixAll.Text
                txtWamatrixPrefix.Text = txtPrefixAll.Text
                txtTrafficnodePrefix.Text = txtPrefixAll.Text
                txtTjunctionPrefix.Text = txtPrefixAll.Text
                txtRoundaboutPrefix.Text = txtPrefixAll.Text
                txtCrossroadPrefix.Text = txtPrefixAll.Text
                txtCrossingPrefix.Text = txtPrefixAll.Text

                txtLinkSuffix.Text = txtSuffixAll.Text
                txtControllerSuffix.Text = txtSuffixAll.Text
                txtRouteSuffix.Text = txtSuffixAll.Text
                txtArmSuffix.Text = txtSuffixAll.Text
                txtOdmatrixSuffix.Text = txtSuffixAll.Text
                txtWamatrixSuffix.Text = txtSuffixAll.Text
                txtTrafficnodeSuffix.Text = txtSuffixAll.Text
                txtTjunctionSuffix.Text = txtSuffixAll.Text
                txtRoundaboutSuffix.Text = txtSuffixAll.Text
                txtCrossroadSuffix.Text = txtSuffixAll.Text
                txtCrossingSuffix.Text = txtSuffixAll.Text
            End If

            ' This only ever ticks the checkboxes. Unticking chkCopyAllTypes leaves all eleven
            ' type boxes ticked.
            If chkCopyAllTypes.Checked Then
                chkCopyLinks.Checked = True
                chkCopyNodes.Checked = True
                chkCopyRoutes.Checked = True
                chkCopyArms.Checked = True
                chkCopyOdmatrices.Checked = True
                chkCopyWamatrices.Checked = True
                chkCopyTrafficnodes.Checked = True
                chkCopyTjunctions.Checked = True
                chkCopyRoundabouts.Checked = True
                chkCopyCrossroads.Checked = True
                chkCopyCrossings.Checked = True
            End If
        End Sub

        ''' <summary>
        ''' Mirrors a whole file left to right and toggles its driving side, changing the file in
        ''' place. A layout drawn for one side of the road thereby becomes its mirror image for the
        ''' other side. The method is Shared, so it works on any DataFileTransyt passed in without
        ''' needing a form instance.
        ''' </summary>
        Public Shared Sub MirrorLayoutAndSwapDrivingSide(transytFile As DataFileTransyt)
            Dim avverage As Double

            ' The network meta vectors alone decide the mirror axis, and they are flipped below.
            ' Labels and netcon model endpoints are flipped about the same axis but play no part
            ' in choosing it.
            Dim vectors As IEnumerable(Of MetaVector) = ReportPartialHelpers.GetNetworkMetaVectors(transytFile.TransytData)

            ' Only the x of the bounds centre is used, so the reflection is about a vertical line
            ' and y and z are kept.
            avverage = Vector3DBounds.BoundsCenter(vectors.Select(Function(metavector) metavector.Value)).x

            ' Reflects x about the centre: c - (x - c) equals 2c - x. Example: with centre 50, x
            ' 80 becomes 20 and x 20 becomes 80, so the bounds keep the same centre and width.
            Dim FlipX = Function(dblX As Double)
                            Return avverage - (dblX - avverage)
                        End Function

            ' The centre was computed before this loop, so flipping one vector does not move the
            ' axis for the others. Each vector is changed through the x field of its Value.
            For Each vector In vectors
                vector.Value.x = FlipX(vector.Value.x)
            Next
            ' Both ends of every label use the same FlipX, so labels keep their place relative to
            ' the mirrored network.
            For Each label In transytFile.TransytData.Netcon.Labels.Labels
                label.A.Value.x = FlipX(label.A.Value.x)
                label.B.Value.x = FlipX(label.B.Value.x)
            Next
            ' Start and End of each netcon model are flipped but not swapped, so a model's start
            ' stays its start.
            For Each netconModel In transytFile.TransytData.Netcon.Models.Models
                netconModel.End.Value.x = FlipX(netconModel.End.Value.x)
                netconModel.Start.Value.x = FlipX(netconModel.Start.Value.x)
            Next

            ' Mirroring turns a left-hand layout into a right-hand one, so the driving side is
            ' toggled to match the new geometry.
            Select Case transytFile.TransytData.FileDescription.DrivingSide.Value
                Case DrivingSideSetting.DrivingSide.Right
                    transytFile.TransytData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Left

                Case DrivingSideSetting.DrivingSide.Left
                    transytFile.TransytData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Right
                ' Any other value throws. By then the coordinates above have already been flipped,
                ' so the file is left mirrored but keeps its old driving side.
                Case Else
                    Throw New NotImplementedException("Unknown Driving Side")
            End Select

            ' Called once, after both the coordinates and the driving side have changed, so a
            ' single refresh covers both changes.
            transytFile.RaiseRefresh(True, Nothing)
        End Sub
    End Class

End Namespace
