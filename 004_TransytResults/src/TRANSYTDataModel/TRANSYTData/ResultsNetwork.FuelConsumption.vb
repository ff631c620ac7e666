' Holds one parent CollectionResults' fuel consumption and fuel economy results as eight child
' nodes under the parent schema's "FuelConsumption" element: four ExtraNode values for consumption
' and four PlainNode values for economy. Construction creates the eight nodes and can initialise
' them, and a copy is made by Merge, which builds an empty twin and then fills it through
' AddChild. WriteXml reads values from an XML node into the children. WriteText writes them out as
' an XML fragment when the schema is permitted. Change events from every child are passed up
' through one DataChangedEvent, and Dispose tears the children down and drops the parent link.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

    ''' <summary>
    ''' The eight child nodes are created together in each constructor and live until Dispose, so
    ''' every member that touches them assumes none of them is Nothing.
    ''' </summary>
    Public Class CollectionResultsFuelConsumption
        Implements IDisposable, IModelObject, IResultsFuelConsumption

#Region " Parents"

        ''' <summary>
        ''' Set once in the constructor and cleared to Nothing only by Dispose(True), so it reads
        ''' Nothing after disposal.
        ''' </summary>
        Public ReadOnly Property Parent As CollectionResults
            Get
                Return _ParentCollectionResults
            End Get
        End Property
        Private _ParentCollectionResults As CollectionResults

        ''' <summary>
        ''' Hands the hierarchy interface the same parent object that Parent returns, typed as
        ''' IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _ParentCollectionResults
            End Get
        End Property

#End Region ' Parents

#Region " Schema "

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property
        ''' <summary>
        ''' Assigned only in a constructor, either looked up under the parent's schema or shared
        ''' with the item being cloned; WriteText passes it to the permission check.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

#End Region ' Schema 

#Region " Child Properties"

#Region " FuelConsumptionCruise"

        ''' <summary>
        ''' The other seven child properties follow this pattern: a read-only getter over a
        ''' WithEvents field, with the same attribute arguments on each.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionCruise As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionCruise
            Get
                Return _FuelConsumptionCruise
            End Get
        End Property
        ''' <summary>
        ''' Declared WithEvents so the Handles clause on IResultFitness_DataChanged subscribes to
        ''' it, and setting the field to Nothing in Dispose unhooks that handler.
        ''' </summary>
        Private WithEvents _FuelConsumptionCruise As ExtraNode

#End Region ' FuelConsumptionCruise

#Region " FuelConsumptionDelay"

        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionDelay As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionDelay
            Get
                Return _FuelConsumptionDelay
            End Get
        End Property
        Private WithEvents _FuelConsumptionDelay As ExtraNode

#End Region ' FuelConsumptionDelay

#Region " FuelConsumptionStops"

        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionStops As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionStops
            Get
                Return _FuelConsumptionStops
            End Get
        End Property
        Private WithEvents _FuelConsumptionStops As ExtraNode

#End Region ' FuelConsumptionStops

#Region " FuelConsumptionTotal"

        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionTotal As ExtraNode Implements IResultsFuelConsumption.FuelConsumptionTotal
            Get
                Return _FuelConsumptionTotal
            End Get
        End Property
        Private WithEvents _FuelConsumptionTotal As ExtraNode

#End Region ' FuelConsumptionTotal

#Region " FuelEconomyCruise"

        ''' <summary>
        ''' The economy values use PlainNode where the consumption values use ExtraNode; the
        ''' creation, copy, load and write steps are otherwise the same for both kinds.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyCruise As PlainNode Implements IResultsFuelConsumption.FuelEconomyCruise
            Get
                Return _FuelEconomyCruise
            End Get
        End Property
        Private WithEvents _FuelEconomyCruise As PlainNode

#End Region ' FuelEconomyCruise

#Region " FuelEconomyDelay"

        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyDelay As PlainNode Implements IResultsFuelConsumption.FuelEconomyDelay
            Get
                Return _FuelEconomyDelay
            End Get
        End Property
        Private WithEvents _FuelEconomyDelay As PlainNode

#End Region ' FuelEconomyDelay

#Region " FuelEconomyStops"

        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyStops As PlainNode Implements IResultsFuelConsumption.FuelEconomyStops
            Get
                Return _FuelEconomyStops
            End Get
        End Property
        Private WithEvents _FuelEconomyStops As PlainNode

#End Region ' FuelEconomyStops

#Region " FuelEconomyTotal"

        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyTotal As PlainNode Implements IResultsFuelConsumption.FuelEconomyTotal
            Get
                Return _FuelEconomyTotal
            End Get
        End Property
        Private WithEvents _FuelEconomyTotal As PlainNode

#End Region ' FuelEconomyTotal


#End Region ' Child Properties

#Region " Construction and Destruction"

        ''' <summary>
        ''' Convenience form that always initialises the child values, the same as passing
        ''' SetDefaults = True.
        ''' </summary>
        Public Sub New( _
            ByVal parentIn As CollectionResults _
            )
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Pass SetDefaults = False to skip the InitializeFieldValue calls when the values will be
        ''' filled straight away, for example from XML.
        ''' </summary>
        Public Sub New( _
            ByVal parentIn As CollectionResults, _
            ByVal SetDefaults As Boolean _
            )

            MyBase.New()

            _ParentCollectionResults = parentIn

            ' parentIn must not be Nothing and its schema must have a "FuelConsumption" child,
            ' since this line reads both before any child exists.
            _Schema = _ParentCollectionResults.Schema.Children("FuelConsumption")

            ' Each child gets this object as owner plus its own element name; the same names are
            ' used as XML tags in WriteXml and WriteText, so a rename has to be made in all three
            ' places.
            _FuelConsumptionCruise = New ExtraNode(Me, "FuelConsumptionCruise")
            _FuelConsumptionDelay = New ExtraNode(Me, "FuelConsumptionDelay")
            _FuelConsumptionStops = New ExtraNode(Me, "FuelConsumptionStops")
            _FuelConsumptionTotal = New ExtraNode(Me, "FuelConsumptionTotal")
            _FuelEconomyCruise = New PlainNode(Me, "FuelEconomyCruise")
            _FuelEconomyDelay = New PlainNode(Me, "FuelEconomyDelay")
            _FuelEconomyStops = New PlainNode(Me, "FuelEconomyStops")
            _FuelEconomyTotal = New PlainNode(Me, "FuelEconomyTotal")

            ' When SetDefaults is False the children keep whatever state their constructors gave
            ' them.
            If SetDefaults = True Then

                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)

            End If

        End Sub

        ''' <summary>
        ''' Builds an empty twin that reuses the schema objects of itemToClone and its children
        ''' instead of looking them up under parentIn; no values are copied here, and Merge calls
        ''' AddChild for that.
        ''' </summary>
        Public Sub New( _
            ByVal parentIn As CollectionResults, _
            ByVal itemToClone As CollectionResultsFuelConsumption _
            )

            MyBase.New()

            _ParentCollectionResults = parentIn
            _Schema = itemToClone.Schema

            ' Passes the schema element rather than a name, so the twin's children describe the
            ' same fields as the source's.
            _FuelConsumptionCruise = New ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
            _FuelConsumptionDelay = New ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
            _FuelConsumptionStops = New ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
            _FuelConsumptionTotal = New ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
            _FuelEconomyCruise = New PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
            _FuelEconomyDelay = New PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
            _FuelEconomyStops = New PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
            _FuelEconomyTotal = New PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)

        End Sub

        ''' <summary>
        ''' Becomes True after any call to Dispose(Boolean), including Dispose(False), which leaves
        ''' the children undisposed.
        ''' </summary>
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Runs its teardown only on the first call with disposing True; a second call finds
        ''' _IsDisposed set and does nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)

            If Not _IsDisposed Then

                If disposing Then

                    ' Dispose the child items and release the references.

                    _FuelConsumptionCruise.Dispose()
                    ' Each child is disposed before its field is set to Nothing, and clearing the
                    ' WithEvents field also removes this object's event handler from it.
                    _FuelConsumptionCruise = Nothing

                    _FuelConsumptionDelay.Dispose()
                    _FuelConsumptionDelay = Nothing

                    _FuelConsumptionStops.Dispose()
                    _FuelConsumptionStops = Nothing

                    _FuelConsumptionTotal.Dispose()
                    _FuelConsumptionTotal = Nothing

                    _FuelEconomyCruise.Dispose()
                    _FuelEconomyCruise = Nothing

                    _FuelEconomyDelay.Dispose()
                    _FuelEconomyDelay = Nothing

                    _FuelEconomyStops.Dispose()
                    _FuelEconomyStops = Nothing

                    _FuelEconomyTotal.Dispose()
                    _FuelEconomyTotal = Nothing

                    ' parents
                    _ParentCollectionResults = Nothing

                End If

                ' Note that this is not thread safe.
            End If

            ' Sits outside the If, so the flag is set whether or not disposing was True.
            _IsDisposed = True

        End Sub

        ''' <summary>
        ''' The public entry point, which always takes the disposing path.
        ''' </summary>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  
            ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the garbage collector not to run a finalizer for this object because cleanup
            ' has already happened.
            GC.SuppressFinalize(Me)
        End Sub

#End Region ' Construction and Destruction

#Region " Clone "

        ''' <summary>
        ''' Returns a new copy of this object attached to the given parent; this object is left
        ''' unchanged.
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' CType throws InvalidCastException if parent is not a CollectionResults.
            Dim parentResults As CollectionResults = CType(parent, CollectionResults)
            ' Creates the twin with this object's schemas but with no values yet.
            Dim clonedItem As CollectionResultsFuelConsumption = New CollectionResultsFuelConsumption(parentResults, Me)
            ' Fills the twin by copying each child value from this object.
            clonedItem.AddChild(Me)
            Return clonedItem
        End Function

#End Region ' Clone

#Region " ICopyable"

        ''' <summary>
        ''' Copies the eight child values from itemToCopy into this object's matching children, one
        ''' CopyFrom per field.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

            ' itemToCopy must be a CollectionResultsFuelConsumption, or CType throws
            ' InvalidCastException.
            Dim copyFrom As CollectionResultsFuelConsumption = CType(itemToCopy, CollectionResultsFuelConsumption)

            ' Neither object may have been disposed, because Dispose sets these fields to Nothing
            ' and each call would then throw NullReferenceException.
            _FuelConsumptionCruise.CopyFrom(copyFrom._FuelConsumptionCruise)
            _FuelConsumptionDelay.CopyFrom(copyFrom._FuelConsumptionDelay)
            _FuelConsumptionStops.CopyFrom(copyFrom._FuelConsumptionStops)
            _FuelConsumptionTotal.CopyFrom(copyFrom._FuelConsumptionTotal)
            _FuelEconomyCruise.CopyFrom(copyFrom._FuelEconomyCruise)
            _FuelEconomyDelay.CopyFrom(copyFrom._FuelEconomyDelay)
            _FuelEconomyStops.CopyFrom(copyFrom._FuelEconomyStops)
            _FuelEconomyTotal.CopyFrom(copyFrom._FuelEconomyTotal)

        End Sub

#End Region ' ICopyable

#Region " Xml "

        ''' <summary>
        ''' Loads values from the given node's child elements into the matching nodes, one element
        ''' per field.
        ''' </summary>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml

            Dim childXmlNode As XmlNode

            ' SelectSingleNode with a bare name matches only direct child elements of node, and
            ' the first match is used when there are several.
            childXmlNode = node.SelectSingleNode("FuelConsumptionCruise")
            ' When an element is missing its child is not touched and keeps its current value, so
            ' a partial node updates only the fields it contains.
            If Not childXmlNode Is Nothing Then
                _FuelConsumptionCruise.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelConsumptionDelay")
            If Not childXmlNode Is Nothing Then
                _FuelConsumptionDelay.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelConsumptionStops")
            If Not childXmlNode Is Nothing Then
                _FuelConsumptionStops.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelConsumptionTotal")
            If Not childXmlNode Is Nothing Then
                _FuelConsumptionTotal.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelEconomyCruise")
            If Not childXmlNode Is Nothing Then
                _FuelEconomyCruise.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelEconomyDelay")
            If Not childXmlNode Is Nothing Then
                _FuelEconomyDelay.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelEconomyStops")
            If Not childXmlNode Is Nothing Then
                _FuelEconomyStops.LoadFromXml(childXmlNode)
            End If

            childXmlNode = node.SelectSingleNode("FuelEconomyTotal")
            If Not childXmlNode Is Nothing Then
                _FuelEconomyTotal.LoadFromXml(childXmlNode)
            End If


        End Sub

        ''' <summary>
        ''' Writes a FuelConsumption element holding all eight children, but only when the
        ''' permission check passes; otherwise nothing is written.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

                ' The opening and closing tags end with a line break, while the eight child
                ' elements are written together on one line between them.
                streamWriter.WriteLine("<FuelConsumption>")

                Dim xmlOfChild As String

                ' The child's text is written as returned, with no escaping at this level.
                xmlOfChild = _FuelConsumptionCruise.ToXmlValue()
                ' An empty value is written as a self-closing tag, so an empty Cruise value gives
                ' "<FuelConsumptionCruise/>" and a value of "12.5" gives
                ' "<FuelConsumptionCruise>12.5</FuelConsumptionCruise>".
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelConsumptionCruise/>")
                Else
                    streamWriter.Write("<FuelConsumptionCruise>" & xmlOfChild & "</FuelConsumptionCruise>")
                End If

                xmlOfChild = _FuelConsumptionDelay.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelConsumptionDelay/>")
                Else
                    streamWriter.Write("<FuelConsumptionDelay>" & xmlOfChild & "</FuelConsumptionDelay>")
                End If

                xmlOfChild = _FuelConsumptionStops.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelConsumptionStops/>")
                Else
                    streamWriter.Write("<FuelConsumptionStops>" & xmlOfChild & "</FuelConsumptionStops>")
                End If

                xmlOfChild = _FuelConsumptionTotal.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelConsumptionTotal/>")
                Else
                    streamWriter.Write("<FuelConsumptionTotal>" & xmlOfChild & "</FuelConsumptionTotal>")
                End If

                xmlOfChild = _FuelEconomyCruise.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelEconomyCruise/>")
                Else
                    streamWriter.Write("<FuelEconomyCruise>" & xmlOfChild & "</FuelEconomyCruise>")
                End If

                xmlOfChild = _FuelEconomyDelay.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelEconomyDelay/>")
                Else
                    streamWriter.Write("<FuelEconomyDelay>" & xmlOfChild & "</FuelEconomyDelay>")
                End If

                xmlOfChild = _FuelEconomyStops.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelEconomyStops/>")
                Else
                    streamWriter.Write("<FuelEconomyStops>" & xmlOfChild & "</FuelEconomyStops>")
                End If

                xmlOfChild = _FuelEconomyTotal.ToXmlValue()
                If xmlOfChild = "" Then
                    streamWriter.Write("<FuelEconomyTotal/>")
                Else
                    streamWriter.Write("<FuelEconomyTotal>" & xmlOfChild & "</FuelEconomyTotal>")
                End If


                ' Always follows the eight children, keeping the fragment balanced whenever the
                ' opening tag was written.
                streamWriter.WriteLine("</FuelConsumption>")

            End If

        End Sub

#End Region ' Xml

#Region " Data Changed Event"

        ''' <summary>
        ''' Raised once for each change event coming from any of the eight children.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region " Raise "

        ''' <summary>
        ''' One handler covers all eight children through its Handles list; a new child field needs
        ''' both a WithEvents declaration and an entry here, or its changes will not be passed up.
        ''' </summary>
        Private Sub IResultFitness_DataChanged( _
            ByVal sender As IHierarchyNode, _
            ByVal e As IDataChangeArgs _
            ) Handles _FuelConsumptionCruise.DataChangedEvent, _
                      _FuelConsumptionDelay.DataChangedEvent, _
                      _FuelConsumptionStops.DataChangedEvent, _
                      _FuelConsumptionTotal.DataChangedEvent, _
                      _FuelEconomyCruise.DataChangedEvent, _
                      _FuelEconomyDelay.DataChangedEvent, _
                      _FuelEconomyStops.DataChangedEvent, _
                      _FuelEconomyTotal.DataChangedEvent

            ' Passes the original sender and arguments on unchanged, so listeners see which child
            ' changed and not this object.
            RaiseEvent DataChangedEvent(sender, e)

        End Sub

#End Region ' Raise

#End Region ' Data Changed Event

    End Class

End Namespace 'TRANSYTDataModel.TRANSYTData
