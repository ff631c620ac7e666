' Groups the switches that pick which sections a report contains, combining four true/false items
' with sub-section objects that each own their own settings. A ReportingOptions parent creates it.
' Each constructor builds every part in one fixed order and hands itself down as the parent, so
' children can find their schema through it. Values come in from XML through WriteXml or from
' another instance through AddChild, and go out as a ReportSections text element through
' WriteText. Change events from any part bubble up through InputValueChanged, and Dispose tears
' down the whole subtree.
Option Explicit On
Option Strict On
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults
Public Class ReportSectionSettings
    Implements IModelObject
    Implements IDisposable

    ''' <summary>
    ''' Re-raised for a change in any of the nine parts. The source is the part itself or, for
    ''' ReportCollectionsSection, one of its inner items, since that section forwards its items'
    ''' source unchanged.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private ReadOnly schema_ As SchemaElement

    Private WithEvents _ReportSummaryResultsTable As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property ReportSummaryResultsTable As BoolDataItem
        Get
            Return _ReportSummaryResultsTable
        End Get
    End Property

    Private WithEvents _ReportSummary As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property ReportSummary As BoolDataItem
        Get
            Return _ReportSummary
        End Get
    End Property

    ''' <summary>
    ''' Sub-sections are WithEvents as well, so their own DataChangedEvent reaches InputValueChanged
    ''' here, carrying changes from deeper levels up one more step.
    ''' </summary>
    Private WithEvents _ReportCollections As ReportCollectionsSection
    <CollectionItem(True, False)> Public ReadOnly Property ReportCollections As ReportCollectionsSection
        Get
            Return _ReportCollections
        End Get
    End Property

    Private WithEvents _ReportNetCon As ReportNetConItem
    <CollectionItem(True, False)> Public ReadOnly Property ReportNetCon As ReportNetConItem
        Get
            Return _ReportNetCon
        End Get
    End Property

    Private WithEvents _ReportInput As ReportInput
    <CollectionItem(True, False)> Public ReadOnly Property ReportInput As ReportInput
        Get
            Return _ReportInput
        End Get
    End Property

    Private WithEvents _ReportSignals As ReportSignalsSet
    <CollectionItem(True, False)> Public ReadOnly Property ReportSignals As ReportSignalsSet
        Get
            Return _ReportSignals
        End Get
    End Property

    Private WithEvents _ReportTRANSYT12StyleSignals As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property ReportTRANSYT12StyleSignals As BoolDataItem
        Get
            Return _ReportTRANSYT12StyleSignals
        End Get
    End Property

    Private WithEvents _ReportOutput As ReportOutputSettings
    <CollectionItem(True, False)> Public ReadOnly Property ReportOutput As ReportOutputSettings
        Get
            Return _ReportOutput
        End Get
    End Property

    Private WithEvents _ReportCustomGrids As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property ReportCustomGrids As BoolDataItem
        Get
            Return _ReportCustomGrids
        End Get
    End Property


    Public Sub New(ByVal parentIn As ReportingOptions)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parent_ must be set first, since the schema lookup goes through Parent. SetDefaults is
    ''' passed on to each sub-section constructor. Here it only decides whether the four
    ''' BoolDataItems get InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportingOptions, ByVal SetDefaults As Boolean)
        parent_ = parentIn
        ' ReportSections is both this schema element's name and the wrapper tag WriteText writes.
        schema_ = Me.Parent.Schema.Children("ReportSections")
        ' Each direct item is keyed by its schema child name, which is also the XML tag it is read
        ' from and written to.
        _ReportSummaryResultsTable = New BoolDataItem(Me, "ReportSummaryResultsTable")
        _ReportSummary = New BoolDataItem(Me, "ReportSummary")
        ' Sub-sections receive Me as parent, so schema_ must already be set here:
        ' ReportCollectionsSection, for one, looks up its schema under Parent.Schema.
        _ReportCollections = New ReportCollectionsSection(Me, SetDefaults)
        _ReportNetCon = New ReportNetConItem(Me, SetDefaults)
        _ReportInput = New ReportInput(Me, SetDefaults)
        _ReportSignals = New ReportSignalsSet(Me, SetDefaults)
        _ReportTRANSYT12StyleSignals = New BoolDataItem(Me, "ReportTRANSYT12StyleSignals")
        _ReportOutput = New ReportOutputSettings(Me, SetDefaults)
        _ReportCustomGrids = New BoolDataItem(Me, "ReportCustomGrids")
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ReportSummaryResultsTable)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ReportSummary)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ReportTRANSYT12StyleSignals)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ReportCustomGrids)
        End If
    End Sub

    ''' <summary>
    ''' Copy constructor used by Merge. Every part is a new object, and sub-sections go through
    ''' their own copy constructors, which for ReportCollectionsSection copy schemas but no values.
    ''' The new tree therefore shares no part objects with itemToClone and holds no values until
    ''' AddChild fills it.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportingOptions, ByVal itemToClone As ReportSectionSettings)
        parent_ = parentIn
        schema_ = itemToClone.Schema
        _ReportSummaryResultsTable = New BoolDataItem(Me, itemToClone._ReportSummaryResultsTable.Schema)
        _ReportSummary = New BoolDataItem(Me, itemToClone._ReportSummary.Schema)
        _ReportCollections = New ReportCollectionsSection(Me, itemToClone._ReportCollections)
        _ReportNetCon = New ReportNetConItem(Me, itemToClone._ReportNetCon)
        _ReportInput = New ReportInput(Me, itemToClone._ReportInput)
        _ReportSignals = New ReportSignalsSet(Me, itemToClone._ReportSignals)
        _ReportTRANSYT12StyleSignals = New BoolDataItem(Me, itemToClone._ReportTRANSYT12StyleSignals.Schema)
        _ReportOutput = New ReportOutputSettings(Me, itemToClone._ReportOutput)
        _ReportCustomGrids = New BoolDataItem(Me, itemToClone._ReportCustomGrids.Schema)
    End Sub

    Private bIsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return bIsDisposed
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal bDisposing As Boolean)
        ' Guards against a repeat call, which would otherwise call Dispose on the fields already
        ' set to Nothing below and throw NullReferenceException.
        If bIsDisposed Then Exit Sub
        If bDisposing Then
            ' Each part is disposed and then set to Nothing. Clearing a WithEvents field also
            ' removes its InputValueChanged handler, so a disposed child can no longer raise
            ' events through this object.
            _ReportSummaryResultsTable.Dispose()
            _ReportSummaryResultsTable = Nothing
            _ReportSummary.Dispose()
            _ReportSummary = Nothing
            _ReportCollections.Dispose()
            _ReportCollections = Nothing
            _ReportNetCon.Dispose()
            _ReportNetCon = Nothing
            _ReportInput.Dispose()
            _ReportInput = Nothing
            _ReportSignals.Dispose()
            _ReportSignals = Nothing
            _ReportTRANSYT12StyleSignals.Dispose()
            _ReportTRANSYT12StyleSignals = Nothing
            _ReportOutput.Dispose()
            _ReportOutput = Nothing
            _ReportCustomGrids.Dispose()
            _ReportCustomGrids = Nothing
            ' After this, Parent and HierarchyParent both return Nothing.
            parent_ = Nothing
        End If
        bIsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Private parent_ As ReportingOptions
    Public ReadOnly Property Parent As ReportingOptions
        Get
            Return parent_
        End Get
    End Property

    ''' <summary>
    ''' Private interface implementation: code holding an IHierarchyNode sees the parent as
    ''' IModelObject, while typed code uses Parent.
    ''' </summary>
    Private ReadOnly Property HierarchyParent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return parent_
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return schema_
        End Get
    End Property

    ''' <summary>
    ''' newParent must be a ReportingOptions or CType throws InvalidCastException. The result is a
    ''' fresh subtree under newParent, filled with this object's values by AddChild, and this object
    ''' is left in place.
    ''' </summary>
    Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim newParent_ As ReportingOptions = CType(newParent, ReportingOptions)
        Dim returnObj As New ReportSectionSettings(newParent_, Me)
        returnObj.AddChild(Me)
        Return returnObj
    End Function

    ''' <summary>
    ''' This copies values in rather than adding a child. BoolDataItems copy directly, and
    ''' sub-sections recurse through their own AddChild. source must be a ReportSectionSettings. A part
    ''' added to this class needs a matching line here, in both building constructors, in Dispose,
    ''' WriteXml and WriteText, and in the Handles list.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim typedSource = CType(source, ReportSectionSettings)
        _ReportSummaryResultsTable.CopyFrom(typedSource._ReportSummaryResultsTable)
        _ReportSummary.CopyFrom(typedSource._ReportSummary)
        _ReportCollections.AddChild(typedSource._ReportCollections)
        _ReportNetCon.AddChild(typedSource._ReportNetCon)
        _ReportInput.AddChild(typedSource._ReportInput)
        _ReportSignals.AddChild(typedSource._ReportSignals)
        _ReportTRANSYT12StyleSignals.CopyFrom(typedSource._ReportTRANSYT12StyleSignals)
        _ReportOutput.AddChild(typedSource._ReportOutput)
        _ReportCustomGrids.CopyFrom(typedSource._ReportCustomGrids)
    End Sub

    ''' <summary>
    ''' Loads values from ParentNode, one part at a time. Items take their node through ReadXml, and
    ''' sub-sections through their own WriteXml, which reads one level deeper. Missing nodes leave
    ''' that part as it was, so a partial XML fragment only updates the parts it names.
    ''' </summary>
    Public Sub WriteXml(ByVal ParentNode As XmlNode) Implements IModelObject.WriteXml
        Dim childNode As XmlNode
        ' SelectSingleNode with a bare name matches only direct children of ParentNode, so
        ' same-named elements nested inside a sub-section are not picked up here.
        childNode = ParentNode.SelectSingleNode("ReportSummaryResultsTable")
        If childNode IsNot Nothing Then _ReportSummaryResultsTable.ReadXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportSummary")
        If childNode IsNot Nothing Then _ReportSummary.ReadXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportCollections")
        If childNode IsNot Nothing Then _ReportCollections.WriteXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportNetCon")
        If childNode IsNot Nothing Then _ReportNetCon.WriteXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportInput")
        If childNode IsNot Nothing Then _ReportInput.WriteXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportSignals")
        If childNode IsNot Nothing Then _ReportSignals.WriteXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportTRANSYT12StyleSignals")
        If childNode IsNot Nothing Then _ReportTRANSYT12StyleSignals.ReadXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportOutput")
        If childNode IsNot Nothing Then _ReportOutput.WriteXml(childNode)
        childNode = ParentNode.SelectSingleNode("ReportCustomGrids")
        If childNode IsNot Nothing Then _ReportCustomGrids.ReadXml(childNode)
    End Sub

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
        ' When the checker rejects this schema, the whole block, sub-sections included, is left
        ' out of the output.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, schema_) Then
            Dim valueString As String
            streamWriter.WriteLine("<ReportSections>")
            ' Parts are written in declaration order. Direct items follow the same empty-string
            ' rule as in ReportCollectionsSection, so an empty value for ReportSummary yields
            ' <ReportSummary/>.
            valueString = _ReportSummaryResultsTable.WriteXml()
            If valueString = "" Then
                streamWriter.Write("<ReportSummaryResultsTable/>")
            Else
                streamWriter.Write("<ReportSummaryResultsTable>" & valueString & "</ReportSummaryResultsTable>")
            End If
            valueString = _ReportSummary.WriteXml()
            If valueString = "" Then
                streamWriter.Write("<ReportSummary/>")
            Else
                streamWriter.Write("<ReportSummary>" & valueString & "</ReportSummary>")
            End If
            ' Each sub-section writes its own wrapper, such as
            ' <ReportCollections>…</ReportCollections>. Its opening tag lands on the same line as
            ' the item tags written before it, since those used Write without a line break.
            _ReportCollections.WriteText(streamWriter)
            _ReportNetCon.WriteText(streamWriter)
            _ReportInput.WriteText(streamWriter)
            _ReportSignals.WriteText(streamWriter)
            valueString = _ReportTRANSYT12StyleSignals.WriteXml()
            If valueString = "" Then
                streamWriter.Write("<ReportTRANSYT12StyleSignals/>")
            Else
                streamWriter.Write("<ReportTRANSYT12StyleSignals>" & valueString & "</ReportTRANSYT12StyleSignals>")
            End If
            _ReportOutput.WriteText(streamWriter)
            valueString = _ReportCustomGrids.WriteXml()
            If valueString = "" Then
                streamWriter.Write("<ReportCustomGrids/>")
            Else
                streamWriter.Write("<ReportCustomGrids>" & valueString & "</ReportCustomGrids>")
            End If
            streamWriter.WriteLine("</ReportSections>")
        End If
    End Sub

    ''' <summary>
    ''' One handler covers all nine parts and passes source and e upward untouched.
    ''' </summary>
    Private Sub InputValueChanged(source As IHierarchyNode, e As IDataChangeArgs) Handles _ReportSummaryResultsTable.DataChangedEvent, _ReportSummary.DataChangedEvent, _ReportCollections.DataChangedEvent, _ReportNetCon.DataChangedEvent, _ReportInput.DataChangedEvent, _ReportSignals.DataChangedEvent, _ReportTRANSYT12StyleSignals.DataChangedEvent, _ReportOutput.DataChangedEvent, _ReportCustomGrids.DataChangedEvent
        RaiseEvent DataChangedEvent(source, e)
    End Sub

End Class
End Namespace
