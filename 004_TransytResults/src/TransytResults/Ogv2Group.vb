' Holds one set of five DoubleField equation coefficients and a ModeSetting under a FuelParameters
' parent, and uses the parent schema's "OGV2" child as its own schema. Values come from defaults
' at construction, from XML child nodes through WriteXml, or from another instance through
' AddChild. Merge pairs the clone constructor with AddChild to place a copy under a new parent.
' WriteText emits the values as an <OGV2> element, but only when PermittedTrafficChecker accepts
' this schema. Each change event from the six fields is forwarded through this object's own
' DataChangedEvent, and Dispose releases the fields and drops the parent link.
Namespace TransytResults
    Public Class Ogv2Group
        Implements IDisposable
        Implements Core.IModelObject
        Implements IEquationCoefficients

        ''' <summary>
        ''' Raised once for each change in any of the six fields. The sender is the field that
        ''' changed, not this group; see Item_DataChanged.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler _
            Implements Core.IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As FuelParameters
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Set only by the constructors and cleared by Dispose, so Parent returns Nothing once the
        ''' group has been disposed with Disposing True.
        ''' </summary>
        Private _Parent As FuelParameters

        ''' <summary>
        ''' Private explicit implementation, so the hierarchy interface sees the same FuelParameters
        ''' object typed as Core.IModelObject, while public callers get the typed Parent.
        ''' </summary>
        Private ReadOnly Property Parent1 As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaModel.SchemaElement _
            Implements Core.IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Fixed at construction. New groups take the parent's "OGV2" child and clones take the
        ''' source group's schema. WriteText tests this schema for permission before writing
        ''' anything.
        ''' </summary>
        Private ReadOnly _Schema As SchemaModel.SchemaElement

        ''' <summary>
        ''' Declared WithEvents so Item_DataChanged handles their events. Assigning a field object
        ''' wires the handler, and assigning Nothing in Dispose unhooks it again.
        ''' </summary>
        Private WithEvents _A As DataTypes.DoubleField
        Private WithEvents _B As DataTypes.DoubleField
        Private WithEvents _C As DataTypes.DoubleField
        Private WithEvents _D As DataTypes.DoubleField
        Private WithEvents _E As DataTypes.DoubleField
        Private WithEvents _ECoefficientMode As ModeSetting

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CoefficientA As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientA
            Get
                Return _A
            End Get
        End Property

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CoefficientB As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientB
            Get
                Return _B
            End Get
        End Property

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CoefficientC As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientC
            Get
                Return _C
            End Get
        End Property

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CoefficientD As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientD
            Get
                Return _D
            End Get
        End Property

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property CoefficientE As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientE
            Get
                Return _E
            End Get
        End Property

        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property ECoefficientMode As ModeSetting Implements IEquationCoefficients.ECoefficientMode
            Get
                Return _ECoefficientMode
            End Get
        End Property


        Public Sub New(ByVal parentIn As FuelParameters)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The schema is looked up before any field is created, so the parent's schema must already
        ''' expose an "OGV2" child. With SetDefaults False the InitializeFieldValue calls are
        ''' skipped, and each field keeps whatever state its constructor gave it.
        ''' </summary>
        Public Sub New(ByVal parentIn As FuelParameters, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("OGV2")
            _A = New DataTypes.DoubleField(Me, "A")
            _B = New DataTypes.DoubleField(Me, "B")
            _C = New DataTypes.DoubleField(Me, "C")
            _D = New DataTypes.DoubleField(Me, "D")
            _E = New DataTypes.DoubleField(Me, "E")
            _ECoefficientMode = New ModeSetting(Me, "ECoefficientMode")

            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_A)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_B)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_C)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_D)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_E)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ECoefficientMode)
            End If
        End Sub

        ''' <summary>
        ''' Copies structure only. Each new field reuses the source field's schema, but no values
        ''' are copied and no defaults are applied. Merge follows this with AddChild to bring the
        ''' values across. The source's fields are read here, so it must not already be disposed.
        ''' </summary>
        Public Sub New(ByVal parentIn As FuelParameters, ByVal itemToClone As Ogv2Group)
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _A = New DataTypes.DoubleField(Me, itemToClone._A.Schema)
            _B = New DataTypes.DoubleField(Me, itemToClone._B.Schema)
            _C = New DataTypes.DoubleField(Me, itemToClone._C.Schema)
            _D = New DataTypes.DoubleField(Me, itemToClone._D.Schema)
            _E = New DataTypes.DoubleField(Me, itemToClone._E.Schema)
            _ECoefficientMode = New ModeSetting(Me, itemToClone._ECoefficientMode.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        Private _IsDisposed As Boolean

        ''' <summary>
        ''' The _IsDisposed check makes repeated calls do nothing further. The flag is set even when
        ''' Disposing is False, and in that case the fields and parent are left untouched. Each
        ''' field is disposed before its reference is cleared.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
            If Not _IsDisposed Then
                If Disposing Then
                    Me._A.Dispose()
                    Me._A = Nothing
                    Me._B.Dispose()
                    Me._B = Nothing
                    Me._C.Dispose()
                    Me._C = Nothing
                    Me._D.Dispose()
                    Me._D = Nothing
                    Me._E.Dispose()
                    Me._E = Nothing
                    Me._ECoefficientMode.Dispose()
                    Me._ECoefficientMode = Nothing
                    _Parent = Nothing
                End If
            End If
            _IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' This class declares no Finalize, so the call only has an effect for a derived class
            ' that adds one.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Builds a copy under parent2: the clone constructor reproduces the schemas, then
        ''' AddChild(Me) copies the six values into it. parent2 must be a FuelParameters, otherwise
        ''' DirectCast throws InvalidCastException. This group itself is left unchanged and still
        ''' attached to its own parent.
        ''' </summary>
        Public Function Merge(parent2 As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim parentGroup = DirectCast(parent2, FuelParameters)
            Dim Clone2 = New Ogv2Group(parentGroup, Me)

            Clone2.AddChild(Me)

            Return Clone2
        End Function

        ''' <summary>
        ''' Overwrites this group's six values with those of source, field by field and in
        ''' declaration order. Source must be an Ogv2Group, otherwise DirectCast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim sourceGroup = DirectCast(source, Ogv2Group)
            Me._A.CopyFrom(sourceGroup._A)
            Me._B.CopyFrom(sourceGroup._B)
            Me._C.CopyFrom(sourceGroup._C)
            Me._D.CopyFrom(sourceGroup._D)
            Me._E.CopyFrom(sourceGroup._E)
            Me._ECoefficientMode.CopyFrom(sourceGroup._ECoefficientMode)
        End Sub

        ''' <summary>
        ''' Loads rather than saves. For each of the six fields it looks for a direct child element
        ''' of node with the matching tag name and loads that field from it. A missing child leaves
        ''' the field's current value in place. For example, a node holding only &lt;B&gt; updates B
        ''' and keeps A, C, D, E and the mode as they were.
        ''' </summary>
        Public Sub WriteXml(ByVal node As Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim childNode As Xml.XmlNode
            childNode = node.SelectSingleNode("A")
            If childNode IsNot Nothing Then
                Me._A.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("B")
            If childNode IsNot Nothing Then
                Me._B.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("C")
            If childNode IsNot Nothing Then
                Me._C.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("D")
            If childNode IsNot Nothing Then
                Me._D.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("E")
            If childNode IsNot Nothing Then
                Me._E.LoadFromXml(childNode)
            End If
            childNode = node.SelectSingleNode("ECoefficientMode")
            If childNode IsNot Nothing Then
                Me._ECoefficientMode.LoadFromXml(childNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes nothing at all, not even the wrapper tags, when PermittedTrafficChecker rejects
        ''' this object's schema. The &lt;OGV2&gt; tags end with line breaks, but the six field
        ''' elements are written back to back on a single line between them.
        ''' </summary>
        Public Sub WriteText(streamWriter As IO.StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.WriteLine("<OGV2>")
                Dim xmlValue As String
                xmlValue = _A.ToXmlValue()
                ' An empty value becomes a self-closing element: "" gives <A/>, while "2.5" gives
                ' <A>2.5</A>. The same rule applies to each field below.
                If xmlValue = "" Then
                    streamWriter.Write("<A/>")
                Else
                    streamWriter.Write("<A>" & xmlValue & "</A>")
                End If

                xmlValue = _B.ToXmlValue()
                If xmlValue = "" Then
                    streamWriter.Write("<B/>")
                Else
                    streamWriter.Write("<B>" & xmlValue & "</B>")
                End If

                xmlValue = _C.ToXmlValue()
                If xmlValue = "" Then
                    streamWriter.Write("<C/>")
                Else
                    streamWriter.Write("<C>" & xmlValue & "</C>")
                End If

                xmlValue = _D.ToXmlValue()
                If xmlValue = "" Then
                    streamWriter.Write("<D/>")
                Else
                    streamWriter.Write("<D>" & xmlValue & "</D>")
                End If

                xmlValue = _E.ToXmlValue()
                If xmlValue = "" Then
                    streamWriter.Write("<E/>")
                Else
                    streamWriter.Write("<E>" & xmlValue & "</E>")
                End If

                ' The mode is serialised through StringNodeBase.SaveToXml instead of ToXmlValue,
                ' under the same empty-to-self-closing rule.
                xmlValue = CType(_ECoefficientMode, DataTypes.StringNodeBase).SaveToXml()
                If xmlValue = "" Then
                    streamWriter.Write("<ECoefficientMode/>")
                Else
                    streamWriter.Write("<ECoefficientMode>" & xmlValue & "</ECoefficientMode>")
                End If
                streamWriter.WriteLine("</OGV2>")
            End If
        End Sub

        ''' <summary>
        ''' One shared handler for all six fields. It passes the original sender and arguments
        ''' through unchanged, so listeners on the group can tell which field changed.
        ''' </summary>
        Private Sub Item_DataChanged(
            ByVal sender As Core.IHierarchyNode,
            ByVal e As Core.IDataChangeArgs) _
            Handles _A.DataChangedEvent, _B.DataChangedEvent, _C.DataChangedEvent,
                    _D.DataChangedEvent, _E.DataChangedEvent, _ECoefficientMode.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)

        End Sub

    End Class

End Namespace
