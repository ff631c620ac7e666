' Holds the advanced traffic-option settings under a TrafficOptionsSection, as typed value nodes
' plus four nested parameter groups, and moves them between the model, XML and text output. An
' instance is built either with schema defaults or as a structural copy of another instance;
' AddChild then copies values across, and Merge chains the two to clone into a new parent.
' WriteXml pulls values from matching child elements of an XML node. WriteText emits an <Advanced>
' block only when the checker permits this schema. Every child's change event goes through one
' handler and is re-raised, and Dispose releases all children and the parent link.
Option Strict On

Imports System.IO
Imports System.Xml

Imports Core

Namespace TransytResults
  ''' <summary>
  ''' Each value node and group is created with this instance as owner. When a setting is added or
  ''' removed, the field, both constructors, AddChild, WriteXml, WriteText, Dispose and the Handles
  ''' list must all be changed together, or that setting will be skipped somewhere.
  ''' </summary>
  Public Class AdvancedParameters
    Implements IDisposable, IModelObject

#Region "Events..."
    ''' <summary>
    ''' Raised only from Item_DataChangedEvent, so listeners on this node hear about a change made
    ''' in any listed child or group below it.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region "Private variable declarations..."
    ''' <summary>
    ''' Set once in a constructor: from the parent's "Advanced" schema child when built fresh, or
    ''' shared with the source instance when cloned.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Cleared by Dispose, after which Parent returns Nothing.
    ''' </summary>
    Private _parent As TrafficOptionsSection
#End Region

#Region "Properties..."
    Public ReadOnly Property Parent() As TrafficOptionsSection
      Get
        Return _parent
      End Get
    End Property

    ''' <summary>
    ''' Explicit interface member that exposes the same parent through IHierarchyNode. Under Option
    ''' Strict this compiles only because TrafficOptionsSection converts to IModelObject without a
    ''' narrowing cast.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return _parent
      End Get
    End Property

    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
      Get
        Return _schema
      End Get
    End Property


#Region "Resolution..."
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on Item_DataChangedEvent attaches to whatever
    ''' node is assigned here, and assigning Nothing detaches it again. The same holds for every
    ''' WithEvents field below.
    ''' </summary>
    Private WithEvents _Resolution As DataTypes.IntNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Resolution() As DataTypes.IntNode
      Get
        Return _Resolution
      End Get
    End Property
#End Region

#Region "DOS..."
    Private WithEvents _DOSThreshold As DataTypes.IntNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DOSThreshold() As DataTypes.IntNode
      Get
        Return _DOSThreshold
      End Get
    End Property
#End Region

#Region "CruiseScalingFactor..."
    Private WithEvents _CruiseScalingFactor As DataTypes.IntNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CruiseScalingFactor() As DataTypes.IntNode
      Get
        Return _CruiseScalingFactor
      End Get
    End Property
#End Region

#Region "UseLinkStopWeightings..."
    Private WithEvents _UseLinkStopWeightings As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseLinkStopWeightings() As DataTypes.BoolDataItem
      Get
        Return _UseLinkStopWeightings
      End Get
    End Property
#End Region

#Region "UseLinkDelayWeightings..."
    Private WithEvents _UseLinkDelayWeightings As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UseLinkDelayWeightings() As DataTypes.BoolDataItem
      Get
        Return _UseLinkDelayWeightings
      End Get
    End Property
#End Region

#Region "ExcludePedestrianModelling..."
    Private WithEvents _ExcludePedestrianModelling As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExcludePedestrianModelling() As DataTypes.BoolDataItem
      Get
        Return _ExcludePedestrianModelling
      End Get
    End Property
#End Region

#Region "ExcludePedestrianLinks..."
    Private WithEvents _ExcludePedestrianLinks As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ExcludePedestrianLinks() As DataTypes.BoolDataItem
      Get
        Return _ExcludePedestrianLinks
      End Get
    End Property
#End Region

#Region "Random Delay Mode..."
    ''' <summary>
    ''' The three setting fields use their own types rather than DataTypes nodes. WriteText reaches
    ''' their text through a StringNodeBase cast.
    ''' </summary>
    Private WithEvents _RandomDelayMode As RandomDelayModeSetting

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RandomDelayMode() As RandomDelayModeSetting
      Get
        Return _RandomDelayMode
      End Get
    End Property

#End Region

#Region "TypeOfVehicleInService..."
    Private WithEvents _TypeOfVehicleInService As VehicleInServiceSetting

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TypeOfVehicleInService() As VehicleInServiceSetting
      Get
        Return _TypeOfVehicleInService
      End Get
    End Property

#End Region

#Region "TypeOfRandomParameter..."
    Private WithEvents _TypeOfRandomParameter As RandomModeSetting

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TypeOfRandomParameter() As RandomModeSetting
      Get
        Return _TypeOfRandomParameter
      End Get
    End Property

#End Region

#Region "PCULength..."
    ''' <summary>
    ''' Serialized through ToXmlValue, not SaveToXml as the integer nodes are.
    ''' </summary>
    Private WithEvents _PCULength As DataTypes.DistanceNode

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PCULength() As DataTypes.DistanceNode
      Get
        Return _PCULength
      End Get
    End Property
#End Region

#Region "CalculatePathSegmentResults..."
    Private WithEvents _CalculatePathSegmentResults As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CalculatePathSegmentResults() As DataTypes.BoolDataItem
      Get
        Return _CalculatePathSegmentResults
      End Get
    End Property
#End Region

#Region "GeneratePDMProfileData..."
    Private WithEvents _GeneratePDMProfileData As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property GeneratePDMProfileData() As DataTypes.BoolDataItem
      Get
        Return _GeneratePDMProfileData
      End Get
    End Property
#End Region

#Region "NormalParameters..."
    ''' <summary>
    ''' The four group fields are composite children with their own constructors, copying, XML
    ''' loading and text output. This class delegates to them rather than handling their values one
    ''' by one.
    ''' </summary>
    Private WithEvents _NormalParameters As NormalParameters

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property NormalParameters() As NormalParameters
      Get
        Return _NormalParameters
      End Get
    End Property
#End Region

#Region "BusParameters..."
    Private WithEvents _BusParameters As BusParameters

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property BusParameters() As BusParameters
      Get
        Return _BusParameters
      End Get
    End Property
#End Region

#Region "TramParameters..."
    Private WithEvents _TramParameters As TramParameters

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TramParameters() As TramParameters
      Get
        Return _TramParameters
      End Get
    End Property
#End Region

#Region "PedestrianParameters..."
    Private WithEvents _PedestrianParameters As PedestrianParameters

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PedestrianParameters() As PedestrianParameters
      Get
        Return _PedestrianParameters
      End Get
    End Property
#End Region

#End Region

#Region "Constructors..."
    Public Sub New(ByVal parentIn As TrafficOptionsSection)
      ' Convenience overload that always applies defaults.
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, and its schema must have an "Advanced" child, because that
    ''' lookup dereferences the parent before any node is built. With SetDefaults False the leaf
    ''' nodes keep whatever state their constructors give them, which suits callers that will load
    ''' or copy values straight afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficOptionsSection, ByVal SetDefaults As Boolean)
      _parent = parentIn
      _schema = Me._parent.Schema.Children("Advanced")

      ' Each leaf node receives this instance and its element name. The same names appear as
      ' element tags in WriteXml and WriteText.
      _Resolution = New DataTypes.IntNode(Me, "Resolution")
      _DOSThreshold = New DataTypes.IntNode(Me, "DOSThreshold")
      _CruiseScalingFactor = New DataTypes.IntNode(Me, "CruiseScalingFactor")
      _UseLinkStopWeightings = New DataTypes.BoolDataItem(Me, "UseLinkStopWeightings")
      _UseLinkDelayWeightings = New DataTypes.BoolDataItem(Me, "UseLinkDelayWeightings")
      _ExcludePedestrianModelling = New DataTypes.BoolDataItem(Me, "ExcludePedestrianModelling")
      _ExcludePedestrianLinks = New DataTypes.BoolDataItem(Me, "ExcludePedestrianLinks")
      _RandomDelayMode = New RandomDelayModeSetting(Me, "RandomDelayMode")
      _TypeOfVehicleInService = New VehicleInServiceSetting(Me, "TypeOfVehicleInService")
      _TypeOfRandomParameter = New RandomModeSetting(Me, "TypeOfRandomParameter")
      _PCULength = New DataTypes.DistanceNode(Me, "PCULength")
      _CalculatePathSegmentResults = New DataTypes.BoolDataItem(Me, "CalculatePathSegmentResults")
      _GeneratePDMProfileData = New DataTypes.BoolDataItem(Me, "GeneratePDMProfileData")
      ' The four parameter groups receive SetDefaults and apply their own defaults. That is why
      ' they are absent from the InitializeFieldValue list below.
      _NormalParameters = New NormalParameters(Me, SetDefaults)
      _BusParameters = New BusParameters(Me, SetDefaults)
      _TramParameters = New TramParameters(Me, SetDefaults)
      _PedestrianParameters = New PedestrianParameters(Me, SetDefaults)

      ' Defaults are applied only after every child, including the four groups, has been
      ' constructed. By then each leaf node already has this instance as its owner when
      ' InitializeFieldValue runs on it.
      If SetDefaults Then

        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Resolution)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DOSThreshold)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CruiseScalingFactor)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseLinkStopWeightings)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseLinkDelayWeightings)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcludePedestrianModelling)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcludePedestrianLinks)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomDelayMode)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfVehicleInService)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TypeOfRandomParameter)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCULength)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatePathSegmentResults)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_GeneratePDMProfileData)
      End If
    End Sub

    ''' <summary>
    ''' Builds the same structure as the source. The leaf nodes are created only from the source
    ''' nodes' schemas, so their values come from a later AddChild call, as in Merge. Each group is
    ''' handed the source group for its own constructor. itemToClone must not be disposed, since its
    ''' child fields are read directly.
    ''' </summary>
    Public Sub New(ByVal parentIn As TrafficOptionsSection, ByVal itemToClone As AdvancedParameters)
      _parent = parentIn
      ' Takes the source's schema instead of looking up the "Advanced" child of parentIn, so the
      ' copy keeps the source's schema even under a different parent.
      _schema = itemToClone.Schema

      _Resolution = New DataTypes.IntNode(Me, itemToClone._Resolution.Schema)
      _DOSThreshold = New DataTypes.IntNode(Me, itemToClone._DOSThreshold.Schema)
      _CruiseScalingFactor = New DataTypes.IntNode(Me, itemToClone._CruiseScalingFactor.Schema)
      _UseLinkStopWeightings = New DataTypes.BoolDataItem(Me, itemToClone._UseLinkStopWeightings.Schema)
      _UseLinkDelayWeightings = New DataTypes.BoolDataItem(Me, itemToClone._UseLinkDelayWeightings.Schema)
      _ExcludePedestrianModelling = New DataTypes.BoolDataItem(Me, itemToClone._ExcludePedestrianModelling.Schema)
      _ExcludePedestrianLinks = New DataTypes.BoolDataItem(Me, itemToClone._ExcludePedestrianLinks.Schema)
      _RandomDelayMode = New RandomDelayModeSetting(Me, itemToClone._RandomDelayMode.Schema)
      _TypeOfVehicleInService = New VehicleInServiceSetting(Me, itemToClone._TypeOfVehicleInService.Schema)
      _TypeOfRandomParameter = New RandomModeSetting(Me, itemToClone._TypeOfRandomParameter.Schema)
      _PCULength = New DataTypes.DistanceNode(Me, itemToClone._PCULength.Schema)
      _CalculatePathSegmentResults = New DataTypes.BoolDataItem(Me, itemToClone._CalculatePathSegmentResults.Schema)
      _GeneratePDMProfileData = New DataTypes.BoolDataItem(Me, itemToClone._GeneratePDMProfileData.Schema)
      ' The groups build their own copies from the matching source groups. Whatever those
      ' constructors copy, AddChild still recurses into each group afterwards.
      _NormalParameters = New NormalParameters(Me, itemToClone._NormalParameters)
      _BusParameters = New BusParameters(Me, itemToClone._BusParameters)
      _TramParameters = New TramParameters(Me, itemToClone._TramParameters)
      _PedestrianParameters = New PedestrianParameters(Me, itemToClone._PedestrianParameters)
    End Sub
#End Region


#Region "IDisposable code..."
    ''' <summary>
    ''' True once either Dispose overload has run. After a managed dispose, every child property and
    ''' Parent return Nothing.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get
        Return disposed
      End Get
    End Property

    Private disposed As Boolean = False
    ''' <summary>
    ''' The body runs only once: a second call finds disposed True and does nothing. When
    ''' disposeManagedResources is False, no child is touched, but the flag is still set.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposeManagedResources As Boolean)
      If Not Me.disposed Then
        If disposeManagedResources Then
          ' Dispose managed resources
          _Resolution.Dispose()
          ' Assigning Nothing to a WithEvents field removes the Handles wiring from the old node,
          ' so a disposed child can no longer reach Item_DataChangedEvent.
          _Resolution = Nothing

          _DOSThreshold.Dispose()
          _DOSThreshold = Nothing

          _CruiseScalingFactor.Dispose()
          _CruiseScalingFactor = Nothing

          _UseLinkStopWeightings.Dispose()
          _UseLinkStopWeightings = Nothing

          _UseLinkDelayWeightings.Dispose()
          _UseLinkDelayWeightings = Nothing

          _ExcludePedestrianModelling.Dispose()
          _ExcludePedestrianModelling = Nothing

          _ExcludePedestrianLinks.Dispose()
          _ExcludePedestrianLinks = Nothing

          _RandomDelayMode.Dispose()
          _RandomDelayMode = Nothing
          _TypeOfVehicleInService.Dispose()
          _TypeOfVehicleInService = Nothing
          _TypeOfRandomParameter.Dispose()
          _TypeOfRandomParameter = Nothing

          _PCULength.Dispose()
          _PCULength = Nothing

          _CalculatePathSegmentResults.Dispose()
          _CalculatePathSegmentResults = Nothing

          _GeneratePDMProfileData.Dispose()
          _GeneratePDMProfileData = Nothing

          ' The groups are disposed after the leaf nodes, and each group releases its own
          ' children.
          _NormalParameters.Dispose()
          _NormalParameters = Nothing

          _BusParameters.Dispose()
          _BusParameters = Nothing

          _TramParameters.Dispose()
          _TramParameters = Nothing

          _PedestrianParameters.Dispose()
          _PedestrianParameters = Nothing

          ' unhook events here
          _parent = Nothing
        End If

        ' Note that this is not thread safe.
      End If

      ' Set outside both If blocks, so the instance counts as disposed even when managed resources
      ' were not released.
      Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code. 
      ' Put cleanup code in Dispose(ByVal disposeManagedResources As Boolean) above.
      Dispose(True)
      ' Finalization is suppressed because Dispose(True) has already done the cleanup.
      GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "ICloneable code..."
    ''' <summary>
    ''' newParent must be a TrafficOptionsSection. CType throws InvalidCastException otherwise.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim newParent2 As TrafficOptionsSection = CType(newParent, TrafficOptionsSection)
      ' The clone constructor creates fresh nodes owned by the new instance under newParent2, and
      ' AddChild then fills them from this instance. The new object therefore shares no child
      ' nodes with this one.
      Dim newItem As New AdvancedParameters(newParent2, Me)
      newItem.AddChild(Me)
      ' Returned as IModelObject. This instance is left as it was and stays attached to its own
      ' parent.
      Return newItem
    End Function

    ''' <summary>
    ''' Copies values from another AdvancedParameters into this one without changing this instance's
    ''' parent or schema. Passing any other node type makes CType throw InvalidCastException.
    ''' Neither instance may be disposed, since every child field on both sides is dereferenced.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim itemToCloneFrom2 As AdvancedParameters = CType(itemToCloneFrom, AdvancedParameters)

      ' The leaf nodes take their values through CopyFrom, one field from the source to the same
      ' field here.
      _Resolution.CopyFrom(itemToCloneFrom2._Resolution)
      _DOSThreshold.CopyFrom(itemToCloneFrom2._DOSThreshold)
      _CruiseScalingFactor.CopyFrom(itemToCloneFrom2._CruiseScalingFactor)
      _UseLinkStopWeightings.CopyFrom(itemToCloneFrom2._UseLinkStopWeightings)
      _UseLinkDelayWeightings.CopyFrom(itemToCloneFrom2._UseLinkDelayWeightings)
      _ExcludePedestrianModelling.CopyFrom(itemToCloneFrom2._ExcludePedestrianModelling)
      _ExcludePedestrianLinks.CopyFrom(itemToCloneFrom2._ExcludePedestrianLinks)
      _RandomDelayMode.CopyFrom(itemToCloneFrom2._RandomDelayMode)
      _TypeOfVehicleInService.CopyFrom(itemToCloneFrom2._TypeOfVehicleInService)
      _TypeOfRandomParameter.CopyFrom(itemToCloneFrom2._TypeOfRandomParameter)
      _PCULength.CopyFrom(itemToCloneFrom2._PCULength)
      _CalculatePathSegmentResults.CopyFrom(itemToCloneFrom2._CalculatePathSegmentResults)
      _GeneratePDMProfileData.CopyFrom(itemToCloneFrom2._GeneratePDMProfileData)
      ' The groups are handled through their own AddChild, which copies their contents in turn.
      _NormalParameters.AddChild(itemToCloneFrom2._NormalParameters)
      _BusParameters.AddChild(itemToCloneFrom2._BusParameters)
      _TramParameters.AddChild(itemToCloneFrom2._TramParameters)
      _PedestrianParameters.AddChild(itemToCloneFrom2._PedestrianParameters)
    End Sub
#End Region

#Region "ISerialize code..."
    ''' <summary>
    ''' Loads values into this instance from the child elements of parentNode. Each field looks up
    ''' its element by name, and when the element is found, the node reads it. An absent element
    ''' leaves that field's current value in place, whether a default or a cloned value. Element
    ''' order in the XML does not matter, because every lookup is by name.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements IModelObject.WriteXml
      Dim curNode As XmlNode 'Node used in recursive calls to the next level 'down' in the hierarchy 

      ' SelectSingleNode with a bare name is a relative XPath. It matches only a direct child
      ' element with that exact, case-sensitive name, and only the first such element is used.
      curNode = parentNode.SelectSingleNode("Resolution")
      If curNode IsNot Nothing Then
        _Resolution.LoadFromXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("DOSThreshold")
      If curNode IsNot Nothing Then
        _DOSThreshold.LoadFromXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("CruiseScalingFactor")
      If curNode IsNot Nothing Then
        _CruiseScalingFactor.LoadFromXml(curNode)
      End If

      ' The boolean items load through ReadXml, whereas the integer, setting and distance nodes
      ' use LoadFromXml.
      curNode = parentNode.SelectSingleNode("UseLinkStopWeightings")
      If curNode IsNot Nothing Then
        _UseLinkStopWeightings.ReadXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("UseLinkDelayWeightings")
      If curNode IsNot Nothing Then
        _UseLinkDelayWeightings.ReadXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("ExcludePedestrianModelling")
      If curNode IsNot Nothing Then
        _ExcludePedestrianModelling.ReadXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("ExcludePedestrianLinks")
      If curNode IsNot Nothing Then
        _ExcludePedestrianLinks.ReadXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("RandomDelayMode")
      If curNode IsNot Nothing Then
        _RandomDelayMode.LoadFromXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("TypeOfVehicleInService")
      If curNode IsNot Nothing Then
        _TypeOfVehicleInService.LoadFromXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("TypeOfRandomParameter")
      If curNode IsNot Nothing Then
        _TypeOfRandomParameter.LoadFromXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("PCULength")
      If curNode IsNot Nothing Then
        _PCULength.LoadFromXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("CalculatePathSegmentResults")
      If curNode IsNot Nothing Then
        _CalculatePathSegmentResults.ReadXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("GeneratePDMProfileData")
      If curNode IsNot Nothing Then
        _GeneratePDMProfileData.ReadXml(curNode)
      End If

      ' The group elements are passed to each group's WriteXml, which loads its own children from
      ' that subtree in the same way.
      curNode = parentNode.SelectSingleNode("NormalParameters")
      If curNode IsNot Nothing Then
        _NormalParameters.WriteXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("BusParameters")
      If curNode IsNot Nothing Then
        _BusParameters.WriteXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("TramParameters")
      If curNode IsNot Nothing Then
        _TramParameters.WriteXml(curNode)
      End If

      curNode = parentNode.SelectSingleNode("PedestrianParameters")
      If curNode IsNot Nothing Then
        _PedestrianParameters.WriteXml(curNode)
      End If
    End Sub

    ''' <summary>
    ''' Writes the &lt;Advanced&gt; block to the stream. If the checker rejects this schema, nothing
    ''' is written, not even an empty element. The open and close tags use WriteLine, while each
    ''' leaf setting uses Write, so the leaf elements run together on one line.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
      If (PermittedTrafficChecker.IsSchemaPermitted(Me, _schema)) Then
        writer.WriteLine("<Advanced>")

        'Need the tests against "" when we are serialising out as this will match up
        'with the GUI and also as such stop the 'new transyt saving comparison engine
        'detecting differences in saved files which are functionally identical. If these
        'checks were not put in, the effects are:
        '   Saving in Schema 5 causes parameters for which "" = 0 to change from "" to 0, when loaded and resaved with a GUI.
        '   Users without modification permissions for Schema 5 only files are prompted to save their file when they wouldnt normally see this.

        Dim Output As String = _Resolution.SaveToXml()
        ' Example: if SaveToXml returns "" the output is <Resolution/>, and if it returns "12" it
        ' is <Resolution>12</Resolution>. Every leaf setting below follows the same
        ' empty-or-wrapped rule.
        If Output = "" Then
          writer.Write("<Resolution/>")
        Else
          writer.Write("<Resolution>" & Output & "</Resolution>")
        End If

        Output = _DOSThreshold.SaveToXml()
        If Output = "" Then
          writer.Write("<DOSThreshold/>")
        Else
          writer.Write("<DOSThreshold>" & Output & "</DOSThreshold>")
        End If

        Output = _CruiseScalingFactor.SaveToXml()
        If Output = "" Then
          writer.Write("<CruiseScalingFactor/>")
        Else
          writer.Write("<CruiseScalingFactor>" & Output & "</CruiseScalingFactor>")
        End If

        ' The boolean items return their text from WriteXml, which here yields a string rather
        ' than writing to a node.
        Output = _UseLinkStopWeightings.WriteXml()
        If Output = "" Then
          writer.Write("<UseLinkStopWeightings/>")
        Else
          writer.Write("<UseLinkStopWeightings>" & Output & "</UseLinkStopWeightings>")
        End If

        Output = _UseLinkDelayWeightings.WriteXml()
        If Output = "" Then
          writer.Write("<UseLinkDelayWeightings/>")
        Else
          writer.Write("<UseLinkDelayWeightings>" & Output & "</UseLinkDelayWeightings>")
        End If

        Output = _ExcludePedestrianModelling.WriteXml()
        If Output = "" Then
          writer.Write("<ExcludePedestrianModelling/>")
        Else
          writer.Write("<ExcludePedestrianModelling>" & Output & "</ExcludePedestrianModelling>")
        End If

        Output = _ExcludePedestrianLinks.WriteXml()
        If Output = "" Then
          writer.Write("<ExcludePedestrianLinks/>")
        Else
          writer.Write("<ExcludePedestrianLinks>" & Output & "</ExcludePedestrianLinks>")
        End If

        ' The setting is viewed as a StringNodeBase for this call, so the SaveToXml invoked is the
        ' one reachable through that type.
        Output = CType(_RandomDelayMode, DataTypes.StringNodeBase).SaveToXml()
        If Output = "" Then
          writer.Write("<RandomDelayMode/>")
        Else
          writer.Write("<RandomDelayMode>" & Output & "</RandomDelayMode>")
        End If

        Output = CType(_TypeOfVehicleInService, DataTypes.StringNodeBase).SaveToXml()
        If Output = "" Then
          writer.Write("<TypeOfVehicleInService/>")
        Else
          writer.Write("<TypeOfVehicleInService>" & Output & "</TypeOfVehicleInService>")
        End If

        Output = CType(_TypeOfRandomParameter, DataTypes.StringNodeBase).SaveToXml()
        If Output = "" Then
          writer.Write("<TypeOfRandomParameter/>")
        Else
          writer.Write("<TypeOfRandomParameter>" & Output & "</TypeOfRandomParameter>")
        End If

        ' ToXmlValue supplies the distance text, and an empty result becomes <PCULength/>.
        Output = _PCULength.ToXmlValue()
        If Output = "" Then
          writer.Write("<PCULength/>")
        Else
          writer.Write("<PCULength>" & Output & "</PCULength>")
        End If

        Output = _CalculatePathSegmentResults.WriteXml()
        If Output = "" Then
          writer.Write("<CalculatePathSegmentResults/>")
        Else
          writer.Write("<CalculatePathSegmentResults>" & Output & "</CalculatePathSegmentResults>")
        End If

        Output = _GeneratePDMProfileData.WriteXml()
        If Output = "" Then
          writer.Write("<GeneratePDMProfileData/>")
        Else
          writer.Write("<GeneratePDMProfileData>" & Output & "</GeneratePDMProfileData>")
        End If

        ' The groups write their own elements, in this fixed order, inside the Advanced block
        ' before it is closed.
        _NormalParameters.WriteText(writer)
        _BusParameters.WriteText(writer)
        _TramParameters.WriteText(writer)
        _PedestrianParameters.WriteText(writer)

        ' Closing tag, reached only when the permission check passed, so the output is always
        ' either a complete block or nothing.
        writer.WriteLine("</Advanced>")
      End If
    End Sub
#End Region

    ''' <summary>
    ''' A single handler for every child's DataChangedEvent. It forwards the original sender and
    ''' arguments unchanged, so a listener can tell which node changed. A child missing from the
    ''' Handles list would change without this node's listeners hearing of it.
    ''' </summary>
    Private Sub Item_DataChangedEvent(ByVal SafeThis As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Resolution.DataChangedEvent, _DOSThreshold.DataChangedEvent, _CruiseScalingFactor.DataChangedEvent, _UseLinkStopWeightings.DataChangedEvent, _UseLinkDelayWeightings.DataChangedEvent, _ExcludePedestrianModelling.DataChangedEvent, _ExcludePedestrianLinks.DataChangedEvent, _RandomDelayMode.DataChangedEvent, _TypeOfVehicleInService.DataChangedEvent, _TypeOfRandomParameter.DataChangedEvent, _PCULength.DataChangedEvent, _CalculatePathSegmentResults.DataChangedEvent, _GeneratePDMProfileData.DataChangedEvent, _NormalParameters.DataChangedEvent, _BusParameters.DataChangedEvent, _TramParameters.DataChangedEvent, _PedestrianParameters.DataChangedEvent
      RaiseEvent DataChangedEvent(SafeThis, e)
    End Sub

  End Class

End Namespace
