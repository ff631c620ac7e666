' Holds six on/off options that choose which signal result tables appear in a report. They are
' kept as BoolDataItem children under a ReportSignalsSet, and the schema element is looked up by
' the name ReportSignalsOutput. Values come from constructor defaults, from an XML node read by
' WriteXml, or from a peer instance copied in by AddChild, which is the path Merge uses. WriteText
' serialises the six flags in a fixed order inside one ReportSignalsOutput element. Every child
' change is forwarded through this object's DataChangedEvent, and Dispose tears down all six
' children and the parent link.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
  
  Public Class SignalOutputReport : Implements IModelObject, IDisposable
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Cleared to Nothing by Dispose, so Parent returns Nothing once the object is disposed.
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
    ''' <summary>
    ''' Fixed for the life of the object. It comes either from the parent's schema or from the
    ''' instance being cloned.
    ''' </summary>
    Private ReadOnly F_Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return F_Schema
      End Get
    End Property
    ''' <summary>
    ''' Each flag below is declared WithEvents so the single handler OnItemDataChanged can list all
    ''' six in its Handles clause.
    ''' </summary>
    Private WithEvents _ResultantInterstageMatrix As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ResultantInterstageMatrix As BoolDataItem
      Get
        Return _ResultantInterstageMatrix
      End Get
    End Property
    Private WithEvents _ResultantStages As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ResultantStages As BoolDataItem
      Get
        Return _ResultantStages
      End Get
    End Property
    Private WithEvents _ResultantGreenPeriod As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ResultantGreenPeriod As BoolDataItem
      Get
        Return _ResultantGreenPeriod
      End Get
    End Property
    Private WithEvents _TrafficStreamGreenTimes As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficStreamGreenTimes As BoolDataItem
      Get
        Return _TrafficStreamGreenTimes
      End Get
    End Property
    Private WithEvents _ResultantOffSets As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ResultantOffSets As BoolDataItem
      Get
        Return _ResultantOffSets
      End Get
    End Property
    Private WithEvents _ResultantPenalties As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ResultantPenalties As BoolDataItem
      Get
        Return _ResultantPenalties
      End Get
    End Property
    ''' <summary>
    ''' Shortcut that always applies the default values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSignalsSet)
      Call Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' With SetDefaults False, InitializeFieldValue is skipped and each flag keeps whatever BoolDataItem
    ''' starts with.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSignalsSet, ByVal SetDefaults As Boolean)
      MyBase.New()
      F_Parent = parentIn
      ' Reads parentIn.Schema, so parentIn must not be Nothing. The parent's schema must contain a
      ' child named ReportSignalsOutput for the lookup to succeed.
      F_Schema = F_Parent.Schema.Children("ReportSignalsOutput")
      ' Each string passed here names the flag's own element, the same name that WriteXml looks up
      ' and WriteText emits.
      _ResultantInterstageMatrix = New BoolDataItem(Me, "ResultantInterstageMatrix")
      _ResultantStages = New BoolDataItem(Me, "ResultantStages")
      _ResultantGreenPeriod = New BoolDataItem(Me, "ResultantGreenPeriod")
      _TrafficStreamGreenTimes = New BoolDataItem(Me, "TrafficStreamGreenTimes")
      _ResultantOffSets = New BoolDataItem(Me, "ResultantOffSets")
      _ResultantPenalties = New BoolDataItem(Me, "ResultantPenalties")
      If SetDefaults Then
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultantInterstageMatrix)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultantStages)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultantGreenPeriod)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TrafficStreamGreenTimes)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultantOffSets)
        Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultantPenalties)
      End If
    End Sub
    ''' <summary>
    ''' Clone constructor. It shares the schema elements of itemToClone so that both objects
    ''' describe the same structure. Values are not copied here and no defaults are applied; Merge
    ''' copies them next with AddChild. parentIn may differ from itemToClone.Parent.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSignalsSet, ByVal itemToClone As SignalOutputReport)
      MyBase.New()
      F_Parent = parentIn
      F_Schema = itemToClone.Schema
      _ResultantInterstageMatrix = New BoolDataItem(Me, itemToClone._ResultantInterstageMatrix.Schema)
      _ResultantStages = New BoolDataItem(Me, itemToClone._ResultantStages.Schema)
      _ResultantGreenPeriod = New BoolDataItem(Me, itemToClone._ResultantGreenPeriod.Schema)
      _TrafficStreamGreenTimes = New BoolDataItem(Me, itemToClone._TrafficStreamGreenTimes.Schema)
      _ResultantOffSets = New BoolDataItem(Me, itemToClone._ResultantOffSets.Schema)
      _ResultantPenalties = New BoolDataItem(Me, itemToClone._ResultantPenalties.Schema)
    End Sub
    ''' <summary>
    ''' Produces a copy attached to parentItem, which must be a ReportSignalsSet. The copy is built
    ''' by the clone constructor, and then this instance's six values are copied into it. The source
    ''' is not changed and is not disposed.
    ''' </summary>
    Public Function Merge(ByVal parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim parentSet = DirectCast(parentItem, ReportSignalsSet)
      Dim itemClone As New SignalOutputReport(parentSet, Me)
      Call itemClone.AddChild(Me)
      Return itemClone
    End Function
    ''' <summary>
    ''' Copies all six values from item into this object, flag by flag, in declaration order. A
    ''' non-SignalOutputReport argument makes DirectCast throw InvalidCastException before anything
    ''' is copied.
    ''' </summary>
    Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim dataItem = DirectCast(item, SignalOutputReport)
      Me._ResultantInterstageMatrix.CopyFrom(dataItem._ResultantInterstageMatrix)
      Me._ResultantStages.CopyFrom(dataItem._ResultantStages)
      Me._ResultantGreenPeriod.CopyFrom(dataItem._ResultantGreenPeriod)
      Me._TrafficStreamGreenTimes.CopyFrom(dataItem._TrafficStreamGreenTimes)
      Me._ResultantOffSets.CopyFrom(dataItem._ResultantOffSets)
      Me._ResultantPenalties.CopyFrom(dataItem._ResultantPenalties)
    End Sub
    ''' <summary>
    ''' Loads values from the named child elements of node. For example, a node holding only
    ''' ResultantStages and ResultantPenalties updates those two flags and leaves the other four at
    ''' their current values.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
      Dim xmlNodex As XmlNode = node.SelectSingleNode("ResultantInterstageMatrix")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._ResultantInterstageMatrix.ReadXml(xmlNodex)
      End If
      xmlNodex = node.SelectSingleNode("ResultantStages")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._ResultantStages.ReadXml(xmlNodex)
      End If
      xmlNodex = node.SelectSingleNode("ResultantGreenPeriod")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._ResultantGreenPeriod.ReadXml(xmlNodex)
      End If
      xmlNodex = node.SelectSingleNode("TrafficStreamGreenTimes")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._TrafficStreamGreenTimes.ReadXml(xmlNodex)
      End If
      xmlNodex = node.SelectSingleNode("ResultantOffSets")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._ResultantOffSets.ReadXml(xmlNodex)
      End If
      xmlNodex = node.SelectSingleNode("ResultantPenalties")
      If (Not (xmlNodex Is Nothing)) Then
        Call Me._ResultantPenalties.ReadXml(xmlNodex)
      End If
    End Sub
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
      ' The permission check gates the whole block, so a non-permitted schema produces no output
      ' for any of the six flags.
      If (PermittedTrafficChecker.IsSchemaPermitted(Me, Me.F_Schema)) Then
        ' The opening and closing tags end with a line break. The six flag elements in between are
        ' written with no breaks, so they share one line.
        writer.WriteLine("<ReportSignalsOutput>")
        ' WriteXml on the item returns its value as text. An empty result is written as a
        ' self-closing element, and any other text is wrapped between open and close tags without
        ' change.
        Dim dataString As String = Me._ResultantInterstageMatrix.WriteXml()
        If (dataString = "") Then
          writer.Write("<ResultantInterstageMatrix/>")
        Else
          writer.Write("<ResultantInterstageMatrix>" & dataString & "</ResultantInterstageMatrix>")
        End If
        dataString = Me._ResultantStages.WriteXml()
        If (dataString = "") Then
          writer.Write("<ResultantStages/>")
        Else
          writer.Write("<ResultantStages>" & dataString & "</ResultantStages>")
        End If
        dataString = Me._ResultantGreenPeriod.WriteXml()
        If (dataString = "") Then
          writer.Write("<ResultantGreenPeriod/>")
        Else
          writer.Write("<ResultantGreenPeriod>" & dataString & "</ResultantGreenPeriod>")
        End If
        dataString = Me._TrafficStreamGreenTimes.WriteXml()
        If (dataString = "") Then
          writer.Write("<TrafficStreamGreenTimes/>")
        Else
          writer.Write("<TrafficStreamGreenTimes>" & dataString & "</TrafficStreamGreenTimes>")
        End If
        dataString = Me._ResultantOffSets.WriteXml()
        If (dataString = "") Then
          writer.Write("<ResultantOffSets/>")
        Else
          writer.Write("<ResultantOffSets>" & dataString & "</ResultantOffSets>")
        End If
        dataString = Me._ResultantPenalties.WriteXml()
        If (dataString = "") Then
          writer.Write("<ResultantPenalties/>")
        Else
          writer.Write("<ResultantPenalties>" & dataString & "</ResultantPenalties>")
        End If
        writer.WriteLine("</ReportSignalsOutput>")
      End If
    End Sub
    ''' <summary>
    ''' One handler for all six flags. It re-raises with the child as sender, so a listener on the
    ''' ReportSignalsSet side can tell which option changed.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ResultantInterstageMatrix.DataChangedEvent, _ResultantStages.DataChangedEvent, _ResultantGreenPeriod.DataChangedEvent, _TrafficStreamGreenTimes.DataChangedEvent, _ResultantOffSets.DataChangedEvent, _ResultantPenalties.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub
#Region "IDisposable Support"
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
      Get
        Return F_Disposed
      End Get
    End Property
    Private F_Disposed As Boolean
    ''' <summary>
    ''' The managed children are released only when disposing is True. F_Disposed is set in either
    ''' case, so any later call skips the cleanup.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If (Not (Me.F_Disposed)) Then
        If (disposing) Then
          ' Each child is disposed before its field is cleared, because the field is the only
          ' reference this class holds to it.
          Me._ResultantInterstageMatrix.Dispose()
          Me._ResultantInterstageMatrix = Nothing
          Me._ResultantStages.Dispose()
          Me._ResultantStages = Nothing
          Me._ResultantGreenPeriod.Dispose()
          Me._ResultantGreenPeriod = Nothing
          Me._TrafficStreamGreenTimes.Dispose()
          Me._TrafficStreamGreenTimes = Nothing
          Me._ResultantOffSets.Dispose()
          Me._ResultantOffSets = Nothing
          Me._ResultantPenalties.Dispose()
          Me._ResultantPenalties = Nothing
          Me.F_Parent = Nothing
        End If
      End If
      Me.F_Disposed = True
    End Sub
    ''' <summary>
    ''' SuppressFinalize runs after cleanup. Because of the guard in Dispose(Boolean), calling this
    ''' more than once is harmless.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      Call Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region
  End Class
  
End Namespace
