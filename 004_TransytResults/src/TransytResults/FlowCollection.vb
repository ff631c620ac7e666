Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults

    '-----------------------------------------------------------------------------------
    '------------------------------Flows------------------------------------
    '--------------------------------------------------------------------------------
    Public Class FlowCollection
        Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem, IFlowInput

        Private _Parent As EntryLinkSourcesSource 'adds parent reference to item
        ReadOnly Property Parent As EntryLinkSourcesSource
            Get
                Parent = _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly _Schema As SchemaElement 'Adds schema reference to item
        ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Schema = _Schema
            End Get
        End Property

        'defines whether item is currently use/in collection.
        Private _IsInCollection As Boolean = False
        Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
            Get
                IsInCollection = _IsInCollection
            End Get

            Set(value As Boolean)
                _IsInCollection = value
            End Set
        End Property

        Private WithEvents _AttTimeSegment As ReportedIntField
        Private WithEvents _TotalFlow As PcuFlowItem
        Private WithEvents _TotalFlowPCU As FlowPcuNode
        Private WithEvents _TotalFlowVeh As FlowNode
        Private WithEvents _PCUFactor As DoubleField
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

        ''' <summary>
        ''' Creates the item with schema defaults applied, the same as passing SetDefaults = True.
        ''' </summary>
        Sub New(parentIn As EntryLinkSourcesSource)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, and its schema must have a "Flows" child, because the
        ''' schema is looked up before any field is created. The field names given below are also
        ''' the element names read in WriteXml and written in WriteText, so a rename has to be made
        ''' in all three places.
        ''' </summary>
        Sub New(parentIn As EntryLinkSourcesSource, SetDefaults As Boolean)
            _Parent = parentIn

            'assign schema
            _Schema = _Parent.Schema.Children.Item("Flows")


            'initialize attributes

            'time segment of the item
            _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")

            'total flow of flow set for assigned network in which all movements have equal weights in the flows
            _TotalFlow = New PcuFlowItem(Me, "TotalFlow")

            'total flow of flow set for assigned network in which movements have dereferent weights in the flows
            _TotalFlowPCU = New FlowPcuNode(Me, "TotalFlowPCU")

            'add TotalFlowVeh
            _TotalFlowVeh = New FlowNode(Me, "TotalFlowVeh")

            'add PCU factors
            _PCUFactor = New DoubleField(Me, "PCUFactor")

            'add DemandSetDataGroup attribute to the item
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            ' Passing False leaves every field as its constructor made it.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowPCU)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalFlowVeh)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PCUFactor)

            End If

        End Sub

        ''' <summary>
        ''' Builds the structure of a copy. Each field is created with the schema of the matching
        ''' field in itemToClone, but no values are copied here. Unlike the other constructor,
        ''' parentIn is not dereferenced, and the schema comes from itemToClone.
        ''' </summary>
        Sub New(parentIn As EntryLinkSourcesSource, itemToClone As FlowCollection)
            _Parent = parentIn
            _Schema = itemToClone.Schema


            'initialize attributes

            'time segment of the item
            _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)

            'total flow of flow set for assigned network in which all movements have equal weights in the flows
            _TotalFlow = New PcuFlowItem(Me, itemToClone._TotalFlow.Schema)

            'total flow of flow set for assigned network in which movements have dereferent weights in the flows
            _TotalFlowPCU = New FlowPcuNode(Me, itemToClone._TotalFlowPCU.Schema)

            'add TotalFlowVeh
            _TotalFlowVeh = New FlowNode(Me, itemToClone._TotalFlowVeh.Schema)

            'add PCU factors
            _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)

            'add DemandSetDataGroup attribute to the item
            _DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
        End Sub


        'implement interface
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' parentIn must be a EntryLinkSourcesSource. Any other type makes this conversion throw
            ' InvalidCastException.
            Dim newParent As EntryLinkSourcesSource = parentIn
            ' Structure first, then values. The new object is built with matching schemas, and
            ' AddChild then copies this item's values into it. Without the AddChild call the
            ' returned object would hold none of this item's values.
            Dim NewObject As New FlowCollection(newParent, Me)
            NewObject.AddChild(Me)
            Return NewObject
        End Function

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Copies values from another FlowCollection into this one. Simple fields use CopyFrom, and
        ''' the node fields use their own AddChild. An argument that is not a FlowCollection fails
        ''' the conversion with InvalidCastException.
        ''' </summary>
        Public Sub AddChild(itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim FromObject As FlowCollection = itemToCloneFrom
            Me._AttTimeSegment.CopyFrom(FromObject._AttTimeSegment)
            Me._TotalFlow.CopyFrom(FromObject._TotalFlow)
            Me._TotalFlowPCU.CopyFrom(FromObject._TotalFlowPCU)
            Me._TotalFlowVeh.CopyFrom(FromObject._TotalFlowVeh)
            Me._PCUFactor.CopyFrom(FromObject._PCUFactor)
            Me._DemandSetDataGroup.AddChild(FromObject._DemandSetDataGroup)

        End Sub

        ''' <summary>
        ''' Reads values from xmlNode into the fields. A part that is missing leaves that field's
        ''' current value untouched, so loading a partial node keeps whatever defaults or earlier
        ''' values the field already held.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim XMLAttr As System.Xml.XmlNode

            ' TimeSegment is an XML attribute, while every other field is a child element.
            ' WriteText writes it the same way, so the two must change together.
            XMLAttr = xmlNode.SelectSingleNode("@TimeSegment")

            If XMLAttr IsNot Nothing Then
                Me._AttTimeSegment.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("TotalFlow")

            If XMLAttr IsNot Nothing Then
                Me._TotalFlow.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("TotalFlowPCU")

            If XMLAttr IsNot Nothing Then
                Me._TotalFlowPCU.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("TotalFlowVeh")

            If XMLAttr IsNot Nothing Then
                Me._TotalFlowVeh.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("PCUFactor")

            If XMLAttr IsNot Nothing Then
                Me._PCUFactor.LoadFromXml(XMLAttr)
            End If

            XMLAttr = xmlNode.SelectSingleNode("DemandSetDataGroup")

            If XMLAttr IsNot Nothing Then
                Me._DemandSetDataGroup.ReadXml(XMLAttr)
            End If

        End Sub

        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted for this item, nothing at all is written, not even
            ' an empty Flows element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then
                streamWriter.Write("<Flows")
                Dim Output As String

                streamWriter.Write(" TimeSegment=""")
                streamWriter.Write(Me._AttTimeSegment.ToXmlValue())
                streamWriter.Write("""")

                streamWriter.WriteLine(">")

                Output = Me._TotalFlow.ToXmlValue()
                ' In Visual Basic a Nothing string also compares equal to "", so an empty or
                ' missing value gives a self-closing element. The same rule holds for each field
                ' below.
                If Output = "" Then
                    streamWriter.Write("<TotalFlow/>")
                Else
                    streamWriter.Write("<TotalFlow>" & Output & "</TotalFlow>")
                End If

                Output = Me._TotalFlowPCU.ToXmlValue()
                If Output = "" Then
                    streamWriter.Write("<TotalFlowPCU/>")
                Else
                    streamWriter.Write("<TotalFlowPCU>" & Output & "</TotalFlowPCU>")
                End If

                Output = Me._TotalFlowVeh.ToXmlValue()
                If Output = "" Then
                    streamWriter.Write("<TotalFlowVeh/>")
                Else
                    streamWriter.Write("<TotalFlowVeh>" & Output & "</TotalFlowVeh>")
                End If

                Output = Me._PCUFactor.ToXmlValue()
                If Output = "" Then
                    streamWriter.Write("<PCUFactor/>")
                Else
                    streamWriter.Write("<PCUFactor>" & Output & "</PCUFactor>")
                End If

                Output = Me._DemandSetDataGroup.GetXmlText()
                If Output = "" Then
                    streamWriter.Write("<DemandSetDataGroup/>")
                Else
                    streamWriter.Write("<DemandSetDataGroup>" & Output & "</DemandSetDataGroup>")
                End If

                streamWriter.WriteLine("</Flows>")
            End If
        End Sub

        'passes data changes of the attributes on
        Private Sub Attribute_DataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _TotalFlow.DataChangedEvent, _TotalFlowPCU.DataChangedEvent, _TotalFlowVeh.DataChangedEvent, _PCUFactor.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            ' The sender is passed on unchanged, so listeners see the field that changed rather
            ' than this collection.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        '-------------------------------vars for disposing-------------------------------------
        Private Disposed As Boolean
        ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                IsDisposed = Disposed
            End Get
        End Property


        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call returns here without touching the fields, which are already
            ' Nothing by then.
            If Disposed Then Exit Sub
            ' Child fields and the parent reference are released only on an explicit Dispose.
            ' After it the public properties return Nothing.
            If disposing Then
                Me._AttTimeSegment.Dispose()
                Me._AttTimeSegment = Nothing
                Me._TotalFlow.Dispose()
                Me._TotalFlow = Nothing
                Me._TotalFlowPCU.Dispose()
                Me._TotalFlowPCU = Nothing
                Me._TotalFlowVeh.Dispose()
                Me._TotalFlowVeh = Nothing
                Me._PCUFactor.Dispose()
                Me._PCUFactor = Nothing
                Me._DemandSetDataGroup.Dispose()
                Me._DemandSetDataGroup = Nothing


                'dispose objects
                Me._Parent = Nothing
            End If
            Me.Disposed = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''''''''''''''''''''''Collections''''''''''''''''''''''''''''''''''''''''
        'time segment of the item
        <CollectionItem(True, False)>
        Public ReadOnly Property AttTimesegment As ReportedIntField Implements ITimeSegmentItem.AttTimesegment
            Get
                Return _AttTimeSegment
            End Get
        End Property

        'total flow of flow set for assigned network in which all movements have equal weights in the flows
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalFlow As PcuFlowItem Implements IFlowInput.TotalFlow
            Get
                Return _TotalFlow
            End Get
        End Property

        'total flow of flow set for assigned network in which movements have dereferent weights in the flows
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalFlowPCU As FlowPcuNode Implements IFlowInput.TotalFlowPCU
            Get
                Return Me._TotalFlowPCU
            End Get
        End Property

        'total vehicle flow of flow set for assigned network
        <CollectionItem(True, False)>
        Public ReadOnly Property TotalFlowVeh As FlowNode Implements IFlowInput.TotalFlowVeh
            Get
                Return _TotalFlowVeh
            End Get
        End Property

        'PCU factors for the each link in root definition of the network for the time segment (Type PCUFactorData)
        <CollectionItem(True, False)>
        Public ReadOnly Property PCUFactor As DoubleField Implements IFlowInput.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property

        'demand set name and the time segment for each origin and destination 
        <CollectionItem(True, False)>
        Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property


    End Class
End Namespace
