' Keeps one side's stop-and-delay results as fourteen field objects owned by this instance, and
' moves them between the in-memory model, XML and a text stream. The named constructor builds each
' field from its element name under the parent's "StopsAndDelays" schema and can apply defaults.
' The cloning constructor builds fields from another instance's schemas, and Merge pairs it with
' AddChild to produce a filled copy under a new parent. WriteXml loads the fields from child
' elements of an XML node, and WriteText writes the same element names back out. Every field's
' change event is relayed through OnItemDataChanged, and Dispose releases the fields and the
' parent link.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Imports System.Xml
Imports System.IO

Namespace TransytResults
''' <summary>
''' Stops-and-delays results for one side of a signal-controlled junction. Each value is its own
''' field object, created with this instance as its owner, and their change events are passed on
''' through DataChangedEvent.
''' </summary>
Public Class SideStopsAndDelays
    Implements System.IDisposable, Core.IModelObject, TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays

#Region "SideStopsAndDelays members"

    ' Containing TRANSYTDataModel.TRANSYTData.SideResults object
    Private mParent As TRANSYTDataModel.TRANSYTData.SideResults
    ''' <summary>
    ''' Holds the SideResults passed to the constructor. Dispose(True) sets it to Nothing, so code
    ''' reading Parent after disposal must expect Nothing. The cloning constructor also leaves it
    ''' Nothing when Merge is given no parent.
    ''' </summary>
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.SideResults
        Get
            Return mParent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same parent through the IHierarchyNode interface, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    ''' <summary>
    ''' Assigned once in a constructor and never cleared, so Schema stays readable after Dispose.
    ''' From the named constructor it is the parent's "StopsAndDelays" child schema; from the
    ''' cloning constructor it is the same object the source holds. WriteText passes it to the
    ''' permitted-traffic check.
    ''' </summary>
    Private ReadOnly mSchema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return mSchema
        End Get
    End Property

    ''' <summary>
    ''' Raised only by OnItemDataChanged, that is, only when one of the fourteen fields raises its
    ''' own change event; nothing else in this class raises it.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#Region "Property: _MeanCruiseTimePerPCU definition code"

    ''' <summary>
    ''' Declared WithEvents so that every assignment, in either constructor or in Dispose, attaches
    ''' or detaches the OnItemDataChanged handler automatically. The public property has no setter,
    ''' so outside code changes values through the field object and cannot replace it.
    ''' </summary>
    Private WithEvents _MeanCruiseTimePerPCU As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanCruiseTimePerPCU As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanCruiseTimePerPCU
        Get
            Return _MeanCruiseTimePerPCU
        End Get
    End Property
#End Region

#Region "Property: _SignalledLoS definition code"

    ''' <summary>
    ''' Unlike the other fields, SignalledLoS is a Framework MetaString. It is read with ReadXml and
    ''' written with GetXmlText rather than LoadFromXml and ToXmlValue, so changing its type means
    ''' changing both WriteXml and WriteText.
    ''' </summary>
    Private WithEvents _SignalledLoS As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SignalledLoS As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.SignalledLoS
        Get
            Return _SignalledLoS
        End Get
    End Property
#End Region
#Region "Property: _MeanDelayPerPCU definition code"

    ''' <summary>
    ''' A VehicleFlowItem rather than a DoubleField, but it follows the same LoadFromXml, ToXmlValue
    ''' and CopyFrom pattern and is included in the defaults.
    ''' </summary>
    Private WithEvents _MeanDelayPerPCU As DataTypes.VehicleFlowItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanDelayPerPCU As DataTypes.VehicleFlowItem Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanDelayPerPCU
        Get
            Return _MeanDelayPerPCU
        End Get
    End Property
#End Region

#Region "Property: _UniformDelay definition code"

    ''' <summary>
    ''' One of the three NestedMeasureNode fields. They are loaded, copied and written like the
    ''' others, but they are the only fields the SetDefaults branch leaves out.
    ''' </summary>
    Private WithEvents _UniformDelay As DataTypes.NestedMeasureNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniformDelay As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformDelay
        Get
            Return _UniformDelay
        End Get
    End Property
#End Region

#Region "Property: _RandomPlusOversatDelay definition code"

    Private WithEvents _RandomPlusOversatDelay As DataTypes.NestedMeasureNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RandomPlusOversatDelay As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomPlusOversatDelay
        Get
            Return _RandomPlusOversatDelay
        End Get
    End Property
#End Region

#Region "Property: _TotalDelay definition code"

    ''' <summary>
    ''' Stored as its own value: nothing in this class derives it from UniformDelay and
    ''' RandomPlusOversatDelay. Each of the three is loaded, copied and written independently, and
    ''' they agree only if the source data does.
    ''' </summary>
    Private WithEvents _TotalDelay As DataTypes.NestedMeasureNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalDelay As DataTypes.NestedMeasureNode Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalDelay
        Get
            Return _TotalDelay
        End Get
    End Property
#End Region

#Region "Property: _UnweightedCostOfDelay definition code"

    ''' <summary>
    ''' The unweighted and weighted costs are separate fields, and no weighting is applied here;
    ''' both arrive through WriteXml or AddChild.
    ''' </summary>
    Private WithEvents _UnweightedCostOfDelay As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfDelay As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfDelay
        Get
            Return _UnweightedCostOfDelay
        End Get
    End Property
#End Region

#Region "Property: _WeightedCostOfDelay definition code"

    Private WithEvents _WeightedCostOfDelay As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfDelay As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfDelay
        Get
            Return _WeightedCostOfDelay
        End Get
    End Property
#End Region

#Region "Property: _MeanStopsPerPCU definition code"

    ''' <summary>
    ''' MeanStopsPerPCU and the three stop counts are DoubleFields that receive defaults, unlike the
    ''' delay components, which are NestedMeasureNodes and do not.
    ''' </summary>
    Private WithEvents _MeanStopsPerPCU As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MeanStopsPerPCU As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.MeanStopsPerPCU
        Get
            Return _MeanStopsPerPCU
        End Get
    End Property
#End Region

#Region "Property: _UniformStops definition code"

    Private WithEvents _UniformStops As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniformStops As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UniformStops
        Get
            Return _UniformStops
        End Get
    End Property
#End Region

#Region "Property: _RandomStops definition code"

    Private WithEvents _RandomStops As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RandomStops As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.RandomStops
        Get
            Return _RandomStops
        End Get
    End Property
#End Region

#Region "Property: _TotalStops definition code"

    ''' <summary>
    ''' Like TotalDelay, TotalStops is not computed from UniformStops and RandomStops here; it holds
    ''' whatever value was loaded or copied.
    ''' </summary>
    Private WithEvents _TotalStops As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalStops As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.TotalStops
        Get
            Return _TotalStops
        End Get
    End Property
#End Region

#Region "Property: _UnweightedCostOfStops definition code"

    Private WithEvents _UnweightedCostOfStops As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UnweightedCostOfStops As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.UnweightedCostOfStops
        Get
            Return _UnweightedCostOfStops
        End Get
    End Property
#End Region

#Region "Property: _WeightedCostOfStops definition code"

    Private WithEvents _WeightedCostOfStops As DataTypes.DoubleField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property WeightedCostOfStops As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsStopsAndDelays.WeightedCostOfStops
        Get
            Return _WeightedCostOfStops
        End Get
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Equivalent to New(parentIn, True), so the requirement that parentIn is not Nothing applies
    ''' here too.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideResults)
        ' Defaults are applied unless the caller asks otherwise.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults False, every field keeps the state its own constructor gives it. Because
    ''' WriteXml leaves a field unchanged when its element is missing, loading into an instance
    ''' built this way keeps that constructor state for any absent element, where True would have
    ''' kept the default instead.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideResults, ByVal SetDefaults As Boolean)

        ' Must be assigned before the schema lookup below, which reads mParent.Schema; swapping
        ' the two lines would dereference Nothing.
        mParent = parentIn

        ' parentIn must not be Nothing, because the schema is looked up as the "StopsAndDelays"
        ' child of the parent's schema.
        mSchema = mParent.Schema.Children("StopsAndDelays")

        ' Assigning the WithEvents fields here hooks OnItemDataChanged to each field as soon as it
        ' is created.
        Me._MeanCruiseTimePerPCU = New DoubleField(Me, "MeanCruiseTimePerPCU")
        Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, "SignalledLoS")

        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, "MeanDelayPerPCU")
        Me._UniformDelay = New NestedMeasureNode(Me, "UniformDelay")
        Me._RandomPlusOversatDelay = New NestedMeasureNode(Me, "RandomPlusOversatDelay")
        Me._TotalDelay = New NestedMeasureNode(Me, "TotalDelay")
        Me._UnweightedCostOfDelay = New DoubleField(Me, "UnweightedCostOfDelay")
        Me._WeightedCostOfDelay = New DoubleField(Me, "WeightedCostOfDelay")
        Me._MeanStopsPerPCU = New DoubleField(Me, "MeanStopsPerPCU")
        Me._UniformStops = New DoubleField(Me, "UniformStops")
        Me._RandomStops = New DoubleField(Me, "RandomStops")
        Me._TotalStops = New DoubleField(Me, "TotalStops")
        Me._UnweightedCostOfStops = New DoubleField(Me, "UnweightedCostOfStops")
        Me._WeightedCostOfStops = New DoubleField(Me, "WeightedCostOfStops")
        ' The three NestedMeasureNode fields (UniformDelay, RandomPlusOversatDelay, TotalDelay)
        ' get no InitializeFieldValue call, so they keep whatever state their own constructors give them.
        If SetDefaults Then

            ' Runs only after all fourteen fields exist and are hooked up. If initialising a value
            ' raises a field's change event, that event already reaches OnItemDataChanged and is
            ' passed on through DataChangedEvent. Eleven fields are initialised here.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanCruiseTimePerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SignalledLoS)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanDelayPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfDelay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanStopsPerPCU)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UniformStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RandomStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TotalStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UnweightedCostOfStops)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._WeightedCostOfStops)

        End If
    End Sub

    ''' <summary>
    ''' Builds empty fields from the source's schemas and copies no values, and no defaults are
    ''' applied. Merge calls AddChild afterwards to copy the values, so use this constructor on its
    ''' own only if empty fields are wanted.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.SideResults, ByVal itemToClone As SideStopsAndDelays)

        ' Only stored and never dereferenced in this constructor, which is why a parent of Nothing
        ' passed through Merge does not fail here.
        mParent = parentIn

        ' The schema comes from the source, not from parentIn, so this constructor never reads
        ' parentIn and accepts Nothing.
        mSchema = itemToClone.Schema

        ' Each field is built from the source field's schema object instead of a name, so the copy
        ' shares schema objects with the source. Both itemToClone and each of its fields must be
        ' non-Nothing, and a disposed source has Nothing fields, so this line throws
        ' NullReferenceException for it.
        Me._MeanCruiseTimePerPCU = New DoubleField(Me, itemToClone._MeanCruiseTimePerPCU.Schema)
        Me._SignalledLoS = New Framework.DataModel.Types.MetaString(Me, itemToClone._SignalledLoS.Schema)
        Me._MeanDelayPerPCU = New VehicleFlowItem(Me, itemToClone._MeanDelayPerPCU.Schema)
        Me._UniformDelay = New NestedMeasureNode(Me, itemToClone._UniformDelay.Schema)
        Me._RandomPlusOversatDelay = New NestedMeasureNode(Me, itemToClone._RandomPlusOversatDelay.Schema)
        Me._TotalDelay = New NestedMeasureNode(Me, itemToClone._TotalDelay.Schema)
        Me._UnweightedCostOfDelay = New DoubleField(Me, itemToClone._UnweightedCostOfDelay.Schema)
        Me._WeightedCostOfDelay = New DoubleField(Me, itemToClone._WeightedCostOfDelay.Schema)
        Me._MeanStopsPerPCU = New DoubleField(Me, itemToClone._MeanStopsPerPCU.Schema)
        Me._UniformStops = New DoubleField(Me, itemToClone._UniformStops.Schema)
        Me._RandomStops = New DoubleField(Me, itemToClone._RandomStops.Schema)
        Me._TotalStops = New DoubleField(Me, itemToClone._TotalStops.Schema)
        Me._UnweightedCostOfStops = New DoubleField(Me, itemToClone._UnweightedCostOfStops.Schema)
        Me._WeightedCostOfStops = New DoubleField(Me, itemToClone._WeightedCostOfStops.Schema)
    End Sub

    ''' <summary>
    ''' Becomes True on the first call to either Dispose overload, including Dispose(False), and
    ''' never returns to False.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return mIsDisposed
        End Get
    End Property
    Private mIsDisposed As Boolean
    ''' <summary>
    ''' Only the first call does any work; later calls just set the flag again. With disposing
    ''' False, no field is touched and only the flag is set.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a second Dispose do nothing but set the flag again; without it, the
        ' second pass would call Dispose on fields already set to Nothing and throw.
        If Not mIsDisposed Then
            If disposing Then

                ' Fields are disposed in declaration order, each just before its reference is
                ' dropped. If one of these Dispose calls throws, the later fields stay assigned,
                ' mParent is kept and mIsDisposed stays False.
                Me._MeanCruiseTimePerPCU.Dispose()
                ' Setting a WithEvents field to Nothing also removes its DataChangedEvent handler.
                ' After disposal the properties return Nothing, and AddChild, WriteXml or
                ' WriteText would throw NullReferenceException.
                Me._MeanCruiseTimePerPCU = Nothing

                Me._SignalledLoS.Dispose()
                Me._SignalledLoS = Nothing

                Me._MeanDelayPerPCU.Dispose()
                Me._MeanDelayPerPCU = Nothing

                Me._UniformDelay.Dispose()
                Me._UniformDelay = Nothing

                Me._RandomPlusOversatDelay.Dispose()
                Me._RandomPlusOversatDelay = Nothing

                Me._TotalDelay.Dispose()
                Me._TotalDelay = Nothing

                Me._UnweightedCostOfDelay.Dispose()
                Me._UnweightedCostOfDelay = Nothing

                Me._WeightedCostOfDelay.Dispose()
                Me._WeightedCostOfDelay = Nothing

                Me._MeanStopsPerPCU.Dispose()
                Me._MeanStopsPerPCU = Nothing

                Me._UniformStops.Dispose()
                Me._UniformStops = Nothing

                Me._RandomStops.Dispose()
                Me._RandomStops = Nothing

                Me._TotalStops.Dispose()
                Me._TotalStops = Nothing

                Me._UnweightedCostOfStops.Dispose()
                Me._UnweightedCostOfStops = Nothing

                Me._WeightedCostOfStops.Dispose()
                Me._WeightedCostOfStops = Nothing
                ' Dropped last, so Parent and IHierarchyNode_Parent both return Nothing
                ' afterwards; mSchema is not cleared.
                mParent = Nothing
            End If

        End If


        ' Outside both Ifs, so the flag is set even when disposing is False or the object was
        ' already disposed.
        mIsDisposed = True
    End Sub
    ''' <summary>
    ''' The only public way to dispose. It always passes True, so the fields and the parent link are
    ''' released.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Call Dispose(True)
        ' Dispose(True) has already released the fields, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Example: Merge(otherSide) casts otherSide to SideResults and builds a copy whose fields
    ''' share this instance's schemas. It copies all fourteen values into that copy with AddChild
    ''' and returns it with Parent set to otherSide. Nothing here adds the copy to otherSide's own
    ''' members.
    ''' </summary>
    Public Function Merge(ByVal parent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' This is an implicit narrowing conversion: a parent of any other type throws
        ' InvalidCastException. A parent of Nothing gives a copy whose Parent is Nothing.
        Dim parent2 As TRANSYTDataModel.TRANSYTData.SideResults = parent
        ' The fields must exist before AddChild copies into them, so construction has to come
        ' first.
        Dim newInstance As New SideStopsAndDelays(parent2, Me)
        newInstance.AddChild(Me)
        Return newInstance
    End Function
    ''' <summary>
    ''' Despite the name, this copies values into the existing fields and adds no child. The fields
    ''' keep their identity, so their WithEvents handlers stay attached. The argument must be a
    ''' SideStopsAndDelays, or the implicit conversion throws.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

        ' A Nothing argument passes this conversion and then fails at the first field access below
        ' with NullReferenceException.
        Dim typedItemToCloneFrom As SideStopsAndDelays = itemToCloneFrom

        ' Fields are copied in declaration order. If a CopyFrom throws, the fields before it
        ' already hold the source's values and the rest keep their old ones.
        Me._MeanCruiseTimePerPCU.CopyFrom(typedItemToCloneFrom._MeanCruiseTimePerPCU)
        Me._SignalledLoS.CopyFrom(typedItemToCloneFrom._SignalledLoS)
        Me._MeanDelayPerPCU.CopyFrom(typedItemToCloneFrom._MeanDelayPerPCU)
        Me._UniformDelay.CopyFrom(typedItemToCloneFrom._UniformDelay)
        Me._RandomPlusOversatDelay.CopyFrom(typedItemToCloneFrom._RandomPlusOversatDelay)
        Me._TotalDelay.CopyFrom(typedItemToCloneFrom._TotalDelay)
        Me._UnweightedCostOfDelay.CopyFrom(typedItemToCloneFrom._UnweightedCostOfDelay)
        Me._WeightedCostOfDelay.CopyFrom(typedItemToCloneFrom._WeightedCostOfDelay)
        Me._MeanStopsPerPCU.CopyFrom(typedItemToCloneFrom._MeanStopsPerPCU)
        Me._UniformStops.CopyFrom(typedItemToCloneFrom._UniformStops)
        Me._RandomStops.CopyFrom(typedItemToCloneFrom._RandomStops)
        Me._TotalStops.CopyFrom(typedItemToCloneFrom._TotalStops)
        Me._UnweightedCostOfStops.CopyFrom(typedItemToCloneFrom._UnweightedCostOfStops)
        Me._WeightedCostOfStops.CopyFrom(typedItemToCloneFrom._WeightedCostOfStops)
    End Sub

    ''' <summary>
    ''' Despite the name, this reads values from the child elements of node into the fields. A
    ''' missing element leaves that field unchanged rather than clearing it. If an element is
    ''' repeated, SelectSingleNode uses only the first match.
    ''' </summary>
    Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        ' node must not be Nothing. A bare name in SelectSingleNode is a relative XPath on the
        ' child axis, so only direct children of node with this exact, case-sensitive name match,
        ' and deeper descendants are ignored.
        Dim meancruisetimeperpcuNode As System.Xml.XmlNode = node.SelectSingleNode("MeanCruiseTimePerPCU")
        If meancruisetimeperpcuNode IsNot Nothing Then
            Me._MeanCruiseTimePerPCU.LoadFromXml(meancruisetimeperpcuNode)
        End If

        ' Read through ReadXml, the MetaString counterpart of LoadFromXml.
        Dim signalledLoSNode As System.Xml.XmlNode = node.SelectSingleNode("SignalledLoS")
        If signalledLoSNode IsNot Nothing Then
            Me._SignalledLoS.ReadXml(signalledLoSNode)
        End If

        Dim meandelayperpcuNode As System.Xml.XmlNode = node.SelectSingleNode("MeanDelayPerPCU")
        If meandelayperpcuNode IsNot Nothing Then
            Me._MeanDelayPerPCU.LoadFromXml(meandelayperpcuNode)
        End If

        ' The NestedMeasureNode is handed its whole element, so parsing anything inside it is left
        ' to that class.
        Dim uniformdelayNode As System.Xml.XmlNode = node.SelectSingleNode("UniformDelay")
        If uniformdelayNode IsNot Nothing Then
            Me._UniformDelay.LoadFromXml(uniformdelayNode)
        End If

        Dim randomplusoversatdelayNode As System.Xml.XmlNode = node.SelectSingleNode("RandomPlusOversatDelay")
        If randomplusoversatdelayNode IsNot Nothing Then
            Me._RandomPlusOversatDelay.LoadFromXml(randomplusoversatdelayNode)
        End If

        Dim totaldelayNode As System.Xml.XmlNode = node.SelectSingleNode("TotalDelay")
        If totaldelayNode IsNot Nothing Then
            Me._TotalDelay.LoadFromXml(totaldelayNode)
        End If

        Dim unweightedcostofdelayNode As System.Xml.XmlNode = node.SelectSingleNode("UnweightedCostOfDelay")
        If unweightedcostofdelayNode IsNot Nothing Then
            Me._UnweightedCostOfDelay.LoadFromXml(unweightedcostofdelayNode)
        End If

        Dim weightedcostofdelayNode As System.Xml.XmlNode = node.SelectSingleNode("WeightedCostOfDelay")
        If weightedcostofdelayNode IsNot Nothing Then
            Me._WeightedCostOfDelay.LoadFromXml(weightedcostofdelayNode)
        End If

        Dim meanstopsperpcuNode As System.Xml.XmlNode = node.SelectSingleNode("MeanStopsPerPCU")
        If meanstopsperpcuNode IsNot Nothing Then
            Me._MeanStopsPerPCU.LoadFromXml(meanstopsperpcuNode)
        End If

        Dim uniformstopsNode As System.Xml.XmlNode = node.SelectSingleNode("UniformStops")
        If uniformstopsNode IsNot Nothing Then
            Me._UniformStops.LoadFromXml(uniformstopsNode)
        End If

        Dim randomstopsNode As System.Xml.XmlNode = node.SelectSingleNode("RandomStops")
        If randomstopsNode IsNot Nothing Then
            Me._RandomStops.LoadFromXml(randomstopsNode)
        End If

        Dim totalstopsNode As System.Xml.XmlNode = node.SelectSingleNode("TotalStops")
        If totalstopsNode IsNot Nothing Then
            Me._TotalStops.LoadFromXml(totalstopsNode)
        End If

        Dim unweightedcostofstopsNode As System.Xml.XmlNode = node.SelectSingleNode("UnweightedCostOfStops")
        If unweightedcostofstopsNode IsNot Nothing Then
            Me._UnweightedCostOfStops.LoadFromXml(unweightedcostofstopsNode)
        End If

        ' Fields whose elements were absent keep their earlier values. Calling WriteXml twice with
        ' different nodes therefore overwrites only the fields the second node contains.
        Dim weightedcostofstopsNode As System.Xml.XmlNode = node.SelectSingleNode("WeightedCostOfStops")
        If weightedcostofstopsNode IsNot Nothing Then
            Me._WeightedCostOfStops.LoadFromXml(weightedcostofstopsNode)
        End If
    End Sub

    ''' <summary>
    ''' Writes the fourteen values in declaration order. Each value's text goes between its tags
    ''' exactly as ToXmlValue or GetXmlText returns it, and this method adds no escaping of its own.
    ''' writer must not be Nothing and is neither flushed nor closed here.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' If the schema is not permitted, nothing at all is written, not even the enclosing
        ' element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then

            ' The element names written here match the names WriteXml looks up, so the output can
            ' be read back. Only the enclosing tags end a line, so all the field elements go on
            ' one line.
            writer.WriteLine("<StopsAndDelays>")

            ' VB compares a Nothing string as equal to "", so a Nothing value also gives the
            ' self-closing form. For example, text "12.5" is written as
            ' <MeanCruiseTimePerPCU>12.5</MeanCruiseTimePerPCU>.
            Dim str As String = Me._MeanCruiseTimePerPCU.ToXmlValue()
            ' An empty value is written as a self-closing element, so the element is still present
            ' when read back.
            If str = "" Then
                writer.Write("<MeanCruiseTimePerPCU/>")
            Else
                writer.Write("<MeanCruiseTimePerPCU>" & str & "</MeanCruiseTimePerPCU>")
            End If

            ' SignalledLoS supplies its text through GetXmlText, matching the ReadXml call in
            ' WriteXml.
            str = Me._SignalledLoS.GetXmlText()
            If str = "" Then
                writer.Write("<SignalledLoS/>")
            Else
                writer.Write("<SignalledLoS>" & str & "</SignalledLoS>")
            End If

            str = Me._MeanDelayPerPCU.ToXmlValue()
            If str = "" Then
                writer.Write("<MeanDelayPerPCU/>")
            Else
                writer.Write("<MeanDelayPerPCU>" & str & "</MeanDelayPerPCU>")
            End If

            ' The nested node's ToXmlValue text goes inside a single UniformDelay element, and
            ' WriteXml hands that whole element back to LoadFromXml.
            str = Me._UniformDelay.ToXmlValue()
            If str = "" Then
                writer.Write("<UniformDelay/>")
            Else
                writer.Write("<UniformDelay>" & str & "</UniformDelay>")
            End If

            str = Me._RandomPlusOversatDelay.ToXmlValue()
            If str = "" Then
                writer.Write("<RandomPlusOversatDelay/>")
            Else
                writer.Write("<RandomPlusOversatDelay>" & str & "</RandomPlusOversatDelay>")
            End If

            str = Me._TotalDelay.ToXmlValue()
            If str = "" Then
                writer.Write("<TotalDelay/>")
            Else
                writer.Write("<TotalDelay>" & str & "</TotalDelay>")
            End If

            str = Me._UnweightedCostOfDelay.ToXmlValue()
            If str = "" Then
                writer.Write("<UnweightedCostOfDelay/>")
            Else
                writer.Write("<UnweightedCostOfDelay>" & str & "</UnweightedCostOfDelay>")
            End If

            str = Me._WeightedCostOfDelay.ToXmlValue()
            If str = "" Then
                writer.Write("<WeightedCostOfDelay/>")
            Else
                writer.Write("<WeightedCostOfDelay>" & str & "</WeightedCostOfDelay>")
            End If

            str = Me._MeanStopsPerPCU.ToXmlValue()
            If str = "" Then
                writer.Write("<MeanStopsPerPCU/>")
            Else
                writer.Write("<MeanStopsPerPCU>" & str & "</MeanStopsPerPCU>")
            End If

            str = Me._UniformStops.ToXmlValue()
            If str = "" Then
                writer.Write("<UniformStops/>")
            Else
                writer.Write("<UniformStops>" & str & "</UniformStops>")
            End If

            str = Me._RandomStops.ToXmlValue()
            If str = "" Then
                writer.Write("<RandomStops/>")
            Else
                writer.Write("<RandomStops>" & str & "</RandomStops>")
            End If

            str = Me._TotalStops.ToXmlValue()
            If str = "" Then
                writer.Write("<TotalStops/>")
            Else
                writer.Write("<TotalStops>" & str & "</TotalStops>")
            End If

            str = Me._UnweightedCostOfStops.ToXmlValue()
            If str = "" Then
                writer.Write("<UnweightedCostOfStops/>")
            Else
                writer.Write("<UnweightedCostOfStops>" & str & "</UnweightedCostOfStops>")
            End If

            str = Me._WeightedCostOfStops.ToXmlValue()
            If str = "" Then
                writer.Write("<WeightedCostOfStops/>")
            Else
                writer.Write("<WeightedCostOfStops>" & str & "</WeightedCostOfStops>")
            End If

            ' Because the field elements were written without line ends, this closing tag shares
            ' the second line with them. The output is two lines: the opening tag, then every
            ' field element followed by the closing tag.
            writer.WriteLine("</StopsAndDelays>")
        End If
    End Sub

    ''' <summary>
    ''' The Handles list must name every field. A field added to the class but not listed here would
    ''' change without DataChangedEvent being raised. Once Dispose has set the fields to Nothing,
    ''' none of them can reach this handler.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _MeanCruiseTimePerPCU.DataChangedEvent, _SignalledLoS.DataChangedEvent, _MeanDelayPerPCU.DataChangedEvent, _UniformDelay.DataChangedEvent, _RandomPlusOversatDelay.DataChangedEvent, _TotalDelay.DataChangedEvent, _UnweightedCostOfDelay.DataChangedEvent, _WeightedCostOfDelay.DataChangedEvent, _MeanStopsPerPCU.DataChangedEvent, _UniformStops.DataChangedEvent, _RandomStops.DataChangedEvent, _TotalStops.DataChangedEvent, _UnweightedCostOfStops.DataChangedEvent, _WeightedCostOfStops.DataChangedEvent
        ' The original sender is passed on, not Me, so listeners can tell which field changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

End Class
End Namespace
