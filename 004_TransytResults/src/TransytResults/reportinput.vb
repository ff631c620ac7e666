' Holds twelve yes/no data items that sit under a ReportSectionSettings parent, and takes its
' schema from the parent schema's "ReportInput" child. The constructors create the items, WriteXml
' loads them from an XML node, and AddChild or Merge copies their values. WriteText writes them
' out as an XML fragment, but only when the schema is permitted. Each item's change event passes
' through DataChanged to this object's own DataChangedEvent. After Dispose the item fields are
' Nothing, so any member that reaches an item would dereference Nothing.
Namespace TransytResults
Public Class ReportInput
    Implements Core.IModelObject
    Implements IDisposable
#Region " IDisposable "

    ' IDisposable
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by Dispose(Boolean) on every call, including a call with isDisposing False. Read back
    ''' through IsDisposed.
    ''' </summary>
    Private _IsDisposed As Boolean
    ''' <summary>
    ''' Assigned only in the constructors and cleared to Nothing in Dispose, so Parent returns
    ''' Nothing once the object is disposed.
    ''' </summary>
    Private _Parent As ReportSectionSettings
    ''' <summary>
    ''' Fixed at construction. It comes either from the parent schema's "ReportInput" child or from
    ''' the object being cloned.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement

    Public ReadOnly Property Parent() As ReportSectionSettings
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Meets the interface's Parent member and returns the same field as the public Parent, typed
    ''' as Core.IModelObject for hierarchy walkers.
    ''' </summary>
    Private ReadOnly Property Parent2() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property NetworkOptions() As DataTypes.BoolDataItem
        Get
            Return _NetworkOptions
        End Get
    End Property
    ''' <summary>
    ''' The field is declared WithEvents, which is what lets DataChanged handle this item's
    ''' DataChangedEvent. Assigning a new item re-attaches the handler, and assigning Nothing
    ''' detaches it.
    ''' </summary>
    Private WithEvents _NetworkOptions As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property TrafficNodes() As DataTypes.BoolDataItem
        Get
            Return _TrafficNodes
        End Get
    End Property
    Private WithEvents _TrafficNodes As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property InputFuelConsumption() As DataTypes.BoolDataItem
        Get
            Return _InputFuelConsumption
        End Get
    End Property
    Private WithEvents _InputFuelConsumption As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property LTSBasicData() As DataTypes.BoolDataItem
        Get
            Return _LTSBasicData
        End Get
    End Property
    Private WithEvents _LTSBasicData As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property LTSModellingData() As DataTypes.BoolDataItem
        Get
            Return _LTSModellingData
        End Get
    End Property
    Private WithEvents _LTSModellingData As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property LTSFlowData() As DataTypes.BoolDataItem
        Get
            Return _LTSFlowData
        End Get
    End Property
    Private WithEvents _LTSFlowData As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property LTSSourceData() As DataTypes.BoolDataItem
        Get
            Return _LTSSourceData
        End Get
    End Property
    Private WithEvents _LTSSourceData As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property LTSGivewayData() As DataTypes.BoolDataItem
        Get
            Return _LTSGivewayData
        End Get
    End Property
    Private WithEvents _LTSGivewayData As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property QuickFlares() As DataTypes.BoolDataItem
        Get
            Return _QuickFlares
        End Get
    End Property
    Private WithEvents _QuickFlares As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property PriorityObjects() As DataTypes.BoolDataItem
        Get
            Return _PriorityObjects
        End Get
    End Property
    Private WithEvents _PriorityObjects As DataTypes.BoolDataItem

    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property LocalMatrices() As DataTypes.BoolDataItem
        Get
            Return _LocalMatrices
        End Get
    End Property
    Private WithEvents _LocalMatrices As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
        Public ReadOnly Property WideAreaMatrices() As DataTypes.BoolDataItem
        Get
            Return _WideAreaMatrices
        End Get
    End Property
    Private WithEvents _WideAreaMatrices As DataTypes.BoolDataItem

    ''' <summary>
    ''' Convenience overload that always applies the default field values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds the twelve items against this object. When SetDefaults is False the items are left as
    ''' BoolDataItem's constructor made them, for callers that will fill them in afterwards, for
    ''' example from XML.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal SetDefaults As Boolean)
        ' Set references to parent objects
        _Parent = parentIn
        ' Throws NullReferenceException if parentIn is Nothing, because the parent's schema is
        ' read before anything else is set.
        _Schema = _Parent.Schema.Children("ReportInput")

        ' Each item is named by the same string that WriteXml looks up and WriteText emits as its
        ' element name, so a rename must change all three places together.
        _NetworkOptions = New DataTypes.BoolDataItem(Me, "NetworkOptions")
        _TrafficNodes = New DataTypes.BoolDataItem(Me, "TrafficNodes")
        _InputFuelConsumption = New DataTypes.BoolDataItem(Me, "InputFuelConsumption")
        _LTSBasicData = New DataTypes.BoolDataItem(Me, "LTSBasicData")
        _LTSModellingData = New DataTypes.BoolDataItem(Me, "LTSModellingData")
        _LTSFlowData = New DataTypes.BoolDataItem(Me, "LTSFlowData")
        _LTSSourceData = New DataTypes.BoolDataItem(Me, "LTSSourceData")
        _LTSGivewayData = New DataTypes.BoolDataItem(Me, "LTSGivewayData")
        _QuickFlares = New DataTypes.BoolDataItem(Me, "QuickFlares")
        _PriorityObjects = New DataTypes.BoolDataItem(Me, "PriorityObjects")
        _LocalMatrices = New DataTypes.BoolDataItem(Me, "LocalMatrices")
        _WideAreaMatrices = New DataTypes.BoolDataItem(Me, "WideAreaMatrices")

        ' Set any defaults
        If SetDefaults Then


            ' Each item goes through the shared initializer one by one. The order has no effect on
            ' the others, because each call touches only its own item.
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkOptions)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficNodes)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_InputFuelConsumption)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSBasicData)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSModellingData)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSFlowData)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSSourceData)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSGivewayData)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_QuickFlares)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PriorityObjects)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LocalMatrices)
            Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_WideAreaMatrices)

        End If
    End Sub

    ''' <summary>
    ''' Clone constructor that shares itemToClone's schema objects but creates fresh items, so no
    ''' values are copied here. Merge calls AddChild afterwards to copy the values.
    ''' </summary>
    Public Sub New(ByVal parentIn As ReportSectionSettings, ByVal itemToClone As ReportInput)
        ' Set references to parent objects
        _Parent = parentIn
        ' The schema is taken from the source object rather than looked up under parentIn, so the
        ' clone keeps the source's schema even when the new parent differs.
        _Schema = itemToClone.Schema

        ' Each new item is given the matching source item's schema object, not a name. This keeps
        ' the clone tied to exactly the same schema elements.
        _NetworkOptions = New DataTypes.BoolDataItem(Me, itemToClone._NetworkOptions.Schema)
        _TrafficNodes = New DataTypes.BoolDataItem(Me, itemToClone._TrafficNodes.Schema)
        _InputFuelConsumption = New DataTypes.BoolDataItem(Me, itemToClone._InputFuelConsumption.Schema)
        _LTSBasicData = New DataTypes.BoolDataItem(Me, itemToClone._LTSBasicData.Schema)
        _LTSModellingData = New DataTypes.BoolDataItem(Me, itemToClone._LTSModellingData.Schema)
        _LTSFlowData = New DataTypes.BoolDataItem(Me, itemToClone._LTSFlowData.Schema)
        _LTSSourceData = New DataTypes.BoolDataItem(Me, itemToClone._LTSSourceData.Schema)
        _LTSGivewayData = New DataTypes.BoolDataItem(Me, itemToClone._LTSGivewayData.Schema)
        _QuickFlares = New DataTypes.BoolDataItem(Me, itemToClone._QuickFlares.Schema)
        _PriorityObjects = New DataTypes.BoolDataItem(Me, itemToClone._PriorityObjects.Schema)
        _LocalMatrices = New DataTypes.BoolDataItem(Me, itemToClone._LocalMatrices.Schema)
        _WideAreaMatrices = New DataTypes.BoolDataItem(Me, itemToClone._WideAreaMatrices.Schema)

    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Only the first call does any work, and managed items are released only when isDisposing is
    ''' True. _IsDisposed is set whatever the path, so a later call, from either overload, finds the
    ''' flag set and skips the disposal block.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal isDisposing As Boolean)
        If Not _IsDisposed Then
            If isDisposing Then
                ' Dispose of any other assets we are holding..

                _NetworkOptions.Dispose() : _NetworkOptions = Nothing
                _TrafficNodes.Dispose() : _TrafficNodes = Nothing
                _InputFuelConsumption.Dispose() : _InputFuelConsumption = Nothing
                _LTSBasicData.Dispose() : _LTSBasicData = Nothing
                _LTSModellingData.Dispose() : _LTSModellingData = Nothing
                _LTSFlowData.Dispose() : _LTSFlowData = Nothing
                _LTSSourceData.Dispose() : _LTSSourceData = Nothing
                _LTSGivewayData.Dispose() : _LTSGivewayData = Nothing
                _QuickFlares.Dispose() : _QuickFlares = Nothing
                _PriorityObjects.Dispose() : _PriorityObjects = Nothing
                _LocalMatrices.Dispose() : _LocalMatrices = Nothing
                _WideAreaMatrices.Dispose() : _WideAreaMatrices = Nothing


                ' Clearing the parent drops the upward reference, so a disposed object no longer
                ' points into its former hierarchy.
                _Parent = Nothing
            End If
        End If
        _IsDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes the managed items and then tells the garbage collector not to run a finalizer for
    ''' this instance.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Builds a new ReportInput under parentIn that reuses this object's schemas, then copies the
    ''' values across with AddChild. parentIn must be a ReportSectionSettings, or the cast throws
    ''' InvalidCastException. This object itself is left unchanged.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim retVal As New ReportInput(CType(parentIn, ReportSectionSettings), Me)
        ' Copies this object's values into the fresh clone. Because of this call, retVal ends up
        ' with the same schemas and the same values, while this object is not modified.
        retVal.AddChild(Me)
        Return retVal
    End Function

    ''' <summary>
    ''' Overwrites this object's twelve item values, item by item, with those of itemToCopy. No
    ''' child is appended, and this object keeps its own schemas and parent.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Throws InvalidCastException if itemToCopy is not a ReportInput, and
        ' NullReferenceException if it is Nothing.
        With CType(itemToCopy, ReportInput)
            Me._NetworkOptions.CopyFrom(._NetworkOptions)
            Me._TrafficNodes.CopyFrom(._TrafficNodes)
            Me._InputFuelConsumption.CopyFrom(._InputFuelConsumption)
            Me._LTSBasicData.CopyFrom(._LTSBasicData)
            Me._LTSModellingData.CopyFrom(._LTSModellingData)
            Me._LTSFlowData.CopyFrom(._LTSFlowData)
            Me._LTSSourceData.CopyFrom(._LTSSourceData)
            Me._LTSGivewayData.CopyFrom(._LTSGivewayData)
            Me._QuickFlares.CopyFrom(._QuickFlares)
            Me._PriorityObjects.CopyFrom(._PriorityObjects)
            Me._LocalMatrices.CopyFrom(._LocalMatrices)
            Me._WideAreaMatrices.CopyFrom(._WideAreaMatrices)
        End With
    End Sub

    ''' <summary>
    ''' Loads values into the existing items from the children of xmlNode, each child matched by its
    ''' element name. A missing element leaves that item's current value unchanged, so defaults set
    ''' in the constructor survive a partial XML node.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim curNode As System.Xml.XmlNode


        ' The path is relative, so only direct child elements of xmlNode with this exact name are
        ' matched. When several exist, SelectSingleNode takes the first.
        curNode = xmlNode.SelectSingleNode("NetworkOptions")
        If Not curNode Is Nothing Then _NetworkOptions.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("TrafficNodes")
        If Not curNode Is Nothing Then _TrafficNodes.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("InputFuelConsumption")
        If Not curNode Is Nothing Then _InputFuelConsumption.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("LTSBasicData")
        If Not curNode Is Nothing Then _LTSBasicData.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("LTSModellingData")
        If Not curNode Is Nothing Then _LTSModellingData.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("LTSFlowData")
        If Not curNode Is Nothing Then _LTSFlowData.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("LTSSourceData")
        If Not curNode Is Nothing Then _LTSSourceData.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("LTSGivewayData")
        If Not curNode Is Nothing Then _LTSGivewayData.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("QuickFlares")
        If Not curNode Is Nothing Then _QuickFlares.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("PriorityObjects")
        If Not curNode Is Nothing Then _PriorityObjects.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("LocalMatrices")
        If Not curNode Is Nothing Then _LocalMatrices.ReadXml(curNode)

        curNode = xmlNode.SelectSingleNode("WideAreaMatrices")
        If Not curNode Is Nothing Then _WideAreaMatrices.ReadXml(curNode)

    End Sub

    ''' <summary>
    ''' Streams this object as an XML fragment. If the permission check fails, nothing at all is
    ''' written, not even empty tags.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim data As String
        Dim willWriteData As Boolean

        ' The check is made once for the whole object. No item is tested on its own, so all twelve
        ' elements are written together or none are.
        willWriteData = PermittedTrafficChecker.IsSchemaPermitted(Me, Me.Schema)

        If willWriteData Then
            ' The opening tag ends the line, but the items use Write. A permitted object therefore
            ' comes out as "<ReportInput>" on one line, then all twelve item elements run together
            ' on the next line, followed by "</ReportInput>".
            streamWriter.WriteLine("<ReportInput>")

            ' The item's text is placed between the tags exactly as returned, without escaping, so
            ' it must already be valid XML content.
            data = _NetworkOptions.WriteXml()
            ' An empty string becomes a self-closing element such as "<NetworkOptions/>". The
            ' element is always present, which WriteXml's name lookup can find again on reload.
            If data = "" Then
                streamWriter.Write("<NetworkOptions/>")
            Else
                streamWriter.Write("<NetworkOptions>" & data & "</NetworkOptions>")
            End If

            data = _TrafficNodes.WriteXml()
            If data = "" Then
                streamWriter.Write("<TrafficNodes/>")
            Else
                streamWriter.Write("<TrafficNodes>" & data & "</TrafficNodes>")
            End If

            data = _InputFuelConsumption.WriteXml()
            If data = "" Then
                streamWriter.Write("<InputFuelConsumption/>")
            Else
                streamWriter.Write("<InputFuelConsumption>" & data & "</InputFuelConsumption>")
            End If

            data = _LTSBasicData.WriteXml()
            If data = "" Then
                streamWriter.Write("<LTSBasicData/>")
            Else
                streamWriter.Write("<LTSBasicData>" & data & "</LTSBasicData>")
            End If

            data = _LTSModellingData.WriteXml()
            If data = "" Then
                streamWriter.Write("<LTSModellingData/>")
            Else
                streamWriter.Write("<LTSModellingData>" & data & "</LTSModellingData>")
            End If

            data = _LTSFlowData.WriteXml()
            If data = "" Then
                streamWriter.Write("<LTSFlowData/>")
            Else
                streamWriter.Write("<LTSFlowData>" & data & "</LTSFlowData>")
            End If

            data = _LTSSourceData.WriteXml()
            If data = "" Then
                streamWriter.Write("<LTSSourceData/>")
            Else
                streamWriter.Write("<LTSSourceData>" & data & "</LTSSourceData>")
            End If

            data = _LTSGivewayData.WriteXml()
            If data = "" Then
                streamWriter.Write("<LTSGivewayData/>")
            Else
                streamWriter.Write("<LTSGivewayData>" & data & "</LTSGivewayData>")
            End If

            data = _QuickFlares.WriteXml()
            If data = "" Then
                streamWriter.Write("<QuickFlares/>")
            Else
                streamWriter.Write("<QuickFlares>" & data & "</QuickFlares>")
            End If

            data = _PriorityObjects.WriteXml()
            If data = "" Then
                streamWriter.Write("<PriorityObjects/>")
            Else
                streamWriter.Write("<PriorityObjects>" & data & "</PriorityObjects>")
            End If

            data = _LocalMatrices.WriteXml()
            If data = "" Then
                streamWriter.Write("<LocalMatrices/>")
            Else
                streamWriter.Write("<LocalMatrices>" & data & "</LocalMatrices>")
            End If

            data = _WideAreaMatrices.WriteXml()
            If data = "" Then
                streamWriter.Write("<WideAreaMatrices/>")
            Else
                streamWriter.Write("<WideAreaMatrices>" & data & "</WideAreaMatrices>")
            End If

            ' WriteLine ends the fragment with a line break, so the next object written to the
            ' same stream starts on a new line.
            streamWriter.WriteLine("</ReportInput>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all twelve items. It raises this object's DataChangedEvent with the
    ''' original sender and arguments, so listeners see the individual BoolDataItem as the sender,
    ''' not this ReportInput.
    ''' </summary>
    Private Sub DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _
        _NetworkOptions.DataChangedEvent, _
        _TrafficNodes.DataChangedEvent, _
        _InputFuelConsumption.DataChangedEvent, _
        _LTSBasicData.DataChangedEvent, _
        _LTSModellingData.DataChangedEvent, _
        _LTSFlowData.DataChangedEvent, _
        _LTSSourceData.DataChangedEvent, _
        _LTSGivewayData.DataChangedEvent, _
        _QuickFlares.DataChangedEvent, _
        _PriorityObjects.DataChangedEvent, _
        _LocalMatrices.DataChangedEvent, _
        _WideAreaMatrices.DataChangedEvent

        ' Notify that we have changed
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
