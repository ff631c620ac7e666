' Holds the flare results under a tram results parent as six child fields: a flag, a component
' text, degree of saturation, mean max queue, calculated capacity and practical reserve capacity.
' It loads them from XML, writes them back out as a <Flare> element, copies them from another
' instance and disposes them. Each child is wired through WithEvents, so any change a child
' reports is raised again on this object's own DataChangedEvent. Merge needs the cloning
' constructor to run first and AddChild second, because the cloning constructor builds empty
' fields and AddChild fills in the values.
Imports System.IO
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Node of the results hierarchy whose six fields are the only data it carries; every method below
''' walks those six in the same order.
''' </summary>
Public Class TramFlareResults
    Implements IDisposable
    Implements IModelObject
    Implements IResultsFlare

    ''' <summary>
    ''' Raised only by Child_DataChanged, which passes on the child field that changed as sender
    ''' rather than this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _Parent As TramResults
    Public ReadOnly Property Parent() As TramResults
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Private implementation of IHierarchyNode.Parent, so code that only sees the interface gets
    ''' the same TramResults that the public Parent property returns.
    ''' </summary>
    Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    ''' <summary>
    ''' Fields declared WithEvents are hooked to Child_DataChanged as soon as they are assigned in a
    ''' constructor; setting one to Nothing unhooks it.
    ''' </summary>
    Private WithEvents _FlarePresent As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property FlarePresent() As BoolDataItem Implements IResultsFlare.FlarePresent
        Get
            Return _FlarePresent
        End Get
    End Property

    Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
    <CollectionItem(True, False)> Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements IResultsFlare.FlareComponents
        Get
            Return _FlareComponents
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlare.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As ScalarNode
    <CollectionItem(True, False)> Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsFlare.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As FlowPcuNode
    <CollectionItem(True, False)> Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlare.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DoubleField
    <CollectionItem(True, False)> Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlare.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property

#Region "Constructors"
    ''' <summary>
    ''' Shortcut for a brand-new item whose fields are given their initial values.
    ''' </summary>
    Public Sub New(parentIn As TramResults)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' When SetDefaults is False, InitializeFieldValue is skipped and each field keeps whatever its
    ''' own constructor left in it.
    ''' </summary>
    Public Sub New(parentIn As TramResults, SetDefaults As Boolean)

        'Constructor is used when adding a new item

        _Parent = parentIn
        ' parentIn must not be Nothing and its schema must have a "Flare" child; each field below
        ' then finds its own schema by name under this element.
        _Schema = _Parent.Schema.Children("Flare")

        _FlarePresent = New BoolDataItem(Me, "FlarePresent")
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
        _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

        ' The fields are already wired WithEvents here, so any DataChangedEvent a field raises
        ' while being initialized is forwarded to listeners of this object.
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
    ''' Reuses the source's schema objects but copies no values; Merge fills the values in
    ''' afterwards with AddChild.
    ''' </summary>
    Public Sub New(parentIn As TramResults, itemToClone As TramFlareResults)

        'Constructor is used when cloning an existing item

        _Parent = parentIn
        ' The schema comes from the item being cloned, not from parentIn, so parentIn is only
        ' stored and is never asked for a schema.
        _Schema = itemToClone.Schema

        _FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
        _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)

    End Sub
#End Region
#Region "Dispose"
    ''' <summary>
    ''' Once True it stays True, and later Dispose calls skip the cleanup.
    ''' </summary>
    Private _isDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._isDisposed
        End Get
    End Property
    ''' <summary>
    ''' _isDisposed is set even when disposing is False, so a later Dispose(True) would not release
    ''' the fields.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._isDisposed Then
            If disposing Then
                '
                ' Do any Explicit Dispose activity here, ALL "Managed" .NET members are used (other objects, components, etc)
                '
                _FlarePresent.Dispose()
                ' Setting a WithEvents field to Nothing also detaches Child_DataChanged from it;
                ' after disposal the public field properties return Nothing.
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

                ' Clears the back-reference, so Parent returns Nothing after disposal.
                _Parent = Nothing                   'standard object disposal
            End If
        End If

        '
        '  Set Disposed state
        '
        Me._isDisposed = True
    End Sub
    ''' <summary>
    ''' Safe to call more than once: the second call finds _isDisposed True and only calls
    ''' SuppressFinalize again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        'Tell GC not to call the Finalizer anymore (since the Dispose method and any
        'class specific cleanup code was disposed of above).

        'note: This object has no UNMANAGED member (non.NET object).
        'If needed UNMANAGED objects should always be released in "Finalize" method (never in Dispose)
        '      UNMANAGED (non .NET objects) are extensions api's such as OS system calls, oter none .NET objects i.e: CreateFile(), _lopen() ...

        '[ doing this releases the object's entry in the Finalization queue sort of important for objects with Finalizers - but in this case -useless ]
        GC.SuppressFinalize(Me)

    End Sub
#End Region
#Region "Copy"
    ''' <summary>
    ''' Returns a new copy owned by parentIn; parentIn must be a TramResults or the CType throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newClass As New TramFlareResults(CType(parentIn, TramResults), Me)             'create a new instance of our own type
        ' Values are copied from Me after construction, because the cloning constructor only
        ' builds fields with the right schemas.
        newClass.AddChild(Me)                                                           'copy ourselves into the new instance
        Return newClass                                                                 'normal return
    End Function
    ''' <summary>
    ''' Each field is overwritten with the matching field of source. source must be a TramFlareResults,
    ''' or the cast throws InvalidCastException.
    ''' </summary>
    Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' CopyFrom runs field by field, so if one field throws, the fields before it have already
        ' been overwritten.
        Dim sourceItem = CType(source, TramFlareResults)

        _FlarePresent.CopyFrom(sourceItem._FlarePresent)
        _FlareComponents.CopyFrom(sourceItem._FlareComponents)
        _DegreeOfSaturation.CopyFrom(sourceItem._DegreeOfSaturation)
        _MeanMaxQueue.CopyFrom(sourceItem._MeanMaxQueue)
        _CalculatedCapacity.CopyFrom(sourceItem._CalculatedCapacity)
        _PracticalReserveCapacity.CopyFrom(sourceItem._PracticalReserveCapacity)

    End Sub
#End Region
#Region "XML In"
    ''' <summary>
    ''' Reads values in even though it is named WriteXml. parentNode must be the element that
    ''' directly holds the field elements, such as the &lt;Flare&gt; element that WriteText writes.
    ''' </summary>
    Public Sub WriteXml(parentNode As XmlNode) Implements IModelObject.WriteXml

        Dim myNode As XmlNode

        ' A relative XPath that finds the first child element with this name. When the element is
        ' missing, the field keeps its current value instead of being reset.
        myNode = parentNode.SelectSingleNode("FlarePresent")
        If Not (myNode Is Nothing) Then
            ' The flag and the component text load through ReadXml, while the four numeric fields
            ' below use LoadFromXml.
            _FlarePresent.ReadXml(myNode)
        End If

        myNode = parentNode.SelectSingleNode("FlareComponents")
        If Not (myNode Is Nothing) Then
            _FlareComponents.ReadXml(myNode)
        End If

        myNode = parentNode.SelectSingleNode("DegreeOfSaturation")
        If Not (myNode Is Nothing) Then
            _DegreeOfSaturation.LoadFromXml(myNode)
        End If

        myNode = parentNode.SelectSingleNode("MeanMaxQueue")
        If Not (myNode Is Nothing) Then
            _MeanMaxQueue.LoadFromXml(myNode)
        End If

        myNode = parentNode.SelectSingleNode("CalculatedCapacity")
        If Not (myNode Is Nothing) Then
            _CalculatedCapacity.LoadFromXml(myNode)
        End If

        myNode = parentNode.SelectSingleNode("PracticalReserveCapacity")
        If Not (myNode Is Nothing) Then
            _PracticalReserveCapacity.LoadFromXml(myNode)
        End If

    End Sub
#End Region
#Region "XML Out"
    ''' <summary>
    ''' Writes a &lt;Flare&gt; element whose six child elements are emitted in a fixed order; the
    ''' whole element is omitted when PermittedTrafficChecker rejects this schema.
    ''' </summary>
    Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText

        ' When this check fails, nothing at all is written, not even an empty <Flare/>.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False Then Return

        Dim iString As String                   'This is a temp string variable used for String Value Get from object

        streamWriter.WriteLine("<Flare>")

        iString = _FlarePresent.WriteXml()
        ' An empty value becomes a self-closing tag, e.g. <FlarePresent/>, so the element is still
        ' present when the XML is read back and the field is loaded from it.
        If iString = "" Then
            streamWriter.Write("<FlarePresent/>")
        Else
            streamWriter.Write("<FlarePresent>" & iString & "</FlarePresent>")
        End If

        iString = _FlareComponents.GetXmlText()
        If iString = "" Then
            streamWriter.Write("<FlareComponents/>")
        Else
            streamWriter.Write("<FlareComponents>" & iString & "</FlareComponents>")
        End If

        iString = _DegreeOfSaturation.ToXmlValue()
        If iString = "" Then
            streamWriter.Write("<DegreeOfSaturation/>")
        Else
            streamWriter.Write("<DegreeOfSaturation>" & iString & "</DegreeOfSaturation>")
        End If

        iString = _MeanMaxQueue.ToXmlValue()
        If iString = "" Then
            streamWriter.Write("<MeanMaxQueue/>")
        Else
            streamWriter.Write("<MeanMaxQueue>" & iString & "</MeanMaxQueue>")
        End If

        iString = _CalculatedCapacity.ToXmlValue()
        If iString = "" Then
            streamWriter.Write("<CalculatedCapacity/>")
        Else
            streamWriter.Write("<CalculatedCapacity>" & iString & "</CalculatedCapacity>")
        End If

        iString = _PracticalReserveCapacity.ToXmlValue()
        If iString = "" Then
            streamWriter.Write("<PracticalReserveCapacity/>")
        Else
            streamWriter.Write("<PracticalReserveCapacity>" & iString & "</PracticalReserveCapacity>")
        End If


        streamWriter.WriteLine("</Flare>")

    End Sub
#End Region
#Region "Events"
    ''' <summary>
    ''' One handler for all six fields, forwarding sender and arguments unchanged.
    ''' </summary>
    Private Sub Child_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region


End Class
End Namespace
