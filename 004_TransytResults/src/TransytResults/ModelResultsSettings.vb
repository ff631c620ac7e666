' Holds sixteen on/off switches for model and results options as BoolDataItem objects beneath a
' parent OptionsSection, and moves their values between XML, text output and other instances of
' the same type. The constructors bind the instance to the "ModelAndResults" schema element and
' create the items, either by field name with optional defaults or by reusing another instance's
' item schemas. Merge pairs the cloning constructor with AddChild: the first builds empty items
' with matching schemas, the second copies the values across. WriteXml loads values from child
' elements of an XML node, and WriteText emits them under a ModelAndResults wrapper using the same
' element names, so the two must stay in step. Each item's change event is forwarded through this
' object's DataChangedEvent, and Dispose releases every item and the parent link.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
Public Class ModelResultsSettings
    Implements IModelObject, IDisposable


    ''' <summary>
    ''' Raised with the original sender and arguments whenever any of the sixteen items raises its
    ''' own DataChangedEvent, so a listener here sees every switch change without subscribing to
    ''' each item.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by both constructors and cleared by Dispose, so Parent and the interface Parent both
    ''' return Nothing once the instance is disposed.
    ''' </summary>
    Private m_Parent As OptionsSection

#Region "Constructors"

    ''' <summary>
    ''' Convenience overload that always applies schema defaults, by chaining to the two-argument
    ''' constructor with SetDefaults True.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds every item from a field name. With SetDefaults False the items stay as their
    ''' constructor left them, which suits a caller that will fill them straight away through
    ''' WriteXml or AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, SetDefaults As Boolean)

        m_Parent = parentIn

        ' The schema is looked up from the parent's schema, so parentIn must already carry a
        ' schema with a "ModelAndResults" child; the same name is written as the wrapper element
        ' in WriteText.
        m_Schema = m_Parent.Schema.Children("ModelAndResults")

        ' Each item gets this instance as owner and a field name; the same sixteen names appear as
        ' element names in WriteXml and WriteText, so renaming one means changing all three
        ' places.
        _EnableControllerOffsets = New BoolDataItem(Me, "EnableControllerOffsets")
        _EnableFuelConsumption = New BoolDataItem(Me, "EnableFuelConsumption")
        _EnableQuickFlares = New BoolDataItem(Me, "EnableQuickFlares")
        _DisplayJourneyTimeResults = New BoolDataItem(Me, "DisplayJourneyTimeResults")
        _DisplayODMatrixDistances = New BoolDataItem(Me, "DisplayODMatrixDistances")
        _DisplayLevelOfServiceResults = New BoolDataItem(Me, "DisplayLevelOfServiceResults")
        _DisplayBlockingAndStarvationResults = New BoolDataItem(Me, "DisplayBlockingAndStarvationResults")
        _DisplayEndOfRedAndGreenQueueResults = New BoolDataItem(Me, "DisplayEndOfRedAndGreenQueueResults")
        _DisplayExcessQueueResults = New BoolDataItem(Me, "DisplayExcessQueueResults")
        _DisplaySeparateUniformAndRandomResults = New BoolDataItem(Me, "DisplaySeparateUniformAndRandomResults")
        _DisplayUnweightedResults = New BoolDataItem(Me, "DisplayUnweightedResults")
        _DisplayTRANSYT12StyleTimings = New BoolDataItem(Me, "DisplayTRANSYT12StyleTimings")
        _DisplayEffectiveGreensInResults = New BoolDataItem(Me, "DisplayEffectiveGreensInResults")
        _DisplayStartingAmberTime = New BoolDataItem(Me, "DisplayStartingAmberTime")
        _DisplayEndOfGreenAmber = New BoolDataItem(Me, "DisplayEndOfGreenAmber")
        _DisplayControllerPhaseMinimums = New BoolDataItem(Me, "DisplayControllerPhaseMinimums")

        ' Defaults come from InitializeFieldValue, one call per item in the order the items were
        ' created; adding a switch needs a line here as well as a creation line above.
        If SetDefaults Then

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableControllerOffsets)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableFuelConsumption)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableQuickFlares)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayJourneyTimeResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayODMatrixDistances)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayLevelOfServiceResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayBlockingAndStarvationResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayEndOfRedAndGreenQueueResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayExcessQueueResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplaySeparateUniformAndRandomResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayUnweightedResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayTRANSYT12StyleTimings)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayEffectiveGreensInResults)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayStartingAmberTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayEndOfGreenAmber)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DisplayControllerPhaseMinimums)

        End If

    End Sub

    ''' <summary>
    ''' Cloning constructor: takes the schema of itemToClone and of each of its items, not from
    ''' parentIn, and copies no values and applies no defaults. Merge follows it with AddChild to
    ''' carry the values over. itemToClone must not be disposed, since its item fields are Nothing
    ''' then and the first access throws NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, itemToClone As ModelResultsSettings)

        m_Parent = parentIn
        With itemToClone

            ' Reading through the Schema property gives the same SchemaElement reference as the
            ' source, so both instances share one schema object.
            m_Schema = .Schema

            _EnableControllerOffsets = New BoolDataItem(Me, ._EnableControllerOffsets.Schema)
            _EnableFuelConsumption = New BoolDataItem(Me, ._EnableFuelConsumption.Schema)
            _EnableQuickFlares = New BoolDataItem(Me, ._EnableQuickFlares.Schema)
            _DisplayJourneyTimeResults = New BoolDataItem(Me, ._DisplayJourneyTimeResults.Schema)
            _DisplayODMatrixDistances = New BoolDataItem(Me, ._DisplayODMatrixDistances.Schema)
            _DisplayLevelOfServiceResults = New BoolDataItem(Me, ._DisplayLevelOfServiceResults.Schema)
            _DisplayBlockingAndStarvationResults = New BoolDataItem(Me, ._DisplayBlockingAndStarvationResults.Schema)
            _DisplayEndOfRedAndGreenQueueResults = New BoolDataItem(Me, ._DisplayEndOfRedAndGreenQueueResults.Schema)
            _DisplayExcessQueueResults = New BoolDataItem(Me, ._DisplayExcessQueueResults.Schema)
            _DisplaySeparateUniformAndRandomResults = New BoolDataItem(Me, ._DisplaySeparateUniformAndRandomResults.Schema)
            _DisplayUnweightedResults = New BoolDataItem(Me, ._DisplayUnweightedResults.Schema)
            _DisplayTRANSYT12StyleTimings = New BoolDataItem(Me, ._DisplayTRANSYT12StyleTimings.Schema)
            _DisplayEffectiveGreensInResults = New BoolDataItem(Me, ._DisplayEffectiveGreensInResults.Schema)
            _DisplayStartingAmberTime = New BoolDataItem(Me, ._DisplayStartingAmberTime.Schema)
            _DisplayEndOfGreenAmber = New BoolDataItem(Me, ._DisplayEndOfGreenAmber.Schema)
            _DisplayControllerPhaseMinimums = New BoolDataItem(Me, ._DisplayControllerPhaseMinimums.Schema)

        End With

    End Sub

#End Region 'Constructors

#Region " IDisposable "

    ''' <summary>
    ''' True after either Dispose overload has run; the items are Nothing from then on when disposal
    ''' went through Dispose(True), and most members then fail with NullReferenceException.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property
    Private m_IsDisposed As Boolean

    ''' <summary>
    ''' The outer guard makes a second call skip the item disposal, which would otherwise throw on
    ''' the fields already set to Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_IsDisposed Then
            If disposing Then

                ' Setting each WithEvents field to Nothing also detaches the Handles clause of
                ' PropagateDataChanged from that item, so a disposed item can no longer raise
                ' DataChangedEvent through this object.
                _EnableControllerOffsets.Dispose()
                _EnableControllerOffsets = Nothing
                _EnableFuelConsumption.Dispose()
                _EnableFuelConsumption = Nothing
                _EnableQuickFlares.Dispose()
                _EnableQuickFlares = Nothing
                _DisplayJourneyTimeResults.Dispose()
                _DisplayJourneyTimeResults = Nothing
                _DisplayODMatrixDistances.Dispose()
                _DisplayODMatrixDistances = Nothing
                _DisplayLevelOfServiceResults.Dispose()
                _DisplayLevelOfServiceResults = Nothing
                _DisplayBlockingAndStarvationResults.Dispose()
                _DisplayBlockingAndStarvationResults = Nothing
                _DisplayEndOfRedAndGreenQueueResults.Dispose()
                _DisplayEndOfRedAndGreenQueueResults = Nothing
                _DisplayExcessQueueResults.Dispose()
                _DisplayExcessQueueResults = Nothing
                _DisplaySeparateUniformAndRandomResults.Dispose()
                _DisplaySeparateUniformAndRandomResults = Nothing
                _DisplayUnweightedResults.Dispose()
                _DisplayUnweightedResults = Nothing
                _DisplayTRANSYT12StyleTimings.Dispose()
                _DisplayTRANSYT12StyleTimings = Nothing
                _DisplayEffectiveGreensInResults.Dispose()
                _DisplayEffectiveGreensInResults = Nothing
                _DisplayStartingAmberTime.Dispose()
                _DisplayStartingAmberTime = Nothing
                _DisplayEndOfGreenAmber.Dispose()
                _DisplayEndOfGreenAmber = Nothing
                _DisplayControllerPhaseMinimums.Dispose()
                _DisplayControllerPhaseMinimums = Nothing

                ' Nullify the parent for additional safety
                m_Parent = Nothing

            End If

        End If
        ' Sits outside both If blocks, so Dispose(False) also marks the instance disposed even
        ' though it releases none of the items.
        Me.m_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Public entry point: disposes the items through Dispose(True) and then removes the object
    ''' from finalization, following the standard IDisposable pattern.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' ReadOnly but assigned in both constructors, which VB allows; after construction the schema
    ''' cannot change.
    ''' </summary>
    Private ReadOnly m_Schema As SchemaElement

    ''' <summary>
    ''' Typed access to the owning OptionsSection, used by callers that need the concrete section
    ''' rather than the interface view.
    ''' </summary>
    Public ReadOnly Property Parent As OptionsSection
        Get
            Return Me.m_Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent through the IHierarchyNode interface; it is private so that the
    ''' typed Parent property is the one seen on the class.
    ''' </summary>
    Private ReadOnly Property IModelObject_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.m_Parent
        End Get
    End Property

    ''' <summary>
    ''' The schema checked by WriteText before writing anything, and copied by reference by the
    ''' cloning constructor.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return Me.m_Schema
        End Get
    End Property

#Region "Properties of ModelResultsSettings Item"

    ''' <summary>
    ''' Declared WithEvents so that PropagateDataChanged's Handles clause follows whatever item the
    ''' field holds; each of the sixteen fields below follows this same
    ''' field-plus-read-only-property pattern.
    ''' </summary>
    Private WithEvents _EnableControllerOffsets As BoolDataItem
    ''' <summary>
    ''' Returns the live item, not a copy, so callers change the switch by working on the returned
    ''' BoolDataItem; the property itself cannot be reassigned.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property EnableControllerOffsets As BoolDataItem
        Get
            Return _EnableControllerOffsets
        End Get
    End Property

    Private WithEvents _EnableFuelConsumption As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property EnableFuelConsumption As BoolDataItem
        Get
            Return _EnableFuelConsumption
        End Get
    End Property

    Private WithEvents _EnableQuickFlares As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property EnableQuickFlares As BoolDataItem
        Get
            Return _EnableQuickFlares
        End Get
    End Property

    Private WithEvents _DisplayJourneyTimeResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayJourneyTimeResults As BoolDataItem
        Get
            Return _DisplayJourneyTimeResults
        End Get
    End Property

    Private WithEvents _DisplayODMatrixDistances As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayODMatrixDistances As BoolDataItem
        Get
            Return _DisplayODMatrixDistances
        End Get
    End Property

    Private WithEvents _DisplayLevelOfServiceResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayLevelOfServiceResults As BoolDataItem
        Get
            Return _DisplayLevelOfServiceResults
        End Get
    End Property

    Private WithEvents _DisplayBlockingAndStarvationResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayBlockingAndStarvationResults As BoolDataItem
        Get
            Return _DisplayBlockingAndStarvationResults
        End Get
    End Property

    Private WithEvents _DisplayEndOfRedAndGreenQueueResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayEndOfRedAndGreenQueueResults As BoolDataItem
        Get
            Return _DisplayEndOfRedAndGreenQueueResults
        End Get
    End Property

    Private WithEvents _DisplayExcessQueueResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayExcessQueueResults As BoolDataItem
        Get
            Return _DisplayExcessQueueResults
        End Get
    End Property

    Private WithEvents _DisplaySeparateUniformAndRandomResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplaySeparateUniformAndRandomResults As BoolDataItem
        Get
            Return _DisplaySeparateUniformAndRandomResults
        End Get
    End Property

    Private WithEvents _DisplayUnweightedResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayUnweightedResults As BoolDataItem
        Get
            Return _DisplayUnweightedResults
        End Get
    End Property

    Private WithEvents _DisplayTRANSYT12StyleTimings As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayTRANSYT12StyleTimings As BoolDataItem
        Get
            Return _DisplayTRANSYT12StyleTimings
        End Get
    End Property

    Private WithEvents _DisplayEffectiveGreensInResults As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayEffectiveGreensInResults As BoolDataItem
        Get
            Return _DisplayEffectiveGreensInResults
        End Get
    End Property

    Private WithEvents _DisplayStartingAmberTime As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayStartingAmberTime As BoolDataItem
        Get
            Return _DisplayStartingAmberTime
        End Get
    End Property

    Private WithEvents _DisplayEndOfGreenAmber As BoolDataItem
    <CollectionItem(True, False)> Public ReadOnly Property DisplayEndOfGreenAmber As BoolDataItem
        Get
            Return _DisplayEndOfGreenAmber
        End Get
    End Property

    Private WithEvents _DisplayControllerPhaseMinimums As BoolDataItem
    ''' <summary>
    ''' Last of the sixteen switches; a new switch needs its own field, property, constructor lines,
    ''' Dispose lines, AddChild copy, WriteXml and WriteText blocks, and an entry in the Handles
    ''' list.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property DisplayControllerPhaseMinimums As BoolDataItem
        Get
            Return _DisplayControllerPhaseMinimums
        End Get
    End Property

#End Region 'Properties of ModelResultsSettings Item

#Region "Functions to Clone, Copy.  and Parse the XML"

    ''' <summary>
    ''' Produces a new instance owned by parentIn with the same schemas and values as this one; this
    ''' instance is left unchanged. parentIn must be an OptionsSection, or DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim ParentOurType As OptionsSection = DirectCast(parentIn, OptionsSection)
        ' The cloning constructor only creates items with matching schemas, so without the next
        ' line every switch of the result would hold whatever an unset item holds.
        Dim Item As New ModelResultsSettings(ParentOurType, Me)
        ' Copies this instance's values into the new one; the order of these two steps matters
        ' because AddChild needs the items the constructor has just created.
        Item.AddChild(Me)
        Return Item

    End Function

    ''' <summary>
    ''' Despite its name, nothing is added here: each switch of source overwrites the value of the
    ''' matching switch in this instance. source must be a ModelResultsSettings, or DirectCast throws
    ''' InvalidCastException. Nothing, or a disposed instance, fails with NullReferenceException on
    ''' the first member access.
    ''' </summary>
    Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' Private fields of source are reachable here because both objects are of this class.
        With DirectCast(source, ModelResultsSettings)
            _EnableControllerOffsets.CopyFrom(._EnableControllerOffsets)
            _EnableFuelConsumption.CopyFrom(._EnableFuelConsumption)
            _EnableQuickFlares.CopyFrom(._EnableQuickFlares)
            _DisplayJourneyTimeResults.CopyFrom(._DisplayJourneyTimeResults)
            _DisplayODMatrixDistances.CopyFrom(._DisplayODMatrixDistances)
            _DisplayLevelOfServiceResults.CopyFrom(._DisplayLevelOfServiceResults)
            _DisplayBlockingAndStarvationResults.CopyFrom(._DisplayBlockingAndStarvationResults)
            _DisplayEndOfRedAndGreenQueueResults.CopyFrom(._DisplayEndOfRedAndGreenQueueResults)
            _DisplayExcessQueueResults.CopyFrom(._DisplayExcessQueueResults)
            _DisplaySeparateUniformAndRandomResults.CopyFrom(._DisplaySeparateUniformAndRandomResults)
            _DisplayUnweightedResults.CopyFrom(._DisplayUnweightedResults)
            _DisplayTRANSYT12StyleTimings.CopyFrom(._DisplayTRANSYT12StyleTimings)
            _DisplayEffectiveGreensInResults.CopyFrom(._DisplayEffectiveGreensInResults)
            _DisplayStartingAmberTime.CopyFrom(._DisplayStartingAmberTime)
            _DisplayEndOfGreenAmber.CopyFrom(._DisplayEndOfGreenAmber)
            _DisplayControllerPhaseMinimums.CopyFrom(._DisplayControllerPhaseMinimums)
        End With

    End Sub

    ''' <summary>
    ''' Despite its name this reads: each switch is loaded from the like-named child element of
    ''' XMLSource. A child that is absent leaves that switch at its current value, whether a default
    ''' or a value set earlier, so partial XML updates only the switches it contains. XMLSource of
    ''' Nothing throws NullReferenceException.
    ''' </summary>
    Public Sub WriteXml(ByVal XMLSource As XmlNode) Implements IModelObject.WriteXml

        ' A bare name used as an XPath matches only direct children of XMLSource; if a name
        ' appears twice, SelectSingleNode returns the first and the rest are ignored.
        Dim ChildNodeUnderTest As XmlNode = XMLSource.SelectSingleNode("EnableControllerOffsets")
        If ChildNodeUnderTest IsNot Nothing Then
            _EnableControllerOffsets.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("EnableFuelConsumption")
        If ChildNodeUnderTest IsNot Nothing Then
            _EnableFuelConsumption.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("EnableQuickFlares")
        If ChildNodeUnderTest IsNot Nothing Then
            _EnableQuickFlares.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayJourneyTimeResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayJourneyTimeResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayODMatrixDistances")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayODMatrixDistances.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayLevelOfServiceResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayLevelOfServiceResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayBlockingAndStarvationResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayBlockingAndStarvationResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayEndOfRedAndGreenQueueResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayEndOfRedAndGreenQueueResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayExcessQueueResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayExcessQueueResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplaySeparateUniformAndRandomResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplaySeparateUniformAndRandomResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayUnweightedResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayUnweightedResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayTRANSYT12StyleTimings")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayTRANSYT12StyleTimings.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayEffectiveGreensInResults")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayEffectiveGreensInResults.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayStartingAmberTime")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayStartingAmberTime.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayEndOfGreenAmber")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayEndOfGreenAmber.ReadXml(ChildNodeUnderTest)
        End If

        ChildNodeUnderTest = XMLSource.SelectSingleNode("DisplayControllerPhaseMinimums")
        If ChildNodeUnderTest IsNot Nothing Then
            _DisplayControllerPhaseMinimums.ReadXml(ChildNodeUnderTest)
        End If

    End Sub

    ''' <summary>
    ''' Writes the switches as XML text, the wrapper included, but only if PermittedTrafficChecker
    ''' allows this schema for this object; otherwise nothing at all is written, not even an empty
    ''' wrapper.
    ''' </summary>
    Public Sub WriteText(writer As System.IO.StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
            ' The opening tag ends its line, while each switch uses Write, so all sixteen elements
            ' share one line that the closing WriteLine ends.
            writer.WriteLine("<ModelAndResults>")

            ' Each item's WriteXml text is placed between the tags exactly as returned, so it must
            ' already be valid element content. For example, returned text T gives
            ' <EnableControllerOffsets>T</EnableControllerOffsets>.
            Dim BufferString As String = _EnableControllerOffsets.WriteXml()
            ' Empty text becomes a self-closing element rather than being left out. When read
            ' back, WriteXml still finds that element and passes it to ReadXml, so the item is
            ' handed an empty element instead of keeping its earlier value.
            If BufferString = "" Then
                writer.Write("<EnableControllerOffsets/>")
            Else
                writer.Write("<EnableControllerOffsets>" & BufferString & "</EnableControllerOffsets>")
            End If

            BufferString = _EnableFuelConsumption.WriteXml()
            If BufferString = "" Then
                writer.Write("<EnableFuelConsumption/>")
            Else
                writer.Write("<EnableFuelConsumption>" & BufferString & "</EnableFuelConsumption>")
            End If

            BufferString = _EnableQuickFlares.WriteXml()
            If BufferString = "" Then
                writer.Write("<EnableQuickFlares/>")
            Else
                writer.Write("<EnableQuickFlares>" & BufferString & "</EnableQuickFlares>")
            End If

            BufferString = _DisplayJourneyTimeResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayJourneyTimeResults/>")
            Else
                writer.Write("<DisplayJourneyTimeResults>" & BufferString & "</DisplayJourneyTimeResults>")
            End If

            BufferString = _DisplayODMatrixDistances.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayODMatrixDistances/>")
            Else
                writer.Write("<DisplayODMatrixDistances>" & BufferString & "</DisplayODMatrixDistances>")
            End If

            BufferString = _DisplayLevelOfServiceResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayLevelOfServiceResults/>")
            Else
                writer.Write("<DisplayLevelOfServiceResults>" & BufferString & "</DisplayLevelOfServiceResults>")
            End If

            BufferString = _DisplayBlockingAndStarvationResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayBlockingAndStarvationResults/>")
            Else
                writer.Write("<DisplayBlockingAndStarvationResults>" & BufferString & "</DisplayBlockingAndStarvationResults>")
            End If

            BufferString = _DisplayEndOfRedAndGreenQueueResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayEndOfRedAndGreenQueueResults/>")
            Else
                writer.Write("<DisplayEndOfRedAndGreenQueueResults>" & BufferString & "</DisplayEndOfRedAndGreenQueueResults>")
            End If

            BufferString = _DisplayExcessQueueResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayExcessQueueResults/>")
            Else
                writer.Write("<DisplayExcessQueueResults>" & BufferString & "</DisplayExcessQueueResults>")
            End If

            BufferString = _DisplaySeparateUniformAndRandomResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplaySeparateUniformAndRandomResults/>")
            Else
                writer.Write("<DisplaySeparateUniformAndRandomResults>" & BufferString & "</DisplaySeparateUniformAndRandomResults>")
            End If

            BufferString = _DisplayUnweightedResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayUnweightedResults/>")
            Else
                writer.Write("<DisplayUnweightedResults>" & BufferString & "</DisplayUnweightedResults>")
            End If

            BufferString = _DisplayTRANSYT12StyleTimings.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayTRANSYT12StyleTimings/>")
            Else
                writer.Write("<DisplayTRANSYT12StyleTimings>" & BufferString & "</DisplayTRANSYT12StyleTimings>")
            End If

            BufferString = _DisplayEffectiveGreensInResults.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayEffectiveGreensInResults/>")
            Else
                writer.Write("<DisplayEffectiveGreensInResults>" & BufferString & "</DisplayEffectiveGreensInResults>")
            End If

            BufferString = _DisplayStartingAmberTime.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayStartingAmberTime/>")
            Else
                writer.Write("<DisplayStartingAmberTime>" & BufferString & "</DisplayStartingAmberTime>")
            End If

            BufferString = _DisplayEndOfGreenAmber.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayEndOfGreenAmber/>")
            Else
                writer.Write("<DisplayEndOfGreenAmber>" & BufferString & "</DisplayEndOfGreenAmber>")
            End If

            BufferString = _DisplayControllerPhaseMinimums.WriteXml()
            If BufferString = "" Then
                writer.Write("<DisplayControllerPhaseMinimums/>")
            Else
                writer.Write("<DisplayControllerPhaseMinimums>" & BufferString & "</DisplayControllerPhaseMinimums>")
            End If

            ' Closes the wrapper opened above; the element names in between match the ones
            ' WriteXml looks up, so output from here can be read back by WriteXml.
            writer.WriteLine("</ModelAndResults>")
        End If

    End Sub

#End Region 'Functions to Clone, Copy.  and Parse the XML

#Region "Handle Changes inside items in ModelResultsSettings Collection"

    ''' <summary>
    ''' One handler serves all sixteen items through the Handles list; an item missing from this
    ''' list would change without raising this object's DataChangedEvent.
    ''' </summary>
    Private Sub PropagateDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _
        _EnableControllerOffsets.DataChangedEvent, _
        _EnableFuelConsumption.DataChangedEvent, _
        _EnableQuickFlares.DataChangedEvent, _
        _DisplayJourneyTimeResults.DataChangedEvent, _
        _DisplayODMatrixDistances.DataChangedEvent, _
        _DisplayLevelOfServiceResults.DataChangedEvent, _
        _DisplayBlockingAndStarvationResults.DataChangedEvent, _
        _DisplayEndOfRedAndGreenQueueResults.DataChangedEvent, _
        _DisplayExcessQueueResults.DataChangedEvent, _
        _DisplaySeparateUniformAndRandomResults.DataChangedEvent, _
        _DisplayUnweightedResults.DataChangedEvent, _
        _DisplayTRANSYT12StyleTimings.DataChangedEvent, _
        _DisplayEffectiveGreensInResults.DataChangedEvent, _
        _DisplayStartingAmberTime.DataChangedEvent, _
        _DisplayEndOfGreenAmber.DataChangedEvent, _
        _DisplayControllerPhaseMinimums.DataChangedEvent

        ' Forwards the item's own sender, not Me, so listeners can tell which switch changed; they
        ' reach this object, if needed, through that item's owner.
        RaiseEvent DataChangedEvent(sender, args)

    End Sub
#End Region 'Handle Changes inside items in ModelResultsSettings Collection

End Class
End Namespace
