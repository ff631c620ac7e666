' Holds the five overlay-box display settings of a DiagramSettings object (an option, an alpha, a
' width, a power scaler and a root colour) as data fields, each bound to a schema child under the
' parent's "OverlayBoxes" element. The constructors build the fields and may set them to defaults.
' WriteXml replaces their values from an XML node, AddChild copies them from another set, and
' WriteText writes them back out as an OverlayBoxes fragment. Merge runs the clone constructor and
' then AddChild to make a filled copy under a new parent. Change events from any field are raised
' again from this set, so one listener sees every field edit.
Imports System.Xml
Imports BendContracts
Imports Core
Imports DataTypes
Imports Utilities

Namespace TransytResults
Public Class OverlayBoxSet
    Implements IDisposable, IModelObject, IOverlayBoxes

#Region "Privates"

    ''' <summary>
    ''' Fixed at construction: taken from the parent's schema, or shared with the source set when
    ''' cloning.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Cleared by Dispose, so Parent returns Nothing after disposal.
    ''' </summary>
    Private m_Parent As DiagramSettings

#End Region

#Region "Events"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region "Properties - Accessors"

    Public ReadOnly Property Parent() As DiagramSettings
        Get
            Return m_Parent
        End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

#Region "Not in alphabetical order to control the order of initialisations"

    <CollectionItem(True, False)> Public ReadOnly Property OverlayBox() As OverlayBoxOption
        Get
            Return _OverlayBox
        End Get
    End Property
    ''' <summary>
    ''' WithEvents attaches OnDataChanged through its Handles clause; giving the field a new object
    ''' moves the handler, and setting it to Nothing detaches it.
    ''' </summary>
    Private WithEvents _OverlayBox As OverlayBoxOption

    <CollectionItem(True, False)> Public ReadOnly Property OverlayBoxAlpha() As DoubleField Implements IOverlayBoxes.OverlayBoxAlpha
        Get
            Return _OverlayBoxAlpha
        End Get
    End Property
    Private WithEvents _OverlayBoxAlpha As DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property OverlayBoxWidth() As DoubleField Implements IOverlayBoxes.OverlayBoxWidth
        Get
            Return _OverlayBoxWidth
        End Get
    End Property
    Private WithEvents _OverlayBoxWidth As DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property OverlayBoxPowScaler() As DoubleField Implements IOverlayBoxes.OverlayBoxPowScaler
        Get
            Return _OverlayBoxPowScaler
        End Get
    End Property
    Private WithEvents _OverlayBoxPowScaler As DoubleField

    <CollectionItem(True, False)> Public ReadOnly Property OverlayBoxRootColour() As ColourDataItem Implements IOverlayBoxes.OverlayBoxRootColour
        Get
            Return _OverlayBoxRootColour
        End Get
    End Property
    Private WithEvents _OverlayBoxRootColour As ColourDataItem

#End Region

#End Region

#Region "Constructors - Destructors"

    Sub New(ByVal parentIn As DiagramSettings)
        Me.New(parentIn, True)
    End Sub
    Sub New(ByVal parentIn As DiagramSettings, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' The parent must be non-null and its schema must have an "OverlayBoxes" child, the same
        ' name WriteText uses for the wrapper element.
        m_Schema = m_Parent.Schema.Children("OverlayBoxes")

        '
        ' Then initialise any attributes
        ' Not in alphabetical order to control the order of initialisations
        '
        _OverlayBox = New OverlayBoxOption(Me, "OverlayBox")
        ' Each string key names the field's schema entry and also matches the element name read by
        ' WriteXml and written by WriteText, so renaming one means renaming it in all three
        ' places.
        _OverlayBoxAlpha = New DoubleField(Me, "OverlayBox_Alpha")
        _OverlayBoxWidth = New DoubleField(Me, "OverlayBox_Width")
        _OverlayBoxPowScaler = New DoubleField(Me, "OverlayBox_PowScaler")
        _OverlayBoxRootColour = New ColourDataItem(Me, "OverlayBox_RootColour")

        '
        ' Then initialise to default values
        '
        If SetDefaults Then
            ' This runs only after every field exists, because InitializeFieldValue works on the field
            ' objects themselves.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OverlayBox)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OverlayBoxAlpha)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OverlayBoxWidth)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OverlayBoxPowScaler)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_OverlayBoxRootColour)
        End If
    End Sub
    ''' <summary>
    ''' Reuses the source's schemas but copies no values and applies no defaults; Merge follows this
    ''' with AddChild to fill in the values.
    ''' </summary>
    Sub New(ByVal parentIn As DiagramSettings, ByVal itemToClone As OverlayBoxSet)
        m_Parent = parentIn
        m_Schema = itemToClone.Schema

        '
        ' Initialise the attributes and objects with the current values
        '
        _OverlayBox = New OverlayBoxOption(Me, itemToClone._OverlayBox.Schema)
        _OverlayBoxAlpha = New DoubleField(Me, itemToClone._OverlayBoxAlpha.Schema)
        _OverlayBoxWidth = New DoubleField(Me, itemToClone._OverlayBoxWidth.Schema)
        _OverlayBoxPowScaler = New DoubleField(Me, itemToClone._OverlayBoxPowScaler.Schema)
        _OverlayBoxRootColour = New ColourDataItem(Me, itemToClone._OverlayBoxRootColour.Schema)
    End Sub

#Region "IDisposable"

    Private _IsDisposed As Boolean = False
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Guards against disposing the fields twice.
        If Not Me.IsDisposed Then
            If disposing Then
                ' dispose of all the attributes objects
                _OverlayBox.Dispose()
                ' Methods that touch these fields fail once they are Nothing, so the set must not
                ' be used after disposal.
                _OverlayBox = Nothing
                _OverlayBoxAlpha.Dispose()
                _OverlayBoxAlpha = Nothing
                _OverlayBoxWidth.Dispose()
                _OverlayBoxWidth = Nothing
                _OverlayBoxPowScaler.Dispose()
                _OverlayBoxPowScaler = Nothing
                _OverlayBoxRootColour.Dispose()
                _OverlayBoxRootColour = Nothing

                m_Parent = Nothing
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) will not release the fields.
        _IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Take yourself off the Finalization queue 
        ' to prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region "Other public functions"

    Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
        ' The new set gets the given parent but this set's schemas, and then takes this set's
        ' values through AddChild.
        Dim item As OverlayBoxSet = New OverlayBoxSet(parent, Me)

        item.AddChild(Me)
        Return item
    End Function

    Public Sub AddChild(ByVal itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The argument must be an OverlayBoxSet; any other IHierarchyNode type throws at this
        ' conversion.
        Dim item As OverlayBoxSet = itemToClone

        ' Copies values field by field into this set's existing objects, so their event wiring is
        ' kept.
        _OverlayBox.CopyFrom(item._OverlayBox)
        _OverlayBoxAlpha.CopyFrom(item._OverlayBoxAlpha)
        _OverlayBoxWidth.CopyFrom(item._OverlayBoxWidth)
        _OverlayBoxPowScaler.CopyFrom(item._OverlayBoxPowScaler)
        _OverlayBoxRootColour.CopyFrom(item._OverlayBoxRootColour)
    End Sub

    Public Sub WriteXml(ByVal inputXML As XmlNode) Implements IModelObject.WriteXml
        Dim field As XmlNode

        ' Each element is optional and looked up as a direct child of inputXML; when one is
        ' missing, that field keeps its current value.
        field = inputXML.SelectSingleNode("OverlayBox")
        If Not field Is Nothing Then
            _OverlayBox.LoadFromXml(field)
        End If

        field = inputXML.SelectSingleNode("OverlayBox_Alpha")
        If Not field Is Nothing Then
            _OverlayBoxAlpha.LoadFromXml(field)
        End If

        field = inputXML.SelectSingleNode("OverlayBox_Width")
        If Not field Is Nothing Then
            _OverlayBoxWidth.LoadFromXml(field)
        End If

        field = inputXML.SelectSingleNode("OverlayBox_PowScaler")
        If Not field Is Nothing Then
            _OverlayBoxPowScaler.LoadFromXml(field)
        End If

        field = inputXML.SelectSingleNode("OverlayBox_RootColour")
        If Not field Is Nothing Then
            ' The colour loads through its own ReadXml, while the other fields use LoadFromXml.
            _OverlayBoxRootColour.ReadXml(field)
        End If
    End Sub

    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
        Dim value As String

        ' When the schema is not permitted, nothing is written at all, not even the wrapper
        ' element.
        If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then Return

        '
        ' Don't write the main node if none of its data members need saving
        '
        writer.WriteLine("<OverlayBoxes>")

        '
        ' Then the rest of the data
        '
        value = CType(_OverlayBox, DataTypes.StringNodeBase).SaveToXml()
        ' An empty value gives a self-closing element, for example "<OverlayBox/>"; a value such
        ' as "0.5" for the alpha gives "<OverlayBox_Alpha>0.5</OverlayBox_Alpha>".
        If value = "" Then
            writer.Write("<OverlayBox/>")
        Else
            writer.Write("<OverlayBox>" & value & "</OverlayBox>")
        End If

        value = _OverlayBoxAlpha.ToXmlValue()
        If value = "" Then
            writer.Write("<OverlayBox_Alpha/>")
        Else
            writer.Write("<OverlayBox_Alpha>" & value & "</OverlayBox_Alpha>")
        End If

        value = _OverlayBoxWidth.ToXmlValue()
        If value = "" Then
            writer.Write("<OverlayBox_Width/>")
        Else
            writer.Write("<OverlayBox_Width>" & value & "</OverlayBox_Width>")
        End If

        value = _OverlayBoxPowScaler.ToXmlValue()
        If value = "" Then
            writer.Write("<OverlayBox_PowScaler/>")
        Else
            writer.Write("<OverlayBox_PowScaler>" & value & "</OverlayBox_PowScaler>")
        End If

        ' The colour produces its text through its own WriteXml, which returns a string here.
        value = _OverlayBoxRootColour.WriteXml()
        If value = "" Then
            writer.Write("<OverlayBox_RootColour/>")
        Else
            writer.Write("<OverlayBox_RootColour>" & value & "</OverlayBox_RootColour>")
        End If

        ' Field elements are written without line breaks, so only the wrapper's opening and
        ' closing tags end lines.
        writer.WriteLine("</OverlayBoxes>")
    End Sub

#End Region

#Region "Privates"

    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal changetype As IDataChangeArgs) Handles _OverlayBox.DataChangedEvent, _OverlayBoxAlpha.DataChangedEvent, _OverlayBoxWidth.DataChangedEvent, _OverlayBoxPowScaler.DataChangedEvent, _OverlayBoxRootColour.DataChangedEvent
        ' Passes on the field as sender, not this set, so listeners can tell which setting
        ' changed.
        RaiseEvent DataChangedEvent(sender, changetype)
    End Sub

#End Region

End Class
End Namespace
