' Keeps the A to E equation coefficients and the E-coefficient mode for the "OGV1" element under a
' FuelParameters parent. Change events from the six fields are re-raised as this object's
' DataChangedEvent. WriteXml fills the fields from an XML node, AddChild copies them from another
' Ogv1Settings, and WriteText emits them as an OGV1 fragment. Merge pairs the clone constructor,
' which only shares schemas, with AddChild, which supplies the values.
Imports System.IO
Imports System.Xml
Imports Core
Imports Utilities

Namespace TransytResults
Public Class Ogv1Settings
    Implements IDisposable, IModelObject, IEquationCoefficients

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


    ''' <summary>
    ''' Cleared on Dispose, after which Parent and the interface view of it both return Nothing.
    ''' </summary>
    Dim _Parent As FuelParameters
    Public ReadOnly Property Parent() As FuelParameters
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Either looked up as "OGV1" under the parent's schema or taken from the clone source, and
    ''' used by WriteText to decide whether to write anything.
    ''' </summary>
    Private ReadOnly _BaseSchemaItem As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _BaseSchemaItem
        End Get
    End Property


    ''' <summary>
    ''' Declared WithEvents so its DataChangedEvent reaches DataModifiedHandler, like the other
    ''' fields.
    ''' </summary>
    Private WithEvents _A As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CoefficientA() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientA
        Get
            Return _A
        End Get
    End Property

    Private WithEvents _B As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CoefficientB() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientB
        Get
            Return _B
        End Get
    End Property

    Private WithEvents _C As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CoefficientC() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientC
        Get
            Return _C
        End Get
    End Property

    Private WithEvents _D As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CoefficientD() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientD
        Get
            Return _D
        End Get
    End Property

    Private WithEvents _E As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CoefficientE() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientE
        Get
            Return _E
        End Get
    End Property

    Private WithEvents _ECoefficientMode As ModeSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ECoefficientMode() As ModeSetting Implements IEquationCoefficients.ECoefficientMode
        Get
            Return _ECoefficientMode
        End Get
    End Property


    Public Sub New(parentIn As FuelParameters)
        Me.New(parentIn, True)
    End Sub


    ''' <summary>
    ''' With SetDefaults False the fields skip InitializeFieldValue and stay as constructed, ready
    ''' to be filled some other way.
    ''' </summary>
    Public Sub New(parentIn As FuelParameters, SetDefaults As Boolean)
        _Parent = parentIn

        ' The parent and its schema must exist already; a Nothing parent throws here.
        _BaseSchemaItem = _Parent.Schema.Children("OGV1")

        _A = New DataTypes.DoubleField(Me, "A")
        _B = New DataTypes.DoubleField(Me, "B")
        _C = New DataTypes.DoubleField(Me, "C")
        _D = New DataTypes.DoubleField(Me, "D")
        _E = New DataTypes.DoubleField(Me, "E")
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
    ''' Shares each field's schema with itemToClone but copies no values and sets no defaults; the
    ''' values must come from a later AddChild.
    ''' </summary>
    Public Sub New(parentIn As FuelParameters, itemToClone As Ogv1Settings)
        _Parent = parentIn

        _BaseSchemaItem = itemToClone.Schema

        _A = New DataTypes.DoubleField(Me, itemToClone._A.Schema)
        _B = New DataTypes.DoubleField(Me, itemToClone._B.Schema)
        _C = New DataTypes.DoubleField(Me, itemToClone._C.Schema)
        _D = New DataTypes.DoubleField(Me, itemToClone._D.Schema)
        _E = New DataTypes.DoubleField(Me, itemToClone._E.Schema)
        _ECoefficientMode = New ModeSetting(Me, itemToClone._ECoefficientMode.Schema)

    End Sub

    Private _Disposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _Disposed
        End Get
    End Property


    ''' <summary>
    ''' Only the first call with disposing True releases the six fields and the parent; repeated
    ''' calls skip the work because _Disposed is already set.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If _Disposed = False Then
            If disposing Then
                'Dispose of managed objects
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

                _Parent = Nothing
            End If
        End If
        ' Set whatever disposing was, so a call with False also marks the object disposed without
        ' releasing the fields.
        _Disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Fails with InvalidCastException unless NewParent is a FuelParameters; otherwise returns a
    ''' fresh object under it carrying this object's six values.
    ''' </summary>
    Public Function Merge(NewParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParentT As FuelParameters = NewParent
        Dim newC As New Ogv1Settings(newParentT, Me)
        newC.AddChild(Me)
        Return newC
    End Function

    ''' <summary>
    ''' Replaces the values of all six fields with those of item, which must be an Ogv1Settings; any
    ''' other type fails the conversion.
    ''' </summary>
    Public Sub AddChild(item As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim itemT As Ogv1Settings = item

        _A.CopyFrom(itemT._A)
        _B.CopyFrom(itemT._B)
        _C.CopyFrom(itemT._C)
        _D.CopyFrom(itemT._D)
        _E.CopyFrom(itemT._E)
        _ECoefficientMode.CopyFrom(itemT._ECoefficientMode)
    End Sub

    ''' <summary>
    ''' Reads each field from the same-named child of xmlNode; absent children are skipped and leave
    ''' their fields untouched.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        Dim xmlSubNode As XmlNode
        xmlSubNode = xmlNode.SelectSingleNode("A")
        If Not xmlSubNode Is Nothing Then
            _A.LoadFromXml(xmlSubNode)
        End If
        xmlSubNode = xmlNode.SelectSingleNode("B")
        If Not xmlSubNode Is Nothing Then
            _B.LoadFromXml(xmlSubNode)
        End If
        xmlSubNode = xmlNode.SelectSingleNode("C")
        If Not xmlSubNode Is Nothing Then
            _C.LoadFromXml(xmlSubNode)
        End If
        xmlSubNode = xmlNode.SelectSingleNode("D")
        If Not xmlSubNode Is Nothing Then
            _D.LoadFromXml(xmlSubNode)
        End If
        xmlSubNode = xmlNode.SelectSingleNode("E")
        If Not xmlSubNode Is Nothing Then
            _E.LoadFromXml(xmlSubNode)
        End If
        xmlSubNode = xmlNode.SelectSingleNode("ECoefficientMode")
        If Not xmlSubNode Is Nothing Then
            _ECoefficientMode.LoadFromXml(xmlSubNode)
        End If
    End Sub

    ''' <summary>
    ''' Skips output entirely when the schema is not permitted for this object. Each field becomes
    ''' an element, self-closing when its text is empty; for example E with text "1.2" gives
    ''' "&lt;E&gt;1.2&lt;/E&gt;", and all six sit on one line inside the OGV1 tags.
    ''' </summary>
    Public Sub WriteText(textWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _BaseSchemaItem) = False Then Exit Sub

        textWriter.WriteLine("<OGV1>")
        Dim OutputStr As String

        OutputStr = _A.ToXmlValue()
        If OutputStr = "" Then
            textWriter.Write("<A/>")
        Else
            textWriter.Write("<A>" & OutputStr & "</A>")
        End If
        OutputStr = _B.ToXmlValue()
        If OutputStr = "" Then
            textWriter.Write("<B/>")
        Else
            textWriter.Write("<B>" & OutputStr & "</B>")
        End If
        OutputStr = _C.ToXmlValue()
        If OutputStr = "" Then
            textWriter.Write("<C/>")
        Else
            textWriter.Write("<C>" & OutputStr & "</C>")
        End If
        OutputStr = _D.ToXmlValue()
        If OutputStr = "" Then
            textWriter.Write("<D/>")
        Else
            textWriter.Write("<D>" & OutputStr & "</D>")
        End If
        OutputStr = _E.ToXmlValue()
        If OutputStr = "" Then
            textWriter.Write("<E/>")
        Else
            textWriter.Write("<E>" & OutputStr & "</E>")
        End If
        ' The mode is cast to StringNodeBase and written with SaveToXml, unlike the doubles, which
        ' use ToXmlValue.
        OutputStr = CType(_ECoefficientMode, DataTypes.StringNodeBase).SaveToXml()
        If OutputStr = "" Then
            textWriter.Write("<ECoefficientMode/>")
        Else
            textWriter.Write("<ECoefficientMode>" & OutputStr & "</ECoefficientMode>")
        End If

        textWriter.WriteLine("</OGV1>")
    End Sub


    ''' <summary>
    ''' Passes each field's change upward unchanged, with the field itself as sender.
    ''' </summary>
    Private Sub DataModifiedHandler(sender As IHierarchyNode, e As IDataChangeArgs) Handles _A.DataChangedEvent, _B.DataChangedEvent, _C.DataChangedEvent, _D.DataChangedEvent, _E.DataChangedEvent, _ECoefficientMode.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
