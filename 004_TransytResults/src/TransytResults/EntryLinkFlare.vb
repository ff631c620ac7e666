' Represents one flare of an entry link as eight child data items (the Index plus seven value
' items) under a FlareContainer parent, each created with this object as its owner. Values enter
' in one of three ways: from defaults in the constructor, copied from another flare through the
' Merge and AddChild pair, or read from an XML node by WriteXml, which despite its name only
' reads. WriteText serialises the same items back as a Flare element, but only when the permission
' check passes. Every child's change event is forwarded upward through this object's own
' DataChangedEvent.
Imports Framework.DataModel.Types
Imports System.Xml
Imports DataTypes
Imports Core
Imports System.IO
Imports SchemaModel
Imports System.ComponentModel
Imports Utilities

Namespace TransytResults

    Public Class EntryLinkFlare

#Region "Class Interfaces"
        Implements IDisposable
        Implements IModelObject
        Implements Framework.DataModel.IHasIndex
        Implements IMembershipItem
        Implements IFlare

#End Region


#Region "Events"
        ''' <summary>
        ''' Raised only by OnChildDataChanged, so listeners receive the original child item as
        ''' sender rather than this flare.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "Fields"
        ''' <summary>
        ''' The parent flare container
        ''' </summary>
        Private _parent As FlareContainer

        ''' <summary>
        ''' Schema
        ''' </summary>
        Private ReadOnly _schema As SchemaElement

        ''' <summary>
        ''' Stored and returned as given; nothing in this class reads it or changes it on its own.
        ''' </summary>
        Private _isInCollection As Boolean = False

        ''' <summary>
        ''' WithEvents is what lets OnChildDataChanged's Handles clause attach to each of these
        ''' eight items; setting a field to Nothing in Dispose also detaches that handler.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField
        Private WithEvents _Description As MetaString
        Private WithEvents _SaturationFlow As FlowPcuNode
        Private WithEvents _UseQueProb As BoolDataItem
        Private WithEvents _MaximumVehicles As ScalarNode
        Private WithEvents _PercentageOfTraffic As IntNode
        Private WithEvents _EffectiveStorage As ScalarNode
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
#End Region

#Region "Explicit Interface Properties"

        Public ReadOnly Property Parent As FlareContainer
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent as Parent, but typed as IModelObject for the hierarchy interface
        ''' and kept private so callers use the typed property.
        ''' </summary>
        Private ReadOnly Property ParentNode As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _schema
            End Get
        End Property

        Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _isInCollection
            End Get
            Set(ByVal value As Boolean)
                _isInCollection = value
            End Set
        End Property
#End Region

#Region "Common Attributes"

        ''' <summary>
        ''' Each of the eight properties returns the live child item rather than a value, so changes
        ''' made through it raise that item's event and reach OnChildDataChanged.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property Index As ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Description As MetaString Implements IFlare.Description
            Get
                Return _Description
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow As FlowPcuNode Implements IFlare.SaturationFlow
            Get
                Return _SaturationFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UseQueProb As BoolDataItem Implements IFlare.UseQueProb
            Get
                Return _UseQueProb
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MaximumVehicles As ScalarNode Implements IFlare.MaximumVehicles
            Get
                Return _MaximumVehicles
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property PercentageOfTraffic As IntNode Implements IFlare.PercentageOfTraffic
            Get
                Return _PercentageOfTraffic
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property EffectiveStorage As ScalarNode Implements IFlare.EffectiveStorage
            Get
                Return _EffectiveStorage
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements IFlare.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region




#Region "Constructor/Destructor"
        ''' <summary>
        ''' Initializes a new instance of the Flare class
        ''' </summary>

        Public Sub New(parentIn As FlareContainer)
            ' Chains to the two-argument constructor with SetDefaults True, so a flare built this
            ' way starts with initialised field values.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the Flare class
        ''' </summary>

        Public Sub New(parentIn As FlareContainer, ByVal SetDefaults As Boolean)

            MyBase.New()
            _parent = parentIn
            ' parentIn must not be Nothing, because its Schema is read here; a Nothing parent
            ' throws NullReferenceException before any field exists.
            _schema = _parent.Schema.Children("Flare")


            ' Each item is created with this flare as owner and with the same name that WriteXml
            ' and WriteText use for its attribute or element.
            _AttIndex = New ResultIntField(Me, "Index")
            _Description = New MetaString(Me,
                 "Description")
            _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
            _UseQueProb = New BoolDataItem(Me, "UseQueProb")
            _MaximumVehicles = New ScalarNode(Me, "MaximumVehicles")
            _PercentageOfTraffic = New IntNode(Me, "PercentageOfTraffic")
            _EffectiveStorage = New ScalarNode(Me, "EffectiveStorage")
            _AnalysisSetDataGroup = New SimpleDataItem(Me,
                 "AnalysisSetDataGroup")
            ' With SetDefaults False the items keep only what their constructors give them; the
            ' lane and flare readers in this project create items this way before filling them
            ' from XML.
            If SetDefaults Then


                ' AnalysisSetDataGroup is not passed to InitializeFieldValue and keeps whatever its
                ' constructor gives it.
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseQueProb)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaximumVehicles)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOfTraffic)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveStorage)

            End If
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the Flare class
        ''' </summary>
        Public Sub New(parentIn As FlareContainer,
               ByVal itemToClone As EntryLinkFlare)

            ' The clone constructor copies only the schema of each item, not its value, so the new
            ' flare is empty until AddChild is called, as Merge does next.
            MyBase.New()
            _parent = parentIn
            _schema = itemToClone.Schema
            ' itemToClone must not be disposed, since Dispose sets these fields to Nothing and
            ' reading their Schema would then throw NullReferenceException.
            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Description = New MetaString(Me,
                  itemToClone._Description.Schema)
            _SaturationFlow = New FlowPcuNode(Me,
                  itemToClone._SaturationFlow.Schema)
            _UseQueProb = New BoolDataItem(Me,
                  itemToClone._UseQueProb.Schema)
            _MaximumVehicles = New ScalarNode(Me,
                  itemToClone._MaximumVehicles.Schema)
            _PercentageOfTraffic = New IntNode(Me,
                  itemToClone._PercentageOfTraffic.Schema)
            _EffectiveStorage = New ScalarNode(Me,
                  itemToClone._EffectiveStorage.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me,
                  itemToClone._AnalysisSetDataGroup.Schema)

        End Sub
#End Region


#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Private _disposedValue As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Disposes the Flare object
        ''' </summary>
        ''' <param name="disposing">Value indicating whether method called from Dispose
        ''' or destructor</param>

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag makes repeated calls harmless: a second Dispose skips the child disposals,
            ' which would otherwise fail on fields already set to Nothing.
            If Not _disposedValue Then
                If disposing Then
                    ' Each child is disposed before its field is cleared; the order among the
                    ' eight items carries no dependency here.
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _Description.Dispose()
                    _Description = Nothing
                    _SaturationFlow.Dispose()
                    _SaturationFlow = Nothing
                    _UseQueProb.Dispose()
                    _UseQueProb = Nothing
                    _MaximumVehicles.Dispose()
                    _MaximumVehicles = Nothing
                    _PercentageOfTraffic.Dispose()
                    _PercentageOfTraffic = Nothing
                    _EffectiveStorage.Dispose()
                    _EffectiveStorage = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    'parent
                    _parent = Nothing


                End If

            End If
            ' Set outside both checks, so the object counts as disposed even when called with
            ' disposing False, where no child is released.
            _disposedValue = True
        End Sub

        ''' <summary>
        ''' Dispose object
        ''' </summary>

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Suppresses finalisation after the managed clean-up above has run.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Update code"
        ''' <summary>
        ''' Clones the item
        ''' </summary>
        ''' <param name="parentItem">The parent of this</param>
        ''' <returns>The cloned Flare object</returns>
        Public Function Merge(ByVal parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
            ' parentItem must be a FlareContainer; any other type throws InvalidCastException
            ' before a copy is made.
            Dim p As FlareContainer = CType(parentItem, FlareContainer)
            ' The copy takes its schema from this flare but gets the new parent, so a flare can be
            ' copied into a different container.
            Dim copy As New EntryLinkFlare(p, Me)
            ' Fills the empty clone with this flare's values; without this call Merge would return
            ' a flare with schemas but no data.
            copy.AddChild(Me)
            Return copy
        End Function


        ''' <summary>
        ''' Updates this Flare to contain a copy of the data in <paramref name="newData"/>.
        ''' </summary>
        ''' <param name="newData">The Flare object to copy data from</param>

        Public Sub AddChild(ByVal newData As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Throws InvalidCastException if newData is not a EntryLinkFlare.
            Dim c As EntryLinkFlare = CType(newData, EntryLinkFlare)
            ' Seven items are copied with CopyFrom, so this flare keeps its own item objects and
            ' their event hookups, and the source stays unchanged.
            _AttIndex.CopyFrom(c._AttIndex)
            _Description.CopyFrom(c._Description)
            _SaturationFlow.CopyFrom(c._SaturationFlow)
            _UseQueProb.CopyFrom(c._UseQueProb)
            _MaximumVehicles.CopyFrom(c._MaximumVehicles)
            _PercentageOfTraffic.CopyFrom(c._PercentageOfTraffic)
            _EffectiveStorage.CopyFrom(c._EffectiveStorage)
            ' AnalysisSetDataGroup is copied through AddChild rather than CopyFrom, unlike the
            ' other seven items.
            _AnalysisSetDataGroup.AddChild(c._AnalysisSetDataGroup)
        End Sub

#End Region

#Region "XML Reading"

        ''' <summary>
        ''' Reads the Flare object from XML
        ''' </summary>
        ''' <param name="node">The node to read from</param>

        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

            Dim attIndexNode As XmlNode
            ' Index is read from the XML attribute "@Index", while every other item is read from a
            ' child element of the same name.
            attIndexNode = node.SelectSingleNode("@Index")
            If Not attIndexNode Is Nothing Then
                ' A missing attribute or element is skipped, so that item keeps its previous
                ' value; reading a partial node into an existing flare leaves unlisted items
                ' untouched.
                _AttIndex.LoadFromXml(attIndexNode)
            End If

            Dim descriptionNode As XmlNode
            ' Items are read with either LoadFromXml or ReadXml depending on the item's type, and
            ' the same split recurs in WriteText with ToXmlValue, GetXmlText, WriteXml and
            ' SaveToXml.
            descriptionNode = node.SelectSingleNode("Description")
            If Not descriptionNode Is Nothing Then
                _Description.ReadXml(descriptionNode)
            End If

            Dim saturationFlowNode As XmlNode
            saturationFlowNode = node.SelectSingleNode("SaturationFlow")
            If Not saturationFlowNode Is Nothing Then
                _SaturationFlow.LoadFromXml(saturationFlowNode)
            End If

            Dim useQueProbNode As XmlNode
            useQueProbNode = node.SelectSingleNode("UseQueProb")
            If Not useQueProbNode Is Nothing Then
                _UseQueProb.ReadXml(useQueProbNode)
            End If

            Dim maximumVehiclesNode As XmlNode
            maximumVehiclesNode = node.SelectSingleNode("MaximumVehicles")
            If Not maximumVehiclesNode Is Nothing Then
                _MaximumVehicles.LoadFromXml(maximumVehiclesNode)
            End If

            Dim percentageOfTrafficNode As XmlNode
            percentageOfTrafficNode = node.SelectSingleNode("PercentageOfTraffic")
            If Not percentageOfTrafficNode Is Nothing Then
                _PercentageOfTraffic.LoadFromXml(percentageOfTrafficNode)
            End If

            Dim effectiveStorageNode As XmlNode
            effectiveStorageNode = node.SelectSingleNode("EffectiveStorage")
            If Not effectiveStorageNode Is Nothing Then
                _EffectiveStorage.LoadFromXml(effectiveStorageNode)
            End If

            Dim analysisSetDataGroupNode As XmlNode
            analysisSetDataGroupNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If Not analysisSetDataGroupNode Is Nothing Then
                _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
            End If


        End Sub
#End Region

#Region "XML Writing"

        ''' <summary>
        ''' Writes the Flare object to XML
        ''' </summary>
        ''' <param name="xmlOut">StreamWriter to write to</param>
        Public Sub WriteText(ByVal xmlOut As StreamWriter) _
              Implements IModelObject.WriteText

            ' When the check fails nothing at all is written, not even an empty Flare element, so
            ' the enclosing container's output simply lacks this flare.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then Return

            xmlOut.Write("<Flare")

            ' Index is always written as an attribute, even when its text is empty, which gives
            ' Index="" rather than omitting it.
            xmlOut.Write(" Index=""" + _AttIndex.ToXmlValue() + """")

            ' Only the opening tag and the closing tag end with a line break; the item elements
            ' between them go on one line.
            xmlOut.WriteLine(">")

            Dim attValue As String

            attValue = _Description.GetXmlText()
            ' An empty value is written as a self-closing element, so an item is always present in
            ' the output. For example, if Index gives 3, Description is empty and SaturationFlow
            ' gives 1800, the output begins with <Flare Index="3"> on its own line, then
            ' <Description/><SaturationFlow>1800</SaturationFlow> on the next.
            If attValue = "" Then
                xmlOut.Write("<Description/>")
            Else
                xmlOut.Write("<Description>" + attValue + "</Description>")
            End If

            attValue = _SaturationFlow.ToXmlValue()
            If attValue = "" Then
                xmlOut.Write("<SaturationFlow/>")
            Else
                xmlOut.Write("<SaturationFlow>" + attValue + "</SaturationFlow>")
            End If

            attValue = _UseQueProb.WriteXml()
            If attValue = "" Then
                xmlOut.Write("<UseQueProb/>")
            Else
                xmlOut.Write("<UseQueProb>" + attValue + "</UseQueProb>")
            End If

            attValue = _MaximumVehicles.ToXmlValue()
            If attValue = "" Then
                xmlOut.Write("<MaximumVehicles/>")
            Else
                xmlOut.Write("<MaximumVehicles>" + attValue + "</MaximumVehicles>")
            End If

            attValue = _PercentageOfTraffic.SaveToXml()
            If attValue = "" Then
                xmlOut.Write("<PercentageOfTraffic/>")
            Else
                xmlOut.Write("<PercentageOfTraffic>" + attValue + "</PercentageOfTraffic>")
            End If

            attValue = _EffectiveStorage.ToXmlValue()
            If attValue = "" Then
                xmlOut.Write("<EffectiveStorage/>")
            Else
                xmlOut.Write("<EffectiveStorage>" + attValue + "</EffectiveStorage>")
            End If

            ' The item's text is placed between the tags exactly as returned, with no further
            ' processing in this method.
            attValue = _AnalysisSetDataGroup.GetXmlText()
            If attValue = "" Then
                xmlOut.Write("<AnalysisSetDataGroup/>")
            Else
                xmlOut.Write("<AnalysisSetDataGroup>" + attValue + "</AnalysisSetDataGroup>")
            End If


            ' Closes the element opened above; the element order here matches the order WriteXml
            ' reads, although WriteXml finds elements by name and does not depend on order.
            xmlOut.WriteLine("</Flare>")
        End Sub
#End Region

#Region "Change notification"
        ''' <summary>
        ''' Passes on a data change of a child item
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) _
              Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _SaturationFlow.DataChangedEvent,
                      _UseQueProb.DataChangedEvent, _MaximumVehicles.DataChangedEvent, _PercentageOfTraffic.DataChangedEvent,
                      _EffectiveStorage.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            ' One handler serves all eight items and forwards sender and args unchanged, so a
            ' parent can tell which item changed from the sender.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub
#End Region


    End Class 'Flare
End Namespace
