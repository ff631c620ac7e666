Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' The results of one controller stream for one time segment: the penalty costs of the run.
''' </summary>
Public Class ControllerStreamResults
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.ITimeSegmentItem, BendContracts.IResult

    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    Private _Parent As ControllerStream
    Public ReadOnly Property Parent As ControllerStream
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed

    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment As DataTypes.ReportedIntField Implements Core.ITimeSegmentItem.AttTimesegment,BendContracts.IResult.AttTimesegment
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CostOfPenalties As DataTypes.DoubleField Implements BendContracts.IResult.CostOfPenalties
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IntergreenBrokenPenalty As DataTypes.DoubleField Implements BendContracts.IResult.IntergreenBrokenPenalty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PhaseMinMaxPenalty As DataTypes.DoubleField Implements BendContracts.IResult.PhaseMinMaxPenalty
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property StageConstraintBrokenPenalty As DataTypes.DoubleField Implements BendContracts.IResult.StageConstraintBrokenPenalty

    Public Sub New(ByVal parentIn As ControllerStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema is looked up under the parent's "Results" child, so parentIn must not be Nothing.
    ''' With SetDefaults False the values are left for a load that follows at once.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStream, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        _Schema = parentIn.Schema.Children("Results")
        _AttTimesegment = New DataTypes.ReportedIntField(Me, "TimeSegment")
        _CostOfPenalties = New DataTypes.DoubleField(Me, "CostOfPenalties")
        _IntergreenBrokenPenalty = New DataTypes.DoubleField(Me, "IntergreenBrokenPenalty")
        _PhaseMinMaxPenalty = New DataTypes.DoubleField(Me, "PhaseMinMaxPenalty")
        _StageConstraintBrokenPenalty = New DataTypes.DoubleField(Me, "StageConstraintBrokenPenalty")
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttTimesegment)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CostOfPenalties)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IntergreenBrokenPenalty)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PhaseMinMaxPenalty)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageConstraintBrokenPenalty)
        End If
        HookChildren()
    End Sub
    ''' <summary>
    ''' Cloning constructor: the same structure and schemas as itemToClone, no values. Merge copies
    ''' the values in afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStream, ByVal itemToClone As ControllerStreamResults)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _AttTimesegment = New DataTypes.ReportedIntField(Me, itemToClone._AttTimesegment.Schema)
        _CostOfPenalties = New DataTypes.DoubleField(Me, itemToClone._CostOfPenalties.Schema)
        _IntergreenBrokenPenalty = New DataTypes.DoubleField(Me, itemToClone._IntergreenBrokenPenalty.Schema)
        _PhaseMinMaxPenalty = New DataTypes.DoubleField(Me, itemToClone._PhaseMinMaxPenalty.Schema)
        _StageConstraintBrokenPenalty = New DataTypes.DoubleField(Me, itemToClone._StageConstraintBrokenPenalty.Schema)
        HookChildren()
    End Sub

    ''' <summary>The value items, in the order of LeafNames.</summary>
    Private Function Leaves() As Core.IXmlTextSerializable()
        Return New Core.IXmlTextSerializable() {_AttTimesegment, _CostOfPenalties, _IntergreenBrokenPenalty, _PhaseMinMaxPenalty, _StageConstraintBrokenPenalty}
    End Function
    Private Shared ReadOnly LeafNames As String() = {"@TimeSegment", "CostOfPenalties", "IntergreenBrokenPenalty", "PhaseMinMaxPenalty", "StageConstraintBrokenPenalty"}
    Private Sub HookChildren()
        For Each child In Leaves()
            AddHandler child.DataChangedEvent, AddressOf OnChildDataChanged
        Next
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _IsDisposed AndAlso disposing Then
            For Each child In Leaves()
                RemoveHandler child.DataChangedEvent, AddressOf OnChildDataChanged
                DirectCast(child, IDisposable).Dispose()
            Next
            _Parent = Nothing
        End If
        ' Set on every call, so a second call does nothing.
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim cloneObject As New ControllerStreamResults(DirectCast(parentNode, ControllerStream), Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies every value of dataNode, which must be a ControllerStreamResults, into this one; lists are replaced.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As ControllerStreamResults = DirectCast(dataNode, ControllerStreamResults)
        Dim theirLeaves = dataToClone.Leaves()
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            myLeaves(index).AddChild(theirLeaves(index))
        Next
    End Sub

    ''' <summary>
    ''' Loads from the child elements of sourceNode. An absent element leaves its value as it is;
    ''' lists are rebuilt from the elements found.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            xmlNode = sourceNode.SelectSingleNode(LeafNames(index))
            If xmlNode IsNot Nothing Then myLeaves(index).ReadXml(xmlNode)
        Next
    End Sub
    ''' <summary>
    ''' Writes the Results element, or nothing when its schema is not permitted. An empty value is
    ''' written as a self-closing element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub
        writer.Write("<Results")
        writer.Write(" TimeSegment=""" & DirectCast(_AttTimesegment, Core.IXmlTextSerializable).GetXmlText() & """")
        writer.WriteLine(">")
        Dim myLeaves = Leaves()
        For index As Integer = 0 To myLeaves.Length - 1
            If LeafNames(index).StartsWith("@") Then Continue For
            Dim dataString As String = myLeaves(index).GetXmlText()
            If dataString = "" Then
                writer.Write("<" & LeafNames(index) & "/>")
            Else
                writer.Write("<" & LeafNames(index) & ">" & dataString & "</" & LeafNames(index) & ">")
            End If
        Next
        writer.WriteLine("</Results>")
    End Sub

    ''' <summary>Passes a child's change on with the child kept as sender.</summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs)
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class
End Namespace
