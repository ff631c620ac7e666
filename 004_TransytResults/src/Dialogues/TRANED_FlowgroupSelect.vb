' Modal list box for picking one flow group by its position; the caller shows it and then reads
' SelectedFlowGroup.
Namespace Dialogues
Friend Class TRANED_FlowgroupSelect

    Public ReadOnly Property SelectedFlowGroup() As Integer
        Get
            Return m_iSelectedFlowGroup
        End Get
    End Property
    ''' <summary>
    ''' Stays 0 unless OK is clicked, so closing the form another way selects the first item.
    ''' </summary>
    Private m_iSelectedFlowGroup As Integer = 0

    Public Sub New(items As List(Of String))
        InitializeComponent()
        Localisation.Translator.TranslateFormAndComponents(Me, components)

        For Each item In items
            lstFlowGroups.Items.Add(item)
        Next

        ' items must not be empty, because setting index 0 on an empty list box throws.
        lstFlowGroups.SelectedIndex = 0
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        m_iSelectedFlowGroup = lstFlowGroups.SelectedIndex

        Me.Close()

    End Sub

End Class
End Namespace
