' Holds the advanced optimisation settings as fifteen child data items owned by an
' OptimisationOptions parent and tied to that parent's "Advanced" schema element. The constructors
' create every item, and the default path can also give them default values. WriteXml loads the
' items from an XML node, and WriteText writes them back out as an <Advanced> element. Merge uses
' the cloning constructor to build matching items under a new parent and then fills them through
' AddChild. Change events from every item are forwarded through this object's own event. Dispose
' releases the items and the parent link.
Imports System.ComponentModel
Imports System.Xml
Imports Core
Imports DataTypes
Imports TransytResults
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types

Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' One node in the data-model hierarchy. Because members here implement IHierarchyNode while
    ''' the class declares only IModelObject, IModelObject must itself inherit IHierarchyNode.
    ''' </summary>
    Public Class OptimisationOptionsAdvanced
        Implements IDisposable
        Implements IModelObject


        ''' <summary>
        ''' Raised only by DataHasChanged when one of the fifteen items raises its own change event.
        ''' The item argument is the child that changed, not this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Set by both constructors and cleared by Dispose(True). Nothing else reassigns it, so a
        ''' merged copy gets its parent only through the constructor.
        ''' </summary>
        Private parentObject As OptimisationOptions


        ''' <summary>
        ''' Typed access to the owner. It returns Nothing once Dispose(True) has run.
        ''' </summary>
        Public ReadOnly Property Parent As OptimisationOptions
            Get
                Return parentObject
            End Get
        End Property

        ''' <summary>
        ''' Explicit interface member: the hierarchy sees the parent as an IModelObject, while the
        ''' public Parent stays typed as OptimisationOptions.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return parentObject
            End Get
        End Property

        ''' <summary>
        ''' Fixed at construction. It is either the parent's "Advanced" schema child or the schema
        ''' of the item being cloned. WriteText checks it before writing anything.
        ''' </summary>
        Private ReadOnly schemaObject As SchemaElement


        ''' <summary>
        ''' Hands out the same schema element that WriteText uses for its permission check.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return schemaObject
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------


        Private WithEvents _OptimisationType As MetaEnumerationOptimisationType

        ''' <summary>
        ''' Gets the optimisation type.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property OptimisationType As MetaEnumerationOptimisationType
            Get
                Return _OptimisationType
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------


        Private WithEvents _HillClimbIncrements As MetaCSV

        ''' <summary>
        ''' MetaCSV item, so it is loaded with ReadXml and written with WriteXml, not the
        ''' LoadFromXml and SaveToXml pair used by the enumeration and integer items.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property HillClimbIncrements As MetaCSV
            Get
                Return _HillClimbIncrements
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------
        Private WithEvents _OUTProfileAccuracy As MetaCSV

        ''' <summary>
        ''' Same MetaCSV handling as HillClimbIncrements: ReadXml when loading, WriteXml when
        ''' writing text.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property OUTProfileAccuracy As MetaCSV
            Get
                Return _OUTProfileAccuracy
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _ShotgunNumberOfRuns As IntNode

        ''' <summary>
        ''' Gets the number of runs for shotgun optimisation.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property ShotgunNumberOfRuns As IntNode
            Get
                Return _ShotgunNumberOfRuns
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _SAStartTemperature As DoubleField

        ''' <summary>
        ''' Gets the starting temperature for simulated annealing optimisation.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property SAStartTemperature As DoubleField
            Get
                Return _SAStartTemperature
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _SACoolingFactor As DoubleField

        ''' <summary>
        ''' Gets the cooling factor for simulated annealing optimisation.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property SACoolingFactor As DoubleField
            Get
                Return _SACoolingFactor
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _RandomSeed As IntNode

        ''' <summary>
        ''' Gets the random seed for optimisation.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property RandomSeed As IntNode
            Get
                Return _RandomSeed
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------
        Private WithEvents _UseEnhancedOptimisation As BoolDataItem

        ''' <summary>
        ''' BoolDataItem, loaded with ReadXml and written with WriteXml.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property UseEnhancedOptimisation As BoolDataItem
            Get
                Return _UseEnhancedOptimisation
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _AutoOptimisationOrder As BoolDataItem

        ''' <summary>
        ''' BoolDataItem. It is read and written just before OptimisationOrder, in both WriteXml and
        ''' WriteText.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AutoOptimisationOrder As BoolDataItem
            Get
                Return _AutoOptimisationOrder
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _OptimisationOrder As MetaCSV

        ''' <summary>
        ''' MetaCSV item, placed after AutoOptimisationOrder in both the load and the write
        ''' sequence.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property OptimisationOrder As MetaCSV
            Get
                Return _OptimisationOrder
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _MasterController As MetaString

        ''' <summary>
        ''' MetaString item, loaded with ReadXml and written through GetXmlText.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MasterController As MetaString
            Get
                Return _MasterController
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _OffsetsRelativeToMasterController As BoolDataItem

        ''' <summary>
        ''' BoolDataItem, read and written after MasterController in both sequences.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property OffsetsRelativeToMasterController As BoolDataItem
            Get
                Return _OffsetsRelativeToMasterController
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------
        Private WithEvents _MasterControllerOffsetAfterEachRun As OffsetAfterRunSetting

        ''' <summary>
        ''' OffsetAfterRunSetting item, loaded with LoadFromXml and written with SaveToXml.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MasterControllerOffsetAfterEachRun As OffsetAfterRunSetting
            Get
                Return _MasterControllerOffsetAfterEachRun
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _MasterControllerOffsetBeforeRun As IntNode

        ''' <summary>
        ''' IntNode item, loaded with LoadFromXml and written with SaveToXml like the other IntNode
        ''' items.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MasterControllerOffsetBeforeRun As IntNode
            Get
                Return _MasterControllerOffsetBeforeRun
            End Get
        End Property

        '''-----------------------------------------------------------------------------------------------------------

        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

        ''' <summary>
        ''' Unlike the other fourteen items, this one takes no default in the constructor, and Merge
        ''' copies it with AddChild rather than CopyFrom.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property


        '''-----------------------------------------------------------------------------------------------------------

        Public Sub New(ByVal parentIn As OptimisationOptions)
            ' Default path: creates every item and applies the defaults.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing, because its Schema is dereferenced before any item is
        ''' built. Each item is created with this object as owner and with its element name. When
        ''' SetDefaults is False, the items keep whatever values their own constructors give them.
        ''' </summary>
        Public Sub New(ByVal parentIn As OptimisationOptions, ByVal SetDefaults As Boolean)
            parentObject = parentIn

            ' Looks up the "Advanced" child by name from the parent's schema, so the parent's
            ' schema must contain that child.
            schemaObject = parentObject.Schema.Children("Advanced")

            ' Assigning each WithEvents field attaches DataHasChanged to that item's change event
            ' through the Handles clause. Forwarding therefore starts as soon as each item exists.
            _OptimisationType = New MetaEnumerationOptimisationType(Me, "OptimisationType")
            _HillClimbIncrements = New MetaCSV(Me, "HillClimbIncrements")
            _OUTProfileAccuracy = New MetaCSV(Me, "OUTProfileAccuracy")
            _ShotgunNumberOfRuns = New IntNode(Me, "ShotgunNumberOfRuns")
            _SAStartTemperature = New DoubleField(Me, "SAStartTemperature")
            _SACoolingFactor = New DoubleField(Me, "SACoolingFactor")
            _RandomSeed = New IntNode(Me, "RandomSeed")
            _UseEnhancedOptimisation = New BoolDataItem(Me, "UseEnhancedOptimisation")
            _AutoOptimisationOrder = New BoolDataItem(Me, "AutoOptimisationOrder")
            _OptimisationOrder = New MetaCSV(Me, "OptimisationOrder")
            _MasterController = New MetaString(Me, "MasterController")
            _OffsetsRelativeToMasterController = New BoolDataItem(Me, "OffsetsRelativeToMasterController")
            _MasterControllerOffsetAfterEachRun = New OffsetAfterRunSetting(Me, "MasterControllerOffsetAfterEachRun")
            _MasterControllerOffsetBeforeRun = New IntNode(Me, "MasterControllerOffsetBeforeRun")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Defaults are applied to the fourteen items listed below. AnalysisSetDataGroup is
            ' left as its constructor made it.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OptimisationType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_HillClimbIncrements)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OUTProfileAccuracy)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShotgunNumberOfRuns)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SAStartTemperature)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SACoolingFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_RandomSeed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseEnhancedOptimisation)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoOptimisationOrder)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OptimisationOrder)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MasterController)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_OffsetsRelativeToMasterController)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MasterControllerOffsetAfterEachRun)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MasterControllerOffsetBeforeRun)
            End If
        End Sub

        ''' <summary>
        ''' Builds the items from itemToClone's schemas rather than by name, so the copy shares
        ''' schema elements with the source. No values are copied and no defaults are applied; Merge
        ''' supplies the values by calling AddChild next. itemToClone must not be disposed, because
        ''' its item fields would then be Nothing.
        ''' </summary>
        Public Sub New(ByVal parentIn As OptimisationOptions, ByVal itemToClone As OptimisationOptionsAdvanced)
            parentObject = parentIn
            ' Taken from the source rather than from parentIn, so the new parent's schema is never
            ' consulted.
            schemaObject = itemToClone.Schema

            _OptimisationType = New MetaEnumerationOptimisationType(Me, itemToClone._OptimisationType.Schema)
            _HillClimbIncrements = New MetaCSV(Me, itemToClone._HillClimbIncrements.Schema)
            _OUTProfileAccuracy = New MetaCSV(Me, itemToClone._OUTProfileAccuracy.Schema)
            _ShotgunNumberOfRuns = New IntNode(Me, itemToClone._ShotgunNumberOfRuns.Schema)
            _SAStartTemperature = New DoubleField(Me, itemToClone._SAStartTemperature.Schema)
            _SACoolingFactor = New DoubleField(Me, itemToClone._SACoolingFactor.Schema)
            _RandomSeed = New IntNode(Me, itemToClone._RandomSeed.Schema)
            _UseEnhancedOptimisation = New BoolDataItem(Me, itemToClone._UseEnhancedOptimisation.Schema)
            _AutoOptimisationOrder = New BoolDataItem(Me, itemToClone._AutoOptimisationOrder.Schema)
            _OptimisationOrder = New MetaCSV(Me, itemToClone._OptimisationOrder.Schema)
            _MasterController = New MetaString(Me, itemToClone._MasterController.Schema)
            _OffsetsRelativeToMasterController = New BoolDataItem(Me, itemToClone._OffsetsRelativeToMasterController.Schema)
            _MasterControllerOffsetAfterEachRun = New OffsetAfterRunSetting(Me, itemToClone._MasterControllerOffsetAfterEachRun.Schema)
            _MasterControllerOffsetBeforeRun = New IntNode(Me, itemToClone._MasterControllerOffsetBeforeRun.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        ''' <summary>
        ''' Set at the end of Dispose(Boolean), whatever the disposing flag.
        ''' </summary>
        Private _IsDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' Runs its body only once; a second call finds _IsDisposed set and does nothing. With
        ''' disposing True, each item is disposed and its field cleared. Clearing a WithEvents field
        ''' also detaches DataHasChanged from that item. With disposing False, only the flag is set.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
                If disposing Then
                    ' Every item field is expected to be set here, and both constructors assign
                    ' all fifteen.
                    _OptimisationType.Dispose()
                    _OptimisationType = Nothing

                    _HillClimbIncrements.Dispose()
                    _HillClimbIncrements = Nothing

                    _OUTProfileAccuracy.Dispose()
                    _OUTProfileAccuracy = Nothing

                    _ShotgunNumberOfRuns.Dispose()
                    _ShotgunNumberOfRuns = Nothing

                    _SAStartTemperature.Dispose()
                    _SAStartTemperature = Nothing

                    _SACoolingFactor.Dispose()
                    _SACoolingFactor = Nothing

                    _RandomSeed.Dispose()
                    _RandomSeed = Nothing


                    _UseEnhancedOptimisation.Dispose()
                    _UseEnhancedOptimisation = Nothing

                    _AutoOptimisationOrder.Dispose()
                    _AutoOptimisationOrder = Nothing

                    _OptimisationOrder.Dispose()
                    _OptimisationOrder = Nothing


                    _MasterController.Dispose()
                    _MasterController = Nothing

                    _OffsetsRelativeToMasterController.Dispose()
                    _OffsetsRelativeToMasterController = Nothing

                    _MasterControllerOffsetAfterEachRun.Dispose()
                    _MasterControllerOffsetAfterEachRun = Nothing


                    _MasterControllerOffsetBeforeRun.Dispose()
                    _MasterControllerOffsetBeforeRun = Nothing

                    ' Released last among the items, matching its position in the construction,
                    ' load and write sequences.
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing

                    ' After this, Parent and the interface parent both return Nothing.
                    parentObject = Nothing

                End If
            End If
            _IsDisposed = True
        End Sub

        ''' <summary>
        ''' Public entry point: releases the items and then tells the garbage collector not to
        ''' finalize this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


        ''' <summary>
        ''' newParent must be an OptimisationOptions, or the CType cast throws. A new object is
        ''' returned; this one is left unchanged and still attached to its own parent.
        ''' </summary>
        Public Function Merge(ByVal newParent As IModelObject) As IModelObject Implements IModelObject.Merge

            Dim parentTemp As OptimisationOptions = CType(newParent, OptimisationOptions)

            ' Gives items with the same schemas as this object's but without any of its values.
            Dim toReturn As New OptimisationOptionsAdvanced(parentTemp, Me)

            ' Copies this object's values into the new one, so the result matches the source item
            ' by item.
            toReturn.AddChild(Me)

            Return toReturn
        End Function

        '''-----------------------------------------------------------------------------------------------------------

        Public Sub AddChild(ByVal itemToCloneFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

            ' The argument must be an OptimisationOptionsAdvanced, despite the IHierarchyNode
            ' parameter type, or the cast throws. Values are copied into this object's existing
            ' items, so both objects must still be undisposed.
            With CType(itemToCloneFrom, OptimisationOptionsAdvanced)
                _OptimisationType.CopyFrom(._OptimisationType)
                _HillClimbIncrements.CopyFrom(._HillClimbIncrements)
                _OUTProfileAccuracy.CopyFrom(._OUTProfileAccuracy)
                _ShotgunNumberOfRuns.CopyFrom(._ShotgunNumberOfRuns)
                _SAStartTemperature.CopyFrom(._SAStartTemperature)
                _SACoolingFactor.CopyFrom(._SACoolingFactor)
                _RandomSeed.CopyFrom(._RandomSeed)
                _UseEnhancedOptimisation.CopyFrom(._UseEnhancedOptimisation)
                _AutoOptimisationOrder.CopyFrom(._AutoOptimisationOrder)
                _OptimisationOrder.CopyFrom(._OptimisationOrder)
                _MasterController.CopyFrom(._MasterController)
                _OffsetsRelativeToMasterController.CopyFrom(._OffsetsRelativeToMasterController)
                _MasterControllerOffsetAfterEachRun.CopyFrom(._MasterControllerOffsetAfterEachRun)
                _MasterControllerOffsetBeforeRun.CopyFrom(._MasterControllerOffsetBeforeRun)
                ' The data group is merged with AddChild, not CopyFrom as used for the other
                ' fourteen items.
                _AnalysisSetDataGroup.AddChild(._AnalysisSetDataGroup)
            End With


        End Sub

        ''' <summary>
        ''' Despite its name, this loads this object from xmlNode. Each item is read from the first
        ''' child element with the same name. An absent element leaves that item's current value as
        ''' it was, so a partial node updates only the items it contains.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

            'The xml reader class MUST call the
            'initialisation functions in the order
            'that the elements appear in...otherwise
            'we could get dependency problems!!!

            Dim optiTypeNode As XmlNode = xmlNode.SelectSingleNode("OptimisationType")
            ' The load call depends on the item type. LoadFromXml is used for the enumeration,
            ' IntNode, DoubleField and OffsetAfterRunSetting items. ReadXml is used for the
            ' MetaCSV, BoolDataItem, MetaString and SimpleDataItem items.
            If optiTypeNode IsNot Nothing Then _OptimisationType.LoadFromXml(optiTypeNode)
            Dim hillClimbIncNode As XmlNode = xmlNode.SelectSingleNode("HillClimbIncrements")
            If hillClimbIncNode IsNot Nothing Then _HillClimbIncrements.ReadXml(hillClimbIncNode)
            Dim outProfAccNode As XmlNode = xmlNode.SelectSingleNode("OUTProfileAccuracy")
            If outProfAccNode IsNot Nothing Then _OUTProfileAccuracy.ReadXml(outProfAccNode)
            Dim shotgunNumRunsNode As XmlNode = xmlNode.SelectSingleNode("ShotgunNumberOfRuns")
            If shotgunNumRunsNode IsNot Nothing Then _ShotgunNumberOfRuns.LoadFromXml(shotgunNumRunsNode)
            Dim SAStartTempNode As XmlNode = xmlNode.SelectSingleNode("SAStartTemperature")
            If SAStartTempNode IsNot Nothing Then _SAStartTemperature.LoadFromXml(SAStartTempNode)
            Dim SACoolingFactorNode As XmlNode = xmlNode.SelectSingleNode("SACoolingFactor")
            If SACoolingFactorNode IsNot Nothing Then _SACoolingFactor.LoadFromXml(SACoolingFactorNode)
            Dim randomSeedNode As XmlNode = xmlNode.SelectSingleNode("RandomSeed")
            If randomSeedNode IsNot Nothing Then _RandomSeed.LoadFromXml(randomSeedNode)
            Dim useEnhancedNode As XmlNode = xmlNode.SelectSingleNode("UseEnhancedOptimisation")
            If useEnhancedNode IsNot Nothing Then _UseEnhancedOptimisation.ReadXml(useEnhancedNode)
            Dim autoOptiNode As XmlNode = xmlNode.SelectSingleNode("AutoOptimisationOrder")
            If autoOptiNode IsNot Nothing Then _AutoOptimisationOrder.ReadXml(autoOptiNode)
            Dim optimisationOrderNode As XmlNode = xmlNode.SelectSingleNode("OptimisationOrder")
            If optimisationOrderNode IsNot Nothing Then _OptimisationOrder.ReadXml(optimisationOrderNode)
            Dim masterControllerNode As XmlNode = xmlNode.SelectSingleNode("MasterController")
            If masterControllerNode IsNot Nothing Then _MasterController.ReadXml(masterControllerNode)
            Dim offsetsRelativeToMasterControllerNode As XmlNode = xmlNode.SelectSingleNode("OffsetsRelativeToMasterController")
            If offsetsRelativeToMasterControllerNode IsNot Nothing Then _OffsetsRelativeToMasterController.ReadXml(offsetsRelativeToMasterControllerNode)
            Dim masterControllerOffsetAfterEachRunNode As XmlNode = xmlNode.SelectSingleNode("MasterControllerOffsetAfterEachRun")
            If masterControllerOffsetAfterEachRunNode IsNot Nothing Then _MasterControllerOffsetAfterEachRun.LoadFromXml(masterControllerOffsetAfterEachRunNode)
            Dim masterControllerOffsetBeforeRunNode As XmlNode = xmlNode.SelectSingleNode("MasterControllerOffsetBeforeRun")
            If masterControllerOffsetBeforeRunNode IsNot Nothing Then _MasterControllerOffsetBeforeRun.LoadFromXml(masterControllerOffsetBeforeRunNode)
            Dim analysisSetDataGroupNode As XmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            ' Read last, matching its place in WriteText, so a file written by WriteText is
            ' consumed in the same element order.
            If analysisSetDataGroupNode IsNot Nothing Then _AnalysisSetDataGroup.ReadXml(analysisSetDataGroupNode)
        End Sub

        ''' <summary>
        ''' Writes an &lt;Advanced&gt; element with one child element per item, in the same order
        ''' WriteXml reads them. It writes nothing at all when PermittedTrafficChecker rejects this
        ''' object's schema.
        ''' </summary>
        Public Sub WriteText(ByVal sw As System.IO.StreamWriter) Implements IModelObject.WriteText

            If PermittedTrafficChecker.IsSchemaPermitted(Me, schemaObject) Then

                ' Only the opening and closing tags end with a line break. The fifteen item
                ' elements are written on one line between them.
                sw.WriteLine("<Advanced>")

                Dim xmlTemp As String

                ' Each item's text goes between its tags exactly as returned, with no escaping
                ' here, so it must already be valid element content.
                xmlTemp = _OptimisationType.SaveToXml()
                ' In Visual Basic a Nothing string also compares equal to "", so an item that
                ' returns Nothing gets a self-closing tag as well.
                If xmlTemp = "" Then
                    sw.Write("<OptimisationType/>")
                Else
                    sw.Write("<OptimisationType>" & xmlTemp & "</OptimisationType>")
                End If
                xmlTemp = _HillClimbIncrements.WriteXml()
                If xmlTemp = "" Then
                    sw.Write("<HillClimbIncrements/>")
                Else
                    sw.Write("<HillClimbIncrements>" & xmlTemp & "</HillClimbIncrements>")
                End If
                xmlTemp = _OUTProfileAccuracy.WriteXml()
                If xmlTemp = "" Then
                    sw.Write("<OUTProfileAccuracy/>")
                Else
                    sw.Write("<OUTProfileAccuracy>" & xmlTemp & "</OUTProfileAccuracy>")
                End If
                xmlTemp = _ShotgunNumberOfRuns.SaveToXml()
                If xmlTemp = "" Then
                    sw.Write("<ShotgunNumberOfRuns/>")
                Else
                    sw.Write("<ShotgunNumberOfRuns>" & xmlTemp & "</ShotgunNumberOfRuns>")
                End If
                ' A DoubleField that returns "" writes <SAStartTemperature/>, while one that
                ' returns "12" writes <SAStartTemperature>12</SAStartTemperature>.
                xmlTemp = _SAStartTemperature.ToXmlValue()
                If xmlTemp = "" Then
                    sw.Write("<SAStartTemperature/>")
                Else
                    sw.Write("<SAStartTemperature>" & xmlTemp & "</SAStartTemperature>")
                End If
                xmlTemp = _SACoolingFactor.ToXmlValue()
                If xmlTemp = "" Then
                    sw.Write("<SACoolingFactor/>")
                Else
                    sw.Write("<SACoolingFactor>" & xmlTemp & "</SACoolingFactor>")
                End If
                xmlTemp = _RandomSeed.SaveToXml()
                If xmlTemp = "" Then
                    sw.Write("<RandomSeed/>")
                Else
                    sw.Write("<RandomSeed>" & xmlTemp & "</RandomSeed>")
                End If
                xmlTemp = _UseEnhancedOptimisation.WriteXml()
                If xmlTemp = "" Then
                    sw.Write("<UseEnhancedOptimisation/>")
                Else
                    sw.Write("<UseEnhancedOptimisation>" & xmlTemp & "</UseEnhancedOptimisation>")
                End If
                xmlTemp = _AutoOptimisationOrder.WriteXml()
                If xmlTemp = "" Then
                    sw.Write("<AutoOptimisationOrder/>")
                Else
                    sw.Write("<AutoOptimisationOrder>" & xmlTemp & "</AutoOptimisationOrder>")
                End If
                xmlTemp = _OptimisationOrder.WriteXml()
                If xmlTemp = "" Then
                    sw.Write("<OptimisationOrder/>")
                Else
                    sw.Write("<OptimisationOrder>" & xmlTemp & "</OptimisationOrder>")
                End If
                ' MetaString and SimpleDataItem supply their text through GetXmlText. The other
                ' item types use SaveToXml, WriteXml or ToXmlValue.
                xmlTemp = _MasterController.GetXmlText()
                If xmlTemp = "" Then
                    sw.Write("<MasterController/>")
                Else
                    sw.Write("<MasterController>" & xmlTemp & "</MasterController>")
                End If
                xmlTemp = _OffsetsRelativeToMasterController.WriteXml()
                If xmlTemp = "" Then
                    sw.Write("<OffsetsRelativeToMasterController/>")
                Else
                    sw.Write("<OffsetsRelativeToMasterController>" & xmlTemp & "</OffsetsRelativeToMasterController>")
                End If
                xmlTemp = _MasterControllerOffsetAfterEachRun.SaveToXml()
                If xmlTemp = "" Then
                    sw.Write("<MasterControllerOffsetAfterEachRun/>")
                Else
                    sw.Write("<MasterControllerOffsetAfterEachRun>" & xmlTemp & "</MasterControllerOffsetAfterEachRun>")
                End If
                xmlTemp = _MasterControllerOffsetBeforeRun.SaveToXml()
                If xmlTemp = "" Then
                    sw.Write("<MasterControllerOffsetBeforeRun/>")
                Else
                    sw.Write("<MasterControllerOffsetBeforeRun>" & xmlTemp & "</MasterControllerOffsetBeforeRun>")
                End If
                xmlTemp = _AnalysisSetDataGroup.GetXmlText()
                If xmlTemp = "" Then
                    sw.Write("<AnalysisSetDataGroup/>")
                Else
                    sw.Write("<AnalysisSetDataGroup>" & xmlTemp & "</AnalysisSetDataGroup>")
                End If


                ' Closes the element on its own line, directly after the last item element.
                sw.WriteLine("</Advanced>")

            End If
        End Sub


        ''' <summary>
        ''' Single handler for the change events of all fifteen items, wired by the Handles clause
        ''' while the WithEvents fields are set.
        ''' </summary>
        Private Sub DataHasChanged(ByVal item As IHierarchyNode, ByVal action As IDataChangeArgs) Handles _OptimisationType.DataChangedEvent, _HillClimbIncrements.DataChangedEvent, _OUTProfileAccuracy.DataChangedEvent, _ShotgunNumberOfRuns.DataChangedEvent,
        _SAStartTemperature.DataChangedEvent, _SACoolingFactor.DataChangedEvent, _RandomSeed.DataChangedEvent, _UseEnhancedOptimisation.DataChangedEvent,
        _AutoOptimisationOrder.DataChangedEvent, _OptimisationOrder.DataChangedEvent, _MasterController.DataChangedEvent,
        _OffsetsRelativeToMasterController.DataChangedEvent, _MasterControllerOffsetAfterEachRun.DataChangedEvent, _MasterControllerOffsetBeforeRun.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent

            ' Passes the original item and arguments through unchanged, so a listener on this
            ' object can tell which setting changed.
            RaiseEvent DataChangedEvent(item, action)

        End Sub

    End Class
End Namespace
