' Holds one crossroad junction record: twenty-six scalar values and five child collections, all
' owned by one CrossRoadCopier parent. New records come from the constructors, optionally seeded
' with defaults; copies come from Merge, which builds an empty shell with the clone constructor
' and then fills it with AddChild. WriteXml loads values from an XML node into the existing fields
' and rebuilds every collection. WriteText writes them back out as a CrossRoad element, but only
' when PermittedTrafficChecker allows this schema. Change events from every field and collection
' are forwarded unchanged through a single DataChangedEvent, and Dispose releases the whole
' subtree.
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities


Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Each scalar field, each collection and the XML element used to read or write it share one name,
''' such as EntryAB or MajorRoadA. Adding a member therefore means touching the field list, both
''' constructors, Dispose, AddChild, WriteXml, WriteText and the Handles list together.
''' </summary>
Public Class CrossRoad
    Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified

    ''' <summary>
    ''' This field is not ReadOnly because Dispose sets it to Nothing. Both constructors also take
    ''' the parent from their argument rather than from any cloned item.
    ''' </summary>
    Private _Parent As CrossRoadCopier
    ''' <summary>
    ''' The schema is fixed at construction. It is looked up under the parent's schema in the normal
    ''' constructors, and reused from the source record in the clone constructor.
    ''' </summary>
    Private ReadOnly _schema As SchemaElement

#Region " Properties "

    Public ReadOnly Property Parent As CrossRoadCopier
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' This returns the same CrossRoadCopier as Parent, typed as IModelObject, for callers that
    ''' walk the hierarchy through IHierarchyNode. Being Private, it is reachable only through that
    ''' interface.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return _schema
        End Get
    End Property

    ''' <summary>
    ''' Nothing in this class reads or sets this flag. It starts as False and is left for the owning
    ''' collection code to maintain.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection

#Region " DirectChildren "

    ''' <summary>
    ''' Every field is declared WithEvents so that OnChildDataChanged can list it in its Handles
    ''' clause. Assigning a new object to one of these fields moves the handler to that object, and
    ''' assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents _ID As MetaUniqueID
    Private WithEvents _Name As MetaString
    Private WithEvents _Description As MetaString
    Private WithEvents _AutoAssignPriority As BoolDataItem
    ''' <summary>
    ''' TrafficStreamTypeSetting and ArmADirectionSetting are read with LoadFromXml and written with
    ''' SaveToXml. The MetaString, MetaUniqueID and BoolDataItem fields use ReadXml with GetXmlText
    ''' or WriteXml instead.
    ''' </summary>
    Private WithEvents _Type As TrafficStreamTypeSetting
    ''' <summary>
    ''' The same ArmADirectionSetting type is used for all four arms, A through D. Only the field
    ''' and element names tell them apart.
    ''' </summary>
    Private WithEvents _TrafficRestrictionsArmA As ArmADirectionSetting
    Private WithEvents _EntryAB As MetaString
    Private WithEvents _EntryAC As MetaString
    Private WithEvents _EntryAD As MetaString
    Private WithEvents _ExitA As MetaString
    Private WithEvents _TrafficRestrictionsArmB As ArmADirectionSetting
    Private WithEvents _EntryBA As MetaString
    Private WithEvents _EntryBC As MetaString
    Private WithEvents _EntryBD As MetaString
    Private WithEvents _ExitB As MetaString
    Private WithEvents _TrafficRestrictionsArmC As ArmADirectionSetting
    Private WithEvents _EntryCA As MetaString
    Private WithEvents _EntryCB As MetaString
    Private WithEvents _EntryCD As MetaString
    Private WithEvents _ExitC As MetaString
    Private WithEvents _TrafficRestrictionsArmD As ArmADirectionSetting
    Private WithEvents _EntryDA As MetaString
    Private WithEvents _EntryDB As MetaString
    Private WithEvents _EntryDC As MetaString
    Private WithEvents _ExitD As MetaString
    Private WithEvents _CalculateSlopeIntercept As BoolDataItem
    ''' <summary>
    ''' These five collections are typed as CollectionNode so that their DataChangedEvent can be
    ''' handled. The public properties expose them only as ISchemaList.
    ''' </summary>
    Private WithEvents _MajorRoadAs As CollectionNode(Of MajorRoadA)
    Private WithEvents _MajorRoadCs As CollectionNode(Of MajorRoadC)
    Private WithEvents _MinorRoadBs As CollectionNode(Of MinorRoadB)
    Private WithEvents _MinorRoadDs As CollectionNode(Of MinorRoadD)
    Private WithEvents _SlopeAndIntercepts As CollectionNode(Of CrossRoadSlopeAndIntercept)

    ''' <summary>
    ''' UniqueID is Private and is reachable only through IUniquelyIdentified. It returns the same
    ''' MetaUniqueID that is read and written under the ID element.
    ''' </summary>
    <CollectionItem(True, False)>
    Private ReadOnly Property UniqueID As MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return _ID
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Name As MetaString Implements INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Description As MetaString
        Get
            Return _Description
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AutoAssignPriority As BoolDataItem
        Get
            Return _AutoAssignPriority
        End Get
    End Property

    ''' <summary>
    ''' The brackets are needed because Type is a Visual Basic keyword. The backing field and the
    ''' XML element are both named Type.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property [Type] As TrafficStreamTypeSetting
        Get
            Return _Type
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmA As ArmADirectionSetting
        Get
            Return _TrafficRestrictionsArmA
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryAB As MetaString
        Get
            Return _EntryAB
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryAC As MetaString
        Get
            Return _EntryAC
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryAD As MetaString
        Get
            Return _EntryAD
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ExitA As MetaString
        Get
            Return _ExitA
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmB As ArmADirectionSetting
        Get
            Return _TrafficRestrictionsArmB
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryBA As MetaString
        Get
            Return _EntryBA
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryBC As MetaString
        Get
            Return _EntryBC
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryBD As MetaString
        Get
            Return _EntryBD
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ExitB As MetaString
        Get
            Return _ExitB
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmC As ArmADirectionSetting
        Get
            Return _TrafficRestrictionsArmC
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryCA As MetaString
        Get
            Return _EntryCA
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryCB As MetaString
        Get
            Return _EntryCB
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryCD As MetaString
        Get
            Return _EntryCD
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ExitC As MetaString
        Get
            Return _ExitC
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficRestrictionsArmD As ArmADirectionSetting
        Get
            Return _TrafficRestrictionsArmD
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryDA As MetaString
        Get
            Return _EntryDA
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryDB As MetaString
        Get
            Return _EntryDB
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EntryDC As MetaString
        Get
            Return _EntryDC
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ExitD As MetaString
        Get
            Return _ExitD
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CalculateSlopeIntercept As BoolDataItem
        Get
            Return _CalculateSlopeIntercept
        End Get
    End Property

    ''' <summary>
    ''' The collection properties carry CollectionItem(True, True), while the scalar properties
    ''' above use CollectionItem(True, False). Each property returns the live list, so callers that
    ''' add or remove items change this record directly.
    ''' </summary>
    <CollectionItem(True, True)>
    Public ReadOnly Property MajorRoadAs As ISchemaList(Of MajorRoadA)
        Get
            Return _MajorRoadAs
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property MajorRoadCs As ISchemaList(Of MajorRoadC)
        Get
            Return _MajorRoadCs
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property MinorRoadBs As ISchemaList(Of MinorRoadB)
        Get
            Return _MinorRoadBs
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property MinorRoadDs As ISchemaList(Of MinorRoadD)
        Get
            Return _MinorRoadDs
        End Get
    End Property

    <CollectionItem(True, True)>
    Public ReadOnly Property SlopeAndIntercepts As ISchemaList(Of CrossRoadSlopeAndIntercept)
        Get
            Return _SlopeAndIntercepts
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' This constructor is the same as calling the two-argument constructor with SetDefaults True.
    ''' A new crossroad built this way starts with one default child in each collection and with its
    ''' scalar fields initialised.
    ''' </summary>
    Public Sub New(ByVal parentIn As CrossRoadCopier)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once to find the CrossRoad child
    ''' schema. With SetDefaults False, the fields are created but left uninitialised and every
    ''' collection is empty, which is the state WriteXml expects before it loads data.
    ''' </summary>
    Public Sub New(ByVal parentIn As CrossRoadCopier, ByVal SetDefaults As Boolean)
        MyBase.New()

        _Parent = parentIn
        ' The record's schema is always taken from the parent's schema child named CrossRoad. Each
        ' field is then built with Me as owner and its own name, and presumably resolves its own
        ' schema from there.
        _schema = _Parent.Schema.Children("CrossRoad")
        _ID = New MetaUniqueID(Me, "ID")
        _Name = New MetaString(Me, "Name")
        _Description = New MetaString(Me, "Description")
        _AutoAssignPriority = New BoolDataItem(Me, "AutoAssignPriority")
        _Type = New TrafficStreamTypeSetting(Me, "Type")
        _TrafficRestrictionsArmA = New ArmADirectionSetting(Me, "TrafficRestrictionsArmA")
        _EntryAB = New MetaString(Me, "EntryAB")
        _EntryAC = New MetaString(Me, "EntryAC")
        _EntryAD = New MetaString(Me, "EntryAD")
        _ExitA = New MetaString(Me, "ExitA")
        _TrafficRestrictionsArmB = New ArmADirectionSetting(Me, "TrafficRestrictionsArmB")
        _EntryBA = New MetaString(Me, "EntryBA")
        _EntryBC = New MetaString(Me, "EntryBC")
        _EntryBD = New MetaString(Me, "EntryBD")
        _ExitB = New MetaString(Me, "ExitB")
        _TrafficRestrictionsArmC = New ArmADirectionSetting(Me, "TrafficRestrictionsArmC")
        _EntryCA = New MetaString(Me, "EntryCA")
        _EntryCB = New MetaString(Me, "EntryCB")
        _EntryCD = New MetaString(Me, "EntryCD")
        _ExitC = New MetaString(Me, "ExitC")
        _TrafficRestrictionsArmD = New ArmADirectionSetting(Me, "TrafficRestrictionsArmD")
        _EntryDA = New MetaString(Me, "EntryDA")
        _EntryDB = New MetaString(Me, "EntryDB")
        _EntryDC = New MetaString(Me, "EntryDC")
        _ExitD = New MetaString(Me, "ExitD")
        _CalculateSlopeIntercept = New BoolDataItem(Me, "CalculateSlopeIntercept")
        ' Collections are named by the singular element name, such as MajorRoadA rather than
        ' MajorRoadAs. WriteXml uses the same names when it selects child nodes.
        _MajorRoadAs = New CollectionNode(Of MajorRoadA)(Me, "MajorRoadA")
        _MajorRoadCs = New CollectionNode(Of MajorRoadC)(Me, "MajorRoadC")
        _MinorRoadBs = New CollectionNode(Of MinorRoadB)(Me, "MinorRoadB")
        _MinorRoadDs = New CollectionNode(Of MinorRoadD)(Me, "MinorRoadD")
        _SlopeAndIntercepts = New CollectionNode(Of CrossRoadSlopeAndIntercept)(Me, "SlopeAndIntercept")


        ' Seeding happens in two steps. First each collection gets exactly one new child, built
        ' with the same SetDefaults value so that the child seeds its own defaults too. Then
        ' InitializeFieldValue is applied to all twenty-six scalar fields.
        If SetDefaults Then
            ' Me is passed as the owner, so each child resolves its schema and parent from this
            ' crossroad. This is why the collections must already exist before this line runs.
            _MajorRoadAs.Add(New MajorRoadA(Me, SetDefaults))
            _MajorRoadCs.Add(New MajorRoadC(Me, SetDefaults))
            _MinorRoadBs.Add(New MinorRoadB(Me, SetDefaults))
            _MinorRoadDs.Add(New MinorRoadD(Me, SetDefaults))
            _SlopeAndIntercepts.Add(New CrossRoadSlopeAndIntercept(Me, SetDefaults))

            ' Every scalar field is passed to InitializeFieldValue in declaration order. The
            ' collections are not passed here, because they were seeded by adding one child each.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoAssignPriority)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Type)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmA)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryAB)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryAC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryAD)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitA)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmB)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryBA)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryBC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryBD)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitB)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryCA)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryCB)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryCD)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficRestrictionsArmD)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryDA)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryDB)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EntryDC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExitD)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculateSlopeIntercept)
        End If

        End Sub

    ''' <summary>
    ''' This constructor builds an empty shell that shares the source record's schema objects but
    ''' copies no values, and it leaves all five collections empty. Merge calls it and then calls
    ''' AddChild to fill the shell; used on its own, it yields a record without data.
    ''' </summary>
    Public Sub New(ByVal parentIn As CrossRoadCopier, ByVal itemToClone As CrossRoad)
        MyBase.New()

        _Parent = parentIn
        ' Schemas are reused from itemToClone rather than looked up through parentIn. This lets
        ' the copy keep the source's schema even when the new parent differs.
        _schema = itemToClone.Schema
        _ID = New MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New MetaString(Me, itemToClone._Name.Schema)
        _Description = New MetaString(Me, itemToClone._Description.Schema)
        _AutoAssignPriority = New BoolDataItem(Me, itemToClone._AutoAssignPriority.Schema)
        _Type = New TrafficStreamTypeSetting(Me, itemToClone._Type.Schema)
        _TrafficRestrictionsArmA = New ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmA.Schema)
        _EntryAB = New MetaString(Me, itemToClone._EntryAB.Schema)
        _EntryAC = New MetaString(Me, itemToClone._EntryAC.Schema)
        _EntryAD = New MetaString(Me, itemToClone._EntryAD.Schema)
        _ExitA = New MetaString(Me, itemToClone._ExitA.Schema)
        _TrafficRestrictionsArmB = New ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmB.Schema)
        _EntryBA = New MetaString(Me, itemToClone._EntryBA.Schema)
        _EntryBC = New MetaString(Me, itemToClone._EntryBC.Schema)
        _EntryBD = New MetaString(Me, itemToClone._EntryBD.Schema)
        _ExitB = New MetaString(Me, itemToClone._ExitB.Schema)
        _TrafficRestrictionsArmC = New ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmC.Schema)
        _EntryCA = New MetaString(Me, itemToClone._EntryCA.Schema)
        _EntryCB = New MetaString(Me, itemToClone._EntryCB.Schema)
        _EntryCD = New MetaString(Me, itemToClone._EntryCD.Schema)
        _ExitC = New MetaString(Me, itemToClone._ExitC.Schema)
        _TrafficRestrictionsArmD = New ArmADirectionSetting(Me, itemToClone._TrafficRestrictionsArmD.Schema)
        _EntryDA = New MetaString(Me, itemToClone._EntryDA.Schema)
        _EntryDB = New MetaString(Me, itemToClone._EntryDB.Schema)
        _EntryDC = New MetaString(Me, itemToClone._EntryDC.Schema)
        _ExitD = New MetaString(Me, itemToClone._ExitD.Schema)
        _CalculateSlopeIntercept = New BoolDataItem(Me, itemToClone._CalculateSlopeIntercept.Schema)
        ' The collection nodes are created empty under the source's collection schemas. AddChild
        ' fills them later with merged copies of the source's children.
        _MajorRoadAs = New CollectionNode(Of MajorRoadA)(Me, itemToClone._MajorRoadAs.Schema)
        _MajorRoadCs = New CollectionNode(Of MajorRoadC)(Me, itemToClone._MajorRoadCs.Schema)
        _MinorRoadBs = New CollectionNode(Of MinorRoadB)(Me, itemToClone._MinorRoadBs.Schema)
        _MinorRoadDs = New CollectionNode(Of MinorRoadD)(Me, itemToClone._MinorRoadDs.Schema)
        _SlopeAndIntercepts = New CollectionNode(Of CrossRoadSlopeAndIntercept)(Me, itemToClone._SlopeAndIntercepts.Schema)

    End Sub

    ''' <summary>
    ''' This flag is set at the end of every Dispose(Boolean) call, including calls made with
    ''' disposing False.
    ''' </summary>
    Private _isDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    'IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The guard makes a repeat Dispose call harmless. The second call skips all the releasing
        ' work and only sets the flag again.
        If Not _isDisposed Then
            If disposing Then
                ' Each field is disposed and then set to Nothing. Because the fields are
                ' WithEvents, setting them to Nothing also unhooks OnChildDataChanged. After
                ' disposal every property of this record returns Nothing.
                _ID.Dispose()
                _ID = Nothing

                _Name.Dispose()
                _Name = Nothing

                _Description.Dispose()
                _Description = Nothing

                _AutoAssignPriority.Dispose()
                _AutoAssignPriority = Nothing

                _Type.Dispose()
                _Type = Nothing

                _TrafficRestrictionsArmA.Dispose()
                _TrafficRestrictionsArmA = Nothing

                _EntryAB.Dispose()
                _EntryAB = Nothing

                _EntryAC.Dispose()
                _EntryAC = Nothing

                _EntryAD.Dispose()
                _EntryAD = Nothing

                _ExitA.Dispose()
                _ExitA = Nothing

                _TrafficRestrictionsArmB.Dispose()
                _TrafficRestrictionsArmB = Nothing

                _EntryBA.Dispose()
                _EntryBA = Nothing

                _EntryBC.Dispose()
                _EntryBC = Nothing

                _EntryBD.Dispose()
                _EntryBD = Nothing

                _ExitB.Dispose()
                _ExitB = Nothing

                _TrafficRestrictionsArmC.Dispose()
                _TrafficRestrictionsArmC = Nothing

                _EntryCA.Dispose()
                _EntryCA = Nothing

                _EntryCB.Dispose()
                _EntryCB = Nothing

                _EntryCD.Dispose()
                _EntryCD = Nothing

                _ExitC.Dispose()
                _ExitC = Nothing

                _TrafficRestrictionsArmD.Dispose()
                _TrafficRestrictionsArmD = Nothing

                _EntryDA.Dispose()
                _EntryDA = Nothing

                _EntryDB.Dispose()
                _EntryDB = Nothing

                _EntryDC.Dispose()
                _EntryDC = Nothing

                _ExitD.Dispose()
                _ExitD = Nothing

                _CalculateSlopeIntercept.Dispose()
                _CalculateSlopeIntercept = Nothing

                ' Each child in a collection is disposed first, and then the list is cleared and
                ' dropped. For example, a record holding two MajorRoadA children disposes both of
                ' them before _MajorRoadAs is cleared.
                For Each item As MajorRoadA In _MajorRoadAs
                    item.Dispose()
                Next

                _MajorRoadAs.Clear()
                _MajorRoadAs = Nothing

                For Each item As MajorRoadC In _MajorRoadCs
                    item.Dispose()
                Next

                _MajorRoadCs.Clear()
                _MajorRoadCs = Nothing

                For Each item As MinorRoadB In _MinorRoadBs
                    item.Dispose()
                Next

                _MinorRoadBs.Clear()
                _MinorRoadBs = Nothing

                For Each item As MinorRoadD In _MinorRoadDs
                    item.Dispose()
                Next

                _MinorRoadDs.Clear()
                _MinorRoadDs = Nothing

                For Each item As CrossRoadSlopeAndIntercept In _SlopeAndIntercepts
                    item.Dispose()
                Next

                _SlopeAndIntercepts.Clear()
                _SlopeAndIntercepts = Nothing

                ' Clearing the parent reference means Parent and the IHierarchyNode.Parent view
                ' both return Nothing after disposal.
                _Parent = Nothing
            End If
        End If
        ' The flag is set outside the disposing branch. A call with disposing False therefore
        ' marks the record disposed without releasing any children.
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' This tells the garbage collector that no finalizer call is needed for this object, since
        ' cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Merge produces a deep copy of this record under parentItem and leaves this record unchanged.
    ''' parentItem must be a CrossRoadCopier, or the CType below throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentItem As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentNetwork As CrossRoadCopier = CType(parentItem, CrossRoadCopier)
        Dim newItem As CrossRoad = New CrossRoad(parentNetwork, Me)
        ' AddChild is what actually copies the values, since the clone constructor copies only
        ' schemas. For example, if this record has two MajorRoadA children, the result gets two
        ' new MajorRoadA objects, each made by MajorRoadA.Merge and parented to newItem.
        newItem.AddChild(Me)
        Return newItem
    End Function

    ''' <summary>
    ''' Despite its name, this method overwrites this record with the contents of source rather than
    ''' adding a child. source must be a CrossRoad: another type throws InvalidCastException, and
    ''' Nothing fails on the first field access.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim source2 As CrossRoad = CType(source, CrossRoad)

        ' Each scalar field pulls its value from the matching field of source through CopyFrom.
        ' This relies on both records holding all twenty-six fields, so neither may be disposed.
        _ID.CopyFrom(source2._ID)
        _Name.CopyFrom(source2._Name)
        _Description.CopyFrom(source2._Description)
        _AutoAssignPriority.CopyFrom(source2._AutoAssignPriority)
        _Type.CopyFrom(source2._Type)
        _TrafficRestrictionsArmA.CopyFrom(source2._TrafficRestrictionsArmA)
        _EntryAB.CopyFrom(source2._EntryAB)
        _EntryAC.CopyFrom(source2._EntryAC)
        _EntryAD.CopyFrom(source2._EntryAD)
        _ExitA.CopyFrom(source2._ExitA)
        _TrafficRestrictionsArmB.CopyFrom(source2._TrafficRestrictionsArmB)
        _EntryBA.CopyFrom(source2._EntryBA)
        _EntryBC.CopyFrom(source2._EntryBC)
        _EntryBD.CopyFrom(source2._EntryBD)
        _ExitB.CopyFrom(source2._ExitB)
        _TrafficRestrictionsArmC.CopyFrom(source2._TrafficRestrictionsArmC)
        _EntryCA.CopyFrom(source2._EntryCA)
        _EntryCB.CopyFrom(source2._EntryCB)
        _EntryCD.CopyFrom(source2._EntryCD)
        _ExitC.CopyFrom(source2._ExitC)
        _TrafficRestrictionsArmD.CopyFrom(source2._TrafficRestrictionsArmD)
        _EntryDA.CopyFrom(source2._EntryDA)
        _EntryDB.CopyFrom(source2._EntryDB)
        _EntryDC.CopyFrom(source2._EntryDC)
        _ExitD.CopyFrom(source2._ExitD)
        _CalculateSlopeIntercept.CopyFrom(source2._CalculateSlopeIntercept)
        ' Each collection is emptied and then refilled. Existing children are replaced rather than
        ' merged by position, so a target with three MajorRoadA children and a source with one
        ' ends up holding one.
        _MajorRoadAs.Clear()
        For Each i As MajorRoadA In source2._MajorRoadAs
            ' Calling Merge with Me as the parent gives each copied child this record as its owner
            ' rather than source2. Clearing the list first means that merging a record into itself
            ' would lose its children.
            _MajorRoadAs.Add(CType(i.Merge(Me), MajorRoadA))
        Next
        _MajorRoadCs.Clear()
        For Each i As MajorRoadC In source2._MajorRoadCs
            _MajorRoadCs.Add(CType(i.Merge(Me), MajorRoadC))
        Next
        _MinorRoadBs.Clear()
        For Each i As MinorRoadB In source2._MinorRoadBs
            _MinorRoadBs.Add(CType(i.Merge(Me), MinorRoadB))
        Next
        _MinorRoadDs.Clear()
        For Each i As MinorRoadD In source2._MinorRoadDs
            _MinorRoadDs.Add(CType(i.Merge(Me), MinorRoadD))
        Next
        _SlopeAndIntercepts.Clear()
        For Each i As CrossRoadSlopeAndIntercept In source2._SlopeAndIntercepts
            _SlopeAndIntercepts.Add(CType(i.Merge(Me), CrossRoadSlopeAndIntercept))
        Next
    End Sub

    ''' <summary>
    ''' Despite its name, this method reads from the XML node into this record. Scalars whose
    ''' element is missing keep their current values, while every collection is always rebuilt from
    ''' the node.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As XmlNode) Implements IModelObject.WriteXml
        Dim childNode As XmlNode

        ' SelectSingleNode with a bare name matches the first direct child element of that name.
        ' If the element is absent the result is Nothing, and the field is left untouched; if the
        ' element is repeated, only the first one is read.
        childNode = sourceNode.SelectSingleNode("ID")
        If childNode IsNot Nothing Then
            _ID.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("Name")
        If childNode IsNot Nothing Then
            _Name.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("Description")
        If childNode IsNot Nothing Then
            _Description.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("AutoAssignPriority")
        If childNode IsNot Nothing Then
            _AutoAssignPriority.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("Type")
        If childNode IsNot Nothing Then
            ' The two setting types read through LoadFromXml, unlike the ReadXml used for the
            ' plain string, identifier and boolean fields.
            _Type.LoadFromXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("TrafficRestrictionsArmA")
        If childNode IsNot Nothing Then
            _TrafficRestrictionsArmA.LoadFromXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryAB")
        If childNode IsNot Nothing Then
            _EntryAB.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryAC")
        If childNode IsNot Nothing Then
            _EntryAC.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryAD")
        If childNode IsNot Nothing Then
            _EntryAD.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("ExitA")
        If childNode IsNot Nothing Then
            _ExitA.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("TrafficRestrictionsArmB")
        If childNode IsNot Nothing Then
            _TrafficRestrictionsArmB.LoadFromXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryBA")
        If childNode IsNot Nothing Then
            _EntryBA.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryBC")
        If childNode IsNot Nothing Then
            _EntryBC.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryBD")
        If childNode IsNot Nothing Then
            _EntryBD.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("ExitB")
        If childNode IsNot Nothing Then
            _ExitB.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("TrafficRestrictionsArmC")
        If childNode IsNot Nothing Then
            _TrafficRestrictionsArmC.LoadFromXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryCA")
        If childNode IsNot Nothing Then
            _EntryCA.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryCB")
        If childNode IsNot Nothing Then
            _EntryCB.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryCD")
        If childNode IsNot Nothing Then
            _EntryCD.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("ExitC")
        If childNode IsNot Nothing Then
            _ExitC.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("TrafficRestrictionsArmD")
        If childNode IsNot Nothing Then
            _TrafficRestrictionsArmD.LoadFromXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryDA")
        If childNode IsNot Nothing Then
            _EntryDA.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryDB")
        If childNode IsNot Nothing Then
            _EntryDB.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("EntryDC")
        If childNode IsNot Nothing Then
            _EntryDC.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("ExitD")
        If childNode IsNot Nothing Then
            _ExitD.ReadXml(childNode)
        End If

        childNode = sourceNode.SelectSingleNode("CalculateSlopeIntercept")
        If childNode IsNot Nothing Then
            _CalculateSlopeIntercept.ReadXml(childNode)
        End If

        ' The collection is cleared even when the node has no MajorRoadA elements, so a node
        ' without any leaves the list empty. Matching elements are added in document order; for
        ' example, three MajorRoadA elements give three items.
        _MajorRoadAs.Clear()
        For Each childNode2 As XmlNode In sourceNode.SelectNodes("MajorRoadA")
            ' Children are built with SetDefaults False, so their values come only from their own
            ' XML. Loading a child therefore does not add the default sub-items that a seeded
            ' child would get.
            Dim newItem As New MajorRoadA(Me, False)
            newItem.WriteXml(childNode2)
            _MajorRoadAs.Add(newItem)
        Next

        _MajorRoadCs.Clear()
        For Each childNode2 As XmlNode In sourceNode.SelectNodes("MajorRoadC")
            Dim newItem As New MajorRoadC(Me, False)
            newItem.WriteXml(childNode2)
            _MajorRoadCs.Add(newItem)
        Next

        _MinorRoadBs.Clear()
        For Each childNode2 As XmlNode In sourceNode.SelectNodes("MinorRoadB")
            Dim newItem As New MinorRoadB(Me, False)
            newItem.WriteXml(childNode2)
            _MinorRoadBs.Add(newItem)
        Next

        _MinorRoadDs.Clear()
        For Each childNode2 As XmlNode In sourceNode.SelectNodes("MinorRoadD")
            Dim newItem As New MinorRoadD(Me, False)
            newItem.WriteXml(childNode2)
            _MinorRoadDs.Add(newItem)
        Next

        _SlopeAndIntercepts.Clear()
        ' Slope-and-intercept rows follow the same rebuild pattern as the road collections, using
        ' the element name SlopeAndIntercept that the collection was constructed with.
        For Each xmlAttCol As XmlNode In sourceNode.SelectNodes("SlopeAndIntercept")
            Dim newAttCol As CrossRoadSlopeAndIntercept = New CrossRoadSlopeAndIntercept(Me, False)
            newAttCol.WriteXml(xmlAttCol)
            _SlopeAndIntercepts.Add(newAttCol)
        Next
    End Sub

    ''' <summary>
    ''' This method writes the record as a CrossRoad element containing its scalar elements followed
    ''' by each child's own output. When PermittedTrafficChecker rejects this schema, nothing at all
    ''' is written, including the children.
    ''' </summary>
    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            ' The opening and closing tags use WriteLine. The scalar elements use Write, so all of
            ' them end up on a single line between the two tags.
            writer.WriteLine("<CrossRoad>")

            Dim s As String

            s = _ID.GetXmlText()
            ' An empty value becomes a self-closing tag. For example, an empty Name writes
            ' <Name/>, while a Name of North writes <Name>North</Name>. The value is concatenated
            ' as returned by GetXmlText, with no further escaping here.
            If s = "" Then
                writer.Write("<ID/>")
            Else
                writer.Write("<ID>" & s & "</ID>")
            End If

            s = _Name.GetXmlText()
            If s = "" Then
                writer.Write("<Name/>")
            Else
                writer.Write("<Name>" & s & "</Name>")
            End If

            s = _Description.GetXmlText()
            If s = "" Then
                writer.Write("<Description/>")
            Else
                writer.Write("<Description>" & s & "</Description>")
            End If

            ' BoolDataItem produces its text through a parameterless WriteXml rather than
            ' GetXmlText. The same empty-value rule still applies.
            s = _AutoAssignPriority.WriteXml()
            If s = "" Then
                writer.Write("<AutoAssignPriority/>")
            Else
                writer.Write("<AutoAssignPriority>" & s & "</AutoAssignPriority>")
            End If

            ' The setting types produce their text through SaveToXml. The text is then wrapped in
            ' the Type element in the same way as the other fields.
            s = _Type.SaveToXml()
            If s = "" Then
                writer.Write("<Type/>")
            Else
                writer.Write("<Type>" & s & "</Type>")
            End If

            s = _TrafficRestrictionsArmA.SaveToXml()
            If s = "" Then
                writer.Write("<TrafficRestrictionsArmA/>")
            Else
                writer.Write("<TrafficRestrictionsArmA>" & s & "</TrafficRestrictionsArmA>")
            End If

            s = _EntryAB.GetXmlText()
            If s = "" Then
                writer.Write("<EntryAB/>")
            Else
                writer.Write("<EntryAB>" & s & "</EntryAB>")
            End If

            s = _EntryAC.GetXmlText()
            If s = "" Then
                writer.Write("<EntryAC/>")
            Else
                writer.Write("<EntryAC>" & s & "</EntryAC>")
            End If

            s = _EntryAD.GetXmlText()
            If s = "" Then
                writer.Write("<EntryAD/>")
            Else
                writer.Write("<EntryAD>" & s & "</EntryAD>")
            End If

            s = _ExitA.GetXmlText()
            If s = "" Then
                writer.Write("<ExitA/>")
            Else
                writer.Write("<ExitA>" & s & "</ExitA>")
            End If

            s = _TrafficRestrictionsArmB.SaveToXml()
            If s = "" Then
                writer.Write("<TrafficRestrictionsArmB/>")
            Else
                writer.Write("<TrafficRestrictionsArmB>" & s & "</TrafficRestrictionsArmB>")
            End If

            s = _EntryBA.GetXmlText()
            If s = "" Then
                writer.Write("<EntryBA/>")
            Else
                writer.Write("<EntryBA>" & s & "</EntryBA>")
            End If

            s = _EntryBC.GetXmlText()
            If s = "" Then
                writer.Write("<EntryBC/>")
            Else
                writer.Write("<EntryBC>" & s & "</EntryBC>")
            End If

            s = _EntryBD.GetXmlText()
            If s = "" Then
                writer.Write("<EntryBD/>")
            Else
                writer.Write("<EntryBD>" & s & "</EntryBD>")
            End If

            s = _ExitB.GetXmlText()
            If s = "" Then
                writer.Write("<ExitB/>")
            Else
                writer.Write("<ExitB>" & s & "</ExitB>")
            End If

            s = _TrafficRestrictionsArmC.SaveToXml()
            If s = "" Then
                writer.Write("<TrafficRestrictionsArmC/>")
            Else
                writer.Write("<TrafficRestrictionsArmC>" & s & "</TrafficRestrictionsArmC>")
            End If

            s = _EntryCA.GetXmlText()
            If s = "" Then
                writer.Write("<EntryCA/>")
            Else
                writer.Write("<EntryCA>" & s & "</EntryCA>")
            End If

            s = _EntryCB.GetXmlText()
            If s = "" Then
                writer.Write("<EntryCB/>")
            Else
                writer.Write("<EntryCB>" & s & "</EntryCB>")
            End If

            s = _EntryCD.GetXmlText()
            If s = "" Then
                writer.Write("<EntryCD/>")
            Else
                writer.Write("<EntryCD>" & s & "</EntryCD>")
            End If

            s = _ExitC.GetXmlText()
            If s = "" Then
                writer.Write("<ExitC/>")
            Else
                writer.Write("<ExitC>" & s & "</ExitC>")
            End If

            s = _TrafficRestrictionsArmD.SaveToXml()
            If s = "" Then
                writer.Write("<TrafficRestrictionsArmD/>")
            Else
                writer.Write("<TrafficRestrictionsArmD>" & s & "</TrafficRestrictionsArmD>")
            End If

            s = _EntryDA.GetXmlText()
            If s = "" Then
                writer.Write("<EntryDA/>")
            Else
                writer.Write("<EntryDA>" & s & "</EntryDA>")
            End If

            s = _EntryDB.GetXmlText()
            If s = "" Then
                writer.Write("<EntryDB/>")
            Else
                writer.Write("<EntryDB>" & s & "</EntryDB>")
            End If

            s = _EntryDC.GetXmlText()
            If s = "" Then
                writer.Write("<EntryDC/>")
            Else
                writer.Write("<EntryDC>" & s & "</EntryDC>")
            End If

            s = _ExitD.GetXmlText()
            If s = "" Then
                writer.Write("<ExitD/>")
            Else
                writer.Write("<ExitD>" & s & "</ExitD>")
            End If

            s = _CalculateSlopeIntercept.WriteXml()
            If s = "" Then
                writer.Write("<CalculateSlopeIntercept/>")
            Else
                writer.Write("<CalculateSlopeIntercept>" & s & "</CalculateSlopeIntercept>")
            End If

            ' The children are written after all the scalars, in this order: MajorRoadA,
            ' MajorRoadC, MinorRoadB, MinorRoadD, then SlopeAndIntercept. Each child applies its
            ' own permission check and tags.
            For Each item As MajorRoadA In _MajorRoadAs
                item.WriteText(writer)
            Next

            For Each item As MajorRoadC In _MajorRoadCs
                item.WriteText(writer)
            Next

            For Each item As MinorRoadB In _MinorRoadBs
                item.WriteText(writer)
            Next

            For Each item As MinorRoadD In _MinorRoadDs
                item.WriteText(writer)
            Next

            For Each item As CrossRoadSlopeAndIntercept In _SlopeAndIntercepts
                item.WriteText(writer)
            Next

            ' The closing tag is written only inside the permission branch. This keeps the element
            ' balanced whenever the opening tag was written.
            writer.WriteLine("</CrossRoad>")
        End If
    End Sub

#Region " Events "

    ''' <summary>
    ''' This one event carries the change notifications from all thirty-one children, the scalar
    ''' fields and the collections alike.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler _
        Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' The Handles list must name every WithEvents field. A field left out of this list would
    ''' change silently, without listeners above this record hearing about it.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) _
        Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent,
                _AutoAssignPriority.DataChangedEvent, _Type.DataChangedEvent,
                _TrafficRestrictionsArmA.DataChangedEvent, _EntryAB.DataChangedEvent,
                _EntryAC.DataChangedEvent, _EntryAD.DataChangedEvent, _ExitA.DataChangedEvent,
                _TrafficRestrictionsArmB.DataChangedEvent, _EntryBA.DataChangedEvent,
                _EntryBC.DataChangedEvent, _EntryBD.DataChangedEvent, _ExitB.DataChangedEvent,
                _TrafficRestrictionsArmC.DataChangedEvent, _EntryCA.DataChangedEvent,
                _EntryCB.DataChangedEvent, _EntryCD.DataChangedEvent, _ExitC.DataChangedEvent,
                _TrafficRestrictionsArmD.DataChangedEvent, _EntryDA.DataChangedEvent,
                _EntryDB.DataChangedEvent, _EntryDC.DataChangedEvent, _ExitD.DataChangedEvent,
                _CalculateSlopeIntercept.DataChangedEvent, _MajorRoadAs.DataChangedEvent,
                _MajorRoadCs.DataChangedEvent, _MinorRoadBs.DataChangedEvent,
                _MinorRoadDs.DataChangedEvent, _SlopeAndIntercepts.DataChangedEvent
        ' The original sender and arguments are passed upward unchanged. A listener therefore sees
        ' the leaf field or collection that changed, not this CrossRoad.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#End Region

End Class
End Namespace
