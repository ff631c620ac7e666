' Holds the "Advanced" settings of a path segment flow: one Detectors field of type MetaCSV, whose
' change events are passed on as this object's own DataChangedEvent. Merge builds a copy under a
' new parent in two steps. First the clone constructor makes a field that shares the source's
' schema, then AddChild copies the value across. WriteXml loads the value from a "Detectors" child
' node, and WriteText emits it inside an "<Advanced>" element unless the schema is not permitted.
' Dispose releases the field and drops the parent link.
Namespace TransytResults
Public Class PathSegmentFlowsAdvanced
    Implements System.IDisposable, Core.IModelObject, IAdvancedSettings

    Private _Parent As PathSegmentFlow
    Private WithEvents _Detectors As Framework.DataModel.Types.MetaCSV

    'constructor for PathSegmentFlowsAdvanced
    Public Sub New (parentIn as PathSegmentFlow)
        Me.New(parentIn, True)
    End Sub

    'constructor for PathSegmentFlowsAdvanced
    Public Sub New (parentIn as PathSegmentFlow, SetDefaults as Boolean)
        MyBase.New()
        _Parent = parentIn
        ' The parent's schema must have an "Advanced" child; this assigns the backing field of the
        ' auto-implemented Schema property.
        _Schema = _Parent.Schema.Children("Advanced")
        _Detectors = new Framework.DataModel.Types.MetaCSV(Me, "Detectors")

        ' With SetDefaults False the field is left exactly as its constructor made it; the
        ' one-argument constructor always passes True.
        if SetDefaults then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Detectors)
        end if

    End Sub

    'clone constructor for PathSegmentFlowsAdvanced
    Public Sub New (parentIn as PathSegmentFlow, itemToClone as PathSegmentFlowsAdvanced)
        MyBase.New()
        _Parent = parentIn
        ' Reuses the source's schema objects instead of looking them up through parentIn, and
        ' copies no value; Merge calls AddChild for that.
        _Schema = itemToClone.Schema
        _Detectors = new Framework.DataModel.Types.MetaCSV(Me, itemToClone._Detectors.Schema)

    End Sub

    Public ReadOnly Property IsDisposed as Boolean Implements Core.IModelObject.IsDisposed
    Get
        Return _bDisposed
    End Get
    End Property

    Dim _bDisposed as Boolean = false

    Protected Overridable Overloads Sub Dispose(disposing as Boolean)

    ' The guard makes repeat calls do nothing; _bDisposed is set even when disposing is False, so
    ' a later call with True releases nothing.
    If Not _bDisposed Then
        If disposing Then
            _Detectors.Dispose() : _Detectors = nothing
            _Parent = nothing
        End if
    End if

    _bDisposed = True
    End Sub

    Public Overloads Sub Dispose() implements System.IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' The caller argument is the field that raised the change, not this object.
    ''' </summary>
    Private Sub DoDataChanged(caller as Core.IHierarchyNode, e as Core.IDataChangeArgs) Handles _Detectors.DataChangedEvent
        RaiseEvent DataChangedEvent(caller, e) 
    End Sub

    Public ReadOnly Property Parent as PathSegmentFlow
    Get
        Return _Parent
    End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent as Core.IModelObject implements Core.IHierarchyNode.Parent
    Get
        Return _Parent
    End Get
    End Property

    Public ReadOnly Property Schema as SchemaModel.SchemaElement implements Core.IHierarchyNode.Schema

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Detectors as Framework.DataModel.Types.MetaCSV
    Get
        Return _Detectors
    End Get
    End Property

    Public Function Merge(parentIn as Core.IModelObject) as Core.IModelObject implements Core.IModelObject.Merge

        ' parentIn is typed as IModelObject but the constructor takes a PathSegmentFlow, so it is
        ' converted implicitly and must be of that type.
        Dim clone as new PathSegmentFlowsAdvanced(parentIn, Me) 
        clone.AddChild(Me)    
        Merge = clone

    End Function

    Public Sub AddChild (ItemToCopy as Core.IHierarchyNode) implements Core.IHierarchyNode.AddChild
        Dim PL as PathSegmentFlowsAdvanced
        ' This is an implicit narrowing conversion, so ItemToCopy must be a
        ' PathSegmentFlowsAdvanced or the assignment throws InvalidCastException.
        PL = ItemToCopy
        Me._Detectors.CopyFrom(PL._Detectors)
    End Sub

    Public Sub WriteXml (xmlNode as System.Xml.XmlNode) implements Core.IModelObject.WriteXml
        Dim pnNode as System.Xml.XmlNode

        ' A missing Detectors node leaves the current value unchanged instead of clearing it.
        pnNode = xmlNode.SelectSingleNode("Detectors")
        If pnNode IsNot Nothing Then
            _Detectors.ReadXml(pnNode)
        End If

    End Sub

    Public Sub WriteText (sw as System.IO.StreamWriter) implements Core.IModelObject.WriteText
        Dim strXml as String

        ' When the schema is not permitted nothing is written, not even the wrapper element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False then Exit Sub

        sw.WriteLine("<Advanced>")
        strXml = _Detectors.WriteXml
        ' Example: empty text gives "<Advanced>" on one line and "<Detectors/></Advanced>" on the
        ' next, because only the wrapper tags use WriteLine.
        If strXml = "" Then
            sw.Write("<Detectors/>")
        Else
            sw.Write("<Detectors>" & strXml & "</Detectors>")
        End If

        sw.WriteLine("</Advanced>")

    End Sub


End Class
End Namespace
