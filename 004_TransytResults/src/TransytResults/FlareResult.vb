' Holds one set of flare results under a bus results parent: a present flag, component text,
' degree of saturation, mean max queue, calculated capacity and practical reserve capacity, each a
' child data item bound to this object. The constructors build those children either by schema
' element name or, when copying, from another instance's child schemas. Merge pairs the copy
' constructor with AddChild to give a full duplicate under a new parent. WriteXml pulls child
' values out of an XML node and WriteText emits them as a Flare element. Change events from every
' child are forwarded upward through one handler, and Dispose releases the children and the parent
' link.
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class FlareResult

    Implements IDisposable
    Implements IHierarchyNode
    Implements IModelObject
    Implements IResultsFlare

#Region "Parents"
    ''' <summary>
    ''' Set by every constructor and cleared only in Dispose; both parent properties read it.
    ''' </summary>
    Private _Parent As BusResults

    Public ReadOnly Property Parent As BusResults
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent through the hierarchy interface, typed as IModelObject, while the
    ''' public Parent keeps the concrete BusResults type.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
#End Region '...Parents

#Region "Schema"
    'Defines the schema of this item. 
    Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property
#End Region '...Schema

#Region "Attributes"

#End Region '...Attributes

#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so that SubDataChanged receives its DataChangedEvent; the same holds for
    ''' the other five value fields below.
    ''' </summary>
    Private WithEvents _FlarePresent As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property FlarePresent As BoolDataItem Implements IResultsFlare.FlarePresent
        Get
            Return _FlarePresent
        End Get
    End Property

    Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property FlareComponents As Framework.DataModel.Types.MetaString Implements IResultsFlare.FlareComponents
        Get
            Return _FlareComponents
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation As DoubleField Implements IResultsFlare.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue As ScalarNode Implements IResultsFlare.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity As FlowPcuNode Implements IResultsFlare.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements IResultsFlare.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property

#End Region '...Properties

#Region "Constructors"

    ''' <summary>
    ''' Convenience form that always initializes every child to its default value.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As BusResults, ByVal SetDefaults As Boolean)
        MyBase.new()
        _Parent = parentIn
        ' The schema is found by the child name "Flare" under the parent's schema, so parentIn
        ' must not be Nothing and must already carry a schema; each child below is then created by
        ' its own element name against this object.
        _Schema = _Parent.Schema.Children("Flare")

        _FlarePresent = New BoolDataItem(Me, "FlarePresent")
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

        ' When False, the children exist but keep whatever value their own constructors give them,
        ' which suits callers that load or copy values straight afterwards.
        If SetDefaults Then
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlarePresent)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlareComponents)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
        End If
    End Sub

    ''' <summary>
    ''' Copy constructor used by Merge: it reuses the schema objects of the source and its children
    ''' instead of looking them up by name, but copies no values and sets no defaults, so AddChild
    ''' must follow to bring the data across.
    ''' </summary>
    Public Sub New(ByVal parentIn As BusResults, ByVal itemToClone As FlareResult)
        MyBase.New()

        Me._Parent = parentIn
        Me._Schema = itemToClone.Schema

        _FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)

    End Sub

#End Region '...Constructors

#Region "IDisposable Support"

    Private disposedValue As Boolean '...To detect redundant calls


    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property


    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' A second call returns at once, so Dispose can safely be repeated without touching fields
        ' already set to Nothing.
        If disposedValue Then Exit Sub

        ' Only an explicit dispose releases the children; with disposing False just the flag below
        ' is set.
        If disposing Then
            _FlarePresent.Dispose()
            ' Clearing a WithEvents field also detaches SubDataChanged from the old child; after
            ' this point the property getters return Nothing.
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

        disposedValue = True
    End Sub


    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        ' Cleanup has already run, so the runtime is told it need not finalize this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Clone (IClonableTreeNode) "

    '****************************************************************************
    'IClonableTreeNode functions for all clonable and tree node classes 
    '****************************************************************************
    Public Function Merge(ByVal pParent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Builds the shell under the new parent first and then fills it from this instance, so the
        ' result shares schemas with this object but owns fresh child items. pParent must be a
        ' BusResults or the cast throws an InvalidCastException.
        Dim NewItem As New FlareResult(CType(pParent, BusResults), Me)
        'copy One item of XML data
        NewItem.AddChild(Me)
        Return NewItem
    End Function

    '****************************************************************************
    'AddChild() - Copy the data of another item
    '****************************************************************************
    Public Sub AddChild(ByVal clone As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The source must be a FlareResult, or an InvalidCastException is thrown here. Each value
        ' is copied into the existing child, so this object keeps its own children, schema and
        ' parent.
        Dim SourceCast As FlareResult = CType(clone, FlareResult)
        _FlarePresent.CopyFrom(SourceCast._FlarePresent)
        _FlareComponents.CopyFrom(SourceCast._FlareComponents)
        _DegreeOfSaturation.CopyFrom(SourceCast._DegreeOfSaturation)
        _MeanMaxQueue.CopyFrom(SourceCast._MeanMaxQueue)
        _CalculatedCapacity.CopyFrom(SourceCast._CalculatedCapacity)
        _PracticalReserveCapacity.CopyFrom(SourceCast._PracticalReserveCapacity)
    End Sub

#End Region '...Clone (IClonableTreeNode)

#Region "Read/Write XML"

    '****************************************************************************
    'WriteXml() - this loads in a class whose children store all the data
    '****************************************************************************
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml

        ' Despite the name, this reads: each child element is looked up by name directly under
        ' node, and a missing element leaves that child's current value untouched. For example, a
        ' node holding only DegreeOfSaturation updates that one value and keeps the other five.
        Dim SubNodeFlarePresent As Xml.XmlNode = node.SelectSingleNode("FlarePresent")
        If SubNodeFlarePresent IsNot Nothing Then
            ' The flag and text items load through ReadXml, while the numeric items below use
            ' LoadFromXml.
            Call _FlarePresent.ReadXml(SubNodeFlarePresent)
        End If

        Dim SubNodeFlareComponents As Xml.XmlNode = node.SelectSingleNode("FlareComponents")
        If SubNodeFlareComponents IsNot Nothing Then
            Call _FlareComponents.ReadXml(SubNodeFlareComponents)
        End If

        Dim SubNodeDegreeOfSaturation As Xml.XmlNode = node.SelectSingleNode("DegreeOfSaturation")
        If SubNodeDegreeOfSaturation IsNot Nothing Then
            Call _DegreeOfSaturation.LoadFromXml(SubNodeDegreeOfSaturation)
        End If

        Dim SubNodeMeanMaxQueue As Xml.XmlNode = node.SelectSingleNode("MeanMaxQueue")
        If SubNodeMeanMaxQueue IsNot Nothing Then
            Call _MeanMaxQueue.LoadFromXml(SubNodeMeanMaxQueue)
        End If

        Dim SubNodeCalculatedCapacity As Xml.XmlNode = node.SelectSingleNode("CalculatedCapacity")
        If SubNodeCalculatedCapacity IsNot Nothing Then
            Call _CalculatedCapacity.LoadFromXml(SubNodeCalculatedCapacity)
        End If

        Dim SubNodePracticalReserveCapacity As Xml.XmlNode = node.SelectSingleNode("PracticalReserveCapacity")
        If SubNodePracticalReserveCapacity IsNot Nothing Then
            Call _PracticalReserveCapacity.LoadFromXml(SubNodePracticalReserveCapacity)
        End If

    End Sub

    '****************************************************************************
    'WriteText() - writes this item and its children as XML
    '****************************************************************************
    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
        Dim xmlString As String

        ' If the schema is not permitted for this object, nothing at all is written, not even the
        ' Flare element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            ' The opening and closing tags end with a line break but the children are written with
            ' Write, so all six child elements land on one line.
            streamWriter.WriteLine("<Flare>")

            xmlString = _FlarePresent.WriteXml()
            ' A value that renders as empty text becomes a self-closing element, so a written
            ' Flare always holds all six children in this fixed order, e.g. <FlarePresent/> for an
            ' empty flag.
            If xmlString = "" Then
                streamWriter.Write("<FlarePresent/>")
            Else
                streamWriter.Write("<FlarePresent>" + xmlString + "</FlarePresent>")
            End If

            xmlString = _FlareComponents.GetXmlText()
            If xmlString = "" Then
                streamWriter.Write("<FlareComponents/>")
            Else
                streamWriter.Write("<FlareComponents>" + xmlString + "</FlareComponents>")
            End If

            xmlString = _DegreeOfSaturation.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" + xmlString + "</DegreeOfSaturation>")
            End If

            xmlString = _MeanMaxQueue.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" + xmlString + "</MeanMaxQueue>")
            End If

            xmlString = _CalculatedCapacity.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<CalculatedCapacity/>")
            Else
                streamWriter.Write("<CalculatedCapacity>" + xmlString + "</CalculatedCapacity>")
            End If

            xmlString = _PracticalReserveCapacity.ToXmlValue()
            If xmlString = "" Then
                streamWriter.Write("<PracticalReserveCapacity/>")
            Else
                streamWriter.Write("<PracticalReserveCapacity>" + xmlString + "</PracticalReserveCapacity>")
            End If

            streamWriter.WriteLine("</Flare>")
        End If

    End Sub

#End Region

#Region "Event Handling"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' One handler serves all six children and passes the original sender on unchanged, so
    ''' listeners above can tell which value changed.
    ''' </summary>
    Private Sub SubDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

#End Region

End Class '...Node
End Namespace
