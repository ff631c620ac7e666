' Holds the flare results block of a results collection: a flag, a component string and four
' numeric nodes, each built against a schema found under the parent's "Flare" schema child.
' Construction, Merge, AddChild, Dispose and event forwarding follow one pattern: create the
' nodes, optionally initialize them, copy values field by field, and release them on disposal. The
' flag and the string use a different node API from the numeric fields. Loading and output
' therefore call ReadXml, WriteXml or GetXmlText for those two and LoadFromXml or ToXmlValue for
' the rest. WriteText emits a <Flare> element only when PermittedTrafficChecker accepts the
' schema.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Xml
Imports System.IO

Namespace TransytResults
Public Class FlareResults
    Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFlare

    ''' <summary>
    ''' Raised by DataChangeEventHandler for a change in any of the six child nodes, carrying that
    ''' node as sender.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Typed as the CollectionResults class from the TRANSYTData namespace; it is assigned by the
    ''' constructors and set to Nothing by Dispose.
    ''' </summary>
    Private _Parent As TRANSYTDataModel.TRANSYTData.CollectionResults

    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.CollectionResults
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' Private implementation of the interface Parent, so callers using IHierarchyNode see the same
    ''' parent object as the public Parent property.
    ''' </summary>
    Private ReadOnly Property Parent1() As Core.IModelObject _
    Implements Core.IHierarchyNode.Parent
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' Chosen once in a constructor and never reassigned; it is both the Schema this node reports
    ''' and the schema checked before text output.
    ''' </summary>
    Private ReadOnly StaticSchema As SchemaModel.SchemaElement

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me.StaticSchema
        End Get
    End Property

    ''' <summary>
    ''' A BoolDataItem is loaded with ReadXml and rendered with its WriteXml function, unlike the
    ''' numeric nodes below.
    ''' </summary>
    Private WithEvents _FlarePresent As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property FlarePresent() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlarePresent
        Get
            Return Me._FlarePresent
        End Get
    End Property

    ''' <summary>
    ''' Loaded with ReadXml and rendered with GetXmlText; it is the only node here whose type comes
    ''' from Framework.DataModel.Types.
    ''' </summary>
    Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlareComponents
        Get
            Return Me._FlareComponents
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.DegreeOfSaturation
        Get
            Return Me._DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.MeanMaxQueue
        Get
            Return Me._MeanMaxQueue
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.CalculatedCapacity
        Get
            Return Me._CalculatedCapacity
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.PracticalReserveCapacity
        Get
            Return Me._PracticalReserveCapacity
        End Get
    End Property

    ''' <summary>
    ''' Delegates to the main constructor with SetDefaults True, so each field gets its initialized
    ''' default.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.CollectionResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.CollectionResults, ByVal SetDefaults As Boolean)

        Me._Parent = parentIn
        ' Requires parentIn to have a Schema with a child named "Flare".
        Me.StaticSchema = Me._Parent.Schema.Children.Item("Flare")

        ' The element names given here are the same strings WriteXml searches for and WriteText
        ' writes as tags.
        Me._FlarePresent = New DataTypes.BoolDataItem(Me, "FlarePresent")
        Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
        Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
        Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
        Me._CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
        Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")

        ' With False, InitializeFieldValue is skipped and each node keeps whatever state its
        ' constructor gave it.
        If SetDefaults Then
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlarePresent)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlareComponents)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedCapacity)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
        End If

    End Sub

    ''' <summary>
    ''' Creates empty nodes that reuse itemToClone's schemas rather than looking anything up under
    ''' parentIn; no values are copied here, which is why Merge calls AddChild next.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.CollectionResults, ByVal itemToClone As FlareResults)

        Me._Parent = parentIn
        Me.StaticSchema = itemToClone.Schema

        ' Each node takes the source node's schema, so the copy matches itemToClone field for
        ' field.
        Me._FlarePresent = New DataTypes.BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
        Me._DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        Me._MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        Me._CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        Me._PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)

    End Sub

#Region " IDisposable Support "
    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean _
    Implements Core.IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Guarded by the flag, so a second Dispose does not call Dispose on nodes that are already
        ' Nothing.
        If Not Me._IsDisposed Then
            If disposing Then

                Me._FlarePresent.Dispose()
                Me._FlarePresent = Nothing
                Me._FlareComponents.Dispose()
                Me._FlareComponents = Nothing
                Me._DegreeOfSaturation.Dispose()
                Me._DegreeOfSaturation = Nothing
                Me._MeanMaxQueue.Dispose()
                Me._MeanMaxQueue = Nothing
                Me._CalculatedCapacity.Dispose()
                Me._CalculatedCapacity = Nothing
                Me._PracticalReserveCapacity.Dispose()
                Me._PracticalReserveCapacity = Nothing

                ' After this, Parent and the interface Parent both return Nothing.
                Me._Parent = Nothing

            End If
        End If
        ' Recorded even when disposing is False, which stops a later Dispose(True) from releasing
        ' the nodes.
        Me._IsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Returns a new FlareResults under the given parent holding the same values as this one:
    ''' schemas come from the clone constructor and values from AddChild. A parent that is not a
    ''' CollectionResults makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim CastParent As TRANSYTDataModel.TRANSYTData.CollectionResults = DirectCast(parent, TRANSYTDataModel.TRANSYTData.CollectionResults)
        Dim NewItem As New FlareResults(CastParent, Me)
        NewItem.AddChild(Me)
        Return NewItem
    End Function

    ''' <summary>
    ''' Copies rather than adds: each of the six nodes takes its value from the matching node of
    ''' another FlareResults, and any other node type makes DirectCast throw InvalidCastException.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        Dim CastItemToCopy As FlareResults = DirectCast(itemToCopy, FlareResults)

        Me._FlarePresent.CopyFrom(CastItemToCopy._FlarePresent)
        Me._FlareComponents.CopyFrom(CastItemToCopy._FlareComponents)
        Me._DegreeOfSaturation.CopyFrom(CastItemToCopy._DegreeOfSaturation)
        Me._MeanMaxQueue.CopyFrom(CastItemToCopy._MeanMaxQueue)
        Me._CalculatedCapacity.CopyFrom(CastItemToCopy._CalculatedCapacity)
        Me._PracticalReserveCapacity.CopyFrom(CastItemToCopy._PracticalReserveCapacity)

    End Sub

    ''' <summary>
    ''' Loads this object from xmlNode: each field reads the direct child element named after it,
    ''' and fields with no such element keep their current values. The first two fields use ReadXml
    ''' and the other four use LoadFromXml.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml

        Dim xmlSubNode As XmlNode

        xmlSubNode = xmlNode.SelectSingleNode("FlarePresent")
        If Not xmlSubNode Is Nothing Then Me._FlarePresent.ReadXml(xmlSubNode)
        xmlSubNode = xmlNode.SelectSingleNode("FlareComponents")
        If Not xmlSubNode Is Nothing Then Me._FlareComponents.ReadXml(xmlSubNode)
        xmlSubNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
        If Not xmlSubNode Is Nothing Then Me._DegreeOfSaturation.LoadFromXml(xmlSubNode)
        xmlSubNode = xmlNode.SelectSingleNode("MeanMaxQueue")
        If Not xmlSubNode Is Nothing Then Me._MeanMaxQueue.LoadFromXml(xmlSubNode)
        xmlSubNode = xmlNode.SelectSingleNode("CalculatedCapacity")
        If Not xmlSubNode Is Nothing Then Me._CalculatedCapacity.LoadFromXml(xmlSubNode)
        xmlSubNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
        If Not xmlSubNode Is Nothing Then Me._PracticalReserveCapacity.LoadFromXml(xmlSubNode)

    End Sub

    ''' <summary>
    ''' Writes nothing at all when PermittedTrafficChecker does not permit this schema for this
    ''' object.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        If Not (PermittedTrafficChecker.IsSchemaPermitted(Me, StaticSchema)) Then
            Return
        End If

        Dim strValue As String

        ' The opening tag ends its own line, while the six field elements and the closing tag are
        ' written on one line. For example, a FlarePresent text of "true" followed by an empty
        ' FlareComponents gives "<FlarePresent>true</FlarePresent><FlareComponents/>" at the start
        ' of that line.
        streamWriter.WriteLine("<Flare>")

        strValue = Me._FlarePresent.WriteXml()
        ' An empty string yields a self-closing element, so every field tag is written even when
        ' the field has no value.
        If strValue = "" Then
            streamWriter.Write("<FlarePresent/>")
        Else
            streamWriter.Write("<FlarePresent>" & strValue & "</FlarePresent>")
        End If

        strValue = Me._FlareComponents.GetXmlText()
        If strValue = "" Then
            streamWriter.Write("<FlareComponents/>")
        Else
            streamWriter.Write("<FlareComponents>" & strValue & "</FlareComponents>")
        End If

        strValue = Me._DegreeOfSaturation.ToXmlValue()
        If strValue = "" Then
            streamWriter.Write("<DegreeOfSaturation/>")
        Else
            streamWriter.Write("<DegreeOfSaturation>" & strValue & "</DegreeOfSaturation>")
        End If

        strValue = Me._MeanMaxQueue.ToXmlValue()
        If strValue = "" Then
            streamWriter.Write("<MeanMaxQueue/>")
        Else
            streamWriter.Write("<MeanMaxQueue>" & strValue & "</MeanMaxQueue>")
        End If

        strValue = Me._CalculatedCapacity.ToXmlValue()
        If strValue = "" Then
            streamWriter.Write("<CalculatedCapacity/>")
        Else
            streamWriter.Write("<CalculatedCapacity>" & strValue & "</CalculatedCapacity>")
        End If

        strValue = Me._PracticalReserveCapacity.ToXmlValue()
        If strValue = "" Then
            streamWriter.Write("<PracticalReserveCapacity/>")
        Else
            streamWriter.Write("<PracticalReserveCapacity>" & strValue & "</PracticalReserveCapacity>")
        End If

        streamWriter.WriteLine("</Flare>")

    End Sub

    ''' <summary>
    ''' Shared by all six WithEvents nodes; re-raising with the node as sender lets a listener on
    ''' this object tell which field changed.
    ''' </summary>
    Private Sub DataChangeEventHandler(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _
     _FlarePresent.DataChangedEvent, _
     _FlareComponents.DataChangedEvent, _
     _DegreeOfSaturation.DataChangedEvent, _
     _MeanMaxQueue.DataChangedEvent, _
     _CalculatedCapacity.DataChangedEvent, _
     _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub

End Class
End Namespace
