' Holds the advanced signal-optimisation settings under a SignalsOptions parent as six child
' nodes: three broken-constraint penalty doubles, a red-with-amber integer, a platoon threshold
' double and a missing-stage transition setting. The children are built against the "Advanced"
' schema element, optionally given default values, and any change event they raise is forwarded
' through DataChangedEvent. Merge copies the object under a new parent in two steps: it builds
' empty children from this instance's schemas, then copies the values across with AddChild.
' WriteXml loads the children from XML child elements, and WriteText streams them out as an
' Advanced element in a fixed order.
Imports System.Xml
Imports Core
Imports BendContracts
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Each child is held in a WithEvents field, so the single handler at the end of the class receives
''' that child's DataChangedEvent for as long as the field refers to it.
''' </summary>
Public Class AdvancedSettings
    Implements IDisposable, IModelObject, IMissingStageOptions

    ''' <summary>
    ''' Raised with the original child as sender, so a listener on this node can tell which setting
    ''' changed.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public ReadOnly Property Parent() As SignalsOptions
        Get
            Return m_oParent
        End Get
    End Property
    Private m_oParent As SignalsOptions

    ''' <summary>
    ''' Explicit interface member that gives hierarchy walkers the same SignalsOptions parent as
    ''' Parent, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return m_oParent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return m_oSchema
        End Get
    End Property
    ''' <summary>
    ''' Set once in a constructor, either looked up from the parent's schema or taken from the
    ''' object being cloned.
    ''' </summary>
    Private ReadOnly m_oSchema As SchemaElement

    ' shared children

    'Phase min and max global broken penalty
    Private WithEvents _PhaseMinimumBrokenPenalty As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property PhaseMinimumBrokenPenalty() As DoubleField
        Get
            Return _PhaseMinimumBrokenPenalty
        End Get
    End Property

    Private WithEvents _PhaseMaximumBrokenPenalty As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property PhaseMaximumBrokenPenalty() As DoubleField
        Get
            Return _PhaseMaximumBrokenPenalty
        End Get
    End Property

    Private WithEvents _IntergreenBrokenPenalty As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property IntergreenBrokenPenalty() As DoubleField
        Get
            Return _IntergreenBrokenPenalty
        End Get
    End Property

    'Handling of amber on red, which depends on the country code
    Private WithEvents _StartingRedWithAmberGlobalValue As IntNode

    <CollectionItem(True, False)> _
    Public ReadOnly Property StartingRedWithAmberGlobalValue() As IntNode
        Get
            Return _StartingRedWithAmberGlobalValue
        End Get
    End Property

    'Platoon limit set by the user
    Private WithEvents _TxCPlatoonThreshold As DoubleField

    <CollectionItem(True, False)> _
    Public ReadOnly Property TxCPlatoonThreshold() As DoubleField
        Get
            Return _TxCPlatoonThreshold
        End Get
    End Property

    Private WithEvents _MissingStageTransitionOptions As StageTransitionSetting

    <CollectionItem(True, False)> _
    Public ReadOnly Property MissingStageTransitionOptions() As StageTransitionSetting Implements IMissingStageOptions.MissingStageTransitionOptions
        Get
            Return _MissingStageTransitionOptions
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Sub New(ByVal parentIn As SignalsOptions)
        ' Delegates with SetDefaults True, so callers of this overload get initialised field
        ' values.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must be non-null and its schema must have an "Advanced" child, because the lookup
    ''' dereferences both before any child exists. Each child is created from its element name. The
    ''' initialisation calls below run only when SetDefaults is True; with False, the children keep
    ''' whatever their own constructors give them.
    ''' </summary>
    Public Sub New(ByVal parentIn As SignalsOptions, ByVal SetDefaults As Boolean)

        ' parentIn set

        m_oParent = parentIn

        ' schema set

        m_oSchema = m_oParent.Schema.Children("Advanced")

        ' children needing setup

        _PhaseMinimumBrokenPenalty = New DoubleField(Me, "PhaseMinimumBrokenPenalty")
        _PhaseMaximumBrokenPenalty = New DoubleField(Me, "PhaseMaximumBrokenPenalty")
        _IntergreenBrokenPenalty = New DoubleField(Me, "IntergreenBrokenPenalty")

        'Handling of amber on red, which depends on the country code
        _StartingRedWithAmberGlobalValue = New IntNode(Me, "StartingRedWithAmberGlobalValue")

        'Platoon limit setting
        _TxCPlatoonThreshold = New DoubleField(Me, "TxCPlatoonThreshold")

        _MissingStageTransitionOptions = New StageTransitionSetting(Me, "MissingStageTransitionOptions")


        ' set defaults?

        If SetDefaults Then
            ' InitializeFieldValue is applied to each of the six children in turn. A child left
            ' out here would get no default while the others would.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PhaseMinimumBrokenPenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_PhaseMaximumBrokenPenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_IntergreenBrokenPenalty)

            'Handling of amber on red, which depends on the country code
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_StartingRedWithAmberGlobalValue)

            'Platoon limit setting
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxCPlatoonThreshold)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MissingStageTransitionOptions)

        End If

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Sub New(ByVal parentIn As SignalsOptions, ByVal itemToClone As AdvancedSettings)


        ' parent set

        m_oParent = parentIn

        ' schema set

        m_oSchema = itemToClone.Schema

        ' children needing setup

        _PhaseMinimumBrokenPenalty = New DoubleField(Me, itemToClone._PhaseMinimumBrokenPenalty.Schema)
        ' The clone constructor reuses the schema objects of itemToClone, including its own
        ' schema, but copies no values. The new children get data only when AddChild is called
        ' afterwards, as Merge does. The new object is attached to parentIn, not to the source's
        ' parent.
        _PhaseMaximumBrokenPenalty = New DoubleField(Me, itemToClone._PhaseMaximumBrokenPenalty.Schema)
        _IntergreenBrokenPenalty = New DoubleField(Me, itemToClone._IntergreenBrokenPenalty.Schema)

        'Handling of amber on red, which depends on the country code
        _StartingRedWithAmberGlobalValue = New IntNode(Me, itemToClone._StartingRedWithAmberGlobalValue.Schema)

        'Platoon limit setting
        _TxCPlatoonThreshold = New DoubleField(Me, itemToClone._TxCPlatoonThreshold.Schema)

        _MissingStageTransitionOptions = New StageTransitionSetting(Me, itemToClone._MissingStageTransitionOptions.Schema)


    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_bIsDisposed
        End Get
    End Property
    Private m_bIsDisposed As Boolean = False

    ''' <summary>
    ''' Children are disposed and released only when bolDisposing is True. On either path the object
    ''' is then marked disposed, so a later call skips child disposal. Setting the WithEvents fields
    ''' to Nothing also detaches Child_DataChanged from the disposed children.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal bolDisposing As Boolean)
        If Not (m_bIsDisposed) Then
            If bolDisposing Then
                _PhaseMinimumBrokenPenalty.Dispose()
                _PhaseMinimumBrokenPenalty = Nothing
                _PhaseMaximumBrokenPenalty.Dispose()
                _PhaseMaximumBrokenPenalty = Nothing
                _IntergreenBrokenPenalty.Dispose()
                _IntergreenBrokenPenalty = Nothing

                'Handling of amber on red, which depends on the country code
                _StartingRedWithAmberGlobalValue.Dispose()
                _StartingRedWithAmberGlobalValue = Nothing

                'Platoon limit setting
                _TxCPlatoonThreshold.Dispose()
                _TxCPlatoonThreshold = Nothing
                _MissingStageTransitionOptions.Dispose()
                _MissingStageTransitionOptions = Nothing

                ' After disposal, Parent returns Nothing.
                m_oParent = Nothing
            End If
        End If
        m_bIsDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' The whole cleanup is done here, so the runtime is told not to finalise this object.
        GC.SuppressFinalize(Me)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' CType throws InvalidCastException when parentIn is not a SignalsOptions, so Merge only
        ' works beneath that parent type.
        Dim m_oParentInAsMe As SignalsOptions = CType(parentIn, SignalsOptions)
        ' The clone gets children with matching schemas, then AddChild(Me) fills them with this
        ' instance's values. The original is left untouched and the caller receives the new
        ' object.
        Dim m_oMyClone As New AdvancedSettings(m_oParentInAsMe, Me)
        m_oMyClone.AddChild(Me)
        Return m_oMyClone
    End Function
    Public Sub AddChild(ByVal sourceIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        ' The source must be an AdvancedSettings, otherwise the cast throws before anything is
        ' copied. Each child then calls CopyFrom with the same-named child of the source.
        Dim oSourceAsMe As AdvancedSettings = CType(sourceIn, AdvancedSettings)

        _PhaseMinimumBrokenPenalty.CopyFrom(oSourceAsMe._PhaseMinimumBrokenPenalty)
        _PhaseMaximumBrokenPenalty.CopyFrom(oSourceAsMe._PhaseMaximumBrokenPenalty)
        _IntergreenBrokenPenalty.CopyFrom(oSourceAsMe._IntergreenBrokenPenalty)

        'Handling of amber on red, which depends on the country code
        _StartingRedWithAmberGlobalValue.CopyFrom(oSourceAsMe._StartingRedWithAmberGlobalValue)

        'Platoon limit setting
        _TxCPlatoonThreshold.CopyFrom(oSourceAsMe._TxCPlatoonThreshold)
        _MissingStageTransitionOptions.CopyFrom(oSourceAsMe._MissingStageTransitionOptions)


    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements IModelObject.WriteXml

        ' Despite the name, this reads data. For each child, it looks for a direct child element
        ' of node with the matching name and loads that child from it. A missing element is
        ' skipped and its setting keeps its current value. For example, a node holding only
        ' PhaseMinimumBrokenPenalty changes that one field and leaves the other five as they were.
        Dim oNode As XmlNode

        oNode = node.SelectSingleNode("PhaseMinimumBrokenPenalty")
        If Not (oNode Is Nothing) Then _PhaseMinimumBrokenPenalty.LoadFromXml(oNode)
        oNode = node.SelectSingleNode("PhaseMaximumBrokenPenalty")
        If Not (oNode Is Nothing) Then _PhaseMaximumBrokenPenalty.LoadFromXml(oNode)
        oNode = node.SelectSingleNode("IntergreenBrokenPenalty")
        If Not (oNode Is Nothing) Then _IntergreenBrokenPenalty.LoadFromXml(oNode)

        'Handling of amber on red, which depends on the country code
        oNode = node.SelectSingleNode("StartingRedWithAmberGlobalValue")
        If Not (oNode Is Nothing) Then _StartingRedWithAmberGlobalValue.LoadFromXml(oNode)

        'Platoon limit setting
        oNode = node.SelectSingleNode("TxCPlatoonThreshold")
        If Not (oNode Is Nothing) Then _TxCPlatoonThreshold.LoadFromXml(oNode)

        oNode = node.SelectSingleNode("MissingStageTransitionOptions")
        If Not (oNode Is Nothing) Then _MissingStageTransitionOptions.LoadFromXml(oNode)


    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

        'Note: Must follow the schema order as below
        '    <Element name="PhaseMinimumBrokenPenalty" minOccurs="0" maxOccurs="1"/>
        '    <Element name="PhaseMaximumBrokenPenalty" minOccurs="0" maxOccurs="1"/>
        '    <Element name="IntergreenBrokenPenalty" minOccurs="0" maxOccurs="1"/>

        ' only write out node if non-default settings are to be written

        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_oSchema) Then

            ' Nothing is written, not even the Advanced wrapper, unless PermittedTrafficChecker
            ' permits this object's schema. The elements must appear in this order to match the
            ' schema. The wrapper tags use WriteLine while each child uses Write, so all six
            ' children end up on one line between them.
            streamWriter.WriteLine("<Advanced>")

            Dim str As String
            ' An empty value string is written as a self-closing tag. For example, an empty result
            ' gives "<PhaseMinimumBrokenPenalty/>", while "2.5" gives
            ' "<PhaseMinimumBrokenPenalty>2.5</PhaseMinimumBrokenPenalty>". The same rule is
            ' repeated for each child below.
            str = _PhaseMinimumBrokenPenalty.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<PhaseMinimumBrokenPenalty/>")
            Else
                streamWriter.Write("<PhaseMinimumBrokenPenalty>" & str & "</PhaseMinimumBrokenPenalty>")
            End If

            str = _PhaseMaximumBrokenPenalty.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<PhaseMaximumBrokenPenalty/>")
            Else
                streamWriter.Write("<PhaseMaximumBrokenPenalty>" & str & "</PhaseMaximumBrokenPenalty>")
            End If

            str = _IntergreenBrokenPenalty.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<IntergreenBrokenPenalty/>")
            Else
                streamWriter.Write("<IntergreenBrokenPenalty>" & str & "</IntergreenBrokenPenalty>")
            End If


            'Handling of amber on red, which depends on the country code
            str = _StartingRedWithAmberGlobalValue.SaveToXml()
            ' The double fields take their text from ToXmlValue, but the integer node's text comes
            ' from SaveToXml.
            If str = "" Then
                streamWriter.Write("<StartingRedWithAmberGlobalValue/>")

            Else
                streamWriter.Write("<StartingRedWithAmberGlobalValue>" & str & "</StartingRedWithAmberGlobalValue>")
            End If

            'Platoon limit setting
            str = _TxCPlatoonThreshold.ToXmlValue()
            If str = "" Then
                streamWriter.Write("<TxCPlatoonThreshold/>")

            Else
                streamWriter.Write("<TxCPlatoonThreshold>" & str & "</TxCPlatoonThreshold>")
            End If

            ' The transition setting's text is taken through its StringNodeBase form with
            ' SaveToXml, then written with the same empty-tag rule as the other children.
            str = CType(_MissingStageTransitionOptions, DataTypes.StringNodeBase).SaveToXml()
            If str = "" Then
                streamWriter.Write("<MissingStageTransitionOptions/>")
            Else
                streamWriter.Write("<MissingStageTransitionOptions>" & str & "</MissingStageTransitionOptions>")
            End If

            streamWriter.WriteLine("</Advanced>")

        End If

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub Child_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _PhaseMinimumBrokenPenalty.DataChangedEvent, _PhaseMaximumBrokenPenalty.DataChangedEvent, _IntergreenBrokenPenalty.DataChangedEvent, _StartingRedWithAmberGlobalValue.DataChangedEvent, _TxCPlatoonThreshold.DataChangedEvent, _MissingStageTransitionOptions.DataChangedEvent
        ' One handler serves all six children and passes sender and arguments through unchanged.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
