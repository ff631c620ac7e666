' Holds eight fuel result values for one NormalResults parent, described by the parent schema's
' "FuelConsumption" child: four ExtraNode consumption values and four PlainNode economy values.
' The constructors create the eight nodes either by field name or by reusing the schema elements
' of an existing instance. Merge builds such a copy and then fills its values through AddChild.
' WriteXml reads values in from an XML node, and WriteText writes them out as XML text when
' PermittedTrafficChecker allows it. Changes in any node are passed on through this object's
' DataChangedEvent, and Dispose releases the nodes and the parent link.
Namespace TransytResults
    Public Class FuelResults
        Implements IDisposable
        Implements Core.IModelObject
        Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption

        ''' <summary>
        ''' OnDataChanged raises this with the child node as sender and the child's args passed on
        ''' unchanged, so a listener here hears about changes in any of the eight fields without
        ''' subscribing to each node.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent


#Region "Constructors and Destructors"

#Region "Constructors"

        ''' <summary>
        ''' Delegates with SetDefaults True, so every node gets InitializeFieldValue.
        ''' </summary>
        Public Sub New(parentIn As NormalResults)

            Me.New(parentIn, True)

        End Sub

        ''' <summary>
        ''' _Parent must be assigned before the schema lookup, because the lookup reads
        ''' _Parent.Schema. A parent whose schema has no "FuelConsumption" child fails here, before
        ''' any node exists.
        ''' </summary>
        Public Sub New(parentIn As NormalResults, SetDefaults As Boolean)

            _Parent = parentIn
            _schema = _Parent.Schema.Children("FuelConsumption")

            ' Each node is built with this object as owner and with its element name. Because the
            ' fields are declared WithEvents, each assignment also attaches OnDataChanged to that
            ' node's DataChangedEvent.
            Me._FuelConsumptionCruise = New DataTypes.ExtraNode(Me, "FuelConsumptionCruise")
            Me._FuelConsumptionDelay = New DataTypes.ExtraNode(Me, "FuelConsumptionDelay")
            Me._FuelConsumptionStops = New DataTypes.ExtraNode(Me, "FuelConsumptionStops")
            Me._FuelConsumptionTotal = New DataTypes.ExtraNode(Me, "FuelConsumptionTotal")
            Me._FuelEconomyCruise = New DataTypes.PlainNode(Me, "FuelEconomyCruise")
            Me._FuelEconomyDelay = New DataTypes.PlainNode(Me, "FuelEconomyDelay")
            Me._FuelEconomyStops = New DataTypes.PlainNode(Me, "FuelEconomyStops")
            Me._FuelEconomyTotal = New DataTypes.PlainNode(Me, "FuelEconomyTotal")

            ' With False, InitializeFieldValue is skipped and each node keeps whatever state its
            ' own constructor gave it.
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

        ''' <summary>
        ''' Used by Merge: the nodes reuse the source's schema elements instead of being looked up
        ''' by name, so parentIn's schema is never read. No values are copied here; the caller does
        ''' that afterwards with AddChild.
        ''' </summary>
        Public Sub New(parentIn As NormalResults, itemToClone As FuelResults)

            _Parent = parentIn
            _schema = itemToClone.Schema

            Me._FuelConsumptionCruise = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionCruise.Schema)
            Me._FuelConsumptionDelay = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionDelay.Schema)
            Me._FuelConsumptionStops = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionStops.Schema)
            Me._FuelConsumptionTotal = New DataTypes.ExtraNode(Me, itemToClone._FuelConsumptionTotal.Schema)
            Me._FuelEconomyCruise = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyCruise.Schema)
            Me._FuelEconomyDelay = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyDelay.Schema)
            Me._FuelEconomyStops = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyStops.Schema)
            Me._FuelEconomyTotal = New DataTypes.PlainNode(Me, itemToClone._FuelEconomyTotal.Schema)

        End Sub


#End Region
#Region "Destructors"


        'IsDisposable
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Only the first call does anything, whatever its argument, because _IsDisposed is set on
        ''' every path. With disposing True, each node is disposed and its field cleared. Clearing a
        ''' WithEvents field also detaches OnDataChanged from that node.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Check to see if Dispose has already been called. 
            If Not Me._IsDisposed Then
                ' If disposing equals true, dispose all managed 
                ' and unmanaged resources. 
                If disposing Then

                    ' Dispose managed resources. 
                    _FuelConsumptionCruise.Dispose()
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

                    ' After disposal, Parent and the IHierarchyNode parent both return Nothing.
                    _Parent = Nothing

                End If

            End If

            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' Always passes True, so the nodes and the parent link are released. SuppressFinalize then
        ''' takes this object off the finalization queue.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above. 
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region
#End Region
#Region "Properties"
        'Parent
        Public ReadOnly Property Parent As NormalResults

            Get
                Return _Parent
            End Get

        End Property

        ''' <summary>
        ''' Returns the same object as Parent, typed as IModelObject for IHierarchyNode callers.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me._Parent
            End Get
        End Property

        'Schema
        Private ReadOnly _schema As SchemaModel.SchemaElement

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements IHierarchyNode.Schema

            Get

                Return _schema

            End Get

        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionCruise As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionCruise
            Get
                Return _FuelConsumptionCruise
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionDelay As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionDelay
            Get
                Return _FuelConsumptionDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionStops As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionStops
            Get
                Return _FuelConsumptionStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelConsumptionTotal As DataTypes.ExtraNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelConsumptionTotal
            Get
                Return _FuelConsumptionTotal
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyCruise As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyCruise
            Get
                Return _FuelEconomyCruise
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyDelay As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyDelay
            Get
                Return _FuelEconomyDelay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyStops As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyStops
            Get
                Return _FuelEconomyStops
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FuelEconomyTotal As DataTypes.PlainNode Implements TRANSYTDataModel.TRANSYTData.IResultsFuelConsumption.FuelEconomyTotal
            Get
                Return _FuelEconomyTotal
            End Get
        End Property


#End Region
#Region "Methods"
#Region "Public Methods"
        ''' <summary>
        ''' CType throws InvalidCastException if newParentIn is not a NormalResults. The result is a
        ''' new FuelResults under the new parent. It shares this object's schema elements and has
        ''' its values copied in field by field through AddChild.
        ''' </summary>
        Public Function Merge(newParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim newParent As NormalResults = CType(newParentIn, NormalResults)
            Dim newItem As New FuelResults(newParent, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Despite the interface name, this adds nothing. It overwrites each of the eight values
        ''' with CopyFrom from the field of the same name in the source. The source must be a
        ''' FuelResults, or CType throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(itemToCloneFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim sourceItem As FuelResults = CType(itemToCloneFrom, FuelResults)
            _FuelConsumptionCruise.CopyFrom(sourceItem._FuelConsumptionCruise)
            _FuelConsumptionDelay.CopyFrom(sourceItem._FuelConsumptionDelay)
            _FuelConsumptionStops.CopyFrom(sourceItem._FuelConsumptionStops)
            _FuelConsumptionTotal.CopyFrom(sourceItem._FuelConsumptionTotal)
            _FuelEconomyCruise.CopyFrom(sourceItem._FuelEconomyCruise)
            _FuelEconomyDelay.CopyFrom(sourceItem._FuelEconomyDelay)
            _FuelEconomyStops.CopyFrom(sourceItem._FuelEconomyStops)
            _FuelEconomyTotal.CopyFrom(sourceItem._FuelEconomyTotal)
        End Sub

        ''' <summary>
        ''' Loads values into the nodes. Each SelectSingleNode takes the first direct child element
        ''' with that name. A missing element leaves that field's current value untouched. For
        ''' example, input holding only a FuelConsumptionTotal child changes only
        ''' _FuelConsumptionTotal.
        ''' </summary>
        Public Sub WriteXml(xmlNodeIn As Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim xmlNode As Xml.XmlNode

            xmlNode = xmlNodeIn.SelectSingleNode("FuelConsumptionCruise")
            If xmlNode IsNot Nothing Then
                _FuelConsumptionCruise.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelConsumptionDelay")
            If xmlNode IsNot Nothing Then
                _FuelConsumptionDelay.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelConsumptionStops")
            If xmlNode IsNot Nothing Then
                _FuelConsumptionStops.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelConsumptionTotal")
            If xmlNode IsNot Nothing Then
                _FuelConsumptionTotal.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelEconomyCruise")
            If xmlNode IsNot Nothing Then
                _FuelEconomyCruise.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelEconomyDelay")
            If xmlNode IsNot Nothing Then
                _FuelEconomyDelay.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelEconomyStops")
            If xmlNode IsNot Nothing Then
                _FuelEconomyStops.LoadFromXml(xmlNode)
            End If

            xmlNode = xmlNodeIn.SelectSingleNode("FuelEconomyTotal")
            If xmlNode IsNot Nothing Then
                _FuelEconomyTotal.LoadFromXml(xmlNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes a FuelConsumption element whose eight children come out in the same order as the
        ''' fields are declared. The opening and closing tags each end a line, and the children are
        ''' written together on one line between them. Each value from ToXmlValue is concatenated
        ''' into the text as it is, with no escaping here.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            Dim stringForXML As String

            ' If the schema is not permitted, nothing is written at all, not even an empty
            ' FuelConsumption element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then

                streamWriter.WriteLine("<FuelConsumption>")

                stringForXML = _FuelConsumptionCruise.ToXmlValue()
                ' In Visual Basic, a Nothing string also equals "", so a null value likewise gives
                ' the self-closing form. For example, "12.5" gives
                ' <FuelConsumptionCruise>12.5</FuelConsumptionCruise>, and "" gives
                ' <FuelConsumptionCruise/>.
                If stringForXML = "" Then
                    streamWriter.Write("<FuelConsumptionCruise/>")
                Else
                    streamWriter.Write("<FuelConsumptionCruise>" & stringForXML & "</FuelConsumptionCruise>")
                End If

                stringForXML = _FuelConsumptionDelay.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelConsumptionDelay/>")
                Else
                    streamWriter.Write("<FuelConsumptionDelay>" & stringForXML & "</FuelConsumptionDelay>")
                End If

                stringForXML = _FuelConsumptionStops.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelConsumptionStops/>")
                Else
                    streamWriter.Write("<FuelConsumptionStops>" & stringForXML & "</FuelConsumptionStops>")
                End If

                stringForXML = _FuelConsumptionTotal.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelConsumptionTotal/>")
                Else
                    streamWriter.Write("<FuelConsumptionTotal>" & stringForXML & "</FuelConsumptionTotal>")
                End If

                stringForXML = _FuelEconomyCruise.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelEconomyCruise/>")
                Else
                    streamWriter.Write("<FuelEconomyCruise>" & stringForXML & "</FuelEconomyCruise>")
                End If

                stringForXML = _FuelEconomyDelay.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelEconomyDelay/>")
                Else
                    streamWriter.Write("<FuelEconomyDelay>" & stringForXML & "</FuelEconomyDelay>")
                End If

                stringForXML = _FuelEconomyStops.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelEconomyStops/>")
                Else
                    streamWriter.Write("<FuelEconomyStops>" & stringForXML & "</FuelEconomyStops>")
                End If

                stringForXML = _FuelEconomyTotal.ToXmlValue()
                If stringForXML = "" Then
                    streamWriter.Write("<FuelEconomyTotal/>")
                Else
                    streamWriter.Write("<FuelEconomyTotal>" & stringForXML & "</FuelEconomyTotal>")
                End If

                streamWriter.WriteLine("</FuelConsumption>")

            End If

        End Sub

#End Region
#Region "Private Methods"
        ''' <summary>
        ''' The Handles clause attaches this handler to whichever nodes the WithEvents fields hold,
        ''' including nodes assigned after construction.
        ''' </summary>
        Private Sub OnDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _FuelConsumptionCruise.DataChangedEvent, _FuelConsumptionDelay.DataChangedEvent, _FuelConsumptionStops.DataChangedEvent, _FuelConsumptionTotal.DataChangedEvent, _FuelEconomyCruise.DataChangedEvent, _FuelEconomyDelay.DataChangedEvent, _FuelEconomyStops.DataChangedEvent, _FuelEconomyTotal.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region
#End Region
#Region "Fields"
        ''' <summary>
        ''' Set by the constructors and cleared by Dispose. It is the NormalResults whose schema
        ''' supplied this object's schema in the name-based constructor.
        ''' </summary>
        Private _Parent As NormalResults
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' These must stay WithEvents for the Handles clause on OnDataChanged to compile and to
        ''' rewire itself when a field is reassigned.
        ''' </summary>
        Private WithEvents _FuelConsumptionCruise As DataTypes.ExtraNode
        Private WithEvents _FuelConsumptionDelay As DataTypes.ExtraNode
        Private WithEvents _FuelConsumptionStops As DataTypes.ExtraNode
        Private WithEvents _FuelConsumptionTotal As DataTypes.ExtraNode
        Private WithEvents _FuelEconomyCruise As DataTypes.PlainNode
        Private WithEvents _FuelEconomyDelay As DataTypes.PlainNode
        Private WithEvents _FuelEconomyStops As DataTypes.PlainNode
        Private WithEvents _FuelEconomyTotal As DataTypes.PlainNode

#End Region
    End Class
End Namespace
