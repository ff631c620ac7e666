' Holds one link's flare results (a presence flag, a components string, degree of saturation, mean
' max queue, calculated capacity and practical reserve capacity) as six child data nodes owned by
' a LinkResults parent. A fresh instance looks up its schema under the parent's "Flare" entry,
' builds each node by field name and can initialise their values. Merge instead builds nodes that
' share another instance's schemas and then copies that instance's values in through AddChild.
' WriteXml fills the nodes from named XML child elements, and WriteText emits them inside a Flare
' element when the schema is permitted. Change events from every node are re-raised as this
' object's DataChangedEvent, and Dispose releases the nodes and drops the parent link.
Imports TRANSYTDataModel.TRANSYTData
Imports System.IO
Imports Core
Imports TransytResults
Imports SchemaModel
Imports DataTypes
Imports Utilities
Namespace TransytResults
Public Class LinkFlareResults
    Implements IDisposable
    Implements IModelObject
    Implements IResultsFlare

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by each constructor and cleared in Dispose; both Parent and the interface-only Parent0
    ''' read it, so after disposal they return Nothing.
    ''' </summary>
    Private _Parent As LinkResults
    Public ReadOnly Property Parent() As LinkResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Private explicit implementation: the parent is reachable as an IModelObject only through the
    ''' IHierarchyNode interface.
    ''' </summary>
    Private ReadOnly Property Parent0() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Fixed at construction, either resolved from the parent's schema or taken from the clone
    ''' source; WriteText passes it to the permission check.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IResultsFlare.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on OnChildDataChanged subscribe to this node, and setting
    ''' the field to Nothing in Dispose drops that subscription.
    ''' </summary>
    Private WithEvents _FlarePresent As BoolDataItem

    <CollectionItem(True, False)> _
    Public ReadOnly Property FlarePresent() As BoolDataItem Implements IResultsFlare.FlarePresent
        Get
            Return _FlarePresent
        End Get
    End Property

    Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements IResultsFlare.FlareComponents
        Get
            Return _FlareComponents
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlare.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As ScalarNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsFlare.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlare.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlare.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property

    Public Sub New(ByVal parentIn As LinkResults)
        ' Defaults are always applied through this overload.
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As LinkResults, ByVal SetDefaults As Boolean)
        _Parent = parentIn

        ' The parent must already have a Schema containing a "Flare" child; DirectCast throws
        ' InvalidCastException if that entry is not a SchemaElement.
        _Schema = DirectCast(_Parent.Schema.Children.Item("Flare"), SchemaElement)

        _FlarePresent = New BoolDataItem(Me, "FlarePresent")
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
        ' When False, the six nodes are created but InitializeFieldValue is not called on them, so
        ' their values are left for a later WriteXml or CopyFrom to set.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlarePresent)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlareComponents)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
        End If
    End Sub

    ''' <summary>
    ''' Builds nodes that share each schema of itemToClone but takes none of its values; Merge
    ''' copies those afterwards. itemToClone must not be disposed, because its node fields are read
    ''' here.
    ''' </summary>
    Public Sub New(ByVal parentIn As LinkResults, ByVal itemToClone As LinkFlareResults)
        _Parent = parentIn

        _Schema = itemToClone.Schema

        _FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The body runs once; a repeat call finds disposedValue True and does nothing. With disposing
    ''' False nothing is released, but the object is still marked disposed. Afterwards the node
    ''' fields are Nothing, so AddChild, WriteXml and WriteText would throw NullReferenceException.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _FlarePresent.Dispose()
                _FlarePresent = Nothing
                _FlareComponents.Dispose()
                _FlareComponents = Nothing
                _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing
                _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing
                _CalculatedCapacity.Dispose()
                _CalculatedCapacity = Nothing
                _PracticalReserveCapacity.Dispose()
                _PracticalReserveCapacity = Nothing

                _Parent = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' cloneParent must be a LinkResults or DirectCast throws. The clone constructor creates the
    ''' nodes first, and only then does AddChild on the new object copy this object's values into
    ''' them; the reverse order would call CopyFrom on nodes that do not exist yet. This object
    ''' itself is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal cloneParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim cloneParent0 As LinkResults = DirectCast(cloneParent, LinkResults)
        Dim retVal As New LinkFlareResults(cloneParent0, Me)
        DirectCast(retVal, IHierarchyNode).AddChild(Me)
        Return retVal
    End Function

    ''' <summary>
    ''' Copies each field's value from another LinkFlareResults and does not attach any node. Passing
    ''' any other type throws.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source As LinkFlareResults = DirectCast(itemToCopy, LinkFlareResults)
        _FlarePresent.CopyFrom(source._FlarePresent)
        _FlareComponents.CopyFrom(source._FlareComponents)
        _DegreeOfSaturation.CopyFrom(source._DegreeOfSaturation)
        _MeanMaxQueue.CopyFrom(source._MeanMaxQueue)
        _CalculatedCapacity.CopyFrom(source._CalculatedCapacity)
        _PracticalReserveCapacity.CopyFrom(source._PracticalReserveCapacity)

    End Sub

    ''' <summary>
    ''' Loads values rather than writing them. Each field reads the direct child element of
    ''' parentNode that carries its own name, so parentNode should be the Flare element itself. A
    ''' missing element leaves that field unchanged; a node with only &lt;DegreeOfSaturation&gt;
    ''' updates that one field.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
        Dim thisNode As System.Xml.XmlNode
        thisNode = parentNode.SelectSingleNode("FlarePresent")
        If Not (thisNode Is Nothing) Then
            ' The boolean and string nodes load through ReadXml, and the four numeric nodes
            ' through LoadFromXml.
            _FlarePresent.ReadXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("FlareComponents")
        If Not (thisNode Is Nothing) Then
            _FlareComponents.ReadXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("DegreeOfSaturation")
        If Not (thisNode Is Nothing) Then
            _DegreeOfSaturation.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("MeanMaxQueue")
        If Not (thisNode Is Nothing) Then
            _MeanMaxQueue.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("CalculatedCapacity")
        If Not (thisNode Is Nothing) Then
            _CalculatedCapacity.LoadFromXml(thisNode)
        End If
        thisNode = parentNode.SelectSingleNode("PracticalReserveCapacity")
        If Not (thisNode Is Nothing) Then
            _PracticalReserveCapacity.LoadFromXml(thisNode)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
        ' When the check rejects this schema, nothing is written, not even an empty Flare element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            writer.WriteLine("<Flare>")
            ' An empty value becomes a self-closing tag, so "0.92" gives
            ' <DegreeOfSaturation>0.92</DegreeOfSaturation> and "" gives <DegreeOfSaturation/>.
            ' Field elements are written with no line breaks between the Flare opening and closing
            ' lines, and their names match those WriteXml looks up.
            Dim Content As String = _FlarePresent.WriteXml()
            If Content = "" Then
                writer.Write("<FlarePresent/>")
            Else
                writer.Write("<FlarePresent>" & Content & "</FlarePresent>")
            End If
            Content = _FlareComponents.GetXmlText()
            If Content = "" Then
                writer.Write("<FlareComponents/>")
            Else
                writer.Write("<FlareComponents>" & Content & "</FlareComponents>")
            End If
            Content = _DegreeOfSaturation.ToXmlValue()
            If Content = "" Then
                writer.Write("<DegreeOfSaturation/>")
            Else
                writer.Write("<DegreeOfSaturation>" & Content & "</DegreeOfSaturation>")
            End If
            Content = _MeanMaxQueue.ToXmlValue()
            If Content = "" Then
                writer.Write("<MeanMaxQueue/>")
            Else
                writer.Write("<MeanMaxQueue>" & Content & "</MeanMaxQueue>")
            End If
            Content = _CalculatedCapacity.ToXmlValue()
            If Content = "" Then
                writer.Write("<CalculatedCapacity/>")
            Else
                writer.Write("<CalculatedCapacity>" & Content & "</CalculatedCapacity>")
            End If
            Content = _PracticalReserveCapacity.ToXmlValue()
            If Content = "" Then
                writer.Write("<PracticalReserveCapacity/>")
            Else
                writer.Write("<PracticalReserveCapacity>" & Content & "</PracticalReserveCapacity>")
            End If
            writer.WriteLine("</Flare>")
        End If
    End Sub

    ''' <summary>
    ''' Passes on the original sender and args, so listeners on this object can tell which node
    ''' changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
