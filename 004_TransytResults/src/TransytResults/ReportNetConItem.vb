' Holds two on/off report options for the ReportNetCon section, each a BoolDataItem owned by this
' node under a ReportSectionSettings parent, and re-raises their changes as its own
' DataChangedEvent. Copying takes two steps: Merge builds an empty copy with the clone
' constructor, then AddChild copies the values into it. WriteXml loads values from XML, and
' WriteText emits the section as XML-style text only when the permission check passes.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class ReportNetConItem
    Implements IDisposable, IModelObject

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Dispose(True) clears this field, so Parent returns Nothing afterwards.
    ''' </summary>
    Private _Parent As ReportSectionSettings
    Public ReadOnly Property Parent As ReportSectionSettings
        Get
            Return _Parent
        End Get
    End Property
    Private ReadOnly Property ParentNode As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    Private WithEvents _ReportNetConDiagram As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ReportNetConDiagram As BoolDataItem
        Get
            Return _ReportNetConDiagram
        End Get
    End Property


    Private WithEvents _ReportNetConViews As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ReportNetConViews As BoolDataItem
        Get
            Return _ReportNetConViews
        End Get
    End Property

    Public Sub New(parentIn As ReportSectionSettings)
        Me.New(parentIn, True)
    End Sub
    Public Sub New(parentIn As ReportSectionSettings, SetDefaults As Boolean)
        _Parent = parentIn
        ' The schema is found by the fixed child name ReportNetCon under the parent's schema.
        _Schema = _Parent.Schema.Children("ReportNetCon")

        _ReportNetConDiagram = New BoolDataItem(Me, "ReportNetConDiagram")
        _ReportNetConViews = New BoolDataItem(Me, "ReportNetConViews")
        ' Passing False skips default initialisation and leaves both items as their constructor
        ' makes them.
        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ReportNetConDiagram)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ReportNetConViews)
        End If
    End Sub

    ''' <summary>
    ''' Reuses the source's schemas but copies no values; Merge calls AddChild next to copy them.
    ''' </summary>
    Public Sub New(parentIn As ReportSectionSettings, itemToClone As ReportNetConItem)
        _Parent = parentIn
        _Schema = itemToClone.Schema
        _ReportNetConDiagram = New BoolDataItem(Me, itemToClone._ReportNetConDiagram.Schema)
        _ReportNetConViews = New BoolDataItem(Me, itemToClone._ReportNetConViews.Schema)

    End Sub

    Private _IsDisposed As Boolean = False
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    ''' <summary>
    ''' The object is marked disposed even when disposing is False, and a second call leaves the
    ''' items alone.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _IsDisposed Then
            If disposing Then

                _ReportNetConDiagram.Dispose()
                _ReportNetConDiagram = Nothing

                _ReportNetConViews.Dispose()
                _ReportNetConViews = Nothing

                _Parent = Nothing
            End If
        End If
        _IsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(cloneTo As IModelObject) As IModelObject Implements IModelObject.Merge
        ' cloneTo must be a ReportSectionSettings; any other type fails this conversion before anything
        ' is created.
        Dim parent As ReportSectionSettings = cloneTo
        Dim result As New ReportNetConItem(parent, Me)
        result.AddChild(Me)
        Return result
    End Function

    ''' <summary>
    ''' Copies both option values from cloneTarget into this item; cloneTarget must be a
    ''' ReportNetConItem or the conversion fails.
    ''' </summary>
    Public Sub AddChild(cloneTarget As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim cloneTyped As ReportNetConItem = cloneTarget
        _ReportNetConDiagram.CopyFrom(cloneTyped._ReportNetConDiagram)
        _ReportNetConViews.CopyFrom(cloneTyped._ReportNetConViews)
    End Sub

    ''' <summary>
    ''' Loads values from the ReportNetConDiagram and ReportNetConViews child elements of xmlNode; a
    ''' missing element leaves that item unchanged.
    ''' </summary>
    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml

        Dim InputElement As XmlNode = xmlNode.SelectSingleNode("ReportNetConDiagram")
        If InputElement IsNot Nothing Then
            _ReportNetConDiagram.ReadXml(InputElement)
        End If

        InputElement = xmlNode.SelectSingleNode("ReportNetConViews")
        If InputElement IsNot Nothing Then
            _ReportNetConViews.ReadXml(InputElement)
        End If

    End Sub

    Public Sub WriteText(streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        ' If the check fails, nothing is written, not even an empty ReportNetCon element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
            streamWriter.WriteLine("<ReportNetCon>")
            Dim print As String
            print = _ReportNetConDiagram.WriteXml()
            ' An empty string becomes a self-closing tag; any other text v is wrapped as
            ' <ReportNetConDiagram>v</ReportNetConDiagram>.
            If print = "" Then
                streamWriter.Write("<ReportNetConDiagram/>")
            Else
                streamWriter.Write("<ReportNetConDiagram>" & print & "</ReportNetConDiagram>")
            End If

            print = _ReportNetConViews.WriteXml()
            If print = "" Then
                streamWriter.Write("<ReportNetConViews/>")
            Else
                streamWriter.Write("<ReportNetConViews>" & print & "</ReportNetConViews>")
            End If

            ' The child elements were written without line breaks, so they share one line that
            ' this closing tag ends.
            streamWriter.WriteLine("</ReportNetCon>")
        End If
    End Sub

    ''' <summary>
    ''' The child's sender is passed on unchanged, so listeners see the BoolDataItem that changed,
    ''' not this item.
    ''' </summary>
    Private Sub DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _ReportNetConDiagram.DataChangedEvent, _ReportNetConViews.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class

End Namespace
