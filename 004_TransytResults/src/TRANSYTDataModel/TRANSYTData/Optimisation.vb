' Holds one controller stream's optimisation settings as a data-model node made of fourteen typed
' child items, each bound to its own schema element under the parent's "Optimisation" schema.
' Constructors build the children from schema names, optionally applying field defaults, or from
' another instance's child schemas. Merge pairs the cloning constructor with AddChild, so a copy
' first gets fresh children sharing the source's schemas and then receives the source's values.
' XML loading and text output visit the children in one fixed order with matching element names.
' Every child's change event is funnelled into this object's DataChangedEvent.
Imports System.Xml
Imports Core
Imports DataTypes
Imports BendContracts
Imports SchemaModel
Imports Utilities
Imports TransytResults
Imports Framework.FrameworkData
Imports Framework.DataModel.Types

Namespace TRANSYTDataModel.TRANSYTData

    ''' <summary>
    ''' Each child item is created with Me as its owner, so the children hold a reference back to
    ''' this node while it holds them in WithEvents fields.
    ''' </summary>
    Public Class Optimisation
        Implements IDisposable, IModelObject, IOptimisation

        ''' <summary>
        ''' Raised only from OnChildDataChanged, so it fires whenever any of the fourteen children
        ''' reports a change, never on its own.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it; after disposal both Parent and the interface
        ''' Parent return Nothing.
        ''' </summary>
        Private _parent As ControllerStream
        ''' <summary>
        ''' Set once per constructor: looked up by name under the parent's schema for a new item, or
        ''' shared with the source for a clone.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Every child field is WithEvents so the Handles clause on OnChildDataChanged subscribes
        ''' automatically on assignment, and assigning Nothing in Dispose unsubscribes the old item.
        ''' </summary>
        Private WithEvents _AllowOffsetOptimisation As BoolDataItem
        Private WithEvents _AllowGreenSplitOptimisation As BoolDataItem
        Private WithEvents _OptimisationLevel As MetaEnumerationControllerOptimisationLevel
        Private WithEvents _AutoRedistribute As BoolDataItem
        Private WithEvents _EnableStageConstraint As BoolDataItem
        Private WithEvents _LockType As BendContracts.LockType
        Private WithEvents _LibraryStage1 As MetaString
        Private WithEvents _ControllerStream2 As MetaString
        Private WithEvents _LibraryStage2 As MetaString
        Private WithEvents _LockedStartOffset As IntNode
        Private WithEvents _CurrentStartOffset As IntNode
        Private WithEvents _LockedEndOffset As IntNode
        Private WithEvents _CurrentEndOffset As IntNode
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        ''' <summary>
        ''' Becomes True after the first call to Dispose(Boolean), whichever argument is passed.
        ''' </summary>
        Private _disposed As Boolean

        Public ReadOnly Property Parent As ControllerStream
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Private, so it is reachable only through an IHierarchyNode reference; it returns the
        ''' same object as the public Parent, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AllowOffsetOptimisation As BoolDataItem Implements IOptimisation.AllowOffsetOptimisation
            Get
                Return _AllowOffsetOptimisation
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AllowGreenSplitOptimisation As BoolDataItem Implements IOptimisation.AllowGreenSplitOptimisation
            Get
                Return _AllowGreenSplitOptimisation
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property OptimisationLevel As MetaEnumerationControllerOptimisationLevel Implements IOptimisation.OptimisationLevel
            Get
                Return _OptimisationLevel
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AutoRedistribute As BoolDataItem Implements IOptimisation.AutoRedistribute
            Get
                Return _AutoRedistribute
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property EnableStageConstraint As BoolDataItem Implements IOptimisation.EnableStageConstraint
            Get
                Return _EnableStageConstraint
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property LockType As BendContracts.LockType Implements IOptimisation.LockType
            Get
                Return _LockType
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property LibraryStage1 As MetaString Implements IOptimisation.LibraryStage1
            Get
                Return _LibraryStage1
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ControllerStream2 As MetaString Implements IOptimisation.ControllerStream2
            Get
                Return _ControllerStream2
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property LibraryStage2 As MetaString Implements IOptimisation.LibraryStage2
            Get
                Return _LibraryStage2
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property LockedStartOffset As IntNode Implements IOptimisation.LockedStartOffset
            Get
                Return _LockedStartOffset
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CurrentStartOffset As IntNode Implements IOptimisation.CurrentStartOffset
            Get
                Return _CurrentStartOffset
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property LockedEndOffset As IntNode Implements IOptimisation.LockedEndOffset
            Get
                Return _LockedEndOffset
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CurrentEndOffset As IntNode Implements IOptimisation.CurrentEndOffset
            Get
                Return _CurrentEndOffset
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements IOptimisation.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Convenience form that always applies defaults to the children.
        ''' </summary>
        Public Sub New(ByVal parentIn As ControllerStream)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its Schema is read straight away. Pass SetDefaults
        ''' False when values will be loaded or copied in straight afterwards.
        ''' </summary>
        Public Sub New(ByVal parentIn As ControllerStream, ByVal SetDefaults As Boolean)
            _parent = parentIn
            ' The child constructors below receive only Me and a name, so this schema must be
            ' assigned before any of them run.
            _schema = _parent.Schema.Children("Optimisation")
            _AllowOffsetOptimisation = New BoolDataItem(Me, "AllowOffsetOptimisation")
            _AllowGreenSplitOptimisation = New BoolDataItem(Me, "AllowGreenSplitOptimisation")
            _OptimisationLevel = New MetaEnumerationControllerOptimisationLevel(Me, "OptimisationLevel")
            _AutoRedistribute = New BoolDataItem(Me, "AutoRedistribute")
            _EnableStageConstraint = New BoolDataItem(Me, "EnableStageConstraint")
            _LockType = New BendContracts.LockType(Me, "LockType")
            _LibraryStage1 = New MetaString(Me, "LibraryStage1")
            _ControllerStream2 = New MetaString(Me, "ControllerStream2")
            _LibraryStage2 = New MetaString(Me, "LibraryStage2")
            _LockedStartOffset = New IntNode(Me, "LockedStartOffset")
            _CurrentStartOffset = New IntNode(Me, "CurrentStartOffset")
            _LockedEndOffset = New IntNode(Me, "LockedEndOffset")
            _CurrentEndOffset = New IntNode(Me, "CurrentEndOffset")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            ' Thirteen children are passed to InitializeFieldValue here; _AnalysisSetDataGroup is
            ' created above but is not among them.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowOffsetOptimisation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowGreenSplitOptimisation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OptimisationLevel)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoRedistribute)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableStageConstraint)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_LockType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_LibraryStage1)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStream2)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_LibraryStage2)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_LockedStartOffset)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CurrentStartOffset)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_LockedEndOffset)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CurrentEndOffset)
            End If
        End Sub

        ''' <summary>
        ''' Reuses the schema objects of itemToClone's children instead of looking them up by name,
        ''' and sets neither defaults nor values. Merge copies the values in afterwards through
        ''' AddChild. itemToClone must not be disposed, since its child fields are Nothing by then
        ''' and reading their Schema would throw.
        ''' </summary>
        Public Sub New(ByVal parentIn As ControllerStream, ByVal itemToClone As Optimisation)
            _parent = parentIn
            _schema = itemToClone.Schema
            _AllowOffsetOptimisation = New BoolDataItem(Me, itemToClone._AllowOffsetOptimisation.Schema)
            _AllowGreenSplitOptimisation = New BoolDataItem(Me, itemToClone._AllowGreenSplitOptimisation.Schema)
            _OptimisationLevel = New MetaEnumerationControllerOptimisationLevel(Me, itemToClone._OptimisationLevel.Schema)
            _AutoRedistribute = New BoolDataItem(Me, itemToClone._AutoRedistribute.Schema)
            _EnableStageConstraint = New BoolDataItem(Me, itemToClone._EnableStageConstraint.Schema)
            _LockType = New BendContracts.LockType(Me, itemToClone._LockType.Schema)
            _LibraryStage1 = New MetaString(Me, itemToClone._LibraryStage1.Schema)
            _ControllerStream2 = New MetaString(Me, itemToClone._ControllerStream2.Schema)
            _LibraryStage2 = New MetaString(Me, itemToClone._LibraryStage2.Schema)
            _LockedStartOffset = New IntNode(Me, itemToClone._LockedStartOffset.Schema)
            _CurrentStartOffset = New IntNode(Me, itemToClone._CurrentStartOffset.Schema)
            _LockedEndOffset = New IntNode(Me, itemToClone._LockedEndOffset.Schema)
            _CurrentEndOffset = New IntNode(Me, itemToClone._CurrentEndOffset.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        ''' <summary>
        ''' Lets holders of an IModelObject check for disposal, because the child properties return
        ''' Nothing once Dispose has run.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, each child is disposed and its field set to Nothing, which also
        ''' detaches the WithEvents handlers. A second call skips the whole block, so children are
        ''' never disposed twice. With disposing False, the children are left alone but the object
        ''' is still marked disposed.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _AllowOffsetOptimisation.Dispose()
                    _AllowOffsetOptimisation = Nothing
                    _AllowGreenSplitOptimisation.Dispose()
                    _AllowGreenSplitOptimisation = Nothing
                    _OptimisationLevel.Dispose()
                    _OptimisationLevel = Nothing
                    _AutoRedistribute.Dispose()
                    _AutoRedistribute = Nothing
                    _EnableStageConstraint.Dispose()
                    _EnableStageConstraint = Nothing
                    _LockType.Dispose()
                    _LockType = Nothing
                    _LibraryStage1.Dispose()
                    _LibraryStage1 = Nothing
                    _ControllerStream2.Dispose()
                    _ControllerStream2 = Nothing
                    _LibraryStage2.Dispose()
                    _LibraryStage2 = Nothing
                    _LockedStartOffset.Dispose()
                    _LockedStartOffset = Nothing
                    _CurrentStartOffset.Dispose()
                    _CurrentStartOffset = Nothing
                    _LockedEndOffset.Dispose()
                    _LockedEndOffset = Nothing
                    _CurrentEndOffset.Dispose()
                    _CurrentEndOffset = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _parent = Nothing
                End If
            End If
            ' Outside both If blocks, so the flag is set even when disposing is False.
            _disposed = True
        End Sub

        ''' <summary>
        ''' Standard dispose pattern: release the children, then tell the garbage collector that no
        ''' finalizer call is needed for this instance.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' parentItem must be a ControllerStream, or DirectCast throws InvalidCastException. The
        ''' result is a new Optimisation attached to that parent, while this instance is left
        ''' unchanged and keeps its own parent.
        ''' </summary>
        Public Function Merge(ByVal parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentStream As ControllerStream = DirectCast(parentItem, ControllerStream)
            Dim newItem As New Optimisation(parentStream, Me)
            ' The cloning constructor only builds the children, so without this call the merged
            ' item would hold none of this instance's values.
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies values from another Optimisation into this one's existing children rather than
        ''' attaching a node. item must be an Optimisation, because DirectCast throws on any other
        ''' type, and it must not be Nothing or disposed, since its fields are read directly.
        ''' </summary>
        Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As Optimisation = DirectCast(item, Optimisation)
            _AllowOffsetOptimisation.CopyFrom(source._AllowOffsetOptimisation)
            _AllowGreenSplitOptimisation.CopyFrom(source._AllowGreenSplitOptimisation)
            _OptimisationLevel.CopyFrom(source._OptimisationLevel)
            _AutoRedistribute.CopyFrom(source._AutoRedistribute)
            _EnableStageConstraint.CopyFrom(source._EnableStageConstraint)
            _LockType.CopyFrom(source._LockType)
            _LibraryStage1.CopyFrom(source._LibraryStage1)
            _ControllerStream2.CopyFrom(source._ControllerStream2)
            _LibraryStage2.CopyFrom(source._LibraryStage2)
            _LockedStartOffset.CopyFrom(source._LockedStartOffset)
            _CurrentStartOffset.CopyFrom(source._CurrentStartOffset)
            _LockedEndOffset.CopyFrom(source._LockedEndOffset)
            _CurrentEndOffset.CopyFrom(source._CurrentEndOffset)
            ' The analysis-set group is combined through its own AddChild, unlike the other
            ' thirteen children, which use CopyFrom.
            _AnalysisSetDataGroup.AddChild(source._AnalysisSetDataGroup)
        End Sub

        ''' <summary>
        ''' Despite its name, this method loads values into the children from the child elements of
        ''' node. Each lookup uses SelectSingleNode with a bare element name, so only direct
        ''' children of node match. An element that is absent leaves that child's current value as
        ''' it was, so a partial node updates only the settings it contains.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

            Dim xmlTemp As XmlNode

            ' Boolean and string items are loaded with ReadXml, while the enumeration, lock type
            ' and integer offsets use LoadFromXml; that split mirrors the WriteXml/GetXmlText
            ' versus SaveToXml calls in WriteText.
            xmlTemp = node.SelectSingleNode("AllowOffsetOptimisation")
            If Not xmlTemp Is Nothing Then
                _AllowOffsetOptimisation.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("AllowGreenSplitOptimisation")
            If Not xmlTemp Is Nothing Then
                _AllowGreenSplitOptimisation.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("OptimisationLevel")
            If Not xmlTemp Is Nothing Then
                ' The optimisation level is loaded here using its own LoadFromXml rather than
                ' ReadXml.
                _OptimisationLevel.LoadFromXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("AutoRedistribute")
            If Not xmlTemp Is Nothing Then
                _AutoRedistribute.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("EnableStageConstraint")
            If Not xmlTemp Is Nothing Then
                _EnableStageConstraint.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("LockType")
            If Not xmlTemp Is Nothing Then
                _LockType.LoadFromXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("LibraryStage1")
            If Not xmlTemp Is Nothing Then
                _LibraryStage1.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("ControllerStream2")
            If Not xmlTemp Is Nothing Then
                _ControllerStream2.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("LibraryStage2")
            If Not xmlTemp Is Nothing Then
                _LibraryStage2.ReadXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("LockedStartOffset")
            If Not xmlTemp Is Nothing Then
                _LockedStartOffset.LoadFromXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("CurrentStartOffset")
            If Not xmlTemp Is Nothing Then
                _CurrentStartOffset.LoadFromXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("LockedEndOffset")
            If Not xmlTemp Is Nothing Then
                _LockedEndOffset.LoadFromXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("CurrentEndOffset")
            If Not xmlTemp Is Nothing Then
                _CurrentEndOffset.LoadFromXml(xmlTemp)
            End If

            xmlTemp = node.SelectSingleNode("AnalysisSetDataGroup")
            If Not xmlTemp Is Nothing Then
                _AnalysisSetDataGroup.ReadXml(xmlTemp)
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing at all when PermittedTrafficChecker rejects this node's schema. Otherwise
        ''' it writes an Optimisation element whose fourteen children use the same names and order
        ''' that the loading method looks up.
        ''' </summary>
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText

            ' The check covers only this node's schema; the children are not checked one by one
            ' here.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then

                ' Only the opening and closing tags use WriteLine. The children are written with
                ' Write, so they appear together on the line after "<Optimisation>", directly
                ' followed by the closing tag.
                writer.WriteLine("<Optimisation>")

                Dim strSave As String

                strSave = _AllowOffsetOptimisation.WriteXml()
                ' In VB a Nothing string compares equal to "", so a child with no text also
                ' produces a self-closing tag. For example, if _LockedStartOffset.SaveToXml
                ' returns "12", the output is "<LockedStartOffset>12</LockedStartOffset>"; if it
                ' returns "", the output is "<LockedStartOffset/>".
                If strSave = "" Then
                    writer.Write("<AllowOffsetOptimisation/>")
                Else
                    writer.Write("<AllowOffsetOptimisation>" & strSave & "</AllowOffsetOptimisation>")
                End If

                strSave = _AllowGreenSplitOptimisation.WriteXml()
                If strSave = "" Then
                    writer.Write("<AllowGreenSplitOptimisation/>")
                Else
                    writer.Write("<AllowGreenSplitOptimisation>" & strSave & "</AllowGreenSplitOptimisation>")
                End If

                strSave = _OptimisationLevel.SaveToXml()
                If strSave = "" Then
                    writer.Write("<OptimisationLevel/>")
                Else
                    writer.Write("<OptimisationLevel>" & strSave & "</OptimisationLevel>")
                End If

                strSave = _AutoRedistribute.WriteXml()
                If strSave = "" Then
                    writer.Write("<AutoRedistribute/>")
                Else
                    writer.Write("<AutoRedistribute>" & strSave & "</AutoRedistribute>")
                End If

                strSave = _EnableStageConstraint.WriteXml()
                If strSave = "" Then
                    writer.Write("<EnableStageConstraint/>")
                Else
                    writer.Write("<EnableStageConstraint>" & strSave & "</EnableStageConstraint>")
                End If

                strSave = _LockType.SaveToXml()
                If strSave = "" Then
                    writer.Write("<LockType/>")
                Else
                    writer.Write("<LockType>" & strSave & "</LockType>")
                End If

                strSave = _LibraryStage1.GetXmlText()
                If strSave = "" Then
                    writer.Write("<LibraryStage1/>")
                Else
                    writer.Write("<LibraryStage1>" & strSave & "</LibraryStage1>")
                End If

                strSave = _ControllerStream2.GetXmlText()
                If strSave = "" Then
                    writer.Write("<ControllerStream2/>")
                Else
                    writer.Write("<ControllerStream2>" & strSave & "</ControllerStream2>")
                End If

                strSave = _LibraryStage2.GetXmlText()
                If strSave = "" Then
                    writer.Write("<LibraryStage2/>")
                Else
                    writer.Write("<LibraryStage2>" & strSave & "</LibraryStage2>")
                End If

                strSave = _LockedStartOffset.SaveToXml()
                If strSave = "" Then
                    writer.Write("<LockedStartOffset/>")
                Else
                    writer.Write("<LockedStartOffset>" & strSave & "</LockedStartOffset>")
                End If

                strSave = _CurrentStartOffset.SaveToXml()
                If strSave = "" Then
                    writer.Write("<CurrentStartOffset/>")
                Else
                    writer.Write("<CurrentStartOffset>" & strSave & "</CurrentStartOffset>")
                End If

                strSave = _LockedEndOffset.SaveToXml()
                If strSave = "" Then
                    writer.Write("<LockedEndOffset/>")
                Else
                    writer.Write("<LockedEndOffset>" & strSave & "</LockedEndOffset>")
                End If

                strSave = _CurrentEndOffset.SaveToXml()
                If strSave = "" Then
                    writer.Write("<CurrentEndOffset/>")
                Else
                    writer.Write("<CurrentEndOffset>" & strSave & "</CurrentEndOffset>")
                End If

                strSave = _AnalysisSetDataGroup.GetXmlText()
                If strSave = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & strSave & "</AnalysisSetDataGroup>")
                End If

                ' Closes the element after the last child on the same line and ends that line, so
                ' the next node's output starts on a fresh line.
                writer.WriteLine("</Optimisation>")
            End If

        End Sub

        ''' <summary>
        ''' One handler for every child item. It forwards the original sender and args unchanged, so
        ''' listeners on this node can tell which child changed rather than seeing this Optimisation
        ''' as the source.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AllowOffsetOptimisation.DataChangedEvent, _AllowGreenSplitOptimisation.DataChangedEvent, _OptimisationLevel.DataChangedEvent, _AutoRedistribute.DataChangedEvent, _EnableStageConstraint.DataChangedEvent, _LockType.DataChangedEvent, _LibraryStage1.DataChangedEvent, _ControllerStream2.DataChangedEvent, _LibraryStage2.DataChangedEvent, _LockedStartOffset.DataChangedEvent, _CurrentStartOffset.DataChangedEvent, _LockedEndOffset.DataChangedEvent, _CurrentEndOffset.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class

End Namespace
