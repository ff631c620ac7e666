' Holds tram and pedestrian parameter sets as nodes under an AdvancedParameters parent, each made
' of typed field objects bound to a child schema element. Each class builds its fields in a
' constructor, either by element name under the parent's schema (optionally filled with defaults)
' or from another instance's field schemas for cloning. Merge pairs the clone constructor with
' AddChild to copy values into a new node under a new parent. WriteXml loads fields from an
' XmlNode's child elements, and WriteText emits them as element text only when
' PermittedTrafficChecker allows the schema. Field change events are re-raised through the owner's
' DataChangedEvent, and Dispose releases every field and drops the parent link.
Imports System.IO
Imports System.Xml

Namespace TransytResults

''' <summary>
''' Tram settings node whose eight fields are also exposed through ILinkType and INamedItem, so code
''' working on link types reads and writes the same field objects returned by the public properties.
''' </summary>
Public Class TramParameters
    Implements System.IDisposable, Core.IModelObject, Core.INamedItem, ILinkType

    ''' <summary>
    ''' Raised only by DataChangedHandler, so subscribers here see changes made to any of the eight
    ''' fields.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Private _Parent As AdvancedParameters
    Public ReadOnly Property Parent() As AdvancedParameters
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Interface view of the same parent as Parent, typed as IModelObject; being private, callers
    ''' outside the interface only see the typed AdvancedParameters version.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return Me._Parent
        End Get
    End Property
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Each field is declared WithEvents so the Handles clause on DataChangedHandler stays
    ''' attached; assigning Nothing in Dispose detaches that handler from the old field.
    ''' </summary>
    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements ILinkType.Name, Core.INamedItem.Name
        Get
            Return _Name
        End Get
    End Property
    Private WithEvents _PCUFactor As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PCUFactor() As DataTypes.DoubleField Implements ILinkType.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property
    Private WithEvents _DispersalType As DispersionSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DispersalType() As DispersionSetting Implements ILinkType.DispersalType
        Get
            Return _DispersalType
        End Get
    End Property
    Private WithEvents _DispersionCoefficient1 As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DispersionCoefficient1() As DataTypes.IntNode Implements ILinkType.DispersionCoefficient1
        Get
            Return _DispersionCoefficient1
        End Get
    End Property
    Private WithEvents _DispersionCoefficient2 As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DispersionCoefficient2() As DataTypes.IntNode Implements ILinkType.DispersionCoefficient2
        Get
            Return _DispersionCoefficient2
        End Get
    End Property
    Private WithEvents _Acceleration As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Acceleration() As DataTypes.DoubleField Implements ILinkType.Acceleration
        Get
            Return _Acceleration
        End Get
    End Property
    Private WithEvents _TravelTimeCoefficient1 As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TravelTimeCoefficient1() As DataTypes.IntNode Implements ILinkType.TravelTimeCoefficient1
        Get
            Return _TravelTimeCoefficient1
        End Get
    End Property
    Private WithEvents _TravelTimeCoefficient2 As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TravelTimeCoefficient2() As DataTypes.IntNode Implements ILinkType.TravelTimeCoefficient2
        Get
            Return _TravelTimeCoefficient2
        End Get
    End Property

    ''' <summary>
    ''' Shorthand for the main constructor with defaults applied.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, because the schema is looked up through it before any field
    ''' exists; each field is created with this object as owner and its element name.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters, ByVal SetDefaults As Boolean)
        MyBase.New()
        _Parent = parentIn

        _Schema = _Parent.Schema.Children("TramParameters")

        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")
        _DispersalType = New DispersionSetting(Me, "DispersalType")
        _DispersionCoefficient1 = New DataTypes.IntNode(Me, "DispersionCoefficient1")
        _DispersionCoefficient2 = New DataTypes.IntNode(Me, "DispersionCoefficient2")
        _Acceleration = New DataTypes.DoubleField(Me, "Acceleration")
        _TravelTimeCoefficient1 = New DataTypes.IntNode(Me, "TravelTimeCoefficient1")
        _TravelTimeCoefficient2 = New DataTypes.IntNode(Me, "TravelTimeCoefficient2")
        ' When SetDefaults is False no initial values are applied, so field contents are whatever
        ' their constructors leave until XML loading or CopyFrom fills them.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersalType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersionCoefficient1)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersionCoefficient2)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Acceleration)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TravelTimeCoefficient1)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TravelTimeCoefficient2)
        End If
    End Sub
    ''' <summary>
    ''' Clone constructor: copies only the schema of this node and of each field, not their values;
    ''' Merge fills the values right afterwards through AddChild. itemToClone must not be disposed,
    ''' since Dispose sets its fields to Nothing and reading their Schema would then fail.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters, ByVal itemToClone As TramParameters)
        MyBase.New()
        _Parent = parentIn
        _Schema = itemToClone.Schema

        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)
        _DispersalType = New DispersionSetting(Me, itemToClone._DispersalType.Schema)
        _DispersionCoefficient1 = New DataTypes.IntNode(Me, itemToClone._DispersionCoefficient1.Schema)
        _DispersionCoefficient2 = New DataTypes.IntNode(Me, itemToClone._DispersionCoefficient2.Schema)
        _Acceleration = New DataTypes.DoubleField(Me, itemToClone._Acceleration.Schema)
        _TravelTimeCoefficient1 = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient1.Schema)
        _TravelTimeCoefficient2 = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient2.Schema)

    End Sub
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    Private _IsDisposed As Boolean
    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a second Dispose call skip the field cleanup; _IsDisposed is set below
        ' in every case, so IsDisposed reads True after the first call.
        If Not Me._IsDisposed Then
            If disposing Then

                ' Each field is disposed and then cleared; clearing a WithEvents field also
                ' unhooks DataChangedHandler, so a disposed field can no longer raise events
                ' through this object.
                _Name.Dispose()
                _Name = Nothing
                _PCUFactor.Dispose()
                _PCUFactor = Nothing
                _DispersalType.Dispose()
                _DispersalType = Nothing
                _DispersionCoefficient1.Dispose()
                _DispersionCoefficient1 = Nothing
                _DispersionCoefficient2.Dispose()
                _DispersionCoefficient2 = Nothing
                _Acceleration.Dispose()
                _Acceleration = Nothing
                _TravelTimeCoefficient1.Dispose()
                _TravelTimeCoefficient1 = Nothing
                _TravelTimeCoefficient2.Dispose()
                _TravelTimeCoefficient2 = Nothing
                ' After disposal Parent returns Nothing and the Parent1 interface view does too.
                _Parent = Nothing
            End If
        End If
        _IsDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Produces a copy of this node under parentNode: the clone constructor takes over the schemas
    ''' and AddChild(Me) copies the values. parentNode must be an AdvancedParameters, or CType
    ''' throws InvalidCastException; this node is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneNodeNew As New TramParameters(CType(parentNode, AdvancedParameters), Me)
        cloneNodeNew.AddChild(Me)
        Return cloneNodeNew
    End Function

    ''' <summary>
    ''' Copies the value of each of the eight fields from dataNode into the matching field here by
    ''' CopyFrom, rather than attaching dataNode as a child. dataNode must be a TramParameters, or
    ''' the CType cast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataNodeTyped As TramParameters = CType(dataNode, TramParameters)

        _Name.CopyFrom(dataNodeTyped._Name)
        _PCUFactor.CopyFrom(dataNodeTyped._PCUFactor)
        _DispersalType.CopyFrom(dataNodeTyped._DispersalType)
        _DispersionCoefficient1.CopyFrom(dataNodeTyped._DispersionCoefficient1)
        _DispersionCoefficient2.CopyFrom(dataNodeTyped._DispersionCoefficient2)
        _Acceleration.CopyFrom(dataNodeTyped._Acceleration)
        _TravelTimeCoefficient1.CopyFrom(dataNodeTyped._TravelTimeCoefficient1)
        _TravelTimeCoefficient2.CopyFrom(dataNodeTyped._TravelTimeCoefficient2)

    End Sub
    ''' <summary>
    ''' Loads values from node: each relative SelectSingleNode picks the first direct child element
    ''' with that name, and a missing element leaves the field's current value untouched. Name goes
    ''' through ReadXml, the other fields through LoadFromXml.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
        Dim nodeChild As XmlNode
        nodeChild = node.SelectSingleNode("Name")
        If Not nodeChild Is Nothing Then _Name.ReadXml(nodeChild)
        nodeChild = node.SelectSingleNode("PCUFactor")
        If Not nodeChild Is Nothing Then _PCUFactor.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("DispersalType")
        If Not nodeChild Is Nothing Then _DispersalType.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("DispersionCoefficient1")
        If Not nodeChild Is Nothing Then _DispersionCoefficient1.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("DispersionCoefficient2")
        If Not nodeChild Is Nothing Then _DispersionCoefficient2.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("Acceleration")
        If Not nodeChild Is Nothing Then _Acceleration.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("TravelTimeCoefficient1")
        If Not nodeChild Is Nothing Then _TravelTimeCoefficient1.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("TravelTimeCoefficient2")
        If Not nodeChild Is Nothing Then _TravelTimeCoefficient2.LoadFromXml(nodeChild)

    End Sub

    ''' <summary>
    ''' Writes this node as element text only when PermittedTrafficChecker accepts the schema;
    ''' otherwise nothing at all is written. The opening and closing tags use WriteLine while fields
    ''' use Write, so all field elements end up on a single line between them.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<TramParameters>")
            Dim value As String
            value = _Name.GetXmlText()
            ' An empty value is written as a self-closing element; for example a PCUFactor whose
            ' ToXmlValue gives "1.5" becomes <PCUFactor>1.5</PCUFactor>, and one giving "" becomes
            ' <PCUFactor/>. The same pattern repeats for every field below.
            If value = "" Then
                writer.Write("<Name/>")
            Else
                writer.Write("<Name>" & value & "</Name>")
            End If
            ' Double fields are serialised with ToXmlValue, integer and dispersion fields with
            ' SaveToXml, and Name with GetXmlText.
            value = _PCUFactor.ToXmlValue()
            If value = "" Then
                writer.Write("<PCUFactor/>")
            Else
                writer.Write("<PCUFactor>" & value & "</PCUFactor>")
            End If
            value = _DispersalType.SaveToXml()
            If value = "" Then
                writer.Write("<DispersalType/>")
            Else
                writer.Write("<DispersalType>" & value & "</DispersalType>")
            End If
            value = _DispersionCoefficient1.SaveToXml()
            If value = "" Then
                writer.Write("<DispersionCoefficient1/>")
            Else
                writer.Write("<DispersionCoefficient1>" & value & "</DispersionCoefficient1>")
            End If
            value = _DispersionCoefficient2.SaveToXml()
            If value = "" Then
                writer.Write("<DispersionCoefficient2/>")
            Else
                writer.Write("<DispersionCoefficient2>" & value & "</DispersionCoefficient2>")
            End If
            value = _Acceleration.ToXmlValue()
            If value = "" Then
                writer.Write("<Acceleration/>")
            Else
                writer.Write("<Acceleration>" & value & "</Acceleration>")
            End If
            value = _TravelTimeCoefficient1.SaveToXml()
            If value = "" Then
                writer.Write("<TravelTimeCoefficient1/>")
            Else
                writer.Write("<TravelTimeCoefficient1>" & value & "</TravelTimeCoefficient1>")
            End If
            value = _TravelTimeCoefficient2.SaveToXml()
            If value = "" Then
                writer.Write("<TravelTimeCoefficient2/>")
            Else
                writer.Write("<TravelTimeCoefficient2>" & value & "</TravelTimeCoefficient2>")
            End If
            writer.WriteLine("</TramParameters>")
        End If
    End Sub

    ''' <summary>
    ''' Bubbles every field's change up unchanged, keeping the field as sender, so listeners can
    ''' tell which field changed but must look at its owner to find this node.
    ''' </summary>
    Private Sub DataChangedHandler(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _Name.DataChangedEvent, _PCUFactor.DataChangedEvent, _DispersalType.DataChangedEvent, _DispersionCoefficient1.DataChangedEvent, _DispersionCoefficient2.DataChangedEvent, _Acceleration.DataChangedEvent, _TravelTimeCoefficient1.DataChangedEvent, _TravelTimeCoefficient2.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class

''' <summary>
''' Pedestrian settings node with the same lifecycle as TramParameters but four fields, including
''' AnalysisSetDataGroup, and without the ILinkType or INamedItem mappings.
''' </summary>
Public Class PedestrianParameters
    Implements System.IDisposable, Core.IModelObject

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Cleared by Dispose; the typed Parent and the interface Parent1 both read this field.
    ''' </summary>
    Private _Parent As AdvancedParameters
    Public ReadOnly Property Parent() As AdvancedParameters
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return Me._Parent
        End Get
    End Property
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
    Private WithEvents _DispersalType As DispersionSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DispersalType() As DispersionSetting
        Get
            Return _DispersalType
        End Get
    End Property
    Private WithEvents _DispersalCoefficient As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DispersalCoefficient() As DataTypes.IntNode
        Get
            Return _DispersalCoefficient
        End Get
    End Property
    Private WithEvents _TravelTimeCoefficient As DataTypes.IntNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property TravelTimeCoefficient() As DataTypes.IntNode
        Get
            Return _TravelTimeCoefficient
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other fields, AnalysisSetDataGroup is loaded with ReadXml, written with
    ''' GetXmlText and merged with AddChild instead of CopyFrom.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
    Public Sub New(ByVal parentIn As AdvancedParameters)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, because the schema lookup goes through it; the four fields are
    ''' created by element name with this object as owner.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters, ByVal SetDefaults As Boolean)
        MyBase.New()
        _Parent = parentIn

        _Schema = _Parent.Schema.Children("PedestrianParameters")

        _DispersalType = New DispersionSetting(Me, "DispersalType")
        _DispersalCoefficient = New DataTypes.IntNode(Me, "DispersalCoefficient")
        _TravelTimeCoefficient = New DataTypes.IntNode(Me, "TravelTimeCoefficient")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        ' Defaults are applied to three fields only; AnalysisSetDataGroup is left as its
        ' constructor made it.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersalType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DispersalCoefficient)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TravelTimeCoefficient)
        End If
    End Sub
    ''' <summary>
    ''' Clone constructor: copies schemas only, so Merge must follow it with AddChild to copy
    ''' values; itemToClone must not be disposed, because its fields are Nothing after Dispose.
    ''' </summary>
    Public Sub New(ByVal parentIn As AdvancedParameters, ByVal itemToClone As PedestrianParameters)
        MyBase.New()
        _Parent = parentIn
        _Schema = itemToClone.Schema

        _DispersalType = New DispersionSetting(Me, itemToClone._DispersalType.Schema)
        _DispersalCoefficient = New DataTypes.IntNode(Me, itemToClone._DispersalCoefficient.Schema)
        _TravelTimeCoefficient = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    Private _IsDisposed As Boolean
    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' A repeated Dispose skips field cleanup, while _IsDisposed is still set to True.
        If Not Me._IsDisposed Then
            If disposing Then

                _DispersalType.Dispose()
                _DispersalType = Nothing
                _DispersalCoefficient.Dispose()
                _DispersalCoefficient = Nothing
                _TravelTimeCoefficient.Dispose()
                _TravelTimeCoefficient = Nothing
                ' Clearing the WithEvents field also detaches DataChangedHandler from the old
                ' group.
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                _Parent = Nothing
            End If
        End If
        _IsDisposed = True
    End Sub
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Creates a copy under parentNode, which must be an AdvancedParameters or CType throws
    ''' InvalidCastException; values reach the new node through AddChild(Me).
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneNodeNew As New PedestrianParameters(CType(parentNode, AdvancedParameters), Me)
        cloneNodeNew.AddChild(Me)
        Return cloneNodeNew
    End Function

    ''' <summary>
    ''' dataNode must be a PedestrianParameters, or the cast throws InvalidCastException; three
    ''' fields take dataNode's values by CopyFrom.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataNodeTyped As PedestrianParameters = CType(dataNode, PedestrianParameters)

        _DispersalType.CopyFrom(dataNodeTyped._DispersalType)
        _DispersalCoefficient.CopyFrom(dataNodeTyped._DispersalCoefficient)
        _TravelTimeCoefficient.CopyFrom(dataNodeTyped._TravelTimeCoefficient)
        ' The group is passed on to SimpleDataItem.AddChild rather than copied, so how it combines
        ' with existing content is decided by that type.
        _AnalysisSetDataGroup.AddChild(dataNodeTyped._AnalysisSetDataGroup)

    End Sub
    ''' <summary>
    ''' Loads values from node's first direct child element of each name; an element that is absent
    ''' leaves the matching field unchanged.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
        Dim nodeChild As XmlNode
        nodeChild = node.SelectSingleNode("DispersalType")
        If Not nodeChild Is Nothing Then _DispersalType.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("DispersalCoefficient")
        If Not nodeChild Is Nothing Then _DispersalCoefficient.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("TravelTimeCoefficient")
        If Not nodeChild Is Nothing Then _TravelTimeCoefficient.LoadFromXml(nodeChild)
        nodeChild = node.SelectSingleNode("AnalysisSetDataGroup")
        If Not nodeChild Is Nothing Then _AnalysisSetDataGroup.ReadXml(nodeChild)

    End Sub

    ''' <summary>
    ''' Output appears only when PermittedTrafficChecker accepts the schema; an empty value becomes
    ''' a self-closing element, and all four field elements are written on one line between the
    ''' opening and closing tags.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<PedestrianParameters>")
            Dim value As String
            value = _DispersalType.SaveToXml()
            If value = "" Then
                writer.Write("<DispersalType/>")
            Else
                writer.Write("<DispersalType>" & value & "</DispersalType>")
            End If
            value = _DispersalCoefficient.SaveToXml()
            If value = "" Then
                writer.Write("<DispersalCoefficient/>")
            Else
                writer.Write("<DispersalCoefficient>" & value & "</DispersalCoefficient>")
            End If
            value = _TravelTimeCoefficient.SaveToXml()
            If value = "" Then
                writer.Write("<TravelTimeCoefficient/>")
            Else
                writer.Write("<TravelTimeCoefficient>" & value & "</TravelTimeCoefficient>")
            End If
            ' The group's text comes from GetXmlText and is placed between the tags as returned.
            value = _AnalysisSetDataGroup.GetXmlText()
            If value = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
            End If
            writer.WriteLine("</PedestrianParameters>")
        End If
    End Sub

    ''' <summary>
    ''' Re-raises change events from all four fields with the original sender, the same bubbling as
    ''' in TramParameters.
    ''' </summary>
    Private Sub DataChangedHandler(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _DispersalType.DataChangedEvent, _DispersalCoefficient.DataChangedEvent, _TravelTimeCoefficient.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class

End Namespace
