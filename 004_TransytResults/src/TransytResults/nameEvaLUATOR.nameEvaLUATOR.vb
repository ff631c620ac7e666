' Holds the normal-flow settings of one assignment-matrix path as eight child data items
' (flow-type flag, allocation and disabled settings, percentage, three fixed-flow values and a
' demand-set group), each owned by this object and created from its own schema. The constructors
' build the children either from the parent's "NormalFlows" schema or from another instance's
' child schemas, and Merge pairs the second form with AddChild to produce a filled copy. WriteXml
' loads child values from an XML node, WriteText writes them back as a "NormalFlows" element, and
' change events from every child are passed up through one event.
Imports System.IO
Imports System.Xml
Imports Core

Namespace TransytResults
''' <summary>
''' Through IOdpathFlows the eight children are exposed only as read-only properties; the fields are
''' assigned in the constructors and set to Nothing in Dispose, and nowhere else in this class.
''' </summary>
Public Class NormalFlowSet
    Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IOdpathFlows
#Region "Fields"

    ''' <summary>
    ''' Raised only by OnChildDataChanged, which passes on the child's own sender and args, so a
    ''' listener learns which child changed rather than seeing this object as the sender.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by every constructor and cleared in Dispose; it is the same object whether read through
    ''' Parent or through IHierarchyNode.Parent.
    ''' </summary>
    Private _parent As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath
    ''' <summary>
    ''' Either looked up by name from the parent's schema or shared by reference with a clone
    ''' source; WriteText uses it to decide whether anything is written at all.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
#End Region

#Region "Properties"
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Private interface implementation that returns the same parent as the public Parent property,
    ''' typed as IModelObject for hierarchy code.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Each child field is declared WithEvents so the Handles clause on OnChildDataChanged
    ''' subscribes to it whenever the field is assigned; setting the field to Nothing in Dispose
    ''' removes that subscription.
    ''' </summary>
    Private WithEvents _PermittedFlowType As DataTypes.BoolDataItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property PermittedFlowType() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.PermittedFlowType
        Get
            Return _PermittedFlowType
        End Get
    End Property

    Private WithEvents _AllocationType As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType
    <CollectionItem(True, False)> _
    Public ReadOnly Property AllocationType() As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.AllocationType
        Get
            Return _AllocationType
        End Get
    End Property

    Private WithEvents _DisabledType As DisabledTypeSetting
    <CollectionItem(True, False)> _
    Public ReadOnly Property DisabledType() As DisabledTypeSetting Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.DisabledType
        Get
            Return _DisabledType
        End Get
    End Property

    Private WithEvents _Percentage As DataTypes.IntNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property Percentage() As DataTypes.IntNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.Percentage
        Get
            Return _Percentage
        End Get
    End Property

    Private WithEvents _FixedFlow As DataTypes.PcuFlowItem
    <CollectionItem(True, False)> _
    Public ReadOnly Property FixedFlow() As DataTypes.PcuFlowItem Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlow
        Get
            Return _FixedFlow
        End Get
    End Property

    Private WithEvents _FixedFlowPCU As DataTypes.FlowPcuNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FixedFlowPCU() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlowPCU
        Get
            Return _FixedFlowPCU
        End Get
    End Property

    Private WithEvents _FixedFlowVeh As DataTypes.FlowNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property FixedFlowVeh() As DataTypes.FlowNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.FixedFlowVeh
        Get
            Return _FixedFlowVeh
        End Get
    End Property

    Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
    <CollectionItem(True, False)> _
    Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode Implements TRANSYTDataModel.TRANSYTData.IOdpathFlows.DemandSetDataGroup
        Get
            Return _DemandSetDataGroup
        End Get
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Same as calling the two-argument constructor with SetDefaults True, so seven of the children
    ''' get their initial values.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults False the children are only constructed, and each keeps whatever state its
    ''' own constructor leaves it in.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath, ByVal SetDefaults As Boolean)
        _parent = parentIn

        ' parentIn must not be Nothing, because its Schema is read here; the "NormalFlows" name
        ' matches the element name WriteText writes.
        Me._schema = _parent.Schema.Children("NormalFlows")

        ' oPermittedFlowType
        Me._PermittedFlowType = New DataTypes.BoolDataItem(Me, "PermittedFlowType")

        ' oAllocationType
        Me._AllocationType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType(Me, "AllocationType")

        ' oDisabledType
        Me._DisabledType = New DisabledTypeSetting(Me, "DisabledType")

        ' oPercentage
        Me._Percentage = New DataTypes.IntNode(Me, "Percentage")

        ' oFixedFlow
        Me._FixedFlow = New DataTypes.PcuFlowItem(Me, "FixedFlow")

        ' oFixedFlowPCU
        Me._FixedFlowPCU = New DataTypes.FlowPcuNode(Me, "FixedFlowPCU")

        ' oFixedFlowVeh
        Me._FixedFlowVeh = New DataTypes.FlowNode(Me, "FixedFlowVeh")

        ' oDemandSetDataGroup
        Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

        ' DemandSetDataGroup is not passed to InitializeFieldValue here, so it keeps whatever its own
        ' constructor gives it.
        If SetDefaults Then
            ' oPermittedFlowType
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PermittedFlowType)

            ' oAllocationType
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AllocationType)

            ' oDisabledType
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DisabledType)

            ' oPercentage
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Percentage)

            ' oFixedFlow
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FixedFlow)

            ' oFixedFlowPCU
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FixedFlowPCU)

            ' oFixedFlowVeh
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FixedFlowVeh)
        End If
    End Sub

    ''' <summary>
    ''' Builds fresh children from the source's child schemas but copies none of their values; Merge
    ''' relies on a following AddChild call to fill them.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath, ByVal itemToClone As NormalFlowSet)
        ' parentIn is stored without being used, so Nothing is accepted here, unlike in the other
        ' constructors.
        _parent = parentIn
        ' The schema reference is shared with the source rather than looked up by name, so the
        ' copy works even without a parent.
        Me._schema = itemToClone.Schema

        ' oPermittedFlowType
        Me._PermittedFlowType = New DataTypes.BoolDataItem(Me, itemToClone._PermittedFlowType.Schema)

        ' oAllocationType
        Me._AllocationType = New TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType(Me, itemToClone._AllocationType.Schema)

        ' oDisabledType
        Me._DisabledType = New DisabledTypeSetting(Me, itemToClone._DisabledType.Schema)

        ' oPercentage
        Me._Percentage = New DataTypes.IntNode(Me, itemToClone._Percentage.Schema)

        ' oFixedFlow
        Me._FixedFlow = New DataTypes.PcuFlowItem(Me, itemToClone._FixedFlow.Schema)

        ' oFixedFlowPCU
        Me._FixedFlowPCU = New DataTypes.FlowPcuNode(Me, itemToClone._FixedFlowPCU.Schema)

        ' oFixedFlowVeh
        Me._FixedFlowVeh = New DataTypes.FlowNode(Me, itemToClone._FixedFlowVeh.Schema)

        ' oDemandSetDataGroup
        Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
    End Sub

#End Region

#Region "Methods"

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by Dispose(Boolean) and read through IsDisposed; once True, later Dispose calls skip the
    ''' release block.
    ''' </summary>
    Private _isDisposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes all eight children and drops the parent reference, so a disposed instance must not
    ''' be used for AddChild, WriteXml or WriteText, which would then meet Nothing fields.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The release block runs only on the first call made with disposing True; a call with
        ' disposing False releases nothing.
        If Not _isDisposed AndAlso disposing Then
            _PermittedFlowType.Dispose()
            _PermittedFlowType = Nothing
            _AllocationType.Dispose()
            _AllocationType = Nothing
            _DisabledType.Dispose()
            _DisabledType = Nothing
            _Percentage.Dispose()
            _Percentage = Nothing
            _FixedFlow.Dispose()
            _FixedFlow = Nothing
            _FixedFlowPCU.Dispose()
            _FixedFlowPCU = Nothing
            _FixedFlowVeh.Dispose()
            _FixedFlowVeh = Nothing
            _DemandSetDataGroup.Dispose()
            _DemandSetDataGroup = Nothing
            _parent = Nothing
        End If
        ' Set outside the If, so even a call with disposing False marks the object as disposed and
        ' stops any later release.
        _isDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Data Methods"

    ' Returns a new object of the same type as this object.
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' CType throws InvalidCastException when newParent is some other model type; a Nothing
        ' parent passes through and gives a copy with no parent.
        Dim pathParent As TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath = CType(newParent, TRANSYTDataModel.TRANSYTData.AssignmentMatrixPathsPath)
        ' The order matters: the clone constructor only builds empty children with matching
        ' schemas, and the AddChild call after it copies this object's values into them.
        Dim clone As New NormalFlowSet(pathParent, Me)
        clone.AddChild(Me)
        ' A separate object is returned and this instance is left unchanged; the copy raises its
        ' own change events independently.
        Return clone
    End Function

    ' Copies the data from itemToBeCloned into this object.
    ' itemToBeCloned must be of the same type as this object.
    Public Sub AddChild(ByVal itemToBeCloned As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' Throws InvalidCastException if the argument is not a NormalFlowSet. The seven value
        ' children are copied with CopyFrom and the demand-set group through its own AddChild, so
        ' the source must not be disposed, since its fields would then be Nothing.
        Dim source As NormalFlowSet = CType(itemToBeCloned, NormalFlowSet)
        ' oPermittedFlowType
        Me._PermittedFlowType.CopyFrom(source._PermittedFlowType)
        ' oAllocationType
        Me._AllocationType.CopyFrom(source._AllocationType)
        ' oDisabledType
        Me._DisabledType.CopyFrom(source._DisabledType)
        ' oPercentage
        Me._Percentage.CopyFrom(source._Percentage)
        ' oFixedFlow
        Me._FixedFlow.CopyFrom(source._FixedFlow)
        ' oFixedFlowPCU
        Me._FixedFlowPCU.CopyFrom(source._FixedFlowPCU)
        ' oFixedFlowVeh
        Me._FixedFlowVeh.CopyFrom(source._FixedFlowVeh)
        ' oDemandSetDataGroup
        Me._DemandSetDataGroup.AddChild(source._DemandSetDataGroup)
    End Sub

    ''' <summary>
    ''' Despite its name this reads data in. Each child element is looked up by name directly under
    ''' node and loaded into the matching child; an absent element leaves that child's current value
    ''' as it is, so a partial node overwrites only the values it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        Dim childNode As XmlNode
        ' oPermittedFlowType
        childNode = node.SelectSingleNode("PermittedFlowType")
        If childNode IsNot Nothing Then
            ' The loader differs by child type: the flag and the demand-set group use ReadXml, and
            ' the other six use LoadFromXml.
            Me._PermittedFlowType.ReadXml(childNode)
        End If
        ' oAllocationType
        childNode = node.SelectSingleNode("AllocationType")
        If childNode IsNot Nothing Then
            Me._AllocationType.LoadFromXml(childNode)
        End If
        ' oDisabledType
        childNode = node.SelectSingleNode("DisabledType")
        If childNode IsNot Nothing Then
            Me._DisabledType.LoadFromXml(childNode)
        End If
        ' oPercentage
        childNode = node.SelectSingleNode("Percentage")
        If childNode IsNot Nothing Then
            Me._Percentage.LoadFromXml(childNode)
        End If
        ' oFixedFlow
        childNode = node.SelectSingleNode("FixedFlow")
        If childNode IsNot Nothing Then
            Me._FixedFlow.LoadFromXml(childNode)
        End If
        ' oFixedFlowPCU
        childNode = node.SelectSingleNode("FixedFlowPCU")
        If childNode IsNot Nothing Then
            Me._FixedFlowPCU.LoadFromXml(childNode)
        End If
        ' oFixedFlowVeh
        childNode = node.SelectSingleNode("FixedFlowVeh")
        If childNode IsNot Nothing Then
            Me._FixedFlowVeh.LoadFromXml(childNode)
        End If
        ' oDemandSetDataGroup
        childNode = node.SelectSingleNode("DemandSetDataGroup")
        If childNode IsNot Nothing Then
            Me._DemandSetDataGroup.ReadXml(childNode)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' When the check fails nothing at all is written, not even an empty NormalFlows element.
        If (PermittedTrafficChecker.IsSchemaPermitted(Me, _schema)) Then
            ' Only the opening and closing tags use WriteLine; the children are written with
            ' Write, so all eight end up on one line between them.
            writer.WriteLine("<NormalFlows>")
            Dim xmlText As String
            ' oPermittedFlowType
            xmlText = _PermittedFlowType.WriteXml()
            ' An empty result still produces a self-closing element, so every child appears once
            ' whenever the block is written. For example, if the percentage text is empty the
            ' output is "<Percentage/>", and if it is "50" the output is
            ' "<Percentage>50</Percentage>".
            If (xmlText = "") Then
                writer.Write("<PermittedFlowType/>")
            Else
                ' The child text is placed between the tags exactly as returned, with nothing
                ' added around it.
                writer.Write("<PermittedFlowType>" + xmlText + "</PermittedFlowType>")
            End If
            ' oAllocationType
            xmlText = _AllocationType.SaveToXml()
            If (xmlText = "") Then
                writer.Write("<AllocationType/>")
            Else
                writer.Write("<AllocationType>" + xmlText + "</AllocationType>")
            End If
            ' oDisabledType
            xmlText = _DisabledType.SaveToXml()
            If (xmlText = "") Then
                writer.Write("<DisabledType/>")
            Else
                writer.Write("<DisabledType>" + xmlText + "</DisabledType>")
            End If
            ' oPercentage
            xmlText = _Percentage.SaveToXml()
            If (xmlText = "") Then
                writer.Write("<Percentage/>")
            Else
                writer.Write("<Percentage>" + xmlText + "</Percentage>")
            End If
            ' oFixedFlow
            xmlText = _FixedFlow.ToXmlValue()
            If (xmlText = "") Then
                writer.Write("<FixedFlow/>")
            Else
                writer.Write("<FixedFlow>" + xmlText + "</FixedFlow>")
            End If
            ' oFixedFlowPCU
            xmlText = _FixedFlowPCU.ToXmlValue()
            If (xmlText = "") Then
                writer.Write("<FixedFlowPCU/>")
            Else
                writer.Write("<FixedFlowPCU>" + xmlText + "</FixedFlowPCU>")
            End If
            ' oFixedFlowVeh
            xmlText = _FixedFlowVeh.ToXmlValue()
            If (xmlText = "") Then
                writer.Write("<FixedFlowVeh/>")
            Else
                writer.Write("<FixedFlowVeh>" + xmlText + "</FixedFlowVeh>")
            End If
            ' oDemandSetDataGroup
            xmlText = _DemandSetDataGroup.GetXmlText()
            If (xmlText = "") Then
                writer.Write("<DemandSetDataGroup/>")
            Else
                writer.Write("<DemandSetDataGroup>" + xmlText + "</DemandSetDataGroup>")
            End If
            writer.WriteLine("</NormalFlows>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all eight children, and it does no filtering or coalescing of events.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _PermittedFlowType.DataChangedEvent, _AllocationType.DataChangedEvent, _DisabledType.DataChangedEvent, _Percentage.DataChangedEvent, _FixedFlow.DataChangedEvent, _FixedFlowPCU.DataChangedEvent, _FixedFlowVeh.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
        ' Re-raised with the original sender and args, so listeners higher in the hierarchy
        ' receive the same change description the child produced.
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region

#End Region

End Class
End Namespace
