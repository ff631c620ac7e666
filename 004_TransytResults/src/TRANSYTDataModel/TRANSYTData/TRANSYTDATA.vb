' Holds the root of a TRANSYT results data model and ties its attributes, sections and simple
' values into one tree, with each child created with Me as its owner. Data enters either through
' WriteXml, which fills existing children from matching child nodes of an XmlNode, or through
' Merge, which builds a copy with the copy constructor and then copies values with AddChild.
' WriteText walks the same children in a fixed order to emit the XML document. Change events from
' every child are relayed through one DataChangedEvent. A ConnectionIndex cache is built from the
' whole tree only when RefreshCache is called.
Imports System.Xml
Imports System.IO

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Sits at the top of the hierarchy: Parent returns Nothing, and every child field is WithEvents so
''' HandleDataChanged can listen to all of them without explicit AddHandler calls.
''' </summary>
Public Class TRANSYTDATA
    Implements IDisposable
    Implements Core.IModelObject
    Implements BendContracts.INetworkFile

    ' <DomainModel> Attributes
    Private WithEvents _AttVersion As DataTypes.StringDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttVersion As DataTypes.StringDataItem Implements BendContracts.INetworkFile.AttVersion
        Get
            Return _AttVersion
        End Get
    End Property
    Private WithEvents _AttVersionLastSavedFrom As DataTypes.StringDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttVersionLastSavedFrom As DataTypes.StringDataItem Implements BendContracts.INetworkFile.AttVersionLastSavedFrom
        Get
            Return _AttVersionLastSavedFrom
        End Get
    End Property
    Private WithEvents _AttFileOrigin As DataTypes.StringDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AttFileOrigin As DataTypes.StringDataItem Implements BendContracts.INetworkFile.AttFileOrigin
        Get
            Return _AttFileOrigin
        End Get
    End Property

    ' <DomainModel> Class
    Private WithEvents _Mode As TransytResults.ModeSettings
    ''' <summary>
    ''' The private explicit implementation returns the same field as the public typed property, so
    ''' INetworkFile consumers and direct callers share one instance; the sections below repeat this
    ''' pattern.
    ''' </summary>
    Private ReadOnly Property INetworkFile_Mode As BendContracts.IOperatingMode Implements BendContracts.INetworkFile.Mode
        Get
            Return _Mode
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Mode As TransytResults.ModeSettings
        Get
            Return _Mode
        End Get
    End Property

    Private WithEvents _FileDescription As TransytResults.FileDescription
    Private ReadOnly Property INetworkFile_FileDescription As BendContracts.IFileDescription Implements BendContracts.INetworkFile.FileDescription
        Get
            Return _FileDescription
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FileDescription As TransytResults.FileDescription
        Get
            Return _FileDescription
        End Get
    End Property

    Private WithEvents _AnalysisSets As TransytResults.AnalysisSetNode
    Private ReadOnly Property INetworkFile_AnalysisSets As BendContracts.IAnalysisSets Implements BendContracts.INetworkFile.AnalysisSets
        Get
            Return _AnalysisSets
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSets As TransytResults.AnalysisSetNode
        Get
            Return _AnalysisSets
        End Get
    End Property

    Private WithEvents _DemandSets As TransytResults.DemandSetNode
    Private ReadOnly Property INetworkFile_DemandSets As BendContracts.IDemandSets Implements BendContracts.INetworkFile.DemandSets
        Get
            Return _DemandSets
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DemandSets As TransytResults.DemandSetNode
        Get
            Return _DemandSets
        End Get
    End Property

    Private WithEvents _ResultSets As TransytResults.ResultSetsSection
    Private ReadOnly Property INetworkFile_ResultSets As BendContracts.IResultSets Implements BendContracts.INetworkFile.ResultSets
        Get
            Return _ResultSets
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultSets As TransytResults.ResultSetsSection
        Get
            Return _ResultSets
        End Get
    End Property

    Private WithEvents _Graphs As TransytResults.GraphsSection
    Private ReadOnly Property INetworkFile_Graphs As BendContracts.IGraphs Implements BendContracts.INetworkFile.Graphs
        Get
            Return _Graphs
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Graphs As TransytResults.GraphsSection
        Get
            Return _Graphs
        End Get
    End Property

    ''' <summary>
    ''' Read from the child element TRANSYTNetwork in WriteXml but exposed as Network; like Options,
    ''' it is reachable only through its public property and not through INetworkFile.
    ''' </summary>
    Private WithEvents _TRANSYTNetwork As Network
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Network As Network
        Get
            Return _TRANSYTNetwork
        End Get
    End Property

    Private WithEvents _Options As TransytResults.OptionsSection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Options As TransytResults.OptionsSection
        Get
            Return _Options
        End Get
    End Property

    ''' <summary>
    ''' The two IntNode values do not write their own elements: WriteText wraps their SaveToXml text
    ''' in hand-built tags, and WriteXml loads them with LoadFromXml.
    ''' </summary>
    Private WithEvents _CurrentAnalysisSet As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CurrentAnalysisSet As DataTypes.IntNode Implements BendContracts.INetworkFile.CurrentAnalysisSet
        Get
            Return _CurrentAnalysisSet
        End Get
    End Property

    Private WithEvents _CurrentDemandSet As DataTypes.IntNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CurrentDemandSet As DataTypes.IntNode Implements BendContracts.INetworkFile.CurrentDemandSet
        Get
            Return _CurrentDemandSet
        End Get
    End Property

    Private WithEvents _Netcon As TransytResults.NetconRoot
    Private ReadOnly Property INetworkFile_Netcon As BendContracts.IScene Implements BendContracts.INetworkFile.Netcon
        Get
            Return _Netcon
        End Get
    End Property
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Netcon As TransytResults.NetconRoot
        Get
            Return _Netcon
        End Get
    End Property

    ' <DomainModel> DataChangedEventHandler
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Returning Nothing marks this object as the root, so upward walks through Parent stop here.
    ''' </summary>
    Private ReadOnly Property Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return Nothing
        End Get
    End Property


    ' <DomainModel> Model
    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema

    ' <DomainModel> Constructors
    ' Create a new object and (if SetDefaults is true) assign all internal fields so that we
    ' have a valid data object from user code
    Public Sub New(ByVal schemaIn As SchemaModel.SchemaElement)
        ' User code gets a fully defaulted object; pass False instead when the object will be
        ' filled straight away from XML or another instance.
        Me.New(schemaIn, True)
    End Sub
    Public Sub New(ByVal schemaIn As SchemaModel.SchemaElement, ByVal SetDefaults As Boolean)
        _Schema = schemaIn

        _AttVersion = New DataTypes.StringDataItem(Me, "Version")
        _AttVersionLastSavedFrom = New DataTypes.StringDataItem(Me, "VersionLastSavedFrom")
        _AttFileOrigin = New DataTypes.StringDataItem(Me, "FileOrigin")
        _Mode = New TransytResults.ModeSettings(Me, SetDefaults)
        _FileDescription = New TransytResults.FileDescription(Me, SetDefaults)
        _AnalysisSets = New TransytResults.AnalysisSetNode(Me, SetDefaults)
        _DemandSets = New TransytResults.DemandSetNode(Me, SetDefaults)
        _ResultSets = New TransytResults.ResultSetsSection(Me, SetDefaults)
        _Graphs = New TransytResults.GraphsSection(Me, SetDefaults)
        _TRANSYTNetwork = New Network(Me, SetDefaults)
        _Options = New TransytResults.OptionsSection(Me, SetDefaults)
        _CurrentAnalysisSet = New DataTypes.IntNode(Me, "CurrentAnalysisSet")
        _CurrentDemandSet = New DataTypes.IntNode(Me, "CurrentDemandSet")
        _Netcon = New TransytResults.NetconRoot(Me, SetDefaults)

        ' With SetDefaults False only the sections receive the flag; the five simple items get no
        ' initial value here and wait for WriteXml or AddChild to fill them.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttVersion)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttVersionLastSavedFrom)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttFileOrigin)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CurrentAnalysisSet)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CurrentDemandSet)
        End If
    End Sub
    ''' <summary>
    ''' Builds the same structure as the source, but the simple items take only the source's schema,
    ''' not its value. Their values are copied afterwards by AddChild, which is what Merge does.
    ''' </summary>
    Public Sub New(ByVal itemToClone As TRANSYTDATA)
        _Schema = itemToClone.Schema

        _AttVersion = New DataTypes.StringDataItem(Me, itemToClone._AttVersion.Schema)
        _AttVersionLastSavedFrom = New DataTypes.StringDataItem(Me, itemToClone._AttVersionLastSavedFrom.Schema)
        _AttFileOrigin = New DataTypes.StringDataItem(Me, itemToClone._AttFileOrigin.Schema)
        _Mode = New TransytResults.ModeSettings(Me, itemToClone._Mode)
        _FileDescription = New TransytResults.FileDescription(Me, itemToClone._FileDescription)
        _AnalysisSets = New TransytResults.AnalysisSetNode(Me, itemToClone._AnalysisSets)
        _DemandSets = New TransytResults.DemandSetNode(Me, itemToClone._DemandSets)
        _ResultSets = New TransytResults.ResultSetsSection(Me, itemToClone._ResultSets)
        _Graphs = New TransytResults.GraphsSection(Me, itemToClone._Graphs)
        _TRANSYTNetwork = New Network(Me, itemToClone._TRANSYTNetwork)
        _Options = New TransytResults.OptionsSection(Me, itemToClone._Options)
        _CurrentAnalysisSet = New DataTypes.IntNode(Me, itemToClone._CurrentAnalysisSet.Schema)
        _CurrentDemandSet = New DataTypes.IntNode(Me, itemToClone._CurrentDemandSet.Schema)
        _Netcon = New TransytResults.NetconRoot(Me, itemToClone._Netcon)
    End Sub

    ' IDisposable support
    Private disposed As Boolean
    ''' <summary>
    ''' After Dispose every child field is Nothing, so the public properties return Nothing; check
    ''' this flag before touching a disposed object.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposed
        End Get
    End Property

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A second Dispose call skips all cleanup because the flag is already set.
        If Not Me.disposed Then
            If disposing Then
                ' <DomainModel> Dispose
                _AttVersion.Dispose()
                ' Setting a WithEvents field to Nothing also detaches HandleDataChanged from that
                ' child, so a disposed child can no longer raise events through this root.
                _AttVersion = Nothing
                _AttVersionLastSavedFrom.Dispose()
                _AttVersionLastSavedFrom = Nothing
                _AttFileOrigin.Dispose()
                _AttFileOrigin = Nothing
                _Mode.Dispose()
                _Mode = Nothing
                _FileDescription.Dispose()
                _FileDescription = Nothing
                _AnalysisSets.Dispose()
                _AnalysisSets = Nothing
                _DemandSets.Dispose()
                _DemandSets = Nothing
                _ResultSets.Dispose()
                _ResultSets = Nothing
                _Graphs.Dispose()
                _Graphs = Nothing
                _TRANSYTNetwork.Dispose()
                _TRANSYTNetwork = Nothing
                _Options.Dispose()
                _Options = Nothing
                _CurrentAnalysisSet.Dispose()
                _CurrentAnalysisSet = Nothing
                _CurrentDemandSet.Dispose()
                _CurrentDemandSet = Nothing
                _Netcon.Dispose()
                _Netcon = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, in which case the children are left
        ' untouched.
        Me.disposed = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' With no finalizer declared here, this call only follows the standard pattern for derived
        ' classes.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ' <DomainModel> Clone
    Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' Call normal constructor which will construct and fill all members for us, then just clone
        ' the parent defined members
        Dim cloneOut As New TRANSYTDATA(Me)
        ' Two steps are needed: the copy constructor gives the clone its own children built from
        ' this object's schemas and sections, and AddChild then copies the simple values and
        ' recurses into each section.
        cloneOut.AddChild(Me)
        Return cloneOut
    End Function

    ' <DomainModel> CloneAndAssign
    Public Sub AddChild(ByVal objectToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' The implicit narrowing conversion throws InvalidCastException at run time if the
        ' argument is some other node type; a Nothing argument fails on the first CopyFrom below.
        Dim objectToClone As TRANSYTDATA = objectToCloneIn
        ' For all parent defined members and properties, call their implementation of CloneAndAssign
        _AttVersion.CopyFrom(objectToClone._AttVersion)
        _AttVersionLastSavedFrom.CopyFrom(objectToClone._AttVersionLastSavedFrom)
        _AttFileOrigin.CopyFrom(objectToClone._AttFileOrigin)
        _Mode.AddChild(objectToClone._Mode)
        _FileDescription.AddChild(objectToClone._FileDescription)
        _AnalysisSets.AddChild(objectToClone._AnalysisSets)
        _DemandSets.AddChild(objectToClone._DemandSets)
        _ResultSets.AddChild(objectToClone._ResultSets)
        _Graphs.AddChild(objectToClone._Graphs)
        _TRANSYTNetwork.AddChild(objectToClone._TRANSYTNetwork)
        _Options.AddChild(objectToClone._Options)
        _CurrentAnalysisSet.CopyFrom(objectToClone._CurrentAnalysisSet)
        _CurrentDemandSet.CopyFrom(objectToClone._CurrentDemandSet)
        _Netcon.AddChild(objectToClone._Netcon)
    End Sub

    ' <DomainModel> ReadXml
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
        ' Fill all members from their corresponding child XmlNodes.
        Dim xmlstart As XmlNode

        ' Each member is looked up by name rather than by position, so element order in the input
        ' does not matter. A missing attribute or element leaves that member as it was; for
        ' example, input holding only Mode and Options leaves the other sections with whatever the
        ' constructor or an earlier load gave them.
        xmlstart = xmlNode.SelectSingleNode("@Version")
        If Not xmlstart Is Nothing Then _AttVersion.ReadXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("@VersionLastSavedFrom")
        If Not xmlstart Is Nothing Then _AttVersionLastSavedFrom.ReadXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("@FileOrigin")
        If Not xmlstart Is Nothing Then _AttFileOrigin.ReadXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("Mode")
        If Not xmlstart Is Nothing Then _Mode.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("FileDescription")
        If Not xmlstart Is Nothing Then _FileDescription.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("AnalysisSets")
        If Not xmlstart Is Nothing Then _AnalysisSets.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("DemandSets")
        If Not xmlstart Is Nothing Then _DemandSets.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("ResultSets")
        If Not xmlstart Is Nothing Then _ResultSets.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("Graphs")
        If Not xmlstart Is Nothing Then _Graphs.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("TRANSYTNetwork")
        If Not xmlstart Is Nothing Then _TRANSYTNetwork.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("Options")
        If Not xmlstart Is Nothing Then _Options.WriteXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("CurrentAnalysisSet")
        If Not xmlstart Is Nothing Then _CurrentAnalysisSet.LoadFromXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("CurrentDemandSet")
        If Not xmlstart Is Nothing Then _CurrentDemandSet.LoadFromXml(xmlstart)
        xmlstart = xmlNode.SelectSingleNode("Netcon")
        If Not xmlstart Is Nothing Then _Netcon.WriteXml(xmlstart)

    End Sub

    ' <DomainModel> WriteAsXml
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements Core.IModelObject.WriteText
        ' Write our node, deferring to our member variables to write themselves.
        Dim stringtowrite As String

        ' If the schema is not permitted, nothing at all is written, not even the XML declaration,
        ' so the stream is left unchanged.
        If Not TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then Exit Sub

        ' The output order below (attributes, then Mode through Netcon) fixes the element order of
        ' the written file.
        streamWriter.WriteLine("<?xml version='1.0'?>")
        streamWriter.Write("<x:TRANSYTDATA")
        streamWriter.Write(" Version=""" & _AttVersion.WriteXml() & """")
        streamWriter.Write(" VersionLastSavedFrom=""" & _AttVersionLastSavedFrom.WriteXml() & """")
        streamWriter.Write(" FileOrigin=""" & _AttFileOrigin.WriteXml() & """")

        ' The x prefix is declared only on this root element; the child sections write their
        ' elements without it.
        streamWriter.WriteLine(" xmlns:x=""http://www.schemas.example/schemas/TRANSYT13FILE""")
        streamWriter.WriteLine(">")
        _Mode.WriteText(streamWriter)
        _FileDescription.WriteText(streamWriter)
        _AnalysisSets.WriteText(streamWriter)
        _DemandSets.WriteText(streamWriter)
        _ResultSets.WriteText(streamWriter)
        _Graphs.WriteText(streamWriter)
        _TRANSYTNetwork.WriteText(streamWriter)
        _Options.WriteText(streamWriter)
        ' An empty SaveToXml result produces a self-closing element, so the element is always
        ' present in the output; for example an unset value gives <CurrentAnalysisSet/>, while a
        ' value of 3 would produce <CurrentAnalysisSet>3</CurrentAnalysisSet> if SaveToXml returns
        ' "3".
        stringtowrite = _CurrentAnalysisSet.SaveToXml()
        If stringtowrite = "" Then streamWriter.Write("<CurrentAnalysisSet/>") Else _
                    streamWriter.Write("<CurrentAnalysisSet>" & stringtowrite & "</" & "CurrentAnalysisSet>")
        stringtowrite = _CurrentDemandSet.SaveToXml()
        If stringtowrite = "" Then streamWriter.Write("<CurrentDemandSet/>") Else _
                    streamWriter.Write("<CurrentDemandSet>" & stringtowrite & "</" & "CurrentDemandSet>")
        _Netcon.WriteText(streamWriter)
        ' The closing tag must match the opening x:TRANSYTDATA written above, or the document will
        ' not parse.
        streamWriter.WriteLine("</x:TRANSYTDATA>")
    End Sub

    ' <DomainModel> DataChanged
    Private Sub HandleDataChanged(ByVal sender As Core.IHierarchyNode, ByVal evt As Core.IDataChangeArgs) Handles _
                _AttVersion.DataChangedEvent, _
                _AttVersionLastSavedFrom.DataChangedEvent, _
                _AttFileOrigin.DataChangedEvent, _
                _Mode.DataChangedEvent, _
                _FileDescription.DataChangedEvent, _
                _AnalysisSets.DataChangedEvent, _
                _DemandSets.DataChangedEvent, _
                _ResultSets.DataChangedEvent, _
                _Graphs.DataChangedEvent, _
                _TRANSYTNetwork.DataChangedEvent, _
                _Options.DataChangedEvent, _
                _CurrentAnalysisSet.DataChangedEvent, _
                _CurrentDemandSet.DataChangedEvent, _
                _Netcon.DataChangedEvent

        ' The original sender and arguments are passed on unchanged, so listeners on the root see
        ' which leaf node changed rather than this object.
        RaiseEvent DataChangedEvent(sender, evt)

    End Sub

    ' <DomainModel> Cache
    Public ReadOnly Property cache() As TransytResults.ConnectionIndex
        Get
            ' The index is not rebuilt when data changes or when the object is loaded or cloned;
            ' it reflects the tree only as of the last RefreshCache call.
            Return _cache
        End Get
    End Property
    ''' <summary>
    ''' Created once per instance and never replaced, so a clone made by Merge starts with its own
    ''' empty index.
    ''' </summary>
    Private ReadOnly _cache As New TransytResults.ConnectionIndex
    Public Sub RefreshCache()
        ' BuildIndexes receives the whole root, so call this after WriteXml or AddChild has filled
        ' the tree and again after edits that affect connections.
        _cache.BuildIndexes(Me)
    End Sub
End Class
End Namespace
