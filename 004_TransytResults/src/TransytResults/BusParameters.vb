' Holds the bus settings of an AdvancedParameters object as eight child fields (name, PCU factor,
' dispersal type, two dispersion coefficients, acceleration and two travel-time coefficients),
' each created with this object as its owner. The constructors build the fields either with
' default values, without them, or from another instance's schemas. Merge pairs the cloning
' constructor with AddChild to copy values under a new parent. WriteXml reads values from an XML
' node and WriteText writes them back out as tagged text. A change in any field is raised again as
' this object's DataChangedEvent, so listeners on the parent side see child edits.
Imports System.Xml
Imports System.IO
Imports Framework.DataModel
Imports Framework.DataModel.Types
Namespace TransytResults
Public Class BusParameters
    Implements IDisposable, Core.IModelObject, Core.INamedItem, ILinkType
#Region "Data Members"
    ''' <summary>
    ''' Raised by OnChildDataChanged with the original child as sender, so handlers can tell which
    ''' field changed.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Not ReadOnly because Dispose clears it to Nothing.
    ''' </summary>
    Private _parent As AdvancedParameters
    Private ReadOnly _schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' WithEvents is required for the Handles clause on OnChildDataChanged; a field reassigned here
    ''' is rewired to that handler automatically.
    ''' </summary>
    Private WithEvents _Name As MetaString
    Private WithEvents _PCUFactor As DataTypes.DoubleField
    Private WithEvents _DispersalType As DispersionSetting
    Private WithEvents _DispersionCoefficient1 As DataTypes.IntNode
    Private WithEvents _DispersionCoefficient2 As DataTypes.IntNode
    Private WithEvents _Acceleration As DataTypes.DoubleField
    Private WithEvents _TravelTimeCoefficient1 As DataTypes.IntNode
    Private WithEvents _TravelTimeCoefficient2 As DataTypes.IntNode
#End Region
#Region "Properties"
    Public ReadOnly Property Parent As AdvancedParameters
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Returns the same parent as Parent, typed as IModelObject for the hierarchy interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As MetaString Implements ILinkType.Name, Core.INamedItem.Name
        Get
            Return _Name
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PCUFactor As DataTypes.DoubleField Implements ILinkType.PCUFactor
        Get
            Return _PCUFactor
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersalType As DispersionSetting Implements ILinkType.DispersalType
        Get
            Return _DispersalType
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersionCoefficient1 As DataTypes.IntNode Implements ILinkType.DispersionCoefficient1
        Get
            Return _DispersionCoefficient1
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DispersionCoefficient2 As DataTypes.IntNode Implements ILinkType.DispersionCoefficient2
        Get
            Return _DispersionCoefficient2
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Acceleration As DataTypes.DoubleField Implements ILinkType.Acceleration
        Get
            Return _Acceleration
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TravelTimeCoefficient1 As DataTypes.IntNode Implements ILinkType.TravelTimeCoefficient1
        Get
            Return _TravelTimeCoefficient1
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TravelTimeCoefficient2 As DataTypes.IntNode Implements ILinkType.TravelTimeCoefficient2
        Get
            Return _TravelTimeCoefficient2
        End Get
    End Property
#End Region
#Region "Constructors and Initialisation"
#Region "Constructors"
    Public Sub New(parentIn As AdvancedParameters)
        ' Delegates with SetDefaults True, so a plain new instance starts with initialised field
        ' values.
        Me.New(parentIn, True)
    End Sub
    Public Sub New(parentIn As AdvancedParameters, SetDefaults As Boolean)
        _parent = parentIn
        ' _parent must be assigned first, because the schema is looked up among the parent's
        ' schema children; parentIn must therefore not be Nothing.
        _schema = _parent.Schema.Children("BusParameters")
        ' Each child is created with Me as owner and its element name.
        Me._Name = New MetaString(Me, "Name")
        Me._PCUFactor = New DataTypes.DoubleField(Me, "PCUFactor")

        Me._DispersalType = New DispersionSetting(Me, "DispersalType")

        Me._DispersionCoefficient1 = New DataTypes.IntNode(Me, "DispersionCoefficient1")
        Me._DispersionCoefficient2 = New DataTypes.IntNode(Me, "DispersionCoefficient2")
        Me._Acceleration = New DataTypes.DoubleField(Me, "Acceleration")
        Me._TravelTimeCoefficient1 = New DataTypes.IntNode(Me, "TravelTimeCoefficient1")
        Me._TravelTimeCoefficient2 = New DataTypes.IntNode(Me, "TravelTimeCoefficient2")

        ' Pass False when values will be loaded or copied straight afterwards.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Name)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DispersalType)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DispersionCoefficient1)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DispersionCoefficient2)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Acceleration)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TravelTimeCoefficient1)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TravelTimeCoefficient2)
        End If
    End Sub
    ''' <summary>
    ''' Builds the fields from the other instance's schemas but copies no values and applies no
    ''' defaults; Merge fills the values afterwards through AddChild.
    ''' </summary>
    Public Sub New(parentIn As AdvancedParameters, itemToClone As BusParameters)
        _parent = parentIn
        _schema = itemToClone.Schema

        Me._Name = New MetaString(Me, itemToClone._Name.Schema)
        Me._PCUFactor = New DataTypes.DoubleField(Me, itemToClone._PCUFactor.Schema)

        Me._DispersalType = New DispersionSetting(Me, itemToClone._DispersalType.Schema)

        Me._DispersionCoefficient1 = New DataTypes.IntNode(Me, itemToClone._DispersionCoefficient1.Schema)
        Me._DispersionCoefficient2 = New DataTypes.IntNode(Me, itemToClone._DispersionCoefficient2.Schema)
        Me._Acceleration = New DataTypes.DoubleField(Me, itemToClone._Acceleration.Schema)
        Me._TravelTimeCoefficient1 = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient1.Schema)
        Me._TravelTimeCoefficient2 = New DataTypes.IntNode(Me, itemToClone._TravelTimeCoefficient2.Schema)
    End Sub
#End Region
#End Region
#Region "Class Finalisation (Dispose) Methods"
    ''' <summary>
    ''' Also tells IsDisposed callers that the child fields may already be Nothing.
    ''' </summary>
    Private _disposed As Boolean
    ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me._disposed
        End Get
    End Property
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The guard makes a second Dispose call a no-op, so children are never disposed twice.
        If Not Me._disposed Then

            ' Children are only disposed when called from Dispose(), not from a finaliser path; in
            ' both cases _disposed is still set below.
            If disposing Then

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

                ' After this the instance must not be used again, since every child field and the
                ' parent are Nothing.
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose has already released the children, so no finaliser work remains.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#Region "Copy From Methods"
    Public Function Merge(Parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' The parent argument must be an AdvancedParameters; any other type makes CType throw.
        Dim newParent = CType(Parent, AdvancedParameters)
        ' Creates an empty copy attached to the new parent with the same schemas, then AddChild
        ' pulls the values across from this instance.
        Dim newItem = New BusParameters(newParent, Me)
        newItem.AddChild(Me)
        Return newItem
    End Function
    Public Sub AddChild(itemToCopyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' The source must be a BusParameters; each field is copied from the matching field of the
        ' source, in the order the fields are declared.
        Dim dataToCopy = CType(itemToCopyFrom, BusParameters)

        _Name.CopyFrom(dataToCopy._Name)
        _PCUFactor.CopyFrom(dataToCopy._PCUFactor)

        _DispersalType.CopyFrom(dataToCopy._DispersalType)

        _DispersionCoefficient1.CopyFrom(dataToCopy._DispersionCoefficient1)
        _DispersionCoefficient2.CopyFrom(dataToCopy._DispersionCoefficient2)
        _Acceleration.CopyFrom(dataToCopy._Acceleration)
        _TravelTimeCoefficient1.CopyFrom(dataToCopy._TravelTimeCoefficient1)
        _TravelTimeCoefficient2.CopyFrom(dataToCopy._TravelTimeCoefficient2)

    End Sub
#End Region
#Region "Load Method"
    Public Sub WriteXml(node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        ' Despite its name, this method loads values from the node into the fields.
        Dim TempXMLNode As Xml.XmlNode

        ' A missing child element leaves that field unchanged, so defaults or earlier values
        ' survive a partial XML node.
        TempXMLNode = node.SelectSingleNode("Name")
        ' Name is read with ReadXml while every other field uses LoadFromXml, matching the
        ' different field types.
        If Not TempXMLNode Is Nothing Then Me._Name.ReadXml(TempXMLNode)

        TempXMLNode = node.SelectSingleNode("PCUFactor")
        If Not TempXMLNode Is Nothing Then Me._PCUFactor.LoadFromXml(TempXMLNode)

        TempXMLNode = node.SelectSingleNode("DispersalType")
        If Not TempXMLNode Is Nothing Then Me._DispersalType.LoadFromXml(TempXMLNode)

        TempXMLNode = node.SelectSingleNode("DispersionCoefficient1")
        If Not TempXMLNode Is Nothing Then Me._DispersionCoefficient1.LoadFromXml(TempXMLNode)
        TempXMLNode = node.SelectSingleNode("DispersionCoefficient2")
        If Not TempXMLNode Is Nothing Then Me._DispersionCoefficient2.LoadFromXml(TempXMLNode)

        TempXMLNode = node.SelectSingleNode("Acceleration")
        If Not TempXMLNode Is Nothing Then Me._Acceleration.LoadFromXml(TempXMLNode)

        TempXMLNode = node.SelectSingleNode("TravelTimeCoefficient1")
        If Not TempXMLNode Is Nothing Then Me._TravelTimeCoefficient1.LoadFromXml(TempXMLNode)

        TempXMLNode = node.SelectSingleNode("TravelTimeCoefficient2")
        If Not TempXMLNode Is Nothing Then Me._TravelTimeCoefficient2.LoadFromXml(TempXMLNode)

    End Sub
#End Region
#Region "Save Method"
    Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
        ' When the permission check fails, nothing at all is written, not even an empty
        ' BusParameters element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Exit Sub
        writer.WriteLine("<BusParameters>")

        Dim TempString As String
        ' In VB, comparing with "" is also true for Nothing, so a missing value and an empty value
        ' both produce a self-closing tag; for example an empty name gives "<Name/>" and "Bus"
        ' gives "<Name>Bus</Name>".
        TempString = Me._Name.GetXmlText()
        If TempString = "" Then
            ' Children are written with Write rather than WriteLine, so all eight elements end up
            ' on one line between the opening and closing lines.
            writer.Write("<Name/>")
        Else
            writer.Write("<Name>" + TempString + "</Name>")
        End If
        ' The double fields are serialised with ToXmlValue, the integer fields with SaveToXml and
        ' the name with GetXmlText.
        TempString = Me._PCUFactor.ToXmlValue()
        If TempString = "" Then
            writer.Write("<PCUFactor/>")
        Else
            writer.Write("<PCUFactor>" + TempString + "</PCUFactor>")
        End If

        ' The dispersal setting is read through its StringNodeBase type to get its SaveToXml text.
        TempString = CType(Me._DispersalType, DataTypes.StringNodeBase).SaveToXml()
        If TempString = "" Then
            writer.Write("<DispersalType/>")
        Else
            writer.Write("<DispersalType>" + TempString + "</DispersalType>")
        End If

        ' The element order here matches the order WriteXml looks the elements up, although lookup
        ' is by name, so order does not matter on reading.
        TempString = Me._DispersionCoefficient1.SaveToXml()
        If TempString = "" Then
            writer.Write("<DispersionCoefficient1/>")
        Else
            writer.Write("<DispersionCoefficient1>" + TempString + "</DispersionCoefficient1>")
        End If
        TempString = Me._DispersionCoefficient2.SaveToXml()
        If TempString = "" Then
            writer.Write("<DispersionCoefficient2/>")
        Else
            writer.Write("<DispersionCoefficient2>" + TempString + "</DispersionCoefficient2>")
        End If
        TempString = Me._Acceleration.ToXmlValue()
        If TempString = "" Then
            writer.Write("<Acceleration/>")
        Else
            writer.Write("<Acceleration>" + TempString + "</Acceleration>")
        End If
        TempString = Me._TravelTimeCoefficient1.SaveToXml()
        If TempString = "" Then
            writer.Write("<TravelTimeCoefficient1/>")
        Else
            writer.Write("<TravelTimeCoefficient1>" + TempString + "</TravelTimeCoefficient1>")
        End If
        TempString = Me._TravelTimeCoefficient2.SaveToXml()
        If TempString = "" Then
            writer.Write("<TravelTimeCoefficient2/>")
        Else
            writer.Write("<TravelTimeCoefficient2>" + TempString + "</TravelTimeCoefficient2>")
        End If

        writer.WriteLine("</BusParameters>")
    End Sub
#End Region
#Region "Event Handlers"
    ''' <summary>
    ''' A single handler covers all eight fields; it passes the child's sender and arguments on
    ''' unchanged.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As Core.IHierarchyNode, myEventArgs As Core.IDataChangeArgs) Handles _Name.DataChangedEvent, _PCUFactor.DataChangedEvent, _DispersalType.DataChangedEvent, _DispersionCoefficient1.DataChangedEvent, _DispersionCoefficient2.DataChangedEvent, _Acceleration.DataChangedEvent, _TravelTimeCoefficient1.DataChangedEvent, _TravelTimeCoefficient2.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, myEventArgs)
    End Sub
#End Region
End Class
End Namespace
