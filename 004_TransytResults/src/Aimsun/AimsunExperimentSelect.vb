' Lets the user choose an Aimsun experiment, a control plan and a set of signal controllers from
' handshake data, then exposes those choices through read-only properties once the dialog closes.
' The constructor fills the experiment and control plan combos first, because the cycle time combo
' and the controller list are both built from whichever control plan is selected. Changing the
' control plan rebuilds both of them, and changing the cycle time option checks or unchecks
' controllers in the list. OK validates the choices and copies them into backing fields before
' closing with DialogResult.OK, while Cancel clears them and closes with DialogResult.Cancel.
Imports System.Windows.Forms
Imports GARMEVEL

Namespace Aimsun
Friend Class AimsunExperimentSelect

    Private handshakeResults As TRANSYT_Aimsun_Handshake = Nothing
    ''' <summary>
    ''' Keyed by control plan id, with one entry per cycle time, each carrying the nodes that run at
    ''' that cycle time.
    ''' </summary>
    Private aimsunSignals As Dictionary(Of Int32, List(Of TRANSYT_Aimsun_Signals)) = Nothing

    '~~~~~~~~~~~~~~~~~~~
    '       SET UP
    '-------------------
    'Set up the results of the handshake, and initialise the form
    Public Sub New(handshakeResultsIn As TRANSYT_Aimsun_Handshake, signalsIn As Dictionary(Of Int32, List(Of TRANSYT_Aimsun_Signals)))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        handshakeResults = handshakeResultsIn
        aimsunSignals = signalsIn

        'Populate, in order
        comboExperiment.Enabled = False
        ' Each control stays disabled until its populate method has filled it, and that method
        ' re-enables it.
        comboControlPlan.Enabled = False
        comboCycletimes.Enabled = False
        listControllers.Enabled = False
        btnOK.Enabled = True

        ' Order matters here: the control plans must be loaded before the cycle times and
        ' controllers, because both read comboControlPlan.SelectedItem.
        populateComboExperiments()
        populateComboControlPlans()
        populateComboTypicalCycleTimes()
        populateListControllers()

    End Sub

    Private Sub populateComboExperiments()

        'Clear all items
        comboExperiment.Items.Clear()

        'Combobox with the list of all Experiments
        For Each aimsunExperiment As TRANSYT_Aimsun_Experiment In handshakeResults.experiments
            comboExperiment.Items.Add(aimsunExperiment)
        Next

        'Select first experiment (should always be one)
        comboExperiment.SelectedIndex = 0
        comboExperiment.Enabled = True

    End Sub

    Private Sub populateComboControlPlans()

        'Clear all items
        comboControlPlan.Items.Clear()

        'Combobox with the list of all Control Plans
        For Each plan As TRANSYT_Aimsun_ControlPlan In handshakeResults.controlplans
            comboControlPlan.Items.Add(plan)
        Next

        'Select first plan
        comboControlPlan.SelectedIndex = 0
        comboControlPlan.Enabled = True

    End Sub

    Private Sub populateComboTypicalCycleTimes()

        'Clear all items
        comboCycletimes.Items.Clear()

        'Get the control plan
        Dim selectedCp As TRANSYT_Aimsun_ControlPlan = comboControlPlan.SelectedItem

        'Control plan selected ?
        If selectedCp Is Nothing Then
            comboCycletimes.Enabled = False
            Return
        End If

        'Combobox with all the possible cycletimes
        comboCycletimes.Items.Add(New CycleTimeOption(CycleTimeOption.OptionKind.None))
        comboCycletimes.Items.Add(New CycleTimeOption(CycleTimeOption.OptionKind.All))
        For Each cycletime In selectedCp.cycletimes
            comboCycletimes.Items.Add(New CycleTimeOption(CycleTimeOption.OptionKind.Specific, cycletime))
        Next

        'Select first option
        comboCycletimes.SelectedIndex = 0
        comboCycletimes.Enabled = True

    End Sub

    Private Sub populateListControllers()

        'Clear all items
        listControllers.Items.Clear()

        'Get the control plan
        Dim selectedCp As TRANSYT_Aimsun_ControlPlan = comboControlPlan.SelectedItem

        'Control plan selected ?
        If selectedCp Is Nothing Then
            listControllers.Enabled = False
            Return
        End If

        'List with all the possible controllers
        For Each cycletime In selectedCp.cycletimes
            ' Takes the first signal entry for this plan whose cycle time matches. Each of its
            ' nodes becomes an item tagged with that cycle time, so a node listed under two cycle
            ' times appears twice. For example, cycle times 60 and 90 with nodes {3,5} and {7}
            ' give the items "3 - 60", "5 - 60" and "7 - 90".
            Dim compatibleSignals = aimsunSignals(selectedCp.id).Where(Function(a) a.cycletime = cycletime).FirstOrDefault
            For Each node In compatibleSignals.nodes
                ' Items added this way start unchecked.
                listControllers.Items.Add(New ControllerItem(node, cycletime))
            Next
        Next

        listControllers.Enabled = True

    End Sub

    'Change in the selected control plan
    Private Sub combo_ControlPlan_Changed(sender As Object, e As EventArgs) Handles comboControlPlan.SelectedIndexChanged
        ' The cycle times are rebuilt before the controllers, and the list is then cleared and
        ' refilled unchecked, which matches the None option now selected.
        populateComboTypicalCycleTimes()
        populateListControllers()
    End Sub

    '~~~~~~~~~~~~~
    '  CYCLETIME
    '-------------
    'If the cycletime is changed, modify the controllers to suit
    Private Sub cycletimeChanged(sender As Object, e As EventArgs) Handles comboCycletimes.SelectedIndexChanged

        'Get the value
        Dim cycleOption As CycleTimeOption = comboCycletimes.SelectedItem

        'Add all the controllers for that cycletime, or remove all for none
        For idx = 0 To listControllers.Items.Count - 1
            Dim item As ControllerItem = listControllers.Items.Item(idx)
            ' Choosing 90 in the example above checks "7 - 90" and unchecks both 60 items. All
            ' checks every item, and None unchecks every item.
            Select Case cycleOption.type
                Case CycleTimeOption.OptionKind.Specific
                    If item._cycleTime = cycleOption._cycleTime Then
                        listControllers.SetItemCheckState(idx, CheckState.Checked)
                    Else
                        listControllers.SetItemCheckState(idx, CheckState.Unchecked)
                    End If

                Case CycleTimeOption.OptionKind.All
                    listControllers.SetItemCheckState(idx, CheckState.Checked)

                Case CycleTimeOption.OptionKind.None
                    listControllers.SetItemCheckState(idx, CheckState.Unchecked)

                Case Else
                    Throw New NotImplementedException("Unknown Item")
            End Select
        Next

    End Sub

    '~~~~~~~~~~~~~~~
    '   FINISHING
    '---------------

    Private _Experiment As TRANSYT_Aimsun_Experiment = Nothing
    Private _ControlPlan As TRANSYT_Aimsun_ControlPlan = Nothing
    Private _UseSignalGroupNames As Boolean = False
    ''' <summary>
    ''' These keep their defaults until OK passes validation, or are reset to Nothing by Cancel.
    ''' </summary>
    Private _SelectedControllers As List(Of Int32) = Nothing


    Public ReadOnly Property Experiment As TRANSYT_Aimsun_Experiment
        Get
            Return _Experiment
        End Get
    End Property


    Public ReadOnly Property ControlPlan As TRANSYT_Aimsun_ControlPlan
        Get
            Return _ControlPlan
        End Get
    End Property

    Public ReadOnly Property UseSignalGroupNames As Boolean
        Get
            Return _UseSignalGroupNames
        End Get
    End Property

    Public ReadOnly Property SelectedControllers As List(Of Int32)
        Get
            Return _SelectedControllers
        End Get
    End Property

    'Ok button clicked
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        'Which experiment
        Dim selectedEx As TRANSYT_Aimsun_Experiment = comboExperiment.SelectedItem

        'Which plan
        Dim selectedCp As TRANSYT_Aimsun_ControlPlan = comboControlPlan.SelectedItem

        'Which controllers
        _SelectedControllers = New List(Of Int32)
        ' Collects the node ids of the checked items. A node checked under two cycle times is
        ' added twice.
        For idx = 0 To listControllers.Items.Count - 1
            Dim item As ControllerItem = listControllers.Items.Item(idx)
            If listControllers.GetItemCheckState(idx) = CheckState.Checked Then
                _SelectedControllers.Add(item.aimsunNode.id)
            End If
        Next

        'For this experiment, which control plan
        If selectedEx Is Nothing Or selectedCp Is Nothing Then
            MsgBox(Localisation.Translator.Translate("Invalid Experiment, Control Plan"))
            Return
        End If

        'Check something's been selected
        If _SelectedControllers.Count = 0 Then
            MsgBox(Localisation.Translator.Translate("No Signal Controllers Selected"))
            Return
        End If

        'All OK, set up dialogue
        _Experiment = selectedEx
        _ControlPlan = selectedCp
        ' Always False on this path; nothing in the form sets it to True.
        _UseSignalGroupNames = False

        ' Setting DialogResult on a modal form already ends ShowDialog, so the caller can test for
        ' OK before reading the properties.
        DialogResult = DialogResult.OK
        Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' A caller reading the properties after Cancel gets Nothing for all three.
        _Experiment = Nothing
        _ControlPlan = Nothing
        _SelectedControllers = Nothing

        DialogResult = DialogResult.Cancel
        Close()
    End Sub


    '~~~~~~~~~~~~~~~~~~~
    '    Helper Class
    '-------------------

    Private Class CycleTimeOption

        Public ReadOnly type As OptionKind
        ''' <summary>
        ''' Only meaningful for Specific; it defaults to 0 for All and None.
        ''' </summary>
        Public ReadOnly _cycleTime As Int32

        Public Sub New(typeIn As OptionKind, Optional cycletimeIn As Int32 = 0)
            Me._cycleTime = cycletimeIn
            Me.type = typeIn
        End Sub

        Enum OptionKind
            Specific
            All
            None
        End Enum

        ''' <summary>
        ''' The combo box displays this text, so Specific shows the bare number, such as "90".
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Me.type
                Case OptionKind.Specific
                    Return CStr(Me._cycleTime)
                Case OptionKind.All
                    Return "All"
                Case OptionKind.None
                    Return "None"
                Case Else
                    Throw New NotImplementedException("Unknown Type")
            End Select
        End Function

    End Class

    Private Class ControllerItem

        Public ReadOnly aimsunNode As TRANSYT_Aimsun_Node
        Public ReadOnly _cycleTime As Int32

        Public Sub New(controllerIn As TRANSYT_Aimsun_Node, cycletimeIn As Int32)
            Me.aimsunNode = controllerIn
            Me._cycleTime = cycletimeIn
        End Sub

        Public Overrides Function ToString() As String
            ' This is the text shown in the checked list, such as "5 - 60" for node 5 at a cycle
            ' time of 60.
            Return aimsunNode.id & " - " & _cycleTime
        End Function

    End Class

End Class
End Namespace
