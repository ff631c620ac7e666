' Holds one flare's result values under a PathSegmentResults and moves them between XML input,
' other records and text output. A record gets its six fields either from the parent schema's
' "Flare" child, with optional default values, or from another record's field schemas when it is
' cloned. Merge clones the record and then uses AddChild to pull the values across. WriteXml reads
' the values in from an XML node, and WriteText writes them out as a <Flare> element. Change
' events from every field are raised again by the record with the original sender.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

    ''' <summary>
    ''' Result record for a flare (short lane) under a PathSegmentResults. It has the same structure as
    ''' ResultsJourneyTimes, with a boolean presence flag and a component string in addition to the
    ''' numeric results.
    ''' </summary>
    Public Class ResultsFlare
        Implements IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFlare

        ''' <summary>
        ''' Set to Nothing by Dispose(True), so Parent and the interface Parent return Nothing after
        ''' disposal.
        ''' </summary>
        Private _parent As PathSegmentResults
        ''' <summary>
        ''' Fixed when the record is built: taken from the parent schema's "Flare" child, or shared
        ''' with the record being cloned.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Each WithEvents field appears in the Handles clause of OnChildDataChanged. A new field
        ''' must be added there and also to both main constructors, Dispose, AddChild, WriteXml and
        ''' WriteText, or it will be left out of events, copying or output.
        ''' </summary>
        Private WithEvents _FlarePresent As BoolDataItem
        Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
        Private WithEvents _DegreeOfSaturation As DoubleField
        Private WithEvents _MeanMaxQueue As ScalarNode
        Private WithEvents _CalculatedCapacity As FlowPcuNode
        Private WithEvents _PracticalReserveCapacity As DoubleField
        Private _isDisposed As Boolean

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As PathSegmentResults
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Gives the IHierarchyNode view the same parent as Parent, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

#Region "Properties"
        <CollectionItem(True, False)>
        Public ReadOnly Property FlarePresent As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlarePresent
            Get
                Return _FlarePresent
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FlareComponents As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlareComponents
            Get
                Return _FlareComponents
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedCapacity As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.CalculatedCapacity
            Get
                Return _CalculatedCapacity
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property
#End Region

        Public Sub New(parentIn As PathSegmentResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds each field by name against this record, so each field can find its own schema
        ''' under "Flare". When SetDefaults is False the fields keep only what their constructors
        ''' give them, until WriteXml or AddChild sets them.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults, SetDefaults As Boolean)
            _parent = parentIn
            ' parentIn must not be Nothing and its schema is indexed by "Flare"; a null parent
            ' fails here before any field exists.
            _schema = _parent.Schema.Children("Flare")
            _FlarePresent = New BoolDataItem(Me, "FlarePresent")
            _FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
            _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
            _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
            _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")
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
        ''' Reuses the source's schema objects rather than looking them up by name, and sets no
        ''' values and no defaults. Merge relies on calling AddChild right after this.
        ''' </summary>
        Public Sub New(parentIn As PathSegmentResults, itemToClone As ResultsFlare)
            _parent = parentIn
            _schema = itemToClone.Schema
            _FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
            _FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
            _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
            _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' After the first call the body is skipped, so disposing twice does not touch the fields
        ''' that were already set to Nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _isDisposed Then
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
                    _parent = Nothing
                End If
            End If
            ' Set outside both checks, so Dispose(False) also marks the record disposed, and a
            ' later Dispose(True) then releases nothing.
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Throws InvalidCastException unless newParent is a PathSegmentResults. The result is a new
        ''' record carrying this record's values, and this record itself is not moved or changed.
        ''' </summary>
        Public Function Merge(newParent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' A parent of any other type throws before a clone is made.
            Dim parentSection As PathSegmentResults = DirectCast(newParent, PathSegmentResults)
            Dim clone As New ResultsFlare(parentSection, Me)
            ' The clone's fields start without values, so AddChild with this record as source
            ' fills each one from its counterpart.
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Overwrites rather than adds: each of the six fields calls CopyFrom with the matching
        ''' field of source. Throws InvalidCastException if source is not a ResultsFlare.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As ResultsFlare = DirectCast(source, ResultsFlare)
            _FlarePresent.CopyFrom(other._FlarePresent)
            _FlareComponents.CopyFrom(other._FlareComponents)
            _DegreeOfSaturation.CopyFrom(other._DegreeOfSaturation)
            _MeanMaxQueue.CopyFrom(other._MeanMaxQueue)
            _CalculatedCapacity.CopyFrom(other._CalculatedCapacity)
            _PracticalReserveCapacity.CopyFrom(other._PracticalReserveCapacity)
        End Sub

        ''' <summary>
        ''' Reads values in from the child elements of node and writes nothing out. A missing child
        ''' leaves its field as it was; a node holding only &lt;DegreeOfSaturation&gt; changes that
        ''' field alone. The first two fields use ReadXml and the rest use LoadFromXml.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
            Dim presentNode As XmlNode = node.SelectSingleNode("FlarePresent")
            If presentNode IsNot Nothing Then
                _FlarePresent.ReadXml(presentNode)
            End If
            Dim componentsNode As XmlNode = node.SelectSingleNode("FlareComponents")
            If componentsNode IsNot Nothing Then
                _FlareComponents.ReadXml(componentsNode)
            End If
            Dim saturationNode As XmlNode = node.SelectSingleNode("DegreeOfSaturation")
            If saturationNode IsNot Nothing Then
                _DegreeOfSaturation.LoadFromXml(saturationNode)
            End If
            Dim queueNode As XmlNode = node.SelectSingleNode("MeanMaxQueue")
            If queueNode IsNot Nothing Then
                _MeanMaxQueue.LoadFromXml(queueNode)
            End If
            Dim capacityNode As XmlNode = node.SelectSingleNode("CalculatedCapacity")
            If capacityNode IsNot Nothing Then
                _CalculatedCapacity.LoadFromXml(capacityNode)
            End If
            Dim reserveNode As XmlNode = node.SelectSingleNode("PracticalReserveCapacity")
            If reserveNode IsNot Nothing Then
                _PracticalReserveCapacity.LoadFromXml(reserveNode)
            End If
        End Sub

        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted for this record, nothing is written at all, not
            ' even the <Flare> tags.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                ' The tags use WriteLine but the children use Write, so all six children come out
                ' on one line between them.
                writer.WriteLine("<Flare>")
                ' The three field kinds give their text through different calls: WriteXml here,
                ' GetXmlText for the components string and ToXmlValue for the numeric fields.
                Dim value As String = _FlarePresent.WriteXml()
                ' An empty value becomes a self-closing tag. A value text of 0.85 gives
                ' <FlarePresent>0.85</FlarePresent>, while "" gives <FlarePresent/>.
                If value = "" Then
                    writer.Write("<FlarePresent/>")
                Else
                    writer.Write("<FlarePresent>" & value & "</FlarePresent>")
                End If
                value = _FlareComponents.GetXmlText()
                If value = "" Then
                    writer.Write("<FlareComponents/>")
                Else
                    writer.Write("<FlareComponents>" & value & "</FlareComponents>")
                End If
                value = _DegreeOfSaturation.ToXmlValue()
                If value = "" Then
                    writer.Write("<DegreeOfSaturation/>")
                Else
                    writer.Write("<DegreeOfSaturation>" & value & "</DegreeOfSaturation>")
                End If
                value = _MeanMaxQueue.ToXmlValue()
                If value = "" Then
                    writer.Write("<MeanMaxQueue/>")
                Else
                    writer.Write("<MeanMaxQueue>" & value & "</MeanMaxQueue>")
                End If
                value = _CalculatedCapacity.ToXmlValue()
                If value = "" Then
                    writer.Write("<CalculatedCapacity/>")
                Else
                    writer.Write("<CalculatedCapacity>" & value & "</CalculatedCapacity>")
                End If
                value = _PracticalReserveCapacity.ToXmlValue()
                If value = "" Then
                    writer.Write("<PracticalReserveCapacity/>")
                Else
                    writer.Write("<PracticalReserveCapacity>" & value & "</PracticalReserveCapacity>")
                End If
                writer.WriteLine("</Flare>")
            End If
        End Sub

        ''' <summary>
        ''' The sender passed on is the field that changed, not this record, so listeners can tell
        ''' which value moved.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
    End Class

End Namespace
