Imports Framework.DataFileNS
Imports ActiveDataNavigation
Imports App.Common
Imports Core
Imports ItemEditors
Imports PadlockControls
Imports Utilities

Namespace FrameworkGui.Forms
''' <summary>
''' The fields of one data item, each in the field control its schema asks for. While the padlock
''' is open the editor follows the file's selection.
''' </summary>
Partial Public Class frmDataEditor
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private _currentItem As ActiveElement
    ' The node whose fields are shown.
    Private _shownNode As IModelObject

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, Nothing)
        SetCurrentItem(dataFile.SelectedItems.FirstElement)
    End Sub

    Private Sub InitializeComponent()
        Me.padlock = New PadlockMultiStateControl()
        Me.pnlFields = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        Me.padlock.Dock = System.Windows.Forms.DockStyle.Top
        Me.padlock.Name = "padlock"
        Me.padlock.Size = New System.Drawing.Size(400, 32)
        Me.pnlFields.AutoScroll = True
        Me.pnlFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFields.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.pnlFields.Name = "pnlFields"
        Me.pnlFields.WrapContents = False
        Me.ClientSize = New System.Drawing.Size(400, 480)
        Me.Controls.Add(Me.pnlFields)
        Me.Controls.Add(Me.padlock)
        Me.Name = "frmDataEditor"
        Me.Text = "Data Editor"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents padlock As PadlockMultiStateControl
    Friend WithEvents pnlFields As System.Windows.Forms.FlowLayoutPanel

    Public ReadOnly Property CurrentSelectedItem As ActiveElement
        Get
            Return _currentItem
        End Get
    End Property

    ''' <summary>
    ''' Shows the fields of the item.
    ''' </summary>
    Public Sub SetCurrentItem(ByVal item As ActiveElement)
        _currentItem = item
        ShowFields()
    End Sub

    Private Sub ShowFields()
        pnlFields.SuspendLayout()
        pnlFields.Controls.Clear()
        _shownNode = Nothing
        If _currentItem Is Nothing OrElse Not _currentItem.Alive Then
            Me.Text = Localisation.Translator.Translate("Data Editor - No Item Selected")
        Else
            _shownNode = _currentItem.DataNode
            Me.Text = String.Format(Localisation.Translator.Translate("Data Editor - {0}"), _currentItem.DataNode.Schema.DisplayName)
            For Each value As IXmlTextSerializable In DataModelUtilities.UtilDataModelExploring.GetValueProperties(_currentItem.DataNode)
                Dim dataItem As IDataItem = TryCast(value, IDataItem)
                If dataItem Is Nothing Then Continue For
                Dim editor As DataItemEditor = DataItemEditorFactory.Create(dataFile, dataItem)
                If editor Is Nothing Then Continue For
                Dim field As FrameworkGui.Controls.XmlFields.XMLControl = FrameworkGui.Controls.XmlFields.ControlFactory.CreateControl(dataFile, editor)
                If field Is Nothing Then Continue For
                field.LabelWidth = 200
                field.Size = New System.Drawing.Size(360, 24)
                pnlFields.Controls.Add(field)
            Next
        End If
        pnlFields.ResumeLayout()
    End Sub

    ''' <summary>
    ''' A hard refresh can put a new node where the item stood (a demand set picked swaps in that
    ''' set's results), so the item (kept by a locked padlock too) finds its node again and, where
    ''' that is another node, the fields are built on it.
    ''' </summary>
    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        If shouldActivate AndAlso _currentItem IsNot Nothing AndAlso _currentItem.Alive Then
            _currentItem.Refresh()
            If Not _currentItem.Alive OrElse _currentItem.DataNode IsNot _shownNode Then ShowFields()
        End If
    End Sub

    Protected Overrides Sub OnActiveItemsChanged(ByVal obj As Object)
        MyBase.OnActiveItemsChanged(obj)
        If padlock.State = PadlockMultiStateControl.LockState.Unlocked Then
            SetCurrentItem(dataFile.SelectedItems.FirstElement)
        End If
    End Sub

    ''' <summary>
    ''' The field standing, after a rebuild, where the given control stood (same field name), or
    ''' Nothing.
    ''' </summary>
    Public Function FindFocusControl(ByVal previous As System.Windows.Forms.Control) As System.Windows.Forms.Control
        If previous Is Nothing Then Return Nothing
        For Each field As System.Windows.Forms.Control In pnlFields.Controls
            If field.Name = previous.Name Then Return field
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The data item of the field that has the focus in the file's data editor, or Nothing.
    ''' </summary>
    Public Shared Function CurrentSelectedControlDataLeaf(ByVal dataFileIn As DataFile) As IHierarchyNode
        Dim editor As frmDataEditor = CType(FrameworkGui.Forms.frmTemplateMDIChild.FindOpenForm(dataFileIn, GetType(frmDataEditor)), frmDataEditor)
        If editor Is Nothing Then Return Nothing
        For Each field As FrameworkGui.Controls.XmlFields.XMLControl In editor.pnlFields.Controls
            If field.ContainsFocus AndAlso field.Validator IsNot Nothing Then Return field.Validator.DataItem
        Next
        Return Nothing
    End Function

    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            Return padlock.State <> PadlockMultiStateControl.LockState.Unlocked
        End Get
    End Property

End Class
End Namespace
