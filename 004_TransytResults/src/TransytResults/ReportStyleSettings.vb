' Holds five on/off report-style options under a ReportingOptions parent and moves their values
' between objects, XML and text. Each option is a BoolDataItem built against this object and a
' schema element. Their change events are re-raised as this object's DataChangedEvent. Merge pairs
' the cloning constructor with AddChild to produce a copy that has the same values. WriteXml loads
' values from XML child elements, and WriteText emits them as a ReportStyles block.
Imports System.Xml

Namespace TransytResults
Public Class ReportStyleSettings
    Implements Core.IModelObject, System.IDisposable

    ''' <summary>
    ''' Raised only from _DataChangedEvent, which passes the originating item and its args through
    ''' unchanged.
    ''' </summary>
    Public Event DataChangedEvent(item As Core.IHierarchyNode, e As Core.IDataChangeArgs) Implements Core.IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As ReportingOptions
        Get
            Parent = m_parent
        End Get
    End Property

    ''' <summary>
    ''' Gives the same parent to interface callers as the base IModelObject type, while the public
    ''' Parent keeps the ReportingOptions type.
    ''' </summary>
    Private ReadOnly Property Core_IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Core_IHierarchyNode_Parent = m_parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Schema = m_schema
        End Get
    End Property

    ''' <summary>
    ''' WithEvents lets the Handles clause on _DataChangedEvent hook this item; the other four items
    ''' are declared the same way for the same reason.
    ''' </summary>
    Private WithEvents _UseMetaFiles As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> Public ReadOnly Property UseMetaFiles() As DataTypes.BoolDataItem
        Get
            UseMetaFiles = _UseMetaFiles
        End Get
    End Property

    Private WithEvents _HighlightResultFields As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> Public ReadOnly Property HighlightResultFields() As DataTypes.BoolDataItem
        Get
            HighlightResultFields = _HighlightResultFields
        End Get
    End Property

    Private WithEvents _ShowTimeSegments As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> Public ReadOnly Property ShowTimeSegments() As DataTypes.BoolDataItem
        Get
            ShowTimeSegments = _ShowTimeSegments
        End Get
    End Property

    Private WithEvents _ShowSummaryTimeSegments As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> Public ReadOnly Property ShowSummaryTimeSegments() As DataTypes.BoolDataItem
        Get
            ShowSummaryTimeSegments = _ShowSummaryTimeSegments
        End Get
    End Property

    Private WithEvents _ShowAllAnalysisSets As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> Public ReadOnly Property ShowAllAnalysisSets() As DataTypes.BoolDataItem
        Get
            ShowAllAnalysisSets = _ShowAllAnalysisSets
        End Get
    End Property

    Public Sub New(ByVal parentIn As ReportingOptions)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must be non-null and its schema must have a "ReportStyles" child, because the five
    ''' items are created by name under that element.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportingOptions, ByVal SetDefaults As Boolean)

        m_parent = parentIn

        m_schema = m_parent.Schema.Children.Item("ReportStyles")

        _UseMetaFiles = New DataTypes.BoolDataItem(Me, "UseMetaFiles")
        _HighlightResultFields = New DataTypes.BoolDataItem(Me, "HighlightResultFields")
        _ShowTimeSegments = New DataTypes.BoolDataItem(Me, "ShowTimeSegments")
        _ShowSummaryTimeSegments = New DataTypes.BoolDataItem(Me, "ShowSummaryTimeSegments")
        _ShowAllAnalysisSets = New DataTypes.BoolDataItem(Me, "ShowAllAnalysisSets")

        ' When SetDefaults is False, the items are left exactly as constructed and no
        ' initialization call is made.
        If SetDefaults Then
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UseMetaFiles)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._HighlightResultFields)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ShowTimeSegments)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ShowSummaryTimeSegments)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ShowAllAnalysisSets)
        End If
    End Sub

    ''' <summary>
    ''' Copies itemToClone's schema elements but not its values. Merge calls AddChild right after
    ''' this constructor to copy the values across.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportingOptions, ByVal itemToClone As ReportStyleSettings)
        m_parent = parentIn
        m_schema = itemToClone.Schema

        _UseMetaFiles = New DataTypes.BoolDataItem(Me, itemToClone._UseMetaFiles.Schema)
        _HighlightResultFields = New DataTypes.BoolDataItem(Me, itemToClone._HighlightResultFields.Schema)
        _ShowTimeSegments = New DataTypes.BoolDataItem(Me, itemToClone._ShowTimeSegments.Schema)
        _ShowSummaryTimeSegments = New DataTypes.BoolDataItem(Me, itemToClone._ShowSummaryTimeSegments.Schema)
        _ShowAllAnalysisSets = New DataTypes.BoolDataItem(Me, itemToClone._ShowAllAnalysisSets.Schema)

    End Sub

    Private m_disposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return m_disposed
        End Get
    End Property

    ''' <summary>
    ''' m_disposed guards this method, so a second call releases nothing. The flag is set even when
    ''' disposing is False, and in that case the items and parent are left as they are.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If (Not m_disposed) Then

            If (disposing) Then
                ' After this block the items are Nothing, so AddChild, WriteXml and WriteText must
                ' not be called on a disposed object.
                _UseMetaFiles.Dispose()
                _UseMetaFiles = Nothing

                _HighlightResultFields.Dispose()
                _HighlightResultFields = Nothing

                _ShowTimeSegments.Dispose()
                _ShowTimeSegments = Nothing

                _ShowSummaryTimeSegments.Dispose()
                _ShowSummaryTimeSegments = Nothing

                _ShowAllAnalysisSets.Dispose()
                _ShowAllAnalysisSets = Nothing

                m_parent = Nothing
            End If
        End If
        m_disposed = True
    End Sub

    ''' <summary>
    ''' Releases the items through Dispose(True), then tells the runtime not to finalize this
    ''' object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "Implementation of Core.IModelObject"

    ''' <summary>
    ''' parentObject must convert to ReportingOptions, or CType throws. For example, merging under
    ''' another options object P returns a new object whose parent is P and whose five values equal
    ''' this one's, and this object is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim obj As New ReportStyleSettings(CType(parentObject, ReportingOptions), Me)
        obj.AddChild(Me)

        Merge = obj
    End Function

    ''' <summary>
    ''' DirectCast throws InvalidCastException if source is not a ReportStyleSettings. Each of the
    ''' five values is copied from source into the same-named item here.
    ''' </summary>
    Public Sub AddChild(source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceTyped As ReportStyleSettings = DirectCast(source, ReportStyleSettings)

        Me._UseMetaFiles.CopyFrom(sourceTyped._UseMetaFiles)
        Me._HighlightResultFields.CopyFrom(sourceTyped._HighlightResultFields)
        Me._ShowTimeSegments.CopyFrom(sourceTyped._ShowTimeSegments)
        Me._ShowSummaryTimeSegments.CopyFrom(sourceTyped._ShowSummaryTimeSegments)
        Me._ShowAllAnalysisSets.CopyFrom(sourceTyped._ShowAllAnalysisSets)

    End Sub

    ''' <summary>
    ''' Loads values rather than saving them: each setting is read from the child element of node
    ''' that has the same name. A missing element leaves that setting at its current value.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements Core.IModelObject.WriteXml
        Dim elNode As XmlNode

        elNode = node.SelectSingleNode("UseMetaFiles")
        If (Not elNode Is Nothing) Then
            _UseMetaFiles.ReadXml(elNode)
        End If

        elNode = node.SelectSingleNode("HighlightResultFields")
        If (Not elNode Is Nothing) Then
            _HighlightResultFields.ReadXml(elNode)
        End If

        elNode = node.SelectSingleNode("ShowTimeSegments")
        If (Not elNode Is Nothing) Then
            _ShowTimeSegments.ReadXml(elNode)
        End If

        elNode = node.SelectSingleNode("ShowSummaryTimeSegments")
        If (Not elNode Is Nothing) Then
            _ShowSummaryTimeSegments.ReadXml(elNode)
        End If

        elNode = node.SelectSingleNode("ShowAllAnalysisSets")
        If (Not elNode Is Nothing) Then
            _ShowAllAnalysisSets.ReadXml(elNode)
        End If
    End Sub

    ''' <summary>
    ''' Writes nothing at all, not even the enclosing tags, when PermittedTrafficChecker rejects
    ''' this object's schema.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim fileText As String

        If (Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema)) Then
            Exit Sub
        End If

        ' Only the opening tag ends its own line. The five elements and the closing tag follow
        ' together on the next line, because the elements use Write.
        writer.WriteLine("<ReportStyles>")

        fileText = _UseMetaFiles.WriteXml()
        ' An item that returns empty text produces a self-closing element. For example, empty text
        ' gives "<UseMetaFiles/>" rather than "<UseMetaFiles></UseMetaFiles>".
        If (fileText = "") Then
            writer.Write("<UseMetaFiles/>")
        Else
            writer.Write("<UseMetaFiles>" & fileText & "</UseMetaFiles>")
        End If
        fileText = _HighlightResultFields.WriteXml()
        If (fileText = "") Then
            writer.Write("<HighlightResultFields/>")
        Else
            writer.Write("<HighlightResultFields>" & fileText & "</HighlightResultFields>")
        End If
        fileText = _ShowTimeSegments.WriteXml()
        If (fileText = "") Then
            writer.Write("<ShowTimeSegments/>")
        Else
            writer.Write("<ShowTimeSegments>" & fileText & "</ShowTimeSegments>")
        End If
        fileText = _ShowSummaryTimeSegments.WriteXml()
        If (fileText = "") Then
            writer.Write("<ShowSummaryTimeSegments/>")
        Else
            writer.Write("<ShowSummaryTimeSegments>" & fileText & "</ShowSummaryTimeSegments>")
        End If
        fileText = _ShowAllAnalysisSets.WriteXml()
        If (fileText = "") Then
            writer.Write("<ShowAllAnalysisSets/>")
        Else
            writer.Write("<ShowAllAnalysisSets>" & fileText & "</ShowAllAnalysisSets>")
        End If

        writer.WriteLine("</ReportStyles>")
    End Sub

#End Region

    ''' <summary>
    ''' Set in both constructors and cleared by Dispose(True), so Parent returns Nothing after
    ''' disposal.
    ''' </summary>
    Private m_parent As ReportingOptions
    ''' <summary>
    ''' Assigned only in the constructors. The cloning constructor shares the source object's
    ''' element instead of looking it up again.
    ''' </summary>
    Private ReadOnly m_schema As SchemaModel.SchemaElement

    ''' <summary>
    ''' Handles changes from all five items, so the item argument is the child item that changed,
    ''' not this settings object.
    ''' </summary>
    Private Sub _DataChangedEvent(ByVal item As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) _
        Handles _UseMetaFiles.DataChangedEvent, _HighlightResultFields.DataChangedEvent,
            _ShowTimeSegments.DataChangedEvent, _ShowSummaryTimeSegments.DataChangedEvent,
            _ShowAllAnalysisSets.DataChangedEvent
        RaiseEvent DataChangedEvent(item, e)
    End Sub

End Class
End Namespace
