' Holds one walk-on-red conflict record of the results model as nine child fields under a
' ConflictCollection parent, with its schema taken from the parent's "Conflict" child. Each field
' is built with this object as owner, and each field's DataChangedEvent is forwarded through
' OnChildDataChanged so listeners on this node hear child edits. Merge copies a record by building
' an empty twin with the clone constructor and then filling it through AddChild. WriteXml loads
' field values from an XML node, WriteText emits the same element names as text, and Dispose
' releases every field and the parent link.
Imports Framework.DataModel

Namespace TransytResults
    Public Class PathSegmentWalkOnRedConflict
        Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Framework.DataModel.IHasIndex, IWalkOnRedConflict


        ''' <summary>
        ''' Raised again for each child change, with the child field's own sender and args passed
        ''' through unchanged, so a handler cannot assume sender is this conflict.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent


        ''' <summary>
        ''' Typed view of the owning collection; it and IHierarchyNode_Parent both read _Parent,
        ''' which Dispose(True) clears to Nothing.
        ''' </summary>
        Public ReadOnly Property Parent() As ConflictCollection
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Private, so callers on the class see only the typed Parent, while code going through
        ''' Core.IHierarchyNode still reaches the same collection.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Set once by each constructor and cleared only by Dispose(True).
        ''' </summary>
        Private _Parent As ConflictCollection

        ''' <summary>
        ''' The Handles clause lists all nine WithEvents fields; a new field must be added here as
        ''' well, or its changes will not reach listeners of this node. Because Dispose sets the
        ''' fields to Nothing, the WithEvents setters unhook this handler at that point.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _
            _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _
            _ControllingTrafficStream.DataChangedEvent, _PedestrianTrafficDirection.DataChangedEvent, _
            _VehicleSaturationFlow.DataChangedEvent, _VehicleClearanceTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub


        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly, so it is fixed in the constructor: the parent's "Conflict" schema child for
        ''' new items, or the source item's schema for clones.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement

        ''' <summary>
        ''' Plain flag with no side effects; a new item from the clone constructor or Merge starts
        ''' with it False.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection

            Get
                Return _IsInCollection
            End Get

            Set(value As Boolean)
                _IsInCollection = value
            End Set

        End Property

        Private _IsInCollection As Boolean

        ''' <summary>
        ''' Index is read from and written to the Conflict element's Index attribute, unlike the
        ''' other eight fields, which are child elements.
        ''' </summary>
        Private WithEvents _AttIndex As DataTypes.ResultIntField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        Private WithEvents _Description As Types.MetaString

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Description() As Types.MetaString Implements IWalkOnRedConflict.Description
            Get
                Return _Description
            End Get
        End Property

        Private WithEvents _ControllingType As ControllingTypeSetting

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingType() As ControllingTypeSetting Implements IWalkOnRedConflict.ControllingType
            Get
                Return _ControllingType
            End Get
        End Property

        Private WithEvents _ControllingLink As Types.MetaString

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingLink() As Types.MetaString Implements IWalkOnRedConflict.ControllingLink
            Get
                Return _ControllingLink
            End Get
        End Property

        Private WithEvents _ControllingTrafficStream As Types.MetaString

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingTrafficStream() As Types.MetaString Implements IWalkOnRedConflict.ControllingTrafficStream
            Get
                Return _ControllingTrafficStream
            End Get
        End Property

        Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IWalkOnRedConflict.PedestrianTrafficDirection
            Get
                Return _PedestrianTrafficDirection
            End Get
        End Property

        Private WithEvents _VehicleSaturationFlow As DataTypes.FlowPcuNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property VehicleSaturationFlow() As DataTypes.FlowPcuNode Implements IWalkOnRedConflict.VehicleSaturationFlow
            Get
                Return _VehicleSaturationFlow
            End Get
        End Property

        Private WithEvents _VehicleClearanceTime As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property VehicleClearanceTime() As DataTypes.DoubleField Implements IWalkOnRedConflict.VehicleClearanceTime
            Get
                Return _VehicleClearanceTime
            End Get
        End Property

        ''' <summary>
        ''' Treated apart from the other fields: it has no IWalkOnRedConflict member, is copied
        ''' through its own AddChild rather than CopyFrom, and gets no InitializeFieldValue default.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property


        ''' <summary>
        ''' Overload that always applies the field defaults.
        ''' </summary>
        Public Sub New(parentIn As ConflictCollection)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, and its schema must have a "Conflict" child. The schema
        ''' has to be set before the fields are built, because each field is created with Me and its
        ''' own name. Passing SetDefaults False skips the InitializeFieldValue calls, for example when
        ''' values will be loaded straight after.
        ''' </summary>
        Public Sub New(parentIn As ConflictCollection, SetDefaults As Boolean)

            ' Assigned before the schema lookup, which reads the schema through _Parent.
            _Parent = parentIn

            _Schema = _Parent.Schema.Children("Conflict")

            _AttIndex = New DataTypes.ResultIntField(Me, "Index")
            _Description = New Types.MetaString(Me, "Description")
            _ControllingType = New ControllingTypeSetting(Me, "ControllingType")
            _ControllingLink = New Types.MetaString(Me, "ControllingLink")
            _ControllingTrafficStream = New Types.MetaString(Me, "ControllingTrafficStream")
            _PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
            _VehicleSaturationFlow = New DataTypes.FlowPcuNode(Me, "VehicleSaturationFlow")
            _VehicleClearanceTime = New DataTypes.DoubleField(Me, "VehicleClearanceTime")
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Only the eight value fields are initialised here; AnalysisSetDataGroup keeps
            ' whatever its own constructor gives it.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleSaturationFlow)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleClearanceTime)
            End If

        End Sub

        ''' <summary>
        ''' Clone constructor: each field is rebuilt with the schema of the matching field in
        ''' itemToClone, but no values are copied. Merge fills them in afterwards through AddChild.
        ''' Fields built here get no InitializeFieldValue.
        ''' </summary>
        Public Sub New(parentIn As ConflictCollection, itemToClone As PathSegmentWalkOnRedConflict)

            _Parent = parentIn

            ' parentIn.Schema is not read here, so the clone's schema, and each field's schema
            ' below, come wholly from itemToClone.
            _Schema = itemToClone.Schema

            _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Description = New Types.MetaString(Me, itemToClone._Description.Schema)
            _ControllingType = New ControllingTypeSetting(Me, itemToClone._ControllingType.Schema)
            _ControllingLink = New Types.MetaString(Me, itemToClone._ControllingLink.Schema)
            _ControllingTrafficStream = New Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
            _PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
            _VehicleSaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._VehicleSaturationFlow.Schema)
            _VehicleClearanceTime = New DataTypes.DoubleField(Me, itemToClone._VehicleClearanceTime.Schema)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub


        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Tears the fields down at most once. _IsDisposed is set even when DisposingIn is False,
        ''' so a later Dispose(True) then skips the fields. After teardown, Parent and every field
        ''' property return Nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(DisposingIn As Boolean)
            If Not _IsDisposed Then
                If DisposingIn Then

                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _Description.Dispose()
                    _Description = Nothing
                    _ControllingType.Dispose()
                    _ControllingType = Nothing
                    _ControllingLink.Dispose()
                    _ControllingLink = Nothing
                    _ControllingTrafficStream.Dispose()
                    _ControllingTrafficStream = Nothing
                    _PedestrianTrafficDirection.Dispose()
                    _PedestrianTrafficDirection = Nothing
                    _VehicleSaturationFlow.Dispose()
                    _VehicleSaturationFlow = Nothing
                    _VehicleClearanceTime.Dispose()
                    _VehicleClearanceTime = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _Parent = Nothing

                End If
            End If
            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Public entry point; passes True so the child fields are disposed, then tells the garbage
        ''' collector that no finalization is needed for this object.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' parentIn must be a ConflictCollection, or the CType throws InvalidCastException.
        ''' Example: merging a conflict into collection B yields a new item whose Parent is B and
        ''' whose field values match this item's, while this item stays attached to its own parent.
        ''' </summary>
        Public Function Merge(parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim _parentTyped As ConflictCollection = CType(parentIn, ConflictCollection)
            Dim _Item As New PathSegmentWalkOnRedConflict(_parentTyped, Me)
            _Item.AddChild(Me) ' deliberately readonly properties copied in schema-ed constructor.
            Return _Item
        End Function

        ''' <summary>
        ''' Copies every field value from source, which must be a PathSegmentWalkOnRedConflict, or the cast throws.
        ''' Plain value fields use CopyFrom, while the setting and data-group fields use their own
        ''' AddChild. Parent and IsInCollection are not copied.
        ''' </summary>
        Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim _itemTyped As PathSegmentWalkOnRedConflict = CType(source, PathSegmentWalkOnRedConflict)
            _AttIndex.CopyFrom(_itemTyped._AttIndex)
            _Description.CopyFrom(_itemTyped._Description)
            _ControllingType.CopyFrom(_itemTyped._ControllingType)
            _ControllingLink.CopyFrom(_itemTyped._ControllingLink)
            _ControllingTrafficStream.CopyFrom(_itemTyped._ControllingTrafficStream)
            _PedestrianTrafficDirection.CopyFrom(_itemTyped._PedestrianTrafficDirection)
            _VehicleSaturationFlow.CopyFrom(_itemTyped._VehicleSaturationFlow)
            _VehicleClearanceTime.CopyFrom(_itemTyped._VehicleClearanceTime)
            _AnalysisSetDataGroup.AddChild(_itemTyped._AnalysisSetDataGroup)
        End Sub

        ''' <summary>
        ''' Reads field values out of sourceNode into the fields rather than writing to it. Each
        ''' lookup is relative to sourceNode, so it should be the Conflict element itself; a missing
        ''' attribute or element leaves that field at its current value, such as a constructor
        ''' default.
        ''' </summary>
        Public Sub WriteXml(sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' Index is an attribute, found with the "@Index" XPath, unlike the child elements
            ' looked up by name below.
            Dim xmlAttribute As System.Xml.XmlNode = sourceNode.SelectSingleNode("@Index")
            If xmlAttribute IsNot Nothing Then _AttIndex.LoadFromXml(xmlAttribute)

            ' Fields read with ReadXml pair with GetXmlText in WriteText, and fields read with
            ' LoadFromXml pair with SaveToXml or ToXmlValue, so what WriteText emits uses the same
            ' names read here.
            Dim xmlNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("Description")
            If xmlNode IsNot Nothing Then _Description.ReadXml(xmlNode)

            Dim controllingTypeNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("ControllingType")
            If controllingTypeNode IsNot Nothing Then _ControllingType.LoadFromXml(controllingTypeNode)

            Dim controllingLinkNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("ControllingLink")
            If controllingLinkNode IsNot Nothing Then _ControllingLink.ReadXml(controllingLinkNode)

            Dim controllingTrafficStreamNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("ControllingTrafficStream")
            If controllingTrafficStreamNode IsNot Nothing Then _ControllingTrafficStream.ReadXml(controllingTrafficStreamNode)

            Dim pedestrianTrafficDirectionNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("PedestrianTrafficDirection")
            If pedestrianTrafficDirectionNode IsNot Nothing Then _PedestrianTrafficDirection.LoadFromXml(pedestrianTrafficDirectionNode)

            Dim vehicleSaturationFlowNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("VehicleSaturationFlow")
            If vehicleSaturationFlowNode IsNot Nothing Then _VehicleSaturationFlow.LoadFromXml(vehicleSaturationFlowNode)

            Dim vehicleClearanceTimeNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("VehicleClearanceTime")
            If vehicleClearanceTimeNode IsNot Nothing Then _VehicleClearanceTime.LoadFromXml(vehicleClearanceTimeNode)

            Dim analysisSetDataGroupNode As System.Xml.XmlNode = sourceNode.SelectSingleNode("AnalysisSetDataGroup")
            If analysisSetDataGroupNode IsNot Nothing Then _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)

        End Sub

        ''' <summary>
        ''' Writes this conflict as XML text, or nothing at all when PermittedTrafficChecker rejects
        ''' its schema. Example: if Index gives "3" and every other field gives "", the output is an
        ''' opening Conflict tag with Index="3" on its own line, then eight self-closing child tags
        ''' together on one line, then the closing Conflict tag and a line break.
        ''' </summary>
        Public Sub WriteText(writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                Return
            End If
            writer.Write("<Conflict")
            writer.Write(" Index=""")
            writer.Write(_AttIndex.ToXmlValue())
            writer.Write("""")
            writer.WriteLine(">")

            ' Reused for each child; an empty value is written as a self-closing tag rather than
            ' an open and close pair.
            Dim stringValue As String

            ' Values are inserted as returned, so any escaping has to come from GetXmlText,
            ' SaveToXml or ToXmlValue.
            stringValue = _Description.GetXmlText()
            If stringValue = "" Then
                writer.Write("<Description/>")
            Else
                writer.Write("<Description>" & stringValue & "</Description>")
            End If

            stringValue = _ControllingType.SaveToXml()
            If stringValue = "" Then
                writer.Write("<ControllingType/>")
            Else
                writer.Write("<ControllingType>" & stringValue & "</ControllingType>")
            End If

            stringValue = _ControllingLink.GetXmlText()
            If stringValue = "" Then
                writer.Write("<ControllingLink/>")
            Else
                writer.Write("<ControllingLink>" & stringValue & "</ControllingLink>")
            End If

            stringValue = _ControllingTrafficStream.GetXmlText()
            If stringValue = "" Then
                writer.Write("<ControllingTrafficStream/>")
            Else
                writer.Write("<ControllingTrafficStream>" & stringValue & "</ControllingTrafficStream>")
            End If

            stringValue = _PedestrianTrafficDirection.SaveToXml()
            If stringValue = "" Then
                writer.Write("<PedestrianTrafficDirection/>")
            Else
                writer.Write("<PedestrianTrafficDirection>" & stringValue & "</PedestrianTrafficDirection>")
            End If

            stringValue = _VehicleSaturationFlow.ToXmlValue()
            If stringValue = "" Then
                writer.Write("<VehicleSaturationFlow/>")
            Else
                writer.Write("<VehicleSaturationFlow>" & stringValue & "</VehicleSaturationFlow>")
            End If

            stringValue = _VehicleClearanceTime.ToXmlValue()
            If stringValue = "" Then
                writer.Write("<VehicleClearanceTime/>")
            Else
                writer.Write("<VehicleClearanceTime>" & stringValue & "</VehicleClearanceTime>")
            End If

            stringValue = _AnalysisSetDataGroup.GetXmlText()
            If stringValue = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & stringValue & "</AnalysisSetDataGroup>")
            End If

            ' Child elements are written with Write, so they share one line and only this closing
            ' tag ends it.
            writer.WriteLine("</Conflict>")

        End Sub

    End Class

End Namespace
