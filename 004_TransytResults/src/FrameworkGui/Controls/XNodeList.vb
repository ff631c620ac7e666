' List control that shows a file's data nodes as formatted text and passes the user's pick back as
' the file's active node. LoadItems sorts the nodes for display, keeps those whose presentation
' style is visible in reports, and hands them to SetData. SetData refills the list box, reselects
' the given node and restores the earlier scroll position. SetDataFile must come before LoadItems
' or any user selection, since both read the file. isEnabled stops the handler reacting to
' programmatic selection, and noUpdateList makes SetData ignore reloads while the handler is
' setting the active node.
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports DataEditorFields

Namespace FrameworkGui.Controls
Friend Class XNodeList

    Dim _dataFile As DataFile
    Dim isEnabled As Boolean = False
    Public Event SelectedIndexChanged As SelectionChangedHandler
    ''' <summary>
    ''' Top visible row recorded after the last user selection, used to restore the scroll position
    ''' after a reload.
    ''' </summary>
    Dim lastFirstIndex As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetDataFile(ByVal dataFileIn As DataFile)
        _dataFile = dataFileIn
    End Sub

    Dim noUpdateList As Boolean

    Public Sub LoadItems(ByVal nodes As IEnumerable(Of IModelObject), ByVal selectedNode As IModelObject, ByVal formatter As NodeTextFormatter)

        Dim entryList As New List(Of ListEntry)

        If Not nodes Is Nothing Then
            nodes = DataModelUtilities.UtilDataModelGenericModification.SortNodesForDisplay(nodes, Nothing)
            For Each dn In nodes
                Dim style As ReportSection = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me._dataFile, dn)
                If style.VisibleInReport Then
                    entryList.Add(New ListEntry(dn, formatter(dn, style)))
                End If
            Next
        End If

        SetData(entryList, selectedNode)

    End Sub

    Private Sub SetData(entries As List(Of ListEntry), ByVal selectedNode As IModelObject)

        If noUpdateList Then Return
        ' Disabled while the list is refilled, so clearing the items and setting SelectedItem do
        ' not reach the file as user selections.
        isEnabled = False

        Me.listbox1.Items.Clear()

        For Each item In entries
            Me.listbox1.Items.Add(item)
        Next

        For Each x In entries
            ' If several entries match, the last one stays selected; with no match nothing is
            ' selected.
            If x.DataNode.Equals(selectedNode) Then
                Me.listbox1.SelectedItem = x
            End If
        Next

        'Restore view to pre-edit position if edit made so selected item not visible
        Dim visibleNoItems = Me.listbox1.ClientSize.Height \ Me.listbox1.ItemHeight
        ' For example, a height of 150 and an ItemHeight of 13 give 150 \ 13 = 11 fully visible rows.
        If Me.listbox1.SelectedIndex < lastFirstIndex Or Me.listbox1.SelectedIndex >= lastFirstIndex + visibleNoItems Then
            ' With lastFirstIndex 5 and 11 visible rows, a selection at 3 or 16 scrolls it to the
            ' top, while a selection at 10 keeps row 5 on top.
            Me.listbox1.TopIndex = Me.listbox1.SelectedIndex
        Else
            Me.listbox1.TopIndex = lastFirstIndex
        End If

        isEnabled = True
    End Sub

    ''' <summary>
    ''' Pairs a node with its formatted text; ToString supplies the text the list box displays.
    ''' </summary>
    Private Class ListEntry
        Private _dataNode As IModelObject
        Private _name As String

        Public ReadOnly Property DataNode As IModelObject
            Get
                Return Me._dataNode
            End Get
        End Property

        Public Sub New(ByVal dataNodeIn As IModelObject, ByVal nameIn As String)
            Me._dataNode = dataNodeIn
            Me._name = nameIn
        End Sub

        Public Overrides Function toString() As String
            Return Me._name
        End Function
    End Class

    Private Sub listbox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listbox1.SelectedIndexChanged
        If isEnabled = False Then Return
        If Me.listbox1.SelectedItem Is Nothing Then Return
        ' Set before the active node changes, so any reload this triggers is skipped by SetData
        ' until the handler finishes.
        noUpdateList = True
        _dataFile.SelectedItems.SetActiveDataNode(Me, DirectCast(Me.listbox1.SelectedItem, ListEntry).DataNode)
        RaiseEvent SelectedIndexChanged(Me, e)

        'Store scroll bar position because otherwise dynamically updated lists scroll weird when visually editing (some times the selected row
        'disappears off the bottom of the list). It makes more sense to restore to the original list display layout anyway.
        lastFirstIndex = Me.listbox1.TopIndex
        noUpdateList = False
    End Sub

    Public Delegate Sub SelectionChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' The formatter receives the node's presentation style together with the node, so the text can
    ''' depend on how the node is presented.
    ''' </summary>
    Public Delegate Function NodeTextFormatter(ByVal dataNode As IModelObject, ByVal state As ReportSection) As String

End Class
End Namespace
