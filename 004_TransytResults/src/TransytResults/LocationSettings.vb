' Holds six display settings for diagram locations (connector arrow size, width and colour,
' location size, ID size and a demand-arrow flag) as field objects under the "Locations" schema
' child of a parent DiagramSettings. The constructors either bind each field to its schema by
' element name, optionally applying defaults, or reuse the schemas of another instance's fields.
' Merge uses that second constructor and then AddChild to copy values across. WriteXml loads
' values from matching child XML nodes, and WriteText emits the same element names as a text
' fragment, gated by a permission check. Change events from every field are forwarded upward
' through OnDataChanged, and Dispose releases the fields and clears the parent link.
Imports System.Xml

Namespace TransytResults
    Public Class LocationSettings
        Implements IDisposable, Core.IModelObject

        ''' <summary>
        ''' Raised whenever any of the six field objects raises its own change event; OnDataChanged
        ''' forwards the original sender and arguments unchanged.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set by every constructor and cleared by Dispose(True), so Parent returns Nothing after
        ''' disposal.
        ''' </summary>
        Private _Parent As DiagramSettings
        Public ReadOnly Property Parent As DiagramSettings
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' An explicit interface implementation that hands the same parent to hierarchy code as an
        ''' IModelObject, while class users see the typed Parent property.
        ''' </summary>
        Private ReadOnly Property _IParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Set once in each constructor: the name-based constructor takes the parent schema's
        ''' "Locations" child, and the cloning constructor shares the source's schema reference.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement
        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        'Connector_ArrowSize 
        Private WithEvents _ConnectorArrowSize As DataTypes.DoubleField
        ''' <summary>
        ''' Each backing field is declared WithEvents so that the Handles clause on OnDataChanged
        ''' follows whatever object is assigned; assigning Nothing in Dispose detaches that handler.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ConnectorArrowSize As DataTypes.DoubleField
            Get
                Return _ConnectorArrowSize
            End Get
        End Property

        'Connector_Width 
        Private WithEvents _ConnectorWidth As DataTypes.DoubleField
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ConnectorWidth As DataTypes.DoubleField
            Get
                Return _ConnectorWidth
            End Get
        End Property

        'Connector_Colour 
        Private WithEvents _ConnectorColour As DataTypes.ColourDataItem
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ConnectorColour As DataTypes.ColourDataItem
            Get
                Return _ConnectorColour
            End Get
        End Property

        'Location_Size 
        Private WithEvents _LocationSize As DataTypes.DoubleField
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property LocationSize As DataTypes.DoubleField
            Get
                Return _LocationSize
            End Get
        End Property

        'Location_IDSize 
        Private WithEvents _LocationIDSize As DataTypes.DoubleField
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property LocationIDSize As DataTypes.DoubleField
            Get
                Return _LocationIDSize
            End Get
        End Property

        'ShowDemandArrows 
        Private WithEvents _ShowDemandArrows As DataTypes.BoolDataItem
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ShowDemandArrows As DataTypes.BoolDataItem
            Get
                Return _ShowDemandArrows
            End Get
        End Property

        ''' <summary>
        ''' Same as calling the two-argument constructor with SetDefaults True, so the fields start
        ''' with their default values.
        ''' </summary>
        Public Sub New(ByVal parentIn As DiagramSettings)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must be non-null with a schema that has a "Locations" child. All six fields are
        ''' created before any defaults are applied. Passing False leaves each field as constructed,
        ''' for example when values will be loaded from XML next.
        ''' </summary>
        Public Sub New(ByVal parentIn As DiagramSettings, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Locations")

            'Connector_ArrowSize 
            Me._ConnectorArrowSize = New DataTypes.DoubleField(Me, "Connector_ArrowSize")

            'Connector_Width 
            Me._ConnectorWidth = New DataTypes.DoubleField(Me, "Connector_Width")

            'Connector_Colour 
            Me._ConnectorColour = New DataTypes.ColourDataItem(Me, "Connector_Colour")

            'Location_Size 
            Me._LocationSize = New DataTypes.DoubleField(Me, "Location_Size")

            'Location_IDSize 
            Me._LocationIDSize = New DataTypes.DoubleField(Me, "Location_IDSize")

            'ShowDemandArrows 
            Me._ShowDemandArrows = New DataTypes.BoolDataItem(Me, "ShowDemandArrows")

            'Set any defaults 
            '=============== 

            If SetDefaults Then
                'Connector_ArrowSize 
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorArrowSize)

                'Connector_Width 
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorWidth)

                'Connector_Colour 
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorColour)

                'Location_Size 
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LocationSize)

                'Location_IDSize 
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LocationIDSize)

                'ShowDemandArrows 
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowDemandArrows)
            End If
        End Sub

        ''' <summary>
        ''' Gives the new object the same schemas as itemToClone without looking anything up by
        ''' name, so parentIn's schema is never consulted. No values are copied and no defaults are
        ''' applied here; Merge fills the values afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As DiagramSettings, ByVal itemToClone As LocationSettings)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            'Connector_ArrowSize 
            Me._ConnectorArrowSize = New DataTypes.DoubleField(Me, itemToClone._ConnectorArrowSize.Schema)

            'Connector_Width 
            Me._ConnectorWidth = New DataTypes.DoubleField(Me, itemToClone._ConnectorWidth.Schema)

            'Connector_Colour 
            Me._ConnectorColour = New DataTypes.ColourDataItem(Me, itemToClone._ConnectorColour.Schema)

            'Location_Size 
            Me._LocationSize = New DataTypes.DoubleField(Me, itemToClone._LocationSize.Schema)

            'Location_IDSize 
            Me._LocationIDSize = New DataTypes.DoubleField(Me, itemToClone._LocationIDSize.Schema)

            'ShowDemandArrows 
            Me._ShowDemandArrows = New DataTypes.BoolDataItem(Me, itemToClone._ShowDemandArrows.Schema)
        End Sub

        ''' <summary>
        ''' Stays False until the first Dispose call and is never reset, so the cleanup below runs
        ''' at most once.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' On a second call the outer check skips all cleanup. After disposal the field properties
        ''' return Nothing, so other members that read the fields must not be called.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    'dispose managed resources

                    'Connector_ArrowSize 
                    Call _ConnectorArrowSize.Dispose()
                    _ConnectorArrowSize = Nothing

                    'Connector_Width 
                    Call _ConnectorWidth.Dispose()
                    _ConnectorWidth = Nothing

                    'Connector_Colour 
                    Call _ConnectorColour.Dispose()
                    _ConnectorColour = Nothing

                    'Location_Size 
                    Call _LocationSize.Dispose()
                    _LocationSize = Nothing

                    'Location_IDSize 
                    Call _LocationIDSize.Dispose()
                    _LocationIDSize = Nothing

                    'ShowDemandArrows 
                    Call _ShowDemandArrows.Dispose()
                    _ShowDemandArrows = Nothing

                    _Parent = Nothing
                End If
            End If
            ' Set outside both checks so a call with disposing False also marks the object as
            ' disposed without touching the managed fields.
            _IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Call Dispose(True)
            ' The managed cleanup has already run, so the runtime is told not to finalize this
            ' object.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>Performs a deep clone of this item.</summary>
        ''' <param name="parentOfClone">The parent item of the newly created item.</param>
        ''' <returns>The newly created item.</returns>
        Public Function Merge(ByVal parentOfClone As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Builds the copy in two steps: the cloning constructor shares the schemas, then
            ' AddChild(Me) copies each of this object's values into it. The CType throws
            ' InvalidCastException if parentOfClone is a different non-null type.
            Dim newItem As New LocationSettings(CType(parentOfClone, DiagramSettings), Me)
            Call newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Copies the six field values from itemToCopyFrom into this object's existing fields; no
        ''' new node is added. The cast throws if the argument is not a LocationSettings.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim newItem As LocationSettings = CType(itemToCopyFrom, LocationSettings)

            'Connector_ArrowSize 
            Call Me._ConnectorArrowSize.CopyFrom(newItem._ConnectorArrowSize)

            'Connector_Width 
            Call Me._ConnectorWidth.CopyFrom(newItem._ConnectorWidth)

            'Connector_Colour 
            Call Me._ConnectorColour.CopyFrom(newItem._ConnectorColour)

            'Location_Size 
            Call Me._LocationSize.CopyFrom(newItem._LocationSize)

            'Location_IDSize 
            Call Me._LocationIDSize.CopyFrom(newItem._LocationIDSize)

            'ShowDemandArrows 
            Call Me._ShowDemandArrows.CopyFrom(newItem._ShowDemandArrows)
        End Sub

        ''' <summary>
        ''' Looks up each of the six element names as a child of xmlNode. An element that is absent
        ''' leaves the current value unchanged, so defaults set by the constructor survive a partial
        ''' document. Double fields load through LoadFromXml, while the colour and boolean fields
        ''' use their own ReadXml.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
            Dim tmpNode As XmlNode

            'Connector_ArrowSize 
            tmpNode = xmlNode.SelectSingleNode("Connector_ArrowSize")
            If tmpNode IsNot Nothing Then
                Call Me._ConnectorArrowSize.LoadFromXml(tmpNode)
            End If

            'Connector_Width 
            tmpNode = xmlNode.SelectSingleNode("Connector_Width")
            If tmpNode IsNot Nothing Then
                Call Me._ConnectorWidth.LoadFromXml(tmpNode)
            End If

            'Connector_Colour 
            tmpNode = xmlNode.SelectSingleNode("Connector_Colour")
            If tmpNode IsNot Nothing Then
                Call Me._ConnectorColour.ReadXml(tmpNode)
            End If

            'Location_Size 
            tmpNode = xmlNode.SelectSingleNode("Location_Size")
            If tmpNode IsNot Nothing Then
                Call Me._LocationSize.LoadFromXml(tmpNode)
            End If

            'Location_IDSize 
            tmpNode = xmlNode.SelectSingleNode("Location_IDSize")
            If tmpNode IsNot Nothing Then
                Call Me._LocationIDSize.LoadFromXml(tmpNode)
            End If

            'ShowDemandArrows 
            tmpNode = xmlNode.SelectSingleNode("ShowDemandArrows")
            If tmpNode IsNot Nothing Then
                Call Me._ShowDemandArrows.ReadXml(tmpNode)
            End If
        End Sub

        Public Sub WriteText(ByVal xmlOutput As IO.StreamWriter) Implements Core.IModelObject.WriteText
            ' When the checker rejects this schema, nothing is written at all, not even an empty
            ' Locations element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                ' The opening and closing tags use WriteLine but the children use Write, so all
                ' six child elements appear on one line between them, in the same order WriteXml
                ' reads them.
                xmlOutput.WriteLine("<Locations>")

                'Connector_ArrowSize 
                Dim tmp As String = Me._ConnectorArrowSize.ToXmlValue()

                ' An empty value becomes a self-closing element: "" gives <Connector_ArrowSize/>,
                ' while "2.5" gives <Connector_ArrowSize>2.5</Connector_ArrowSize>. The value is
                ' inserted as returned, with no escaping applied here.
                If tmp = "" Then
                    xmlOutput.Write("<Connector_ArrowSize/>")
                Else
                    xmlOutput.Write("<Connector_ArrowSize>" & tmp & "</Connector_ArrowSize>")
                End If

                'Connector_Width 
                tmp = Me._ConnectorWidth.ToXmlValue()

                If tmp = "" Then
                    xmlOutput.Write("<Connector_Width/>")
                Else
                    xmlOutput.Write("<Connector_Width>" & tmp & "</Connector_Width>")
                End If

                'Connector_Colour 
                tmp = Me._ConnectorColour.WriteXml()

                If tmp = "" Then
                    xmlOutput.Write("<Connector_Colour/>")
                Else
                    xmlOutput.Write("<Connector_Colour>" & tmp & "</Connector_Colour>")
                End If

                'Location_Size 
                tmp = Me._LocationSize.ToXmlValue()

                If tmp = "" Then
                    xmlOutput.Write("<Location_Size/>")
                Else
                    xmlOutput.Write("<Location_Size>" & tmp & "</Location_Size>")
                End If

                'Location_IDSize 
                tmp = Me._LocationIDSize.ToXmlValue()

                If tmp = "" Then
                    xmlOutput.Write("<Location_IDSize/>")
                Else
                    xmlOutput.Write("<Location_IDSize>" & tmp & "</Location_IDSize>")
                End If

                'ShowDemandArrows 
                tmp = Me._ShowDemandArrows.WriteXml()

                If tmp = "" Then
                    xmlOutput.Write("<ShowDemandArrows/>")
                Else
                    xmlOutput.Write("<ShowDemandArrows>" & tmp & "</ShowDemandArrows>")
                End If

                xmlOutput.WriteLine("</Locations>")
            End If
        End Sub

        ''' <summary>
        ''' A single handler serves all six fields. The sender passed on is the field that changed,
        ''' not this object, so listeners can tell which setting was modified.
        ''' </summary>
        Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ConnectorArrowSize.DataChangedEvent, _ConnectorWidth.DataChangedEvent, _ConnectorColour.DataChangedEvent, _LocationSize.DataChangedEvent, _LocationIDSize.DataChangedEvent, _ShowDemandArrows.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
    End Class
End Namespace
