Namespace TransytResults
    ''' <summary>
    ''' Holds eight result fields, four ExtraNode consumption values and four PlainNode economy
    ''' values. The set must match in the constructors, Dispose, AddChild, WriteXml, WriteText and
    ''' the Handles list of OnDataChanged, or a field will be missed.
    ''' </summary>
    Public Class ExitLinkFuelResults
        Implements IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption
#Region " Code for Schema Class "
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
        Private m_Parent As ExitLinkResults

        ReadOnly Property Parent() As ExitLinkResults
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through the interface as an IModelObject; the public Parent
        ''' gives the typed ExitLinkResults.
        ''' </summary>
        Private ReadOnly Property Parent1() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Private ReadOnly m_Schema As SchemaModel.SchemaElement

        ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

#End Region

#Region " Code to make Data Type Properties available at runtime "
        Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionCruise() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
            Get
                Return _FuelConsumptionCruise
            End Get
        End Property
        Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionDelay() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
            Get
                Return _FuelConsumptionDelay
            End Get
        End Property
        Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionStops() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
            Get
                Return _FuelConsumptionStops
            End Get
        End Property
        Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumptionTotal() As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
            Get
                Return _FuelConsumptionTotal
            End Get
        End Property
        Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyCruise() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
            Get
                Return _FuelEconomyCruise
            End Get
        End Property
        Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyDelay() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
            Get
                Return _FuelEconomyDelay
            End Get
        End Property
        Private WithEvents _FuelEconomyStops As DataTypes.PlainNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyStops() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
            Get
                Return _FuelEconomyStops
            End Get
        End Property
        Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode
        <Core.CollectionItem(True, False)> _
        Public ReadOnly Property FuelEconomyTotal() As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
            Get
                Return _FuelEconomyTotal
            End Get
        End Property
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Applies defaults to every field; use the overload with SetDefaults False when the values
        ''' are about to be loaded anyway.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLinkResults)
            MyClass.New(parentIn, True)
        End Sub

        Public Sub New(ByVal parentIn As ExitLinkResults, ByVal SetDefaults As Boolean)

            'First do the setting of properties, which must always be done
            m_Parent = parentIn
            ' parentIn must not be Nothing, and its schema must have a child named
            ' "FuelConsumption". That is the same tag WriteText puts around this block.
            m_Schema = m_Parent.Schema.Children("FuelConsumption")
            '
            ' Create any child items of this class, which necessarily 
            ' are always creted at the same time as this class unless
            ' there is a mistake in the generator
            '
            _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
            _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
            _FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
            _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
            _FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
            _FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
            _FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
            _FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")

            'Only do setting of data values if required.  This slows things down
            'If a lot of instances are being created from another source such as a database
            'where the values are about to be set anyhow

            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionCruise)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelConsumptionTotal)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyCruise)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyDelay)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyStops)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyTotal)
            End If

        End Sub

        Public Sub New(ByVal parentIn As ExitLinkResults, ByVal itemToClone As ExitLinkFuelResults)
            'First do the setting of properties, which must always be done
            m_Parent = parentIn
            ' The schema is shared with the item being cloned rather than looked up from parentIn.
            ' The clone therefore keeps the source's schema even if the new parent differs.
            m_Schema = itemToClone.Schema
            '
            ' Create any child items of this class, which necessarily 
            ' are always creted at the same time as this class unless
            ' there is a mistake in the generator
            '
            _FuelConsumptionCruise = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
            _FuelConsumptionDelay = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
            _FuelConsumptionStops = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
            _FuelConsumptionTotal = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
            _FuelEconomyCruise = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
            _FuelEconomyDelay = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
            _FuelEconomyStops = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
            _FuelEconomyTotal = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)

            'NB Cloned verison DOES NOT call any setting of default values
            'indeed, these will already have been set by the above creation statements in the CTOR
            'and do not need to be done

        End Sub

        Private mbIsDisposed As Boolean = False

        ''' <summary>
        ''' True after the first Dispose call, whether or not managed objects were released.
        ''' </summary>
        ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return mbIsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The flag is set even when disposing is False, so any later call does nothing. After
        ''' disposal the fields are Nothing, and the properties, AddChild, WriteXml and WriteText
        ''' will fail with a NullReferenceException.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.mbIsDisposed Then
                If disposing Then
                    '
                    ' Dispose objects owned by this class
                    '
                    _FuelConsumptionCruise.Dispose()
                    ' Setting a WithEvents field to Nothing also removes the OnDataChanged handler
                    ' from the old node.
                    _FuelConsumptionCruise = Nothing
                    _FuelConsumptionDelay.Dispose()
                    _FuelConsumptionDelay = Nothing
                    _FuelConsumptionStops.Dispose()
                    _FuelConsumptionStops = Nothing
                    _FuelConsumptionTotal.Dispose()
                    _FuelConsumptionTotal = Nothing
                    _FuelEconomyCruise.Dispose()
                    _FuelEconomyCruise = Nothing
                    _FuelEconomyDelay.Dispose()
                    _FuelEconomyDelay = Nothing
                    _FuelEconomyStops.Dispose()
                    _FuelEconomyStops = Nothing
                    _FuelEconomyTotal.Dispose()
                    _FuelEconomyTotal = Nothing
                    '
                    ' Release references held
                    '
                    m_Parent = Nothing

                End If
                ' Note that this is not thread safe.
            End If
            mbIsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " INodeFunctions_PM Implementation "

        ''' <summary>
        ''' Builds a copy under parentIn that shares this item's schema. The clone constructor only
        ''' creates empty child nodes, so AddChild must then copy the values across; without it the
        ''' copy would hold no results.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim newItem As New ExitLinkFuelResults(CType(parentIn, ExitLinkResults), Me)
            newItem.AddChild(Me)      'Added AFTER fixing constuctor
            Return newItem
        End Function

        Public Sub AddChild(ByVal itemToCopyFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            ' Throws InvalidCastException for any node that is not a ExitLinkFuelResults. This copies
            ' values into the existing fields and adds no new child node.
            Dim typedItemToCopyFrom As ExitLinkFuelResults = CType(itemToCopyFrom, ExitLinkFuelResults)
            '
            ' Call CopyFrom on child object fields
            '
            _FuelConsumptionCruise.CopyFrom(typedItemToCopyFrom._FuelConsumptionCruise)
            _FuelConsumptionDelay.CopyFrom(typedItemToCopyFrom._FuelConsumptionDelay)
            _FuelConsumptionStops.CopyFrom(typedItemToCopyFrom._FuelConsumptionStops)
            _FuelConsumptionTotal.CopyFrom(typedItemToCopyFrom._FuelConsumptionTotal)
            _FuelEconomyCruise.CopyFrom(typedItemToCopyFrom._FuelEconomyCruise)
            _FuelEconomyDelay.CopyFrom(typedItemToCopyFrom._FuelEconomyDelay)
            _FuelEconomyStops.CopyFrom(typedItemToCopyFrom._FuelEconomyStops)
            _FuelEconomyTotal.CopyFrom(typedItemToCopyFrom._FuelEconomyTotal)

        End Sub

        ''' <summary>
        ''' Despite its name, this reads values in from the children of xmlNode. A child element
        ''' that is missing leaves that field's current value unchanged, so the other fields can
        ''' still load when some are absent.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim childNode As Xml.XmlNode
            '
            ' Read non attribute fields
            '
            childNode = xmlNode.SelectSingleNode("FuelConsumptionCruise")
            If Not childNode Is Nothing Then
                _FuelConsumptionCruise.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelConsumptionDelay")
            If Not childNode Is Nothing Then
                _FuelConsumptionDelay.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelConsumptionStops")
            If Not childNode Is Nothing Then
                _FuelConsumptionStops.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelConsumptionTotal")
            If Not childNode Is Nothing Then
                _FuelConsumptionTotal.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelEconomyCruise")
            If Not childNode Is Nothing Then
                _FuelEconomyCruise.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelEconomyDelay")
            If Not childNode Is Nothing Then
                _FuelEconomyDelay.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelEconomyStops")
            If Not childNode Is Nothing Then
                _FuelEconomyStops.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
            childNode = xmlNode.SelectSingleNode("FuelEconomyTotal")
            If Not childNode Is Nothing Then
                _FuelEconomyTotal.LoadFromXml(childNode)
                'NB This allows for data gaps and correct handling of Type C flags
            End If
        End Sub

        ''' <summary>
        ''' The whole FuelConsumption block, wrapper included, is skipped when the schema is not
        ''' permitted for this item. On reading back, all eight fields then keep whatever values
        ''' they already hold.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            Dim valueAsXMLString As String
            '
            ' Only write out this level if it is not a type C node which has no lower level dat present
            '
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then
                streamWriter.WriteLine("<FuelConsumption>")
                '
                ' Write non attribute fields
                '
                valueAsXMLString = _FuelConsumptionCruise.ToXmlValue()
                ' An empty value is still written as a self-closing element, so every field
                ' appears whenever the block is written. The reader looks each one up by name, so
                ' the order of these elements does not matter to it.
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelConsumptionCruise/>")
                Else
                    streamWriter.Write("<FuelConsumptionCruise>" & valueAsXMLString & "</FuelConsumptionCruise>")
                End If
                valueAsXMLString = _FuelConsumptionDelay.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelConsumptionDelay/>")
                Else
                    streamWriter.Write("<FuelConsumptionDelay>" & valueAsXMLString & "</FuelConsumptionDelay>")
                End If
                valueAsXMLString = _FuelConsumptionStops.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelConsumptionStops/>")
                Else
                    streamWriter.Write("<FuelConsumptionStops>" & valueAsXMLString & "</FuelConsumptionStops>")
                End If
                valueAsXMLString = _FuelConsumptionTotal.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelConsumptionTotal/>")
                Else
                    streamWriter.Write("<FuelConsumptionTotal>" & valueAsXMLString & "</FuelConsumptionTotal>")
                End If
                valueAsXMLString = _FuelEconomyCruise.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelEconomyCruise/>")
                Else
                    streamWriter.Write("<FuelEconomyCruise>" & valueAsXMLString & "</FuelEconomyCruise>")
                End If
                valueAsXMLString = _FuelEconomyDelay.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelEconomyDelay/>")
                Else
                    streamWriter.Write("<FuelEconomyDelay>" & valueAsXMLString & "</FuelEconomyDelay>")
                End If
                valueAsXMLString = _FuelEconomyStops.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelEconomyStops/>")
                Else
                    streamWriter.Write("<FuelEconomyStops>" & valueAsXMLString & "</FuelEconomyStops>")
                End If
                valueAsXMLString = _FuelEconomyTotal.ToXmlValue()
                If valueAsXMLString = "" Then
                    streamWriter.Write("<FuelEconomyTotal/>")
                Else
                    streamWriter.Write("<FuelEconomyTotal>" & valueAsXMLString & "</FuelEconomyTotal>")
                End If
                streamWriter.WriteLine("</FuelConsumption>")
            End If
        End Sub

        Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
            ' The original child node is passed on as sender, not this object, so listeners higher
            ' up can tell which field changed.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region

    End Class

End Namespace
