' Holds the traffic options group of a network options section as one node in a model tree. It has
' five scalar data items (traffic model, Chilean PDM flag, two flow scaling factors and cruise
' mode) and four sub-objects. Constructors either build fresh members under the parent's
' "TrafficOptions" schema child, optionally setting defaults, or build empty members from another
' instance's schemas, and Merge pairs that clone constructor with AddChild to copy the values
' across. WriteXml loads member values from matching child elements of an XML node, and WriteText
' writes them back out as tagged text in a fixed order. Change events from every member are
' re-raised through this object's DataChangedEvent, and Dispose releases each member and the
' parent link.
Imports TRANSYTDataModel.TRANSYTData
Imports System.Xml
Imports TRANSYTDataModel
Imports DataTypes
Imports Utilities.DataModelUtilities

Namespace TransytResults
''' <summary>
''' Parent, Schema, AddChild and DataChangedEvent are bound to Core.IHierarchyNode members, which
''' the language only allows because Core.IModelObject inherits that interface.
''' </summary>
Public Class TrafficOptionsSection
    Implements System.IDisposable, Core.IModelObject

#Region "Class variables"
    ''' <summary>
    ''' Set once by a constructor and cleared by Dispose(True), so both Parent properties return
    ''' Nothing after disposal.
    ''' </summary>
    Private m_Parent As NetworkOptionsSection
    ''' <summary>
    ''' Fixed at construction, either looked up under the parent's schema or taken directly from a
    ''' clone source.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
#End Region

#Region "Properties"

    Public ReadOnly Property Parent() As NetworkOptionsSection
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Private explicit implementation that returns the same parent through the interface, typed as
    ''' the general model object.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema

        End Get
    End Property
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Convenience overload that always initialises the scalar defaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As NetworkOptionsSection)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' The parent and its schema must be non-null here, or construction fails before any member
        ' exists. The member names used below match the element names that WriteXml looks up and
        ' WriteText emits.
        m_Schema = m_Parent.Schema.Children("TrafficOptions")


        _TrafficModel = New TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel(Me, "TrafficModel")
        _UseChileanPDM = New BoolDataItem(Me, "UseChileanPDM")
        _VehicleFlowScalingFactor = New IntNode(Me, "VehicleFlowScalingFactor")
        _PedestrianFlowScalingFactor = New IntNode(Me, "PedestrianFlowScalingFactor")
        _CruiseTimesOrSpeeds = New CruiseModeSetting(Me, "CruiseTimesOrSpeeds")

        ' The sub-objects receive SetDefaults themselves, so they are left out of the
        ' InitializeFieldValue block below. AnalysisSetDataGroup gets no defaults here.
        _VISSIM = New LinkSourceNode(Me, SetDefaults)
        _AIMSUN = New AimsunSettings(Me, SetDefaults)
        _Advanced = New AdvancedParameters(Me, SetDefaults)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' Only the five scalar items are initialised here, and passing False leaves them as their
        ' own constructors set them.
        If SetDefaults Then
            UtilDataModel.InitializeFieldValue(_TrafficModel)
            UtilDataModel.InitializeFieldValue(_UseChileanPDM)
            UtilDataModel.InitializeFieldValue(_VehicleFlowScalingFactor)
            UtilDataModel.InitializeFieldValue(_PedestrianFlowScalingFactor)
            UtilDataModel.InitializeFieldValue(_CruiseTimesOrSpeeds)
        End If
    End Sub

    Public Sub New(ByVal parentIn As NetworkOptionsSection, ByVal itemToClone As TrafficOptionsSection)
        m_Parent = parentIn
        ' The source's schema objects are reused, so parentIn's schema is never consulted and the
        ' new section points at the same schema nodes as itemToClone.
        m_Schema = itemToClone.Schema

        _TrafficModel = New TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel(Me, itemToClone._TrafficModel.Schema)
        _UseChileanPDM = New BoolDataItem(Me, itemToClone._UseChileanPDM.Schema)
        _VehicleFlowScalingFactor = New IntNode(Me, itemToClone._VehicleFlowScalingFactor.Schema)
        _PedestrianFlowScalingFactor = New IntNode(Me, itemToClone._PedestrianFlowScalingFactor.Schema)
        _CruiseTimesOrSpeeds = New CruiseModeSetting(Me, itemToClone._CruiseTimesOrSpeeds.Schema)

        ' The sub-objects take the whole source object rather than a schema, so their own
        ' constructors decide how much of it they copy.
        _VISSIM = New LinkSourceNode(Me, itemToClone._VISSIM)
        _AIMSUN = New AimsunSettings(Me, itemToClone._AIMSUN)
        _Advanced = New AdvancedParameters(Me, itemToClone._Advanced)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub

#End Region

#Region "Destructor"


    ' IDisposable
    Private disposedValue As Boolean

    ''' <summary>
    ''' Becomes True after any Dispose call, including Dispose(False).
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The disposedValue guard makes repeated calls do nothing. After Dispose(True), every member
    ''' property returns Nothing, so AddChild, WriteXml or WriteText on this instance would throw a
    ''' NullReferenceException.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me._TrafficModel.Dispose()
                ' Assigning Nothing to a WithEvents field also removes its Handles binding, so
                ' each member cleared here stops reaching OnChildDataChanged.
                Me._TrafficModel = Nothing

                Me._UseChileanPDM.Dispose()
                Me._UseChileanPDM = Nothing

                Me._VehicleFlowScalingFactor.Dispose()
                Me._VehicleFlowScalingFactor = Nothing

                Me._PedestrianFlowScalingFactor.Dispose()
                Me._PedestrianFlowScalingFactor = Nothing

                Me._CruiseTimesOrSpeeds.Dispose()
                Me._CruiseTimesOrSpeeds = Nothing

                Me._VISSIM.Dispose()
                Me._VISSIM = Nothing

                Me._AIMSUN.Dispose()
                Me._AIMSUN = Nothing

                Me._Advanced.Dispose()
                Me._Advanced = Nothing

                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing


                Me.m_Parent = Nothing

            End If
        End If
        ' This is set outside the disposing check, so Dispose(False) marks the object disposed
        ' without releasing any member.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region "Merge, AddChild, WriteXml and WriteText Methods"

    ''' <summary>
    ''' The parent is converted to NetworkOptionsSection implicitly, so passing any other model type fails
    ''' at runtime with an invalid cast. The clone constructor only builds the members from the
    ''' source's schemas; AddChild then copies the values into them.
    ''' </summary>
    Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim parent2 As NetworkOptionsSection = parent
        ' For a section S and a parent P, Merge(P) builds T with P as its parent and S's schemas,
        ' then T.AddChild(S) copies S's values into T. S is left unchanged and T is returned.
        Dim returnValue As TrafficOptionsSection = New TrafficOptionsSection(parent2, Me)
        returnValue.AddChild(Me)
        Return returnValue

    End Function

    Public Sub AddChild(ByVal referenceItem As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' This uses the same implicit conversion as Merge, so referenceItem must be a
        ' TrafficOptionsSection. It must not be disposed, because disposal sets its members to Nothing.
        Dim itemToClone As TrafficOptionsSection = referenceItem

        ' Copy all child data structures
        Me._TrafficModel.CopyFrom(itemToClone._TrafficModel)
        ' Scalar items copy their values with CopyFrom, while the sub-objects below recurse
        ' through their own AddChild, so one call copies the whole subtree.
        Me._UseChileanPDM.CopyFrom(itemToClone._UseChileanPDM)
        Me._VehicleFlowScalingFactor.CopyFrom(itemToClone._VehicleFlowScalingFactor)
        Me._PedestrianFlowScalingFactor.CopyFrom(itemToClone._PedestrianFlowScalingFactor)
        Me._CruiseTimesOrSpeeds.CopyFrom(itemToClone._CruiseTimesOrSpeeds)

        ' The target sub-object must already exist, which both constructors guarantee.
        Me._VISSIM.AddChild(itemToClone._VISSIM)
        Me._AIMSUN.AddChild(itemToClone._AIMSUN)
        Me._Advanced.AddChild(itemToClone._Advanced)
        Me._AnalysisSetDataGroup.AddChild(itemToClone._AnalysisSetDataGroup)
    End Sub

    ''' <summary>
    ''' Reads values in: each member is loaded from the first child element of itemRoot with its
    ''' name. A missing element leaves that member's current value, so defaults set during
    ''' construction survive.
    ''' </summary>
    Public Sub WriteXml(ByVal itemRoot As XmlNode) Implements Core.IModelObject.WriteXml
        ' traffic model
        Dim node As XmlNode = itemRoot.SelectSingleNode("TrafficModel")
        If Not node Is Nothing Then
            ' Scalar items load through LoadFromXml or ReadXml according to their type, but the
            ' sub-objects further down are handed their whole element through WriteXml and process
            ' its contents themselves.
            _TrafficModel.LoadFromXml(node)
        End If

        ' use Chilean PDM
        Dim node1 As XmlNode = itemRoot.SelectSingleNode("UseChileanPDM")
        If Not node1 Is Nothing Then
            _UseChileanPDM.ReadXml(node1)
        End If

        ' flow scaling factors
        Dim node2 As XmlNode = itemRoot.SelectSingleNode("VehicleFlowScalingFactor")
        If Not node2 Is Nothing Then
            _VehicleFlowScalingFactor.LoadFromXml(node2)
        End If

        ' Lookup is by name rather than position, so element order in the input does not matter.
        Dim node14 As XmlNode = itemRoot.SelectSingleNode("PedestrianFlowScalingFactor")
        If Not node14 Is Nothing Then
            _PedestrianFlowScalingFactor.LoadFromXml(node14)
        End If

        ' cruise times/speeds
        Dim node3 As XmlNode = itemRoot.SelectSingleNode("CruiseTimesOrSpeeds")
        If Not node3 Is Nothing Then
            _CruiseTimesOrSpeeds.LoadFromXml(node3)
        End If

        ' VISSIM
        Dim node4 As XmlNode = itemRoot.SelectSingleNode("VISSIM")
        If Not node4 Is Nothing Then
            ' The VISSIM element feeds the LinkSourceNode member, the same one that the VISSIM
            ' property exposes.
            _VISSIM.WriteXml(node4)
        End If

        Dim node5 As XmlNode = itemRoot.SelectSingleNode("AIMSUN")
        If Not node5 Is Nothing Then
            _AIMSUN.WriteXml(node5)
        End If

        ' advanced
        Dim NodeAdvanced As XmlNode = itemRoot.SelectSingleNode("Advanced")
        If Not NodeAdvanced Is Nothing Then
            _Advanced.WriteXml(NodeAdvanced)
        End If

        Dim node6 As XmlNode = itemRoot.SelectSingleNode("AnalysisSetDataGroup")
        If Not node6 Is Nothing Then
            ' AnalysisSetDataGroup is read through ReadXml, matching the GetXmlText call that
            ' writes it.
            _AnalysisSetDataGroup.ReadXml(node6)
        End If
    End Sub

    ''' <summary>
    ''' Writes nothing when PermittedTrafficChecker rejects this section's schema, so the whole
    ''' TrafficOptions element, sub-objects included, is then left out.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        'Write out this XML data if any...
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            Return
        End If

        ' Only the opening and closing tags use WriteLine, and the children use Write, so all
        ' child elements share one line between them.
        streamWriter.WriteLine("<TrafficOptions>")

        Dim dataString As String = _TrafficModel.SaveToXml()
        ' An empty serialised value gives a self-closing tag. For example, "" produces
        ' <TrafficModel/>, while a value X produces <TrafficModel>X</TrafficModel>, with X
        ' inserted exactly as the item returned it.
        If dataString = "" Then
            streamWriter.Write("<TrafficModel/>")
        Else
            streamWriter.Write("<TrafficModel>" & dataString & "</TrafficModel>")
        End If

        ' The Boolean item serialises through WriteXml, not SaveToXml, but the same
        ' empty-or-wrapped rule applies.
        dataString = _UseChileanPDM.WriteXml()
        If dataString = "" Then
            streamWriter.Write("<UseChileanPDM/>")
        Else
            streamWriter.Write("<UseChileanPDM>" & dataString & "</UseChileanPDM>")
        End If

        dataString = _VehicleFlowScalingFactor.SaveToXml()
        If dataString = "" Then
            streamWriter.Write("<VehicleFlowScalingFactor/>")
        Else
            streamWriter.Write("<VehicleFlowScalingFactor>" & dataString & "</VehicleFlowScalingFactor>")
        End If

        dataString = _PedestrianFlowScalingFactor.SaveToXml()
        If dataString = "" Then
            streamWriter.Write("<PedestrianFlowScalingFactor/>")
        Else
            streamWriter.Write("<PedestrianFlowScalingFactor>" & dataString & "</PedestrianFlowScalingFactor>")
        End If

        dataString = _CruiseTimesOrSpeeds.SaveToXml()
        If dataString = "" Then
            streamWriter.Write("<CruiseTimesOrSpeeds/>")
        Else
            streamWriter.Write("<CruiseTimesOrSpeeds>" & dataString & "</CruiseTimesOrSpeeds>")
        End If

        ' Sub-objects write their complete elements, tag names included, so no wrapping is added
        ' here.
        _VISSIM.WriteText(streamWriter)
        _AIMSUN.WriteText(streamWriter)
        _Advanced.WriteText(streamWriter)

        ' Written last, just before the closing tag, after the sub-objects.
        dataString = _AnalysisSetDataGroup.GetXmlText()
        If dataString = "" Then
            streamWriter.Write("<AnalysisSetDataGroup/>")
        Else
            streamWriter.Write("<AnalysisSetDataGroup>" & dataString & "</AnalysisSetDataGroup>")
        End If

        streamWriter.WriteLine("</TrafficOptions>")
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Raised only by OnChildDataChanged, so it carries a member's change rather than one from this
    ''' section itself.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Each member is declared WithEvents so the Handles clause on OnChildDataChanged can attach to
    ''' it, and Dispose detaches it by clearing the field.
    ''' </summary>
    Private WithEvents _TrafficModel As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TrafficModel() As TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel
        Get
            Return _TrafficModel
        End Get
    End Property

    Private WithEvents _UseChileanPDM As BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property UseChileanPDM() As BoolDataItem
        Get
            Return _UseChileanPDM
        End Get
    End Property

    Private WithEvents _VehicleFlowScalingFactor As IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VehicleFlowScalingFactor() As IntNode
        Get
            Return _VehicleFlowScalingFactor
        End Get
    End Property


    Private WithEvents _PedestrianFlowScalingFactor As IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PedestrianFlowScalingFactor() As IntNode
        Get
            Return _PedestrianFlowScalingFactor
        End Get
    End Property



    Private WithEvents _CruiseTimesOrSpeeds As CruiseModeSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CruiseTimesOrSpeeds() As CruiseModeSetting
        Get
            Return _CruiseTimesOrSpeeds
        End Get
    End Property

    Private WithEvents _VISSIM As LinkSourceNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property VISSIM() As LinkSourceNode
        Get
            Return _VISSIM
        End Get
    End Property

    Private WithEvents _AIMSUN As AimsunSettings
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AIMSUN() As AimsunSettings
        Get
            Return _AIMSUN
        End Get
    End Property

    Private WithEvents _Advanced As AdvancedParameters
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Advanced() As AdvancedParameters
        Get
            Return _Advanced
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Forwards origin unchanged, so listeners on this section see the member that changed as the
    ''' origin. Changes inside the sub-objects bubble up the same way, one level at a time.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal origin As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _UseChileanPDM.DataChangedEvent, _VehicleFlowScalingFactor.DataChangedEvent, _PedestrianFlowScalingFactor.DataChangedEvent, _CruiseTimesOrSpeeds.DataChangedEvent, _VISSIM.DataChangedEvent, _AIMSUN.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(origin, e)
    End Sub

#End Region

End Class
End Namespace
