' Holds one walk-on-red conflict result under a WalkOnRedItem: an index, a description, the
' controlling type, link and traffic stream, the pedestrian direction, a vehicle saturation flow
' and clearance time, and an analysis-set data group. Each value lives in its own field object,
' created in the constructor with this object as its parent. WriteXml fills the fields from XML,
' or Merge and AddChild fill them from another instance, and WriteText writes them back as a
' Conflict element. Change events from every field are re-raised from this object, so an owner
' sees an edit to any single value.
Option Strict On
Imports System.Xml

Namespace TransytResults

    Public Class ExitLinkWalkOnRedConflict
        Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, IWalkOnRedConflict

        ''' <summary>
        ''' Cleared by Dispose, hence not ReadOnly.
        ''' </summary>
        Private m__Parent As WalkOnRedItem
        Private ReadOnly m__Schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' Starts False; this class only stores the flag for Core.IMembershipItem and never reads
        ''' it itself.
        ''' </summary>
        Private m__IsInCollection As Boolean = False
        ''' <summary>
        ''' Backs the public Index property; the value is read from and written to the Index
        ''' attribute, not a child element.
        ''' </summary>
        Private WithEvents _AttIndex As DataTypes.ResultIntField
        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        Private WithEvents _ControllingType As ControllingTypeSetting
        Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString
        Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString
        Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
        Private WithEvents _VehicleSaturationFlow As DataTypes.FlowPcuNode
        Private WithEvents _VehicleClearanceTime As DataTypes.DoubleField
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
        Private m__IsDisposed As Boolean

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent() As WalkOnRedItem
            Get
                Return m__Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m__Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return m__Schema
            End Get
        End Property

        Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return m__IsInCollection
            End Get
            Set(ByVal value As Boolean)
                m__IsInCollection = value
            End Set
        End Property

#Region "Renamed Property Declarations"
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.Description
            Get
                Return _Description
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingType() As ControllingTypeSetting Implements IWalkOnRedConflict.ControllingType
            Get
                Return _ControllingType
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingLink() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.ControllingLink
            Get
                Return _ControllingLink
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ControllingTrafficStream() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.ControllingTrafficStream
            Get
                Return _ControllingTrafficStream
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IWalkOnRedConflict.PedestrianTrafficDirection
            Get
                Return _PedestrianTrafficDirection
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property VehicleSaturationFlow() As DataTypes.FlowPcuNode Implements IWalkOnRedConflict.VehicleSaturationFlow
            Get
                Return _VehicleSaturationFlow
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property VehicleClearanceTime() As DataTypes.DoubleField Implements IWalkOnRedConflict.VehicleClearanceTime
            Get
                Return _VehicleClearanceTime
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other values, this property is not part of IWalkOnRedConflict, so it is
        ''' reachable only through this class.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region
        Sub New(ByVal parentIn As WalkOnRedItem)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is the "Conflict" child of the parent's schema, so the parent's schema must
        ''' be set first. Each field is given its element name, which is also the name WriteXml and
        ''' WriteText use for it.
        ''' </summary>
        Sub New(ByVal parentIn As WalkOnRedItem, ByVal SetDefaults As Boolean)
            MyBase.New()
            m__Parent = parentIn
            m__Schema = m__Parent.Schema.Children("Conflict")
            Me._AttIndex = New DataTypes.ResultIntField(CType(Me, Core.IModelObject), "Index")
            Me._Description = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), "Description")
            Me._ControllingType = New ControllingTypeSetting(CType(Me, Core.IModelObject), "ControllingType")
            Me._ControllingLink = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), "ControllingLink")
            Me._ControllingTrafficStream = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), "ControllingTrafficStream")
            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(CType(Me, Core.IModelObject), "PedestrianTrafficDirection")
            Me._VehicleSaturationFlow = New DataTypes.FlowPcuNode(CType(Me, Core.IModelObject), "VehicleSaturationFlow")
            Me._VehicleClearanceTime = New DataTypes.DoubleField(CType(Me, Core.IModelObject), "VehicleClearanceTime")
            Me._AnalysisSetDataGroup = New DataTypes.SimpleDataItem(CType(Me, Core.IModelObject), "AnalysisSetDataGroup")

            ' Every field except _AnalysisSetDataGroup gets an initial value here. With
            ' SetDefaults False, and always for that group, each field keeps whatever its own
            ' constructor gives it.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingType)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingLink)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingTrafficStream)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianTrafficDirection)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VehicleSaturationFlow)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VehicleClearanceTime)
            End If
        End Sub

        ''' <summary>
        ''' Creates fresh fields that share the schemas of itemToClone's fields, but no values are
        ''' copied and no defaults are applied; Merge relies on AddChild to fill them next.
        ''' </summary>
        Sub New(ByVal parentIn As WalkOnRedItem, ByVal itemToClone As ExitLinkWalkOnRedConflict)
            MyBase.new()
            m__Parent = parentIn
            Me.m__Schema = itemToClone.Schema

            ' Each schema is taken from the counterpart field rather than looked up by name, so
            ' the clone follows whatever schema itemToClone carries.
            Me._AttIndex = New DataTypes.ResultIntField(CType(Me, Core.IModelObject), itemToClone._AttIndex.Schema)
            Me._Description = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), itemToClone._Description.Schema)
            Me._ControllingType = New ControllingTypeSetting(CType(Me, Core.IModelObject), itemToClone._ControllingType.Schema)
            Me._ControllingLink = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), itemToClone._ControllingLink.Schema)
            Me._ControllingTrafficStream = New Framework.DataModel.Types.MetaString(CType(Me, Core.IModelObject), itemToClone._ControllingTrafficStream.Schema)
            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(CType(Me, Core.IModelObject), itemToClone._PedestrianTrafficDirection.Schema)
            Me._VehicleSaturationFlow = New DataTypes.FlowPcuNode(CType(Me, Core.IModelObject), itemToClone._VehicleSaturationFlow.Schema)
            Me._VehicleClearanceTime = New DataTypes.DoubleField(CType(Me, Core.IModelObject), itemToClone._VehicleClearanceTime.Schema)
            Me._AnalysisSetDataGroup = New DataTypes.SimpleDataItem(CType(Me, Core.IModelObject), itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return m__IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Each field is disposed and then set to Nothing. The flag is set even when disposing is
        ''' False, so a second call skips the field teardown. That matters because the fields are
        ''' already Nothing after the first call.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m__IsDisposed Then
                If disposing Then
                    Me._AttIndex.Dispose()
                    Me._AttIndex = Nothing
                    Me._Description.Dispose()
                    Me._Description = Nothing
                    Me._ControllingType.Dispose()
                    Me._ControllingType = Nothing
                    Me._ControllingLink.Dispose()
                    Me._ControllingLink = Nothing
                    Me._ControllingTrafficStream.Dispose()
                    Me._ControllingTrafficStream = Nothing
                    Me._PedestrianTrafficDirection.Dispose()
                    Me._PedestrianTrafficDirection = Nothing
                    Me._VehicleSaturationFlow.Dispose()
                    Me._VehicleSaturationFlow = Nothing
                    Me._VehicleClearanceTime.Dispose()
                    Me._VehicleClearanceTime = Nothing
                    Me._AnalysisSetDataGroup.Dispose()
                    Me._AnalysisSetDataGroup = Nothing
                    m__Parent = Nothing
                End If
            End If
            m__IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The order matters: the clone needs its own field objects under newParent before AddChild
        ''' can copy values into them. newParent must be a WalkOnRedItem or the cast throws.
        ''' </summary>
        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentIn As WalkOnRedItem = CType(newParent, WalkOnRedItem)
            Dim clone_ As New ExitLinkWalkOnRedConflict(parentIn, Me)
            clone_.AddChild(Me)
            Return clone_
        End Function

        ''' <summary>
        ''' itemToCopy1 must be a ExitLinkWalkOnRedConflict, or the cast throws. Values are copied field by
        ''' field into this item's existing children.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy1 As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim itemToCopy As ExitLinkWalkOnRedConflict = CType(itemToCopy1, ExitLinkWalkOnRedConflict)
            ' Copies values into the existing field objects rather than replacing them, so each
            ' field keeps this item as parent and stays wired to OnChildDataChanged.
            Me._AttIndex.CopyFrom(itemToCopy._AttIndex)
            Me._Description.CopyFrom(itemToCopy._Description)
            Me._ControllingType.CopyFrom(itemToCopy._ControllingType)
            Me._ControllingLink.CopyFrom(itemToCopy._ControllingLink)
            Me._ControllingTrafficStream.CopyFrom(itemToCopy._ControllingTrafficStream)
            Me._PedestrianTrafficDirection.CopyFrom(itemToCopy._PedestrianTrafficDirection)
            Me._VehicleSaturationFlow.CopyFrom(itemToCopy._VehicleSaturationFlow)
            Me._VehicleClearanceTime.CopyFrom(itemToCopy._VehicleClearanceTime)
            Me._AnalysisSetDataGroup.AddChild(itemToCopy._AnalysisSetDataGroup)
        End Sub

        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
            Dim Index_node As XmlNode = xmlNode.SelectSingleNode("@Index")
            If Index_node IsNot Nothing Then Me._AttIndex.LoadFromXml(Index_node)
            Dim description_node As XmlNode = xmlNode.SelectSingleNode("Description")
            If description_node IsNot Nothing Then Me._Description.ReadXml(description_node)
            Dim controllingtype_node As XmlNode = xmlNode.SelectSingleNode("ControllingType")
            If controllingtype_node IsNot Nothing Then Me._ControllingType.LoadFromXml(controllingtype_node)
            Dim controllinglink_node As XmlNode = xmlNode.SelectSingleNode("ControllingLink")
            If controllinglink_node IsNot Nothing Then Me._ControllingLink.ReadXml(controllinglink_node)
            Dim controllingtrafficstream_node As XmlNode = xmlNode.SelectSingleNode("ControllingTrafficStream")
            If controllingtrafficstream_node IsNot Nothing Then Me._ControllingTrafficStream.ReadXml(controllingtrafficstream_node)
            Dim pedestriantrafficdirection_node As XmlNode = xmlNode.SelectSingleNode("PedestrianTrafficDirection")
            If pedestriantrafficdirection_node IsNot Nothing Then Me._PedestrianTrafficDirection.LoadFromXml(pedestriantrafficdirection_node)
            Dim vehiclesaturationflow_node As XmlNode = xmlNode.SelectSingleNode("VehicleSaturationFlow")
            If vehiclesaturationflow_node IsNot Nothing Then Me._VehicleSaturationFlow.LoadFromXml(vehiclesaturationflow_node)
            Dim vehicleclearancetime_node As XmlNode = xmlNode.SelectSingleNode("VehicleClearanceTime")
            If vehicleclearancetime_node IsNot Nothing Then Me._VehicleClearanceTime.LoadFromXml(vehicleclearancetime_node)
            Dim analysissetdatagroup_node As XmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If analysissetdatagroup_node IsNot Nothing Then Me._AnalysisSetDataGroup.ReadXml(analysissetdatagroup_node)
        End Sub

        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' If the permission check fails, nothing is written, not even the Conflict tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m__Schema) Then

                ' For example, an index whose XML value is 4 gives the line <Conflict Index="4">,
                ' with Chr(34) supplying the double quotes.
                streamWriter.Write("<Conflict")
                streamWriter.Write(" Index=" & Chr(34))
                streamWriter.Write(_AttIndex.ToXmlValue)
                streamWriter.Write(Chr(34))
                streamWriter.WriteLine(">")


                ' Each child is written the same way: an empty text gives a self-closing tag such
                ' as <Description/>, otherwise the text goes between open and close tags. The
                ' children use Write, not WriteLine, so they all share one line until the closing
                ' tag. The order is fixed and does not depend on the order the values were read.
                Dim myText As String = _Description.GetXmlText
                If myText = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & myText & "</Description>")
                End If

                ' The two settings, ControllingType and PedestrianTrafficDirection, use SaveToXml.
                ' The numeric fields use ToXmlValue, and the string fields and the data group use
                ' GetXmlText.
                myText = _ControllingType.SaveToXml
                If myText = "" Then
                    streamWriter.Write("<ControllingType/>")
                Else
                    streamWriter.Write("<ControllingType>" & myText & "</ControllingType>")
                End If

                myText = _ControllingLink.GetXmlText
                If myText = "" Then
                    streamWriter.Write("<ControllingLink/>")
                Else
                    streamWriter.Write("<ControllingLink>" & myText & "</ControllingLink>")
                End If

                myText = _ControllingTrafficStream.GetXmlText
                If myText = "" Then
                    streamWriter.Write("<ControllingTrafficStream/>")
                Else
                    streamWriter.Write("<ControllingTrafficStream>" & myText & "</ControllingTrafficStream>")
                End If

                myText = _PedestrianTrafficDirection.SaveToXml
                If myText = "" Then
                    streamWriter.Write("<PedestrianTrafficDirection/>")
                Else
                    streamWriter.Write("<PedestrianTrafficDirection>" & myText & "</PedestrianTrafficDirection>")
                End If

                ' If the flow's XML value is empty, <VehicleSaturationFlow/> is written, so the
                ' element is still present but carries no value.
                myText = _VehicleSaturationFlow.ToXmlValue
                If myText = "" Then
                    streamWriter.Write("<VehicleSaturationFlow/>")
                Else
                    streamWriter.Write("<VehicleSaturationFlow>" & myText & "</VehicleSaturationFlow>")
                End If

                myText = _VehicleClearanceTime.ToXmlValue
                If myText = "" Then
                    streamWriter.Write("<VehicleClearanceTime/>")
                Else
                    streamWriter.Write("<VehicleClearanceTime>" & myText & "</VehicleClearanceTime>")
                End If

                myText = _AnalysisSetDataGroup.GetXmlText
                If myText = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & myText & "</AnalysisSetDataGroup>")
                End If

                ' WriteLine here ends the single line that holds all the child elements.
                streamWriter.WriteLine("</Conflict>")
            End If
        End Sub

        ''' <summary>
        ''' The original sender is passed through, so a handler can tell which of the nine fields
        ''' changed.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _PedestrianTrafficDirection.DataChangedEvent, _VehicleSaturationFlow.DataChangedEvent, _VehicleClearanceTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
