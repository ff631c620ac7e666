Imports Core
Imports Framework.DataModel.Types
Imports Framework.GenericClasses.Geometry
Imports BendContracts
Imports SchemaModel
Imports AuditTrail

Namespace Utilities
    ''' <summary>
    ''' This class contains common functions that relate to modifying the data model ("create", "delete", "add", "remove", "move", ...)
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class DataModelModifier
        ''' <summary>
        ''' Protected Friend: only this assembly or a subclass can construct it. The shared instance
        ''' is held in DataModelUtilities.UtilDataModelModification.
        ''' </summary>
        Protected Friend Sub New()

        End Sub

        ''' <summary>
        ''' Create a new object of type T as a child of [parent]
        ''' </summary>
        Public Function CreateChildNode(Of T As IModelObject)(ByVal parent As IModelObject) As T
            ' Get types of parameters to constructor
            Dim types(0) As Type
            ' The lookup uses the parent's runtime type, not IModelObject, so T needs a
            ' constructor that accepts that concrete parent type.
            types(0) = parent.GetType

            ' Get parameters themselves
            Dim args(0) As Object
            args(0) = parent

            ' Get constructor
            Dim constructor As Reflection.ConstructorInfo = GetType(T).GetConstructor(types)
            If constructor Is Nothing Then
                ' Throws rather than returning Nothing when T has no such constructor.
                Throw New Exception(String.Format("Cannot find constructor on type '{0}' that takes a type '{1}' as the parent.", GetType(T).ToString, parent.GetType.ToString))
            End If

            ' Invoke constructor with parameters.
            Dim newObj As T = constructor.Invoke(args)
            ' Reads newObj.Schema right after construction, so T's constructor must leave Schema
            ' set.
            App.Common.AppHost.ElvitroApplication.Log.WriteEntry(String.Format("Creating Class: {0}", newObj.Schema.Lookup), True)
            Return newObj
        End Function

        ''' <summary>
        ''' Add [node] to [dataFile].
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="dataFile">The parent data file.</param>
        ''' <param name="node">The node to add.</param>
        ''' <param name="logEvent">If true then log an event to allow this command to be undone.</param>
        ''' <param name="selectItem">Optional. If true then set the new item in the selection.</param>
        ''' <param name="overrideOnlyIfDifferent">Optional. Default = false. If True then will only override blocks if the new block data differs in value from the parent block data.</param>
        ''' <param name="notify">Optional. Default = true.</param>
        ''' <remarks></remarks>
        Public Sub AttachNode(Of T As IModelObject)(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As T, ByVal logEvent As Boolean, Optional ByVal selectItem As Boolean = True, Optional ByVal overrideOnlyIfDifferent As Boolean = False, Optional ByVal notify As Boolean = True)
            DataModelUtilities.UtilDataModelGenericModification.AddNode(dataFile, node, logEvent, selectItem, overrideOnlyIfDifferent, notify, Nothing)
        End Sub

        ''' <summary>
        ''' Create a new object of type schema as a child of [parent]
        ''' </summary>
        ''' <typeparam name="T">Type of object to create (ie new T(parent)) </typeparam>
        ''' <param name="dataFile">The parent data file.</param>
        ''' <param name="parent">The parent node to act on.</param>
        ''' <param name="logEvent">If true then log an event to allow this command to be undone.</param>
        ''' <param name="overrideOnlyIfDifferent">Optional. Default = false. If True then will only override blocks if the new block data differs in value from the parent block data.</param>
        ''' <returns></returns>
        Public Function CreateAndAttachNode(Of T As IModelObject)(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal parent As IModelObject, ByVal logEvent As Boolean, Optional ByVal overrideOnlyIfDifferent As Boolean = False) As T
            Dim newObj As T = CreateChildNode(Of T)(parent)
            If newObj Is Nothing Then
                Throw New Exception("Error, Error Creating new node.")
            End If
            ' Always selects the new item and notifies; only logEvent and overrideOnlyIfDifferent
            ' are left to the caller.
            AttachNode(dataFile, newObj, logEvent, True, overrideOnlyIfDifferent, True)
            Return newObj
        End Function

        ''' <summary>
        ''' Remove [node] from the data model.
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="dataFile">Parent data file.</param>
        ''' <param name="node">Node to remove.</param>
        ''' <param name="logEvent">if true, log an event to allow this command to be undone.</param>
        ''' <remarks></remarks>
        Public Sub RemoveNode(Of T As IModelObject)(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal node As T, ByVal logEvent As Boolean)
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, node, logEvent)
        End Sub

        ''' <summary>
        ''' Copy the given item
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="source">Object to copy.</param>
        ''' <returns></returns>
        Public Function CopyNode(Of T As IModelObject)(ByVal source As T) As T
            Return DataModelUtilities.UtilDataModelGenericModification.ResolveNodeFromParent(source)
        End Function

        ''' <summary>
        ''' Moves one point, with offset defaulting to (0, 15, 0). Without origin the point is
        ''' shifted from where it is. With origin its old value is discarded and it becomes origin
        ''' plus offset, e.g. origin (10, 20, 0) gives (10, 35, 0).
        ''' </summary>
        Public Sub OffsetVector(ByVal vector As MetaVector, Optional ByVal offset As Vector3D = Nothing, Optional origin As MetaVector = Nothing)

            If (offset Is Nothing) Then
                offset = New Vector3D(0, 15, 0)
            End If

            If (origin Is Nothing) Then
                vector.Value = vector.Value + offset
            Else
                vector.Value = origin.Value + offset
            End If

        End Sub

        Public Sub ApplyBendOffsets(ByVal arrow As IBendList, ByVal straightenEnds As Boolean, Optional ByVal offset As Vector3D = Nothing)

            Dim stuff As IIndexedBend
            Dim positions As List(Of MetaVector) = New List(Of MetaVector)
            ' MetaVector is a reference type here, so the list holds the arrow's own bend
            ' positions and the offsets below change the arrow in place.
            For Each stuff In arrow.Bend
                positions.Add(stuff.Position)
            Next

            ApplyVectorOffsets(positions, straightenEnds, offset)

        End Sub

        Public Sub ApplyVectorOffsets(ByVal positions As List(Of MetaVector), ByVal straightenEnds As Boolean, Optional ByVal offset As Vector3D = Nothing)

            Dim stuff As MetaVector

            Dim bln_ArrowIsStraight As Boolean = True
            For Each stuff In positions
                ' An arrow counts as straight only when every point sits exactly at (0,0) or (1,1)
                ' in x and y. Any other point sends all points through the plain offset instead.
                If Not ((((stuff.Value.y = 1.0# And stuff.Value.x = 1.0#) Or (stuff.Value.y = 0.0# And stuff.Value.x = 0.0#)))) Then
                    bln_ArrowIsStraight = False
                End If
            Next

            ' An empty list stays "straight", so with straightenEnds it throws on Item(0).
            If bln_ArrowIsStraight And straightenEnds Then

                ' Only the ends move: start by (+25, +15), end by (-25, +15), and interior points
                ' keep their values. With a single point, start and end are the same object, so it
                ' moves by (0, 30, 0).
                Dim mv_start As MetaVector = positions.Item(0)
                Dim mv_end As MetaVector = positions.Item(positions.Count - 1)
                mv_start.Value = mv_start.Value + New Vector3D(25, 15, 0)
                mv_end.Value = mv_end.Value + New Vector3D(-25, 15, 0)

            Else
                For Each stuff In positions
                    OffsetVector(stuff, offset, Nothing)
                Next
            End If

        End Sub

        Public Sub CreateNodesWithPrompt(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal displayName As String, ByVal parent As IModelObject, ByVal schema As SchemaElement)

            ' max items
            Dim int_MaxElements As Integer = schema.MaxOccurs
            ' A negative MaxOccurs is treated as a cap of 9999999.
            If int_MaxElements < 0 Then
                int_MaxElements = 9999999
            End If

            ' Check Input Number
            Dim str_NumberEntered As String = InputBox(String.Format(Localisation.Translator.Translate("How many {0} would you like to create? (1-{1})"), displayName, CStr(int_MaxElements)), String.Format(Localisation.Translator.Translate("Create new {0}"), displayName))

            ' A cancelled prompt returns an empty string, which fails IsNumeric, so nothing
            ' happens. CInt rounds fractions ("2.5" gives 2) and throws for values outside the
            ' Integer range.
            If IsNumeric(str_NumberEntered) Then
                Dim numberToCreate As Integer = CInt(str_NumberEntered)

                ' Counts direct children with this name only.
                Dim existingCount As Integer = DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(parent, schema.Name).Count

                If numberToCreate < 1 Or numberToCreate > int_MaxElements Then
                    MsgBox(String.Format(Localisation.Translator.Translate("Number of {0} must be between 1 and {1}"), displayName, CStr(int_MaxElements)), MsgBoxStyle.Exclamation, String.Format(Localisation.Translator.Translate("Create new {0}"), displayName))
                    Exit Sub
                End If

                ' Defaults to No, so when there are no existing items the combined-count check
                ' below still runs.
                Dim rst As MsgBoxResult = MsgBoxResult.No
                If existingCount > 0 Then
                    rst = MsgBox(String.Format(Localisation.Translator.Translate("Remove existing {0}?"), displayName), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, String.Format(Localisation.Translator.Translate("Create new {0}"), displayName))
                    If rst = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If

                ' When existing items are kept the total must fit, e.g. a maximum of 10 with 8
                ' existing allows at most 2 new.
                If rst = MsgBoxResult.No Then
                    If existingCount + numberToCreate > int_MaxElements Then
                        MsgBox(String.Format(Localisation.Translator.Translate("Too many {0} {1} existing {0} plus {2} new {0} is greater than the maximum of {3} {0}."), displayName, existingCount, numberToCreate, CStr(int_MaxElements)), MsgBoxStyle.Exclamation, String.Format(Localisation.Translator.Translate("Create new {0}"), displayName))
                        Exit Sub
                    End If
                End If

                ' Logged before the clear and the creations, so both come after this entry.
                EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Create new {0}"), displayName), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

                If rst = MsgBoxResult.Yes Then
                    ' remove existing items
                    DataModelUtilities.UtilDataModelExploring.GetCollectionByName(parent, schema.Name).Clear()
                End If

                ' finally create
                Dim lastCreated As IModelObject = Nothing
                For i As Integer = 1 To numberToCreate
                    lastCreated = DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(dataFile, parent, schema, True, False)
                Next

                dataFile.RaiseRefresh(True, Nothing)
                ' Only the last created node is selected, after a single refresh for the whole
                ' batch.
                If lastCreated IsNot Nothing Then
                    dataFile.SelectedItems.SetActiveDataNode(Nothing, lastCreated)
                End If

            End If

        End Sub

        Public Sub CreateSingleNode(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal displayName As String, ByVal parent As IModelObject, ByVal schema As SchemaElement)

            ' max items
            Dim maxElements As Integer = schema.MaxOccurs
            If maxElements < 0 Then
                maxElements = 9999999
            End If

            Dim numberToCreate As Integer = 1
            ' Like CreateNodesWithPrompt, this counts direct children only, but it offers no option
            ' to replace existing items.
            Dim existingCount As Integer = DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(parent, schema.Name).Count
            If existingCount + 1 > maxElements Then
                MsgBox(String.Format(Localisation.Translator.Translate("Too many {0} {1} is the maximum."), displayName, CStr(maxElements)), MsgBoxStyle.Exclamation, String.Format(Localisation.Translator.Translate("Create New {0}"), displayName))
                Exit Sub
            End If

            EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Create new {0}"), displayName), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            ' finally create
            Dim lastCreated As IModelObject = Nothing
            For i As Integer = 1 To numberToCreate
                lastCreated = DataModelUtilities.UtilDataModelGenericModification.CreateAndAddNode(dataFile, parent, schema, True, False)
            Next
            dataFile.RaiseRefresh(True, Nothing)
            If lastCreated IsNot Nothing Then
                dataFile.SelectedItems.SetActiveDataNode(Nothing, lastCreated)
            End If

        End Sub

        Public Sub DeleteAllOfType(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal displayName As String, ByVal parent As IModelObject, ByVal schema As SchemaElement, Optional ByVal silent As Boolean = False, Optional ByVal logEvent As Boolean = True)

            ' check
            If schema.MinOccurs > 0 Then
                ' Refuses outright when the schema requires at least one item, even when silent.
                Throw New NotSupportedException(String.Format("This method may not be used to delete all of type {0} as this would place the file in an inconsistent state.", schema.Name))
            End If

            ' ask user
            If Not silent Then
                If MsgBox(String.Format(Localisation.Translator.Translate("Are you sure you want to remove all {0}?"), displayName), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, String.Format(Localisation.Translator.Translate("Remove all {0}"), displayName)) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            ' log
            If logEvent Then
                EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Delete all {0}"), displayName), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            End If

            ' finally delete
            Do While DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(parent, schema.Name).Count > 0
                ' The collection is fetched again on each pass because RemoveNode changes it, and
                ' the first item is always taken.
                Dim nodeToDelete As IModelObject = DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(parent, schema.Name).Item(0)
                DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, nodeToDelete, True)
            Loop

            ' refresh
            dataFile.RaiseRefresh(True, Nothing)

        End Sub

        Public Sub DeleteNode(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal displayName As String, ByVal node As IModelObject, Optional ByVal silent As Boolean = False, Optional ByVal logEvent As Boolean = True)

            ' get schema
            Dim schema As SchemaElement = node.Schema

            If logEvent Then
                ' The event is written before the minimum check, so it is logged even when the
                ' delete is refused below.
                EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Delete {0}"), displayName), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            End If

            ' delete?
            If DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(node.Parent, node.Schema.Name).Count <= schema.MinOccurs Then
                If Not silent Then
                    MsgBox(String.Format(Localisation.Translator.Translate("Unable to delete item - there needs to be at least {0} of this item"), node.Schema.MinOccurs), MsgBoxStyle.Exclamation, String.Format(Localisation.Translator.Translate("Remove item"), displayName))
                End If

                Exit Sub
            End If

            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, node, True)
            dataFile.RaiseRefresh(True, Nothing)

        End Sub

        ''' <summary>
        ''' Used to find the selected node of the given type.
        ''' </summary>
        ''' <typeparam name="T">Type of node to find.</typeparam>
        ''' <param name="dataFile">The data file.</param>
        ''' <returns>The node of type T that holds the active data field or the first selected element; otherwise Nothing.</returns>
        Public Function GetSelectedNode(Of T As IModelObject)(ByVal dataFile As Framework.DataFileNS.DataFile) As T

            ' The item owning the active data field takes precedence over the first selected
            ' element. Each is walked up to the nearest ancestor or self of type T.
            If dataFile.SelectedItems.ActiveDataField IsNot Nothing Then
                If dataFile.SelectedItems.ActiveDataField.Parent IsNot Nothing Then
                    Dim ret As T = DataModelUtilities.UtilDataModel.FindAncestorOrSelfByType(Of T)(dataFile.SelectedItems.ActiveDataField.Parent)
                    If ret IsNot Nothing Then
                        Return ret
                    End If
                End If
            End If

            If dataFile.SelectedItems.FirstElement IsNot Nothing Then
                If dataFile.SelectedItems.FirstElement.DataNode IsNot Nothing Then
                    Dim ret As T = DataModelUtilities.UtilDataModel.FindAncestorOrSelfByType(Of T)(dataFile.SelectedItems.FirstElement.DataNode)
                    If ret IsNot Nothing Then
                        Return ret
                    End If
                End If
            End If

            Return Nothing

        End Function

    End Class
End Namespace
