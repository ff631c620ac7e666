Imports System.Xml

Namespace TransytResults
''' <summary>
''' Coefficient set for the LGVPetrol vehicle class: five DoubleField values A to E plus an
''' ECoefficientMode setting. The tag names written in WriteText must match those read in WriteXml.
''' </summary>
Public Class LgvPetrolItem
    Implements IDisposable
    Implements Core.IModelObject
    Implements IEquationCoefficients

#Region " Raise event when data changes anywhere in model below this point "
    ''' <summary>
    ''' Raised only by DataChanged below, which forwards changes from the six child fields. This
    ''' item raises no change events of its own.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

#Region " Nested Classes "
    ''' <summary>
    ''' WithEvents ties each field to DataChanged. Assigning a new instance rewires the handler
    ''' automatically, and assigning Nothing drops it.
    ''' </summary>
    Private WithEvents _A As DataTypes.DoubleField
    Private WithEvents _B As DataTypes.DoubleField
    Private WithEvents _C As DataTypes.DoubleField
    Private WithEvents _D As DataTypes.DoubleField
    Private WithEvents _E As DataTypes.DoubleField
    Private WithEvents _ECoefficientMode As ModeSetting
#End Region

#Region " Private Class Constants "

#End Region

#Region " Private Class Properties "
    ''' <summary>
    ''' Set by the constructors and cleared in Dispose, so Parent returns Nothing after disposal.
    ''' </summary>
    Private m_Parent As FuelParameters  ' May point to the immediate parent or some other ancestor (grandparent etc)
    Private ReadOnly m_Schema As SchemaModel.SchemaElement
#End Region

#Region " Public Shared Access Methods "

#End Region

#Region " Public Access Methods "

#Region " Parent and Collection "

    ''' <summary>Returns the class that is directly "above" this in the XML schema hierarchy, i.e. the collection, or possibly some other ancestor.</summary>
    Public ReadOnly Property Parent() As FuelParameters  ' May point to the immediate parent or some other ancestor (grandparent etc)
        Get
            Return m_Parent
        End Get
    End Property

    ''' <summary>Returns the parent in the Data heirarchy.</summary>
    Private ReadOnly Property Parent_Data_Item() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            ' Reached only through Core.IHierarchyNode.Parent, and returns the same object as
            ' Parent.
            Return m_Parent
        End Get
    End Property

    ''' <summary>Returns the class that defines the schema that this data item should conform to.</summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_Schema
        End Get
    End Property

#End Region

#Region " Public Access Methods "
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CoefficientA() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientA
        Get
            Return _A
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CoefficientB() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientB
        Get
            Return _B
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CoefficientC() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientC
        Get
            Return _C
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CoefficientD() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientD
        Get
            Return _D
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CoefficientE() As DataTypes.DoubleField Implements IEquationCoefficients.CoefficientE
        Get
            Return _E
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ECoefficientMode() As ModeSetting Implements IEquationCoefficients.ECoefficientMode
        Get
            Return _ECoefficientMode
        End Get
    End Property

#End Region ' Public Access Methods

#Region " Public Access Properties "
#End Region

#Region " Public Static Access Properties "
#End Region

#End Region

#Region " Private Class Methods "

#End Region

#Region " Constructors "

    ''' <summary>REQUIRED FOR GUI DATA BINDING For new objects the data model must define properties for each object which could not be created at compile time.</summary>
    Public Sub New(ByVal parentIn As FuelParameters)
        ' Defaults are always applied on this path.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>Called from New() to set up child objects, optionally with default values.</summary>
    Public Sub New(ByVal parentIn As FuelParameters, ByVal SetDefaults As Boolean)
        m_Parent = parentIn
        ' parentIn must not be Nothing, and its schema must have an "LGVPetrol" child. The schema
        ' is fetched here before any field exists.
        m_Schema = m_Parent.Schema.Children("LGVPetrol")
        ' The fields must exist before the defaults step below, which works on these instances.
        _A = New DataTypes.DoubleField(Me, "A")
        _B = New DataTypes.DoubleField(Me, "B")
        _C = New DataTypes.DoubleField(Me, "C")
        _D = New DataTypes.DoubleField(Me, "D")
        _E = New DataTypes.DoubleField(Me, "E")
        _ECoefficientMode = New ModeSetting(Me, "ECoefficientMode")
        'Set defaults if required
        If SetDefaults Then
            ' Skipped when SetDefaults is False. The fields then hold only what their constructors
            ' set until values are loaded or copied in.
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_A)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_B)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_C)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_D)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_E)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ECoefficientMode)
        End If
    End Sub

    ''' <summary>Called to create a new one if this class (making a copy), add it to it's parent collection, and returns the new class</summary>
    Public Sub New(ByVal parentIn As FuelParameters, ByVal itemToClone As LgvPetrolItem)
        'Create the new child objects
        m_Parent = parentIn
        ' This reuses the source item's schema objects instead of looking them up through
        ' parentIn, so parentIn is not dereferenced in this constructor.
        m_Schema = itemToClone.Schema
        ' This creates empty fields bound to the source schema. No values are copied and no
        ' defaults are applied, so AddChild must follow, as Merge does.
        _A = New DataTypes.DoubleField(Me, itemToClone._A.Schema)
        _B = New DataTypes.DoubleField(Me, itemToClone._B.Schema)
        _C = New DataTypes.DoubleField(Me, itemToClone._C.Schema)
        _D = New DataTypes.DoubleField(Me, itemToClone._D.Schema)
        _E = New DataTypes.DoubleField(Me, itemToClone._E.Schema)
        _ECoefficientMode = New ModeSetting(Me, itemToClone._ECoefficientMode.Schema)
    End Sub

#End Region

#Region " Dispose and IsDisposed "

    ''' <summary>
    ''' Set True by Dispose(Boolean) whether or not Disposing is True. Once it is set, later Dispose
    ''' calls do nothing.
    ''' </summary>
    Private m_IsDisposed As Boolean

    ''' <summary>True if this instance has been disposed.</summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property

    ''' <summary>Disposes this instance</summary>
    Protected Overridable Sub Dispose(ByVal Disposing As Boolean)
        'Do nothing if already disposed -
        If Not m_IsDisposed Then
            'Do this if we are disposing -
            If Disposing Then
                'No unmanaged resources, but managed resources to dispose -
                'Dispose of any managed resources.
                _A.Dispose() : _A = Nothing
                ' Setting each field to Nothing also detaches its WithEvents handler. A disposed
                ' item therefore forwards no more changes, and its Coefficient properties return
                ' Nothing.
                _B.Dispose() : _B = Nothing
                _C.Dispose() : _C = Nothing
                _D.Dispose() : _D = Nothing
                _E.Dispose() : _E = Nothing
                _ECoefficientMode.Dispose() : _ECoefficientMode = Nothing
                'Remove this from it's parent -
                m_Parent = Nothing
            End If
            'Put code to free unmanaged resources here (Objects with Finalize() methods)
        End If
        'Make sure IsDisposed is true
        m_IsDisposed = True
    End Sub

    ''' <summary>Disposes this instance.  Calls Dispose(True) to dispose this and then GC.SuppressFinalize(Me)</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Pasting or Cloning or Clearing "

    ''' <summary>Called to create a new one if this class (making a copy), add it to it's parent collection, and returns the new class</summary>
    Public Function Merge(ByVal CloneParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge

        'Find the parent collection
        Dim prnt As FuelParameters = CType(CloneParentIn, FuelParameters)

        'Create the new clone item
        Dim newItem As New TransytResults.LgvPetrolItem(prnt, Me)

        'Copy all public properties exactly using the interface
        newItem.AddChild(Me)

        'Return the item
        Return newItem

    End Function

    ''' <summary>Pastes all properties that can be pasted, but does not resolve any external links, just tries to paste the same link if possible.</summary>
    Public Sub AddChild(ByVal ItemToPaste As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        ' ItemToPaste must be an LgvPetrolItem, otherwise CType throws. A CarDieselItem cannot be
        ' pasted here even though it has the same coefficients. Passing Nothing fails on the first
        ' field access.
        With CType(ItemToPaste, LgvPetrolItem)
            ' Values go into this item's existing field instances, so their schema links and event
            ' handlers stay in place.
            Me._A.CopyFrom(._A)
            Me._B.CopyFrom(._B)
            Me._C.CopyFrom(._C)
            Me._D.CopyFrom(._D)
            Me._E.CopyFrom(._E)
            Me._ECoefficientMode.CopyFrom(._ECoefficientMode)
        End With

    End Sub

#End Region ' Pasting

#Region " Serialisation "

    ''' <summary>Reconstructs the data model of this object from XML by reading the XmlNode object passed in.</summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml

        ' _A

        Dim nodeA As XmlNode = node.SelectSingleNode("A")
        ' A missing element leaves that field unchanged. A file without "A" keeps the default or
        ' earlier value.
        If nodeA IsNot Nothing Then
            _A.LoadFromXml(nodeA)
        End If

        ' _B

        Dim nodeB As XmlNode = node.SelectSingleNode("B")
        If nodeB IsNot Nothing Then
            _B.LoadFromXml(nodeB)
        End If

        ' _C

        Dim nodeC As XmlNode = node.SelectSingleNode("C")
        If nodeC IsNot Nothing Then
            _C.LoadFromXml(nodeC)
        End If

        ' _D

        Dim nodeD As XmlNode = node.SelectSingleNode("D")
        If nodeD IsNot Nothing Then
            _D.LoadFromXml(nodeD)
        End If

        ' _E

        Dim nodeE As XmlNode = node.SelectSingleNode("E")
        If nodeE IsNot Nothing Then
            _E.LoadFromXml(nodeE)
        End If

        ' _ECoefficientMode

        Dim nodeMode As XmlNode = node.SelectSingleNode("ECoefficientMode")
        If nodeMode IsNot Nothing Then
            _ECoefficientMode.LoadFromXml(nodeMode)
        End If

    End Sub

    ''' <summary>Serialises the data model of this object to XML by writing directly to the StreamWriter object passed in.</summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When this returns, nothing is written, not even the LGVPetrol wrapper, so the item is
        ' absent from the output.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) = False Then Return

        ' Output shape: the wrapper tags sit on their own lines and the six children share one
        ' line. For example, with A's text "1.5" and B empty: <LGVPetrol>, then <A>1.5</A><B/>...,
        ' then </LGVPetrol>.
        writer.WriteLine("<LGVPetrol>")

        Dim s As String

        ' _A

        s = _A.ToXmlValue()
        ' An empty value is still written as a self-closing tag. The element therefore exists on
        ' reload, and WriteXml passes it to LoadFromXml.
        If s = "" Then
            writer.Write("<A/>")
        Else
            ' s is inserted without escaping, so ToXmlValue must already return text that is valid
            ' as element content.
            writer.Write("<A>" & s & "</A>")
        End If

        ' _B

        s = _B.ToXmlValue()
        If s = "" Then
            writer.Write("<B/>")
        Else
            writer.Write("<B>" & s & "</B>")
        End If

        ' _C

        s = _C.ToXmlValue()
        If s = "" Then
            writer.Write("<C/>")
        Else
            writer.Write("<C>" & s & "</C>")
        End If

        ' _D

        s = _D.ToXmlValue()
        If s = "" Then
            writer.Write("<D/>")
        Else
            writer.Write("<D>" & s & "</D>")
        End If

        ' _E

        s = _E.ToXmlValue()
        If s = "" Then
            writer.Write("<E/>")
        Else
            writer.Write("<E>" & s & "</E>")
        End If

        ' _ECoefficientMode

        s = CType(_ECoefficientMode, DataTypes.StringNodeBase).SaveToXml()
        ' The mode uses SaveToXml instead of ToXmlValue but follows the same empty-tag rule.
        If s = "" Then
            writer.Write("<ECoefficientMode/>")
        Else
            writer.Write("<ECoefficientMode>" & s & "</ECoefficientMode>")
        End If

        writer.WriteLine("</LGVPetrol>")

    End Sub

#End Region

#Region " Event Handlers for Nested Classes "

    ''' <summary>
    ''' sender is passed through unchanged, so listeners receive the child field that changed, not
    ''' this item.
    ''' </summary>
    Private Sub DataChanged(ByVal sender As Core.IHierarchyNode, ByVal ChangeDetails As Core.IDataChangeArgs) Handles _A.DataChangedEvent, _B.DataChangedEvent, _C.DataChangedEvent, _D.DataChangedEvent, _E.DataChangedEvent, _ECoefficientMode.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, ChangeDetails)
    End Sub

#End Region

End Class
End Namespace
