' Holds the Advanced group of results for one SideResults parent as sixteen typed data items, each
' built with this object as its owner. A new instance either looks its schema up under the parent
' and may apply defaults, or reuses the schema of an existing instance when cloning. Merge pairs
' that cloning constructor with AddChild to give a copy carrying the same values. WriteXml reads
' child elements of an XmlNode by name, and WriteText writes the same names inside an Advanced
' element to a StreamWriter. Every item's change event is relayed through one DataChangedEvent,
' and Dispose releases all items and the parent link.
Option Explicit On

Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    ''' <summary>
    ''' Each data item sits in a WithEvents field so OnDataChanged can subscribe to it through a
    ''' Handles clause. Each is exposed only through a read-only property, so callers change a value
    ''' through the item itself and never replace the item.
    ''' </summary>
    Public Class SideAdvancedResults
        Implements IDisposable
        Implements IModelObject
        Implements IResultsAdvanced


        ''' <summary>
        ''' Raised only from OnDataChanged, whose sender is the item that changed rather than this
        ''' object, so a listener can tell which of the sixteen values moved.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Assigned by every constructor and cleared only by Dispose(True), after which Parent
        ''' returns Nothing.
        ''' </summary>
        Private _Parent As SideResults

        ''' <summary>
        ''' Gives the parent as its concrete SideResults type; the interface member below returns
        ''' the same object typed as IModelObject.
        ''' </summary>
        Public ReadOnly Property Parent As SideResults
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Private, so this view of the parent is reachable only through an IHierarchyNode
        ''' reference.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly, so only a constructor can assign it. The usual path takes the parent's
        ''' Advanced child, and the cloning path shares the source instance's schema object.
        ''' WriteText passes it to the permission check.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Nine of the items are DoubleField, three are BoolDataItem, three are ScalarNode and one
        ''' is IntNode. The type decides which load and save calls WriteXml and WriteText use for
        ''' each item.
        ''' </summary>
        Private WithEvents _DegreeOfSaturationPenalty As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property DegreeOfSaturationPenalty As DoubleField Implements IResultsAdvanced.DegreeOfSaturationPenalty
            Get
                Return _DegreeOfSaturationPenalty
            End Get
        End Property

        Private WithEvents _PedGapAcceptingPenalty As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property PedGapAcceptingPenalty As DoubleField Implements IResultsAdvanced.PedGapAcceptingPenalty
            Get
                Return _PedGapAcceptingPenalty
            End Get
        End Property

        ''' <summary>
        ''' Boolean items load through ReadXml and save through WriteXml, unlike the DoubleField
        ''' items, which use LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _WarmedUp As BoolDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property WarmedUp As BoolDataItem Implements IResultsAdvanced.WarmedUp
            Get
                Return _WarmedUp
            End Get
        End Property

        Private WithEvents _WarmedUpError As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property WarmedUpError As DoubleField Implements IResultsAdvanced.WarmedUpError
            Get
                Return _WarmedUpError
            End Get
        End Property

        Private WithEvents _Converged As BoolDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property Converged As BoolDataItem Implements IResultsAdvanced.Converged
            Get
                Return _Converged
            End Get
        End Property

        Private WithEvents _ConvergenceMeasure As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property ConvergenceMeasure As DoubleField Implements IResultsAdvanced.ConvergenceMeasure
            Get
                Return _ConvergenceMeasure
            End Get
        End Property

        ''' <summary>
        ''' ScalarNode items use the same LoadFromXml and ToXmlValue pair as the DoubleField items.
        ''' </summary>
        Private WithEvents _MeanMaxQueueEoTS As ScalarNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property MeanMaxQueueEoTS As ScalarNode Implements IResultsAdvanced.MeanMaxQueueEoTS
            Get
                Return _MeanMaxQueueEoTS
            End Get
        End Property

        Private WithEvents _MaxEndOfGreenQueueEoTS As ScalarNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfGreenQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfGreenQueueEoTS
            Get
                Return _MaxEndOfGreenQueueEoTS
            End Get
        End Property

        Private WithEvents _MaxEndOfRedQueueEoTS As ScalarNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property MaxEndOfRedQueueEoTS As ScalarNode Implements IResultsAdvanced.MaxEndOfRedQueueEoTS
            Get
                Return _MaxEndOfRedQueueEoTS
            End Get
        End Property

        ''' <summary>
        ''' The only IntNode: it loads with LoadFromXml but saves with SaveToXml, not ToXmlValue.
        ''' </summary>
        Private WithEvents _TxC As IntNode

        <CollectionItem(True, False)> _
        Public ReadOnly Property TxC As IntNode Implements IResultsAdvanced.TxC
            Get
                Return _TxC
            End Get
        End Property

        Private WithEvents _TxCValid As BoolDataItem

        <CollectionItem(True, False)> _
        Public ReadOnly Property TxCValid As BoolDataItem Implements IResultsAdvanced.TxCValid
            Get
                Return _TxCValid
            End Get
        End Property

        Private WithEvents _PCUFactor As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property PCUFactor As DoubleField Implements IResultsAdvanced.PCUFactor
            Get
                Return _PCUFactor
            End Get
        End Property

        Private WithEvents _CostOfPenalties As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property CostOfPenalties As DoubleField Implements IResultsAdvanced.CostOfPenalties
            Get
                Return _CostOfPenalties
            End Get
        End Property

        Private WithEvents _ControllerStreamPenalties As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property ControllerStreamPenalties As DoubleField Implements IResultsAdvanced.ControllerStreamPenalties
            Get
                Return _ControllerStreamPenalties
            End Get
        End Property

        Private WithEvents _UnweightedPerformanceIndex As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property UnweightedPerformanceIndex As DoubleField Implements IResultsAdvanced.UnweightedPerformanceIndex
            Get
                Return _UnweightedPerformanceIndex
            End Get
        End Property

        Private WithEvents _PerformanceIndex As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property PerformanceIndex As DoubleField Implements IResultsAdvanced.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property


        ''' <summary>
        ''' Short form of the constructor below with SetDefaults True, so every item is passed
        ''' through the initialisation utility before the instance is returned.
        ''' </summary>
        Public Sub New(ByVal parentIn As SideResults)
            Me.New(parentIn, True)
        End Sub


        ''' <summary>
        ''' Builds a fresh instance bound to parentIn. With SetDefaults False, every item is left as
        ''' its own constructor made it, which suits a caller that sets all values straight
        ''' afterwards.
        ''' </summary>
        Public Sub New(ByVal parentIn As SideResults, ByVal SetDefaults As Boolean)

            ' The parent must be stored before the next line, because the schema lookup goes
            ' through _Parent. A parentIn of Nothing raises a NullReferenceException there.
            _Parent = parentIn
            ' _Schema is assigned before any item is created, so it is already set when each item
            ' receives Me. The items are then created by element name, not by schema object.
            _Schema = _Parent.Schema.Children("Advanced")

            _DegreeOfSaturationPenalty = New DoubleField(Me, "DegreeOfSaturationPenalty")
            _PedGapAcceptingPenalty = New DoubleField(Me, "PedGapAcceptingPenalty")
            _WarmedUp = New BoolDataItem(Me, "WarmedUp")
            _WarmedUpError = New DoubleField(Me, "WarmedUpError")
            _Converged = New BoolDataItem(Me, "Converged")
            _ConvergenceMeasure = New DoubleField(Me, "ConvergenceMeasure")
            _MeanMaxQueueEoTS = New ScalarNode(Me, "MeanMaxQueueEoTS")
            _MaxEndOfGreenQueueEoTS = New ScalarNode(Me, "MaxEndOfGreenQueueEoTS")
            _MaxEndOfRedQueueEoTS = New ScalarNode(Me, "MaxEndOfRedQueueEoTS")
            _TxC = New IntNode(Me, "TxC")
            _TxCValid = New BoolDataItem(Me, "TxCValid")
            _PCUFactor = New DoubleField(Me, "PCUFactor")
            _CostOfPenalties = New DoubleField(Me, "CostOfPenalties")
            _ControllerStreamPenalties = New DoubleField(Me, "ControllerStreamPenalties")
            _UnweightedPerformanceIndex = New DoubleField(Me, "UnweightedPerformanceIndex")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")

            ' InitializeFieldValue is applied to each of the sixteen items separately, in the
            ' order they were created.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturationPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedGapAcceptingPenalty)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_WarmedUp)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_WarmedUpError)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Converged)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConvergenceMeasure)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfGreenQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxEndOfRedQueueEoTS)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxC)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TxCValid)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PCUFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CostOfPenalties)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStreamPenalties)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UnweightedPerformanceIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
            End If
        End Sub

        ''' <summary>
        ''' Cloning constructor. It builds new items from the source's per-item schema objects
        ''' rather than by name lookup, and copies no values; Merge follows it with AddChild for
        ''' that. parentIn is only stored and never dereferenced, so it may differ from the source's
        ''' parent.
        ''' </summary>
        Public Sub New(ByVal parentIn As SideResults, ByVal itemToClone As SideAdvancedResults)

            _Parent = parentIn
            ' The schema object is shared with the source instead of looked up under parentIn, so
            ' this path works even when parentIn is Nothing.
            _Schema = itemToClone.Schema

            ' Each new item gets this object as owner and the source item's schema, so clone and
            ' source describe their values with the same schema objects.
            _DegreeOfSaturationPenalty = New DoubleField(Me, itemToClone._DegreeOfSaturationPenalty.Schema)
            _PedGapAcceptingPenalty = New DoubleField(Me, itemToClone._PedGapAcceptingPenalty.Schema)
            _WarmedUp = New BoolDataItem(Me, itemToClone._WarmedUp.Schema)
            _WarmedUpError = New DoubleField(Me, itemToClone._WarmedUpError.Schema)
            _Converged = New BoolDataItem(Me, itemToClone._Converged.Schema)
            _ConvergenceMeasure = New DoubleField(Me, itemToClone._ConvergenceMeasure.Schema)
            _MeanMaxQueueEoTS = New ScalarNode(Me, itemToClone._MeanMaxQueueEoTS.Schema)
            _MaxEndOfGreenQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfGreenQueueEoTS.Schema)
            _MaxEndOfRedQueueEoTS = New ScalarNode(Me, itemToClone._MaxEndOfRedQueueEoTS.Schema)
            _TxC = New IntNode(Me, itemToClone._TxC.Schema)
            _TxCValid = New BoolDataItem(Me, itemToClone._TxCValid.Schema)
            _PCUFactor = New DoubleField(Me, itemToClone._PCUFactor.Schema)
            _CostOfPenalties = New DoubleField(Me, itemToClone._CostOfPenalties.Schema)
            _ControllerStreamPenalties = New DoubleField(Me, itemToClone._ControllerStreamPenalties.Schema)
            _UnweightedPerformanceIndex = New DoubleField(Me, itemToClone._UnweightedPerformanceIndex.Schema)
            _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
        End Sub


        ''' <summary>
        ''' Becomes True on the first Dispose call, whatever the disposing flag is, and never
        ''' returns to False.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' The IsDisposed guard turns repeat calls into no-ops. With disposing False only the flag
        ''' is set and the items are left alone.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            If Not Me._IsDisposed Then
                If disposing Then
                    ' Each item is disposed and then set to Nothing. Because the fields are
                    ' WithEvents, assigning Nothing also unhooks OnDataChanged from the old item,
                    ' so no further change is relayed. Afterwards the properties return Nothing,
                    ' and AddChild, WriteXml and WriteText must not be called.
                    _DegreeOfSaturationPenalty.Dispose() : _DegreeOfSaturationPenalty = Nothing
                    _PedGapAcceptingPenalty.Dispose() : _PedGapAcceptingPenalty = Nothing
                    _WarmedUp.Dispose() : _WarmedUp = Nothing
                    _WarmedUpError.Dispose() : _WarmedUpError = Nothing
                    _Converged.Dispose() : _Converged = Nothing
                    _ConvergenceMeasure.Dispose() : _ConvergenceMeasure = Nothing
                    _MeanMaxQueueEoTS.Dispose() : _MeanMaxQueueEoTS = Nothing
                    _MaxEndOfGreenQueueEoTS.Dispose() : _MaxEndOfGreenQueueEoTS = Nothing
                    _MaxEndOfRedQueueEoTS.Dispose() : _MaxEndOfRedQueueEoTS = Nothing
                    _TxC.Dispose() : _TxC = Nothing
                    _TxCValid.Dispose() : _TxCValid = Nothing
                    _PCUFactor.Dispose() : _PCUFactor = Nothing
                    _CostOfPenalties.Dispose() : _CostOfPenalties = Nothing
                    _ControllerStreamPenalties.Dispose() : _ControllerStreamPenalties = Nothing
                    _UnweightedPerformanceIndex.Dispose() : _UnweightedPerformanceIndex = Nothing
                    _PerformanceIndex.Dispose() : _PerformanceIndex = Nothing

                    _Parent = Nothing
                End If
            End If
            ' Sits outside both checks, so a Dispose(False) call marks the object disposed, and a
            ' later Dispose(True) then skips the release block.
            Me._IsDisposed = True

        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object; the class declares none of
            ' its own.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new instance attached to parentIn that holds this object's values; this object
        ''' is not changed.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' Implicit narrowing conversion: any IModelObject that is not a SideResults throws
            ' InvalidCastException, while Nothing passes through and gives a clone with no parent.
            Dim cloneParent As SideResults = parentIn
            ' The cloning constructor supplies structure and schemas only. The AddChild call below
            ' then copies every value from this object into the clone.
            Dim myClone As New SideAdvancedResults(cloneParent, Me)
            ' Finish copying by reference.
            myClone.AddChild(Me)
            ' The caller owns the returned clone and is responsible for disposing it separately
            ' from this object.
            Return myClone
        End Function

        ''' <summary>
        ''' This does not attach a child. It copies the value of every field from another
        ''' SideAdvancedResults into this one. The argument must be an SideAdvancedResults, or the
        ''' conversion throws.
        ''' </summary>
        Public Sub AddChild(ByVal takeRefFromThis As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim copyFromThis As SideAdvancedResults = takeRefFromThis

            ' Each item copies from its counterpart in the same position, and the source keeps its
            ' values. Both objects must still be undisposed, since every item field on both sides
            ' is dereferenced. For example, after Merge, the clone's PCUFactor reads back the
            ' value the original held.
            _DegreeOfSaturationPenalty.CopyFrom(copyFromThis._DegreeOfSaturationPenalty)
            _PedGapAcceptingPenalty.CopyFrom(copyFromThis._PedGapAcceptingPenalty)
            _WarmedUp.CopyFrom(copyFromThis._WarmedUp)
            _WarmedUpError.CopyFrom(copyFromThis._WarmedUpError)
            _Converged.CopyFrom(copyFromThis._Converged)
            _ConvergenceMeasure.CopyFrom(copyFromThis._ConvergenceMeasure)
            _MeanMaxQueueEoTS.CopyFrom(copyFromThis._MeanMaxQueueEoTS)
            _MaxEndOfGreenQueueEoTS.CopyFrom(copyFromThis._MaxEndOfGreenQueueEoTS)
            _MaxEndOfRedQueueEoTS.CopyFrom(copyFromThis._MaxEndOfRedQueueEoTS)
            _TxC.CopyFrom(copyFromThis._TxC)
            _TxCValid.CopyFrom(copyFromThis._TxCValid)
            _PCUFactor.CopyFrom(copyFromThis._PCUFactor)
            _CostOfPenalties.CopyFrom(copyFromThis._CostOfPenalties)
            _ControllerStreamPenalties.CopyFrom(copyFromThis._ControllerStreamPenalties)
            _UnweightedPerformanceIndex.CopyFrom(copyFromThis._UnweightedPerformanceIndex)
            _PerformanceIndex.CopyFrom(copyFromThis._PerformanceIndex)
        End Sub

        ''' <summary>
        ''' Put the data fields from the passed node into this object.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

            ' SelectSingleNode with a bare name matches direct child elements of node by name and
            ' returns the first one if several exist. The order of elements in the XML therefore
            ' does not matter. A missing element leaves that item's current value, such as its
            ' default, in place.
            Dim DegreeOfSaturationPenaltyNode As XmlNode = node.SelectSingleNode("DegreeOfSaturationPenalty")
            If DegreeOfSaturationPenaltyNode IsNot Nothing Then _DegreeOfSaturationPenalty.LoadFromXml(DegreeOfSaturationPenaltyNode)
            Dim PedGapAcceptingPenaltyNode As XmlNode = node.SelectSingleNode("PedGapAcceptingPenalty")
            If PedGapAcceptingPenaltyNode IsNot Nothing Then _PedGapAcceptingPenalty.LoadFromXml(PedGapAcceptingPenaltyNode)
            Dim WarmedUpNode As XmlNode = node.SelectSingleNode("WarmedUp")
            ' Boolean items are loaded through ReadXml; all other items here use LoadFromXml.
            If WarmedUpNode IsNot Nothing Then _WarmedUp.ReadXml(WarmedUpNode)
            Dim WarmedUpErrorNode As XmlNode = node.SelectSingleNode("WarmedUpError")
            If WarmedUpErrorNode IsNot Nothing Then _WarmedUpError.LoadFromXml(WarmedUpErrorNode)
            Dim ConvergedNode As XmlNode = node.SelectSingleNode("Converged")
            If ConvergedNode IsNot Nothing Then _Converged.ReadXml(ConvergedNode)
            Dim ConvergenceMeasureNode As XmlNode = node.SelectSingleNode("ConvergenceMeasure")
            If ConvergenceMeasureNode IsNot Nothing Then _ConvergenceMeasure.LoadFromXml(ConvergenceMeasureNode)
            Dim MeanMaxQueueEoTSNode As XmlNode = node.SelectSingleNode("MeanMaxQueueEoTS")
            If MeanMaxQueueEoTSNode IsNot Nothing Then _MeanMaxQueueEoTS.LoadFromXml(MeanMaxQueueEoTSNode)
            Dim MaxEndOfGreenQueueEoTSNode As XmlNode = node.SelectSingleNode("MaxEndOfGreenQueueEoTS")
            If MaxEndOfGreenQueueEoTSNode IsNot Nothing Then _MaxEndOfGreenQueueEoTS.LoadFromXml(MaxEndOfGreenQueueEoTSNode)
            Dim MaxEndOfRedQueueEoTSNode As XmlNode = node.SelectSingleNode("MaxEndOfRedQueueEoTS")
            If MaxEndOfRedQueueEoTSNode IsNot Nothing Then _MaxEndOfRedQueueEoTS.LoadFromXml(MaxEndOfRedQueueEoTSNode)
            Dim TxCNode As XmlNode = node.SelectSingleNode("TxC")
            If TxCNode IsNot Nothing Then _TxC.LoadFromXml(TxCNode)
            Dim TxCValidNode As XmlNode = node.SelectSingleNode("TxCValid")
            If TxCValidNode IsNot Nothing Then _TxCValid.ReadXml(TxCValidNode)
            Dim PCUFactorNode As XmlNode = node.SelectSingleNode("PCUFactor")
            If PCUFactorNode IsNot Nothing Then _PCUFactor.LoadFromXml(PCUFactorNode)
            Dim CostOfPenaltiesNode As XmlNode = node.SelectSingleNode("CostOfPenalties")
            If CostOfPenaltiesNode IsNot Nothing Then _CostOfPenalties.LoadFromXml(CostOfPenaltiesNode)
            Dim ControllerStreamPenaltiesNode As XmlNode = node.SelectSingleNode("ControllerStreamPenalties")
            If ControllerStreamPenaltiesNode IsNot Nothing Then _ControllerStreamPenalties.LoadFromXml(ControllerStreamPenaltiesNode)
            Dim UnweightedPerformanceIndexNode As XmlNode = node.SelectSingleNode("UnweightedPerformanceIndex")
            If UnweightedPerformanceIndexNode IsNot Nothing Then _UnweightedPerformanceIndex.LoadFromXml(UnweightedPerformanceIndexNode)
            Dim PerformanceIndexNode As XmlNode = node.SelectSingleNode("PerformanceIndex")
            ' Elements under node with names not listed above are ignored.
            If PerformanceIndexNode IsNot Nothing Then _PerformanceIndex.LoadFromXml(PerformanceIndexNode)

        End Sub

        ''' <summary>
        ''' Write the data fields into the XML file passed via the stream writer object, as the children of the passed node
        ''' Note that no end of line is written at the end of the last child.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText

            ' When the check returns False nothing is written at all, including the Advanced
            ' wrapper itself.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

                ' Only this opening tag ends its line. The sixteen children follow with Write on a
                ' single line, and the WriteLine of the closing tag ends that same line, so the
                ' whole group takes two lines.
                writer.WriteLine("<Advanced>")

                Dim xmlString As String

                ' Elements are written under the same names that WriteXml selects, so this output
                ' can be read back by WriteXml.
                xmlString = _DegreeOfSaturationPenalty.ToXmlValue()
                ' An empty value string becomes a self-closing element. For example, "" gives
                ' <DegreeOfSaturationPenalty/>, while "1.5" gives
                ' <DegreeOfSaturationPenalty>1.5</DegreeOfSaturationPenalty>. Every item below
                ' follows the same pattern.
                If xmlString = "" Then
                    writer.Write("<DegreeOfSaturationPenalty/>")
                Else
                    writer.Write("<DegreeOfSaturationPenalty>" & xmlString & "</DegreeOfSaturationPenalty>")
                End If
                xmlString = _PedGapAcceptingPenalty.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<PedGapAcceptingPenalty/>")
                Else
                    writer.Write("<PedGapAcceptingPenalty>" & xmlString & "</PedGapAcceptingPenalty>")
                End If
                ' Boolean items produce their text through WriteXml, the counterpart of the
                ' ReadXml call used when loading.
                xmlString = _WarmedUp.WriteXml()
                If xmlString = "" Then
                    writer.Write("<WarmedUp/>")
                Else
                    writer.Write("<WarmedUp>" & xmlString & "</WarmedUp>")
                End If
                xmlString = _WarmedUpError.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<WarmedUpError/>")
                Else
                    writer.Write("<WarmedUpError>" & xmlString & "</WarmedUpError>")
                End If
                xmlString = _Converged.WriteXml()
                If xmlString = "" Then
                    writer.Write("<Converged/>")
                Else
                    writer.Write("<Converged>" & xmlString & "</Converged>")
                End If
                xmlString = _ConvergenceMeasure.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<ConvergenceMeasure/>")
                Else
                    writer.Write("<ConvergenceMeasure>" & xmlString & "</ConvergenceMeasure>")
                End If
                xmlString = _MeanMaxQueueEoTS.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MeanMaxQueueEoTS/>")
                Else
                    writer.Write("<MeanMaxQueueEoTS>" & xmlString & "</MeanMaxQueueEoTS>")
                End If
                xmlString = _MaxEndOfGreenQueueEoTS.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MaxEndOfGreenQueueEoTS/>")
                Else
                    writer.Write("<MaxEndOfGreenQueueEoTS>" & xmlString & "</MaxEndOfGreenQueueEoTS>")
                End If
                xmlString = _MaxEndOfRedQueueEoTS.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<MaxEndOfRedQueueEoTS/>")
                Else
                    writer.Write("<MaxEndOfRedQueueEoTS>" & xmlString & "</MaxEndOfRedQueueEoTS>")
                End If
                ' The integer item is saved through SaveToXml, which pairs with the LoadFromXml
                ' call in WriteXml.
                xmlString = _TxC.SaveToXml()
                If xmlString = "" Then
                    writer.Write("<TxC/>")
                Else
                    writer.Write("<TxC>" & xmlString & "</TxC>")
                End If
                xmlString = _TxCValid.WriteXml()
                If xmlString = "" Then
                    writer.Write("<TxCValid/>")
                Else
                    writer.Write("<TxCValid>" & xmlString & "</TxCValid>")
                End If
                xmlString = _PCUFactor.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<PCUFactor/>")
                Else
                    writer.Write("<PCUFactor>" & xmlString & "</PCUFactor>")
                End If
                xmlString = _CostOfPenalties.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<CostOfPenalties/>")
                Else
                    writer.Write("<CostOfPenalties>" & xmlString & "</CostOfPenalties>")
                End If
                xmlString = _ControllerStreamPenalties.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<ControllerStreamPenalties/>")
                Else
                    writer.Write("<ControllerStreamPenalties>" & xmlString & "</ControllerStreamPenalties>")
                End If
                xmlString = _UnweightedPerformanceIndex.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<UnweightedPerformanceIndex/>")
                Else
                    writer.Write("<UnweightedPerformanceIndex>" & xmlString & "</UnweightedPerformanceIndex>")
                End If
                ' This is the last child written; the closing tag comes straight after it, with no
                ' line break between them.
                xmlString = _PerformanceIndex.ToXmlValue()
                If xmlString = "" Then
                    writer.Write("<PerformanceIndex/>")
                Else
                    writer.Write("<PerformanceIndex>" & xmlString & "</PerformanceIndex>")
                End If

                writer.WriteLine("</Advanced>")
            End If

        End Sub

        ''' <summary>
        ''' One handler serves all sixteen items through this Handles list. A new item needs both a
        ''' WithEvents field and an entry here, or its changes will not reach listeners of this
        ''' object.
        ''' </summary>
        Private Sub OnDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _DegreeOfSaturationPenalty.DataChangedEvent, _
                    _PedGapAcceptingPenalty.DataChangedEvent, _
                    _WarmedUp.DataChangedEvent, _
                    _WarmedUpError.DataChangedEvent, _
                    _Converged.DataChangedEvent, _
                    _ConvergenceMeasure.DataChangedEvent, _
                    _MeanMaxQueueEoTS.DataChangedEvent, _
                    _MaxEndOfGreenQueueEoTS.DataChangedEvent, _
                    _MaxEndOfRedQueueEoTS.DataChangedEvent, _
                    _TxC.DataChangedEvent, _
                    _TxCValid.DataChangedEvent, _
                    _PCUFactor.DataChangedEvent, _
                    _CostOfPenalties.DataChangedEvent, _
                    _ControllerStreamPenalties.DataChangedEvent, _
                    _UnweightedPerformanceIndex.DataChangedEvent, _
                    _PerformanceIndex.DataChangedEvent
            ' Passes sender and e through unchanged, so the event carries the originating item and
            ' not this object.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub


    End Class

End Namespace
