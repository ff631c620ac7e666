' Groups the option settings of the TRANSYT data into six child objects: model and results, units,
' sorting, reporting, summary results and lane simulation. Each operation here does little itself
' and hands the same call to every child in a fixed order, whether constructing, copying,
' disposing, loading from XML or writing text. The schema is the parent's "Options" child. Change
' events from all six children are passed up unchanged to this section's listeners.
Imports System.Xml
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel

#Region "NameSpace TransytResults"
Namespace TransytResults
Public Class OptionsSection
    Implements IModelObject,
    System.IDisposable

#Region " Class Member Declarations "
    ''' <summary>
    ''' Owning data root; the first constructor reads the schema from it, and Dispose clears this
    ''' reference.
    ''' </summary>
    Private mParent As TRANSYTDATA
#End Region 'Class Member Declarations

    Public Event DataChangedEvent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As TRANSYTDATA
        Get
            Return mParent
        End Get
    End Property

    Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    Private ReadOnly Schema1 As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Schema1
        End Get
    End Property


#Region "Properties"
    ''' <summary>
    ''' Each WithEvents child below feeds OnDataChanged; the children are assigned only in the
    ''' constructors and cleared only in Dispose.
    ''' </summary>
    Private WithEvents _ModelAndResults As ModelResultsSettings
    <CollectionItem(True, False)> Public ReadOnly Property ModelAndResults() As ModelResultsSettings
        Get
            Return _ModelAndResults
        End Get
    End Property

    Private WithEvents _Units As UnitSettings
    <CollectionItem(True, False)> Public ReadOnly Property Units() As UnitSettings
        Get
            Return _Units
        End Get
    End Property

    Private WithEvents _Sorting As SortingOptions
    <CollectionItem(True, False)> Public ReadOnly Property Sorting() As SortingOptions
        Get
            Return _Sorting
        End Get
    End Property

    Private WithEvents _Reporting As ReportingOptions
    <CollectionItem(True, False)> Public ReadOnly Property Reporting() As ReportingOptions
        Get
            Return _Reporting
        End Get
    End Property

    Private WithEvents _SummaryResults As SummaryResultsSettings
    <CollectionItem(True, False)> Public ReadOnly Property SummaryResults() As SummaryResultsSettings
        Get
            Return _SummaryResults
        End Get
    End Property

    Private WithEvents _LaneSimulationOptions As LaneSimulationOptions
    <CollectionItem(True, False)> Public ReadOnly Property LaneSimulationOptions() As LaneSimulationOptions
        Get
            Return _LaneSimulationOptions
        End Get
    End Property
#End Region ' Attributes

#Region "Constructors"
    'Init
    Public Sub New(ByVal parentIn As TRANSYTDATA)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' SetDefaults is passed on unchanged, so each child decides what defaulting means for itself;
    ''' the parent must already have a schema with an "Options" child.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDATA, ByVal SetDefaults As Boolean)
        mParent = parentIn
        Schema1 = mParent.Schema.Children("Options")

        _ModelAndResults = New ModelResultsSettings(Me, SetDefaults)
        _Units = New UnitSettings(Me, SetDefaults)
        _Sorting = New SortingOptions(Me, SetDefaults)
        _Reporting = New ReportingOptions(Me, SetDefaults)
        _SummaryResults = New SummaryResultsSettings(Me, SetDefaults)
        _LaneSimulationOptions = New LaneSimulationOptions(Me, SetDefaults)
    End Sub

    'Copy cstr
    Public Sub New(ByVal parentIn As TRANSYTDATA, ByVal itemToClone As OptionsSection)
        ' Each child is built by its own copy constructor from the matching child of itemToClone,
        ' and the schema is taken from itemToClone rather than from parentIn.
        mParent = parentIn
        Schema1 = itemToClone.Schema

        _ModelAndResults = New ModelResultsSettings(Me, itemToClone._ModelAndResults)
        _Units = New UnitSettings(Me, itemToClone._Units)
        _Sorting = New SortingOptions(Me, itemToClone._Sorting)
        _Reporting = New ReportingOptions(Me, itemToClone._Reporting)
        _SummaryResults = New SummaryResultsSettings(Me, itemToClone._SummaryResults)
        _LaneSimulationOptions = New LaneSimulationOptions(Me, itemToClone._LaneSimulationOptions)
    End Sub
#End Region 'Constructors

#Region "Destructors and Clean Up"
    Private mDisposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return mDisposed
        End Get
    End Property

    ''' <summary>
    ''' Children are disposed in the order they were created, and only when disposing is True; the
    ''' flag is set in every case, so a second call does no further cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        'Overridable because can be inherited.
        If mDisposed = False Then
            If disposing Then
                _ModelAndResults.Dispose()
                _ModelAndResults = Nothing
                _Units.Dispose()
                _Units = Nothing
                _Sorting.Dispose()
                _Sorting = Nothing
                _Reporting.Dispose()
                _Reporting = Nothing
                _SummaryResults.Dispose()
                _SummaryResults = Nothing
                _LaneSimulationOptions.Dispose()
                _LaneSimulationOptions = Nothing

                mParent = Nothing
            End If
        End If
        mDisposed = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        ' The children were already released by Dispose(True), so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region 'Destructors and Clean Up

#Region " Methods "
    ''' <summary>
    ''' Builds the copy under typedParent with the copy constructor, then calls AddChild on it with
    ''' this section, so each child copies from its counterpart here. parentIn must be a
    ''' TRANSYTDATA.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim typedParent As TRANSYTDATA = parentIn

        Dim cloneItem As New OptionsSection(typedParent, Me)

        CType((cloneItem), IHierarchyNode).AddChild(Me)
        Return cloneItem

    End Function

    ''' <summary>
    ''' Calls AddChild on each child with its counterpart in itemToClone, which must be an
    ''' OptionsSection; what gets copied is decided by each child's own AddChild.
    ''' </summary>
    Public Sub AddChild(ByVal itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim typedItemToClone As OptionsSection = itemToClone

        _ModelAndResults.AddChild(typedItemToClone._ModelAndResults)
        _Units.AddChild(typedItemToClone._Units)
        _Sorting.AddChild(typedItemToClone._Sorting)
        _Reporting.AddChild(typedItemToClone._Reporting)
        _SummaryResults.AddChild(typedItemToClone._SummaryResults)
        _LaneSimulationOptions.AddChild(typedItemToClone._LaneSimulationOptions)
    End Sub


    ''' <summary>
    ''' Looks up each child element of node by name and hands it to that child's WriteXml; an absent
    ''' element leaves that child untouched, so partial nodes are accepted.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
        Dim data As XmlNode

        data = node.SelectSingleNode("ModelAndResults")
        If Not (data Is Nothing) Then
            _ModelAndResults.WriteXml(data)
        End If

        data = node.SelectSingleNode("Units")
        If Not (data Is Nothing) Then
            _Units.WriteXml(data)
        End If

        data = node.SelectSingleNode("Sorting")
        If Not (data Is Nothing) Then
            _Sorting.WriteXml(data)
        End If

        data = node.SelectSingleNode("Reporting")
        If Not (data Is Nothing) Then
            _Reporting.WriteXml(data)
        End If

        data = node.SelectSingleNode("SummaryResults")
        If Not (data Is Nothing) Then
            _SummaryResults.WriteXml(data)
        End If

        data = node.SelectSingleNode("LaneSimulationOptions")
        If Not (data Is Nothing) Then
            _LaneSimulationOptions.WriteXml(data)
        End If
    End Sub

    Public Sub WriteText(ByVal textStream As IO.StreamWriter) Implements IModelObject.WriteText
        ' When not permitted, the whole Options element is left out, along with everything the
        ' children would write inside it.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema1) = False Then Exit Sub

        ' Children write between the tags in this fixed order, and each child's WriteText decides
        ' its own content.
        textStream.WriteLine("<Options>")
        _ModelAndResults.WriteText(textStream)
        _Units.WriteText(textStream)
        _Sorting.WriteText(textStream)
        _Reporting.WriteText(textStream)
        _SummaryResults.WriteText(textStream)
        _LaneSimulationOptions.WriteText(textStream)
        textStream.WriteLine("</Options>")

    End Sub

#End Region 'Methods

    ''' <summary>
    ''' Re-raises each child's change with the original sender, so listeners here see where the
    ''' change began.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ModelAndResults.DataChangedEvent, _Units.DataChangedEvent, _Sorting.DataChangedEvent, _Reporting.DataChangedEvent, _SummaryResults.DataChangedEvent, _LaneSimulationOptions.DataChangedEvent

        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
#End Region
