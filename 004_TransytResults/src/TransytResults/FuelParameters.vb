' Groups the fuel-consumption coefficient sets for seven vehicle categories, plus a description,
' under one FuelConsumptionOptions node. The constructor builds every child with this node as
' parent and passes the same SetDefaults flag down, so a whole subtree is either defaulted or left
' blank together. AddChild, WriteXml, WriteText and Dispose each walk the same children,
' delegating to each child's method of the same purpose. Merge builds a schema-only clone and then
' copies values through AddChild. Child change events are forwarded upward, and getVehicleTypes
' hands out the seven categories through their shared coefficient interface.
Imports Core
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types
Imports System.Xml
Imports System.IO

Namespace TransytResults
Public Class FuelParameters
    Implements System.IDisposable, IModelObject, IMembershipItem

#Region " Parent and schema"

    Public ReadOnly Property Parent() As FuelConsumptionOptions
        Get
            Return myParentCollection
        End Get
    End Property

    Private ReadOnly Property ParentInterface() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return myParentCollection
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mySchema
        End Get
    End Property

#End Region

#Region " Data object state"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared in Dispose, so Parent and the interface parent return Nothing afterwards.
    ''' </summary>
    Private myParentCollection As FuelConsumptionOptions
    Private ReadOnly mySchema As SchemaElement
    ''' <summary>
    ''' Starts False and is never set inside this class; its value comes from whoever manages
    ''' membership through IMembershipItem.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection

#End Region

#Region "Children"

    ''' <summary>
    ''' WithEvents on every child lets childDataChanged relay their changes; assigning Nothing in
    ''' Dispose detaches the handler.
    ''' </summary>
    Private WithEvents _Description As MetaString
    Private WithEvents _CarPetrol As CarPetrol
    Private WithEvents _CarDiesel As CarDieselItem
    Private WithEvents _LGVPetrol As LgvPetrolItem
    Private WithEvents _LGVDiesel As LgvDieselSettings
    Private WithEvents _OGV1 As Ogv1Settings
    Private WithEvents _OGV2 As Ogv2Group
    Private WithEvents _PSV As PsvGroup

    <CollectionItem(True, False)>
    Public ReadOnly Property Description() As MetaString
        Get
            Return _Description
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CarPetrol() As CarPetrol
        Get
            Return _CarPetrol
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CarDiesel() As CarDieselItem
        Get
            Return _CarDiesel
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property LGVPetrol() As LgvPetrolItem
        Get
            Return _LGVPetrol
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property LGVDiesel() As LgvDieselSettings
        Get
            Return _LGVDiesel
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property OGV1() As Ogv1Settings
        Get
            Return _OGV1
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property OGV2() As Ogv2Group
        Get
            Return _OGV2
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property PSV() As PsvGroup
        Get
            Return _PSV
        End Get
    End Property

#End Region


#Region " Constructor and factory method"

    Public Sub New(ByVal parentIn As FuelConsumptionOptions)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As FuelConsumptionOptions, ByVal SetDefaults As Boolean)
        myParentCollection = parentIn
        ' parentIn must be non-null, because this node's schema is looked up under the parent's
        ' schema by the name "FuelParameters".
        mySchema = myParentCollection.Schema.Children.Item("FuelParameters")
        _Description = New MetaString(Me, "Description")
        ' Each vehicle child receives the same SetDefaults flag, so it decides for its own fields
        ' whether to initialize them.
        _CarPetrol = New CarPetrol(Me, SetDefaults)
        _CarDiesel = New CarDieselItem(Me, SetDefaults)
        _LGVPetrol = New LgvPetrolItem(Me, SetDefaults)
        _LGVDiesel = New LgvDieselSettings(Me, SetDefaults)
        _OGV1 = New Ogv1Settings(Me, SetDefaults)
        _OGV2 = New Ogv2Group(Me, SetDefaults)
        _PSV = New PsvGroup(Me, SetDefaults)
        If SetDefaults Then
            ' Only Description is initialized here directly; the vehicle children already handled
            ' their defaults in their own constructors.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
        End If
    End Sub

    ''' <summary>
    ''' Recursive structural clone: each child is rebuilt by its own clone constructor against the
    ''' source's schemas, but no values are copied until AddChild runs.
    ''' </summary>
    Public Sub New(ByVal parentIn As FuelConsumptionOptions, ByVal itemToClone As FuelParameters)
        myParentCollection = parentIn
        mySchema = itemToClone.Schema
        _Description = New MetaString(Me, itemToClone._Description.Schema)
        _CarPetrol = New CarPetrol(Me, itemToClone._CarPetrol)
        _CarDiesel = New CarDieselItem(Me, itemToClone._CarDiesel)
        _LGVPetrol = New LgvPetrolItem(Me, itemToClone._LGVPetrol)
        _LGVDiesel = New LgvDieselSettings(Me, itemToClone._LGVDiesel)
        _OGV1 = New Ogv1Settings(Me, itemToClone._OGV1)
        _OGV2 = New Ogv2Group(Me, itemToClone._OGV2)
        _PSV = New PsvGroup(Me, itemToClone._PSV)
    End Sub

#End Region

#Region " IDisposable implementation"
    Private bool_DisposeAlreadyCalled As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return bool_DisposeAlreadyCalled
        End Get
    End Property

    ''' <summary>
    ''' Disposal cascades through every child, and each child disposes its own fields, as CarPetrol
    ''' does. A repeat call skips the block because the flag is already set.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not bool_DisposeAlreadyCalled Then
            If disposing Then
                _Description.Dispose()
                _Description = Nothing
                _CarPetrol.Dispose()
                _CarPetrol = Nothing
                _CarDiesel.Dispose()
                _CarDiesel = Nothing
                _LGVPetrol.Dispose()
                _LGVPetrol = Nothing
                _LGVDiesel.Dispose()
                _LGVDiesel = Nothing
                _OGV1.Dispose()
                _OGV1 = Nothing
                _OGV2.Dispose()
                _OGV2 = Nothing
                _PSV.Dispose()
                _PSV = Nothing
                myParentCollection = Nothing
            End If
        End If
        bool_DisposeAlreadyCalled = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " IModelObject implementation"

    ''' <summary>
    ''' newParent must be a FuelConsumptionOptions or CType throws InvalidCastException. The result
    ''' is a full copy of this subtree's values under the new parent, and this instance is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim result As New FuelParameters(CType(newParent, FuelConsumptionOptions), Me)
        result.AddChild(Me)
        Return result
    End Function

    ''' <summary>
    ''' Description is copied as a value, while each vehicle child recurses through its own
    ''' AddChild, so the values of the whole tree are overwritten in place from item.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim item As FuelParameters = CType(itemIn, FuelParameters)
        _Description.CopyFrom(item._Description)
        _CarPetrol.AddChild(item._CarPetrol)
        _CarDiesel.AddChild(item._CarDiesel)
        _LGVPetrol.AddChild(item._LGVPetrol)
        _LGVDiesel.AddChild(item._LGVDiesel)
        _OGV1.AddChild(item._OGV1)
        _OGV2.AddChild(item._OGV2)
        _PSV.AddChild(item._PSV)
    End Sub

    ''' <summary>
    ''' Reads rather than writes: Description is loaded through ReadXml, and each vehicle element
    ''' found is handed to that child, which loads its own fields. Missing elements leave the
    ''' matching child's current values as they are.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim node As XmlNode

        node = xmlNode.SelectSingleNode("Description")
        If Not node Is Nothing Then
            _Description.ReadXml(node)
        End If

        node = xmlNode.SelectSingleNode("CarPetrol")
        If Not node Is Nothing Then
            _CarPetrol.WriteXml(node)
        End If

        node = xmlNode.SelectSingleNode("CarDiesel")
        If Not node Is Nothing Then
            _CarDiesel.WriteXml(node)
        End If

        node = xmlNode.SelectSingleNode("LGVPetrol")
        If Not node Is Nothing Then
            _LGVPetrol.WriteXml(node)
        End If

        node = xmlNode.SelectSingleNode("LGVDiesel")
        If Not node Is Nothing Then
            _LGVDiesel.WriteXml(node)
        End If

        node = xmlNode.SelectSingleNode("OGV1")
        If Not node Is Nothing Then
            _OGV1.WriteXml(node)
        End If

        node = xmlNode.SelectSingleNode("OGV2")
        If Not node Is Nothing Then
            _OGV2.WriteXml(node)
        End If

        node = xmlNode.SelectSingleNode("PSV")
        If Not node Is Nothing Then
            _PSV.WriteXml(node)
        End If

    End Sub

    ''' <summary>
    ''' Output order is Description, CarPetrol, CarDiesel, LGVPetrol, LGVDiesel, OGV1, OGV2, PSV.
    ''' Each child decides for itself whether to write. CarPetrol, for example, runs its own
    ''' permission check, so a permitted FuelParameters element may still lack some vehicle
    ''' elements.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        Dim tempValue As String

        'write xml for current values of a node to disk
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then

            streamWriter.WriteLine("<FuelParameters>")

            tempValue = _Description.GetXmlText
            ' Same empty rule as the coefficient fields: "" gives "<Description/>", and any other
            ' text is wrapped in Description tags exactly as returned by GetXmlText.
            If tempValue = "" Then
                streamWriter.Write("<Description/>")
            Else
                streamWriter.Write("<Description>" & tempValue & "</Description>")
            End If

            _CarPetrol.WriteText(streamWriter)
            _CarDiesel.WriteText(streamWriter)
            _LGVPetrol.WriteText(streamWriter)
            _LGVDiesel.WriteText(streamWriter)
            _OGV1.WriteText(streamWriter)
            _OGV2.WriteText(streamWriter)
            _PSV.WriteText(streamWriter)

            streamWriter.WriteLine("</FuelParameters>")

        End If

    End Sub

    ''' <summary>
    ''' Relays changes from the description and all seven vehicle children with their original
    ''' sender, so a coefficient edit deep in CarPetrol reaches listeners on FuelConsumptionOptions
    ''' still naming the field that changed.
    ''' </summary>
    Private Sub childDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Description.DataChangedEvent, _CarPetrol.DataChangedEvent, _CarDiesel.DataChangedEvent, _LGVPetrol.DataChangedEvent, _LGVDiesel.DataChangedEvent, _OGV1.DataChangedEvent, _OGV2.DataChangedEvent, _PSV.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

#Region "Class Specific Code"

    ''' <summary>
    ''' Builds a new list on each call, so changing the returned collection does not affect this
    ''' node. It holds seven entries and leaves out Description. Its order differs from the
    ''' serialization order: CarDiesel comes before CarPetrol and LGVDiesel before LGVPetrol. After
    ''' Dispose every entry would be Nothing.
    ''' </summary>
    Public ReadOnly Property getVehicleTypes As ICollection(Of IEquationCoefficients)
        Get
            Dim vehicleTypes As New List(Of IEquationCoefficients)
            vehicleTypes.Add(CarDiesel)
            vehicleTypes.Add(CarPetrol)
            vehicleTypes.Add(LGVDiesel)
            vehicleTypes.Add(LGVPetrol)
            vehicleTypes.Add(OGV1)
            vehicleTypes.Add(OGV2)
            vehicleTypes.Add(PSV)

            Return vehicleTypes
        End Get
    End Property

#End Region

End Class
End Namespace
