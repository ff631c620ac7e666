' Holds two on/off options for the signal diagram report, phase timings and stage sequence, as
' BoolDataItem children under a ReportSignalsSet. Values arrive from a defaults pass in the
' constructor, from an XML node through WriteXml, or from another instance through Merge and
' AddChild. WriteText sends them back out as tagged text. Change events from both flags are
' relayed upward through DataChangedEvent, and Dispose releases both flags and the parent link.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
  
  Public Class SignalDiagramsReport : Implements IModelObject, IDisposable
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Not ReadOnly because Dispose clears it to Nothing.
    ''' </summary>
    Private F_Parent As ReportSignalsSet
    Public ReadOnly Property Parent As ReportSignalsSet
      Get
        Return F_Parent
      End Get
    End Property
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
      Get
        Return F_Parent
      End Get
    End Property
    Private ReadOnly F_Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return F_Schema
      End Get
    End Property
    ''' <summary>
    ''' WithEvents lets the Handles clause on OnItemDataChanged subscribe to this item; assigning a
    ''' new item to the field moves the subscription with it.
    ''' </summary>
    Private WithEvents _PhaseTimingsDiagram As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property PhaseTimingsDiagram As BoolDataItem
      Get
        Return _PhaseTimingsDiagram
      End Get
    End Property
    Private WithEvents _StageSequenceDiagram As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property StageSequenceDiagram As BoolDataItem
      Get
        Return _StageSequenceDiagram
      End Get
    End Property
    Public Sub New(ByVal parentIn As ReportSignalsSet)
      Call Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read to find the child element named
    ''' ReportSignalsDiagrams.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSignalsSet, ByVal SetDefaults As Boolean)
      MyBase.New()
      F_Parent = parentIn
      F_Schema = F_Parent.Schema.Children("ReportSignalsDiagrams")
      _PhaseTimingsDiagram = New BoolDataItem(Me, "PhaseTimingsDiagram")
      _StageSequenceDiagram = New BoolDataItem(Me, "StageSequenceDiagram")
      If SetDefaults Then
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PhaseTimingsDiagram)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._StageSequenceDiagram)
      End If
    End Sub
    ''' <summary>
    ''' Builds structure only. Each flag is created from the source flag's schema element, but no
    ''' value is copied and no defaults are set; Merge fills the values afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSignalsSet, ByVal itemToClone As SignalDiagramsReport)
      MyBase.New()
      F_Parent = parentIn
      F_Schema = itemToClone.Schema
      _PhaseTimingsDiagram = New BoolDataItem(Me, itemToClone._PhaseTimingsDiagram.Schema)
      _StageSequenceDiagram = New BoolDataItem(Me, itemToClone._StageSequenceDiagram.Schema)
    End Sub
    ''' <summary>
    ''' Returns a new instance owned by parentItem with the same values as this one, while this
    ''' instance stays as it is. parentItem must be a ReportSignalsSet, or DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim parentSet = DirectCast(parentItem, ReportSignalsSet)
      Dim itemClone As New SignalDiagramsReport(parentSet, Me)
      Call itemClone.AddChild(Me)
      Return itemClone
    End Function
    ''' <summary>
    ''' Overwrites both flags with the values of item, so it must be a SignalDiagramsReport.
    ''' </summary>
    Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim dataItem = DirectCast(item, SignalDiagramsReport)
      Me._PhaseTimingsDiagram.CopyFrom(dataItem._PhaseTimingsDiagram)
      Me._StageSequenceDiagram.CopyFrom(dataItem._StageSequenceDiagram)
    End Sub
    ''' <summary>
    ''' Reads from node rather than writing to it. A child element that is missing leaves that flag
    ''' unchanged, so a partial node updates only the flags it contains.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
      Dim xmlNodex As XmlNode = node.SelectSingleNode("PhaseTimingsDiagram")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._PhaseTimingsDiagram.ReadXml(xmlNodex)
      End If
      xmlNodex = node.SelectSingleNode("StageSequenceDiagram")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._StageSequenceDiagram.ReadXml(xmlNodex)
      End If
    End Sub
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
      ' When the schema is not permitted for this object, nothing is written, not even the
      ' enclosing element.
      If (PermittedTrafficChecker.IsSchemaPermitted(Me, Me.F_Schema)) Then
        writer.WriteLine("<ReportSignalsDiagrams>")
        Dim dataString As String = Me._PhaseTimingsDiagram.WriteXml()
        ' An empty value string gives a self-closing tag such as <PhaseTimingsDiagram/>; otherwise
        ' the string is placed between the tags as is.
        If (dataString = "") Then
          writer.Write("<PhaseTimingsDiagram/>")
        Else
          writer.Write("<PhaseTimingsDiagram>" & dataString & "</PhaseTimingsDiagram>")
        End If
        dataString = Me._StageSequenceDiagram.WriteXml()
        If (dataString = "") Then
          writer.Write("<StageSequenceDiagram/>")
        Else
          writer.Write("<StageSequenceDiagram>" & dataString & "</StageSequenceDiagram>")
        End If
        writer.WriteLine("</ReportSignalsDiagrams>")
      End If
    End Sub
    ''' <summary>
    ''' The original child stays the sender, so listeners can tell which of the two flags changed.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _PhaseTimingsDiagram.DataChangedEvent, _StageSequenceDiagram.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub
#Region "IDisposable Support"
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
      Get
        Return F_Disposed
      End Get
    End Property
    Private F_Disposed As Boolean
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      ' A second call does nothing. After the first call with disposing True, both flags and the
      ' parent are Nothing.
      If (Not (Me.F_Disposed)) Then
        If (disposing) Then
          Me._PhaseTimingsDiagram.Dispose()
          Me._PhaseTimingsDiagram = Nothing
          Me._StageSequenceDiagram.Dispose()
          Me._StageSequenceDiagram = Nothing
          Me.F_Parent = Nothing
        End If
      End If
      Me.F_Disposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      Call Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region
  End Class
  
End Namespace
