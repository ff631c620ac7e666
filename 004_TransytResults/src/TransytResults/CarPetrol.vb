' Holds the five numeric coefficients A to E and a mode setting for one vehicle category inside a
' FuelParameters node, and exposes them through IEquationCoefficients. Each field is created
' against its own schema element. The normal constructor looks up this node's schema under the
' parent's schema. The clone constructor reuses another instance's schemas, and Merge pairs it
' with AddChild to copy values. WriteXml pulls values from child XML elements, WriteText emits
' them as XML text, and every field's change event is re-raised upward, where FuelParameters
' handles it.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports System.Xml
Imports System.IO

Namespace TransytResults
Public Class CarPetrol
    Implements System.IDisposable, IModelObject, IEquationCoefficients

#Region " Parent and schema"

    ''' <summary>
    ''' Typed view of the same parent reference that the IHierarchyNode.Parent member returns; it
    ''' becomes Nothing after Dispose.
    ''' </summary>
    Public ReadOnly Property Parent() As FuelParameters
        Get
            Return myParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Private, so the untyped parent is reachable only through the interface, while callers
    ''' holding a CarPetrol use the typed Parent property.
    ''' </summary>
    Private ReadOnly Property ParentInterface() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return myParentCollection
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mySchema
        End Get
    End Property

#End Region

#Region " Data object state"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared in Dispose, so both parent properties return Nothing on a disposed instance.
    ''' </summary>
    Private myParentCollection As FuelParameters
    ''' <summary>
    ''' ReadOnly and assigned once in a constructor; a clone shares the schema object of the
    ''' instance it was cloned from.
    ''' </summary>
    Private ReadOnly mySchema As SchemaElement

#End Region

#Region "Children"

    ''' <summary>
    ''' WithEvents lets childDataChanged handle each field's DataChangedEvent; setting these to
    ''' Nothing in Dispose also detaches that handler.
    ''' </summary>
    Private WithEvents _A As DoubleField
    Private WithEvents _B As DoubleField
    Private WithEvents _C As DoubleField
    Private WithEvents _D As DoubleField
    Private WithEvents _E As DoubleField
    Private WithEvents _ECoefficientMode As ModeSetting

    ''' <summary>
    ''' Returns the field object itself, not its value, so callers read and write the live field;
    ''' after Dispose it is Nothing.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property CoefficientA() As DoubleField Implements IEquationCoefficients.CoefficientA
        Get
            Return _A
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CoefficientB() As DoubleField Implements IEquationCoefficients.CoefficientB
        Get
            Return _B
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CoefficientC() As DoubleField Implements IEquationCoefficients.CoefficientC
        Get
            Return _C
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CoefficientD() As DoubleField Implements IEquationCoefficients.CoefficientD
        Get
            Return _D
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CoefficientE() As DoubleField Implements IEquationCoefficients.CoefficientE
        Get
            Return _E
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ECoefficientMode() As ModeSetting Implements IEquationCoefficients.ECoefficientMode
        Get
            Return _ECoefficientMode
        End Get
    End Property

#End Region


#Region " Constructor and factory method"

    ''' <summary>
    ''' Convenience overload that always initializes field defaults.
    ''' </summary>
    Public Sub New(ByVal parentIn As FuelParameters)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must be non-null and already have a schema, because this node's schema is found by
    ''' the child name "CarPetrol" under it. With SetDefaults False the fields are created but not
    ''' initialized, leaving them for a later load or copy.
    ''' </summary>
    Public Sub New(ByVal parentIn As FuelParameters, ByVal SetDefaults As Boolean)
        myParentCollection = parentIn
        mySchema = myParentCollection.Schema.Children.Item("CarPetrol")
        _A = New DoubleField(Me, "A")
        _B = New DoubleField(Me, "B")
        _C = New DoubleField(Me, "C")
        _D = New DoubleField(Me, "D")
        _E = New DoubleField(Me, "E")
        _ECoefficientMode = New ModeSetting(Me, "ECoefficientMode")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_A)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_B)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_C)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_D)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_E)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ECoefficientMode)
        End If
    End Sub

    ''' <summary>
    ''' Builds only the structure: each field gets the same schema as the source's field, but no
    ''' values are copied here; Merge supplies them afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As FuelParameters, ByVal itemToClone As CarPetrol)
        myParentCollection = parentIn
        mySchema = itemToClone.Schema
        _A = New DoubleField(Me, itemToClone._A.Schema)
        _B = New DoubleField(Me, itemToClone._B.Schema)
        _C = New DoubleField(Me, itemToClone._C.Schema)
        _D = New DoubleField(Me, itemToClone._D.Schema)
        _E = New DoubleField(Me, itemToClone._E.Schema)
        _ECoefficientMode = New ModeSetting(Me, itemToClone._ECoefficientMode.Schema)
    End Sub

#End Region

#Region " IDisposable implementation"
    ''' <summary>
    ''' Set at the end of every Dispose call, whether or not the disposing branch ran.
    ''' </summary>
    Private bool_DisposeAlreadyCalled As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return bool_DisposeAlreadyCalled
        End Get
    End Property

    ''' <summary>
    ''' On the first call with disposing True, every field is disposed and released and the parent
    ''' link is dropped. A second call finds the flag already True, skips the block and only sets
    ''' the flag again, so fields are never disposed twice.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not bool_DisposeAlreadyCalled Then
            If disposing Then
                _A.Dispose()
                _A = Nothing
                _B.Dispose()
                _B = Nothing
                _C.Dispose()
                _C = Nothing
                _D.Dispose()
                _D = Nothing
                _E.Dispose()
                _E = Nothing
                _ECoefficientMode.Dispose()
                _ECoefficientMode = Nothing
                myParentCollection = Nothing
            End If
        End If
        bool_DisposeAlreadyCalled = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime that finalization is no longer needed for this object once it has been
        ' disposed explicitly.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " IModelObject implementation"

    ''' <summary>
    ''' newParent must be a FuelParameters, otherwise CType throws InvalidCastException. The result
    ''' has this node's schemas and a copy of its values under the new parent; this instance is left
    ''' unchanged.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim result As New CarPetrol(CType(newParent, FuelParameters), Me)
        result.AddChild(Me)
        Return result
    End Function

    ''' <summary>
    ''' Overwrites each of the six fields in place with the values of the given CarPetrol; no nodes
    ''' are added. Passing a node of another type throws InvalidCastException at the cast.
    ''' </summary>
    Public Sub AddChild(ByVal itemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim item As CarPetrol = CType(itemIn, CarPetrol)
        _A.CopyFrom(item._A)
        _B.CopyFrom(item._B)
        _C.CopyFrom(item._C)
        _D.CopyFrom(item._D)
        _E.CopyFrom(item._E)
        _ECoefficientMode.CopyFrom(item._ECoefficientMode)
    End Sub

    ''' <summary>
    ''' Loads values from the direct child elements of xmlNode. Each element that is missing leaves
    ''' its field untouched. For example, a node holding only A and E updates those two and keeps B,
    ''' C, D and the mode as they were.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim node As XmlNode

        node = xmlNode.SelectSingleNode("A")
        If Not node Is Nothing Then
            _A.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("B")
        If Not node Is Nothing Then
            _B.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("C")
        If Not node Is Nothing Then
            _C.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("D")
        If Not node Is Nothing Then
            _D.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("E")
        If Not node Is Nothing Then
            _E.LoadFromXml(node)
        End If

        node = xmlNode.SelectSingleNode("ECoefficientMode")
        If Not node Is Nothing Then
            _ECoefficientMode.LoadFromXml(node)
        End If

    End Sub

    ''' <summary>
    ''' Writes nothing at all when the permission check rejects this schema. Otherwise it writes the
    ''' opening and closing tags on their own lines, with the six field elements written between
    ''' them without line breaks, in the order A, B, C, D, E, ECoefficientMode.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        Dim tempValue As String

        'write xml for current values of a node to disk
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then

            streamWriter.WriteLine("<CarPetrol>")

            tempValue = _A.ToXmlValue
            ' An empty value becomes a self-closing element: if ToXmlValue returns "" the output
            ' is "<A/>", and for a value v it is "<A>" followed by v and "</A>". The value is
            ' concatenated exactly as returned.
            If tempValue = "" Then
                streamWriter.Write("<A/>")
            Else
                streamWriter.Write("<A>" & tempValue & "</A>")
            End If

            tempValue = _B.ToXmlValue
            If tempValue = "" Then
                streamWriter.Write("<B/>")
            Else
                streamWriter.Write("<B>" & tempValue & "</B>")
            End If

            tempValue = _C.ToXmlValue
            If tempValue = "" Then
                streamWriter.Write("<C/>")
            Else
                streamWriter.Write("<C>" & tempValue & "</C>")
            End If

            tempValue = _D.ToXmlValue
            If tempValue = "" Then
                streamWriter.Write("<D/>")
            Else
                streamWriter.Write("<D>" & tempValue & "</D>")
            End If

            tempValue = _E.ToXmlValue
            If tempValue = "" Then
                streamWriter.Write("<E/>")
            Else
                streamWriter.Write("<E>" & tempValue & "</E>")
            End If

            ' The mode setting is serialized through SaveToXml rather than ToXmlValue, but the
            ' empty-versus-value rule is the same.
            tempValue = _ECoefficientMode.SaveToXml
            If tempValue = "" Then
                streamWriter.Write("<ECoefficientMode/>")
            Else
                streamWriter.Write("<ECoefficientMode>" & tempValue & "</ECoefficientMode>")
            End If

            streamWriter.WriteLine("</CarPetrol>")

        End If

    End Sub

    ''' <summary>
    ''' One handler serves all six fields. The original sender is passed on unchanged, so
    ''' subscribers above see which field changed, not this node.
    ''' </summary>
    Private Sub childDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _A.DataChangedEvent, _B.DataChangedEvent, _C.DataChangedEvent, _D.DataChangedEvent, _E.DataChangedEvent, _ECoefficientMode.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub


#End Region


End Class
End Namespace
