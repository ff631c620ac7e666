Imports Framework.DataFileNS
Imports Core
Imports ItemEditors
Imports Utilities

Namespace TRANSYT_GUI.Forms
''' <summary>
''' Base of the data editing screens: an MDI child for one data file with a tips panel at the
''' bottom. Each refresh runs SetupControls once, then OnRefreshData, then binds every FrameworkGui.Controls.XmlFields field
''' control to the data named by its Tag, then SetupAfterLoad. A Tag "LIST:KEY/path" is resolved
''' under the item last given to SetSelectedItem for KEY; a Tag "*/..." is resolved from the root of
''' the data file. A field whose item is missing is unbound and disabled.
''' </summary>
Partial Public Class frmCommonTemplate

    Private ReadOnly _selectedItemsByKey As New Dictionary(Of String, IModelObject)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _fieldsShowingTips As New List(Of FrameworkGui.Controls.XmlFields.XMLControl)
    Private _controlsSetUp As Boolean = False
    Private _refreshing As Boolean = False

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)

        InitializeComponent()
    End Sub

#Region "Hooks"

    ''' <summary>
    ''' Runs once, at the first refresh, after the screen has built its controls.
    ''' </summary>
    Protected Overridable Sub SetupControls()
    End Sub

    ''' <summary>
    ''' Runs at every refresh: the screen resolves its selected items here and passes them to
    ''' SetSelectedItem.
    ''' </summary>
    Protected Overridable Sub OnRefreshData()
    End Sub

    ''' <summary>
    ''' Runs at every refresh after the field controls have been bound, so enabling set here is
    ''' not undone by the binding.
    ''' </summary>
    Protected Overridable Sub SetupAfterLoad()
    End Sub

    ''' <summary>
    ''' The screen's tab control of flow views, or Nothing when it has none.
    ''' </summary>
    Protected Overridable Function GetTabFlowsControl() As TabControl
        Return Nothing
    End Function

#End Region

#Region "Refresh"

    ''' <summary>
    ''' A refresh asked for while one is running (for example by a tab page shown or hidden
    ''' during the refresh) is ignored.
    ''' </summary>
    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        If dataFile Is Nothing OrElse IsDisposed OrElse _refreshing Then Return

        _refreshing = True
        Try
            If Not _controlsSetUp Then
                _controlsSetUp = True
                SetupControls()
            End If
            OnRefreshData()
            RefreshXmlScalarBinds(Me)
            SetupAfterLoad()
        Finally
            _refreshing = False
        End Try
    End Sub

    ''' <summary>
    ''' The screen follows the file's selection; a locked padlock keeps its item, which the
    ''' screen's own selection lookup decides.
    ''' </summary>
    Protected Overrides Sub OnActiveItemsChanged(ByVal obj As Object)
        MyBase.OnActiveItemsChanged(obj)
        OnRefresh(False, obj)
    End Sub

#End Region

#Region "Binding"

    ''' <summary>
    ''' Sets the item that "LIST:KEY/..." tags are resolved under, and rebinds those fields. Nothing
    ''' unbinds them.
    ''' </summary>
    Protected Sub SetSelectedItem(ByVal key As String, ByVal item As IModelObject)
        _selectedItemsByKey(key) = item
        BindFields(Me, "LIST:" & key & "/")
    End Sub

    ''' <summary>
    ''' Binds every tagged field control inside the container to its data item.
    ''' </summary>
    Protected Sub RefreshXmlScalarBinds(ByVal container As System.Windows.Forms.Control)
        BindFields(container, Nothing)
    End Sub

    Private Sub BindFields(ByVal container As System.Windows.Forms.Control, ByVal tagPrefix As String)
        For Each child As System.Windows.Forms.Control In container.Controls
            Dim field As FrameworkGui.Controls.XmlFields.XMLControl = TryCast(child, FrameworkGui.Controls.XmlFields.XMLControl)
            If field Is Nothing Then
                BindFields(child, tagPrefix)
                Continue For
            End If

            Dim path As String = TryCast(field.Tag, String)
            If String.IsNullOrEmpty(path) Then Continue For
            If tagPrefix IsNot Nothing AndAlso Not path.StartsWith(tagPrefix, StringComparison.OrdinalIgnoreCase) Then Continue For

            BindField(field, FindBoundItem(path))
        Next
    End Sub

    Private Sub BindField(ByVal field As FrameworkGui.Controls.XmlFields.XMLControl, ByVal dataItem As IDataItem)
        If dataItem Is Nothing Then
            ' A bound field is unbound, which disables it; one never bound is just disabled.
            If field.Validator IsNot Nothing Then
                field.Validator = Nothing
            Else
                field.Enabled = False
            End If
            Return
        End If

        ' A field already showing this item keeps its editor; it refreshes itself with the file.
        If field.Validator IsNot Nothing AndAlso field.Validator.DataItem Is dataItem Then Return

        field.Validator = DataItemEditorFactory.Create(dataFile, dataItem)
        If Not _fieldsShowingTips.Contains(field) Then
            _fieldsShowingTips.Add(field)
            AddHandler field.ReceivedFocus, AddressOf OnFieldReceivedFocus
        End If
    End Sub

    ''' <summary>
    ''' Resolves a field tag to its data item, or Nothing when the path or its item is missing. A
    ''' time segment named in the tag is read as the file's current time segment.
    ''' </summary>
    Private Function FindBoundItem(ByVal path As String) As IDataItem
        Dim segmentPath As String = dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(path)
        If segmentPath IsNot Nothing Then path = segmentPath

        If path.StartsWith("LIST:", StringComparison.OrdinalIgnoreCase) Then
            Dim keyAndPath As String = path.Substring("LIST:".Length)
            Dim slash As Integer = keyAndPath.IndexOf("/"c)
            If slash < 0 Then Return Nothing

            Dim item As IModelObject = Nothing
            If Not _selectedItemsByKey.TryGetValue(keyAndPath.Substring(0, slash), item) OrElse item Is Nothing Then Return Nothing
            Return DataModelUtilities.UtilDataModelXPathHelper.SelectKey(item, keyAndPath.Substring(slash + 1))
        End If

        If path.StartsWith("*/") Then
            Return DataModelUtilities.UtilDataModelXPathHelper.SelectKey(dataFile.Data, path)
        End If

        Return Nothing
    End Function

#End Region

#Region "Tips"

    ''' <summary>
    ''' Shows the name, description and range of the field that has the focus.
    ''' </summary>
    Private Sub OnFieldReceivedFocus(ByVal sender As Object)
        Dim field As FrameworkGui.Controls.XmlFields.XMLControl = TryCast(sender, FrameworkGui.Controls.XmlFields.XMLControl)
        If field Is Nothing OrElse field.Validator Is Nothing Then Return

        lblTips.Text = field.Validator.DataItem.Schema.DisplayName & ": " & field.Validator.DisplayTooltip
    End Sub

#End Region

End Class
End Namespace
