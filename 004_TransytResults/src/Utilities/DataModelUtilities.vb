' Keeps one shared instance of each data-model helper and hands it out through a shared property,
' so classes such as DataModelModifier and IdGenerator reach their collaborators through
' DataModelUtilities rather than building their own. Every instance is created once, when the
' shared fields are initialised, and because the fields are Shared, a setter swaps the helper for
' every later caller in the process at once. Each setter throws on Nothing, and each initialiser
' uses New, so a getter never returns Nothing. The class holds no logic of its own beyond this
' guard.
Namespace Utilities
    Friend Class DataModelUtilities

        ''' <summary>
        ''' Each helper is created eagerly here. That is possible because the helper classes expose
        ''' a Protected Friend or otherwise reachable parameterless constructor, so this Friend
        ''' class in the same assembly can build them.
        ''' </summary>
        Private Shared _utilDataModel As NodeHierarchyHelper = New NodeHierarchyHelper
        Private Shared _utilDataModelDataModification As DataChangeNotifier = New DataChangeNotifier
        Private Shared _utilDataModelDisplay As NodeDisplayHelper = New NodeDisplayHelper
        Private Shared _utilDataModelExploring As DataModelTraversal = New DataModelTraversal
        ''' <summary>
        ''' This is the only helper typed from the Framework namespace. DataModelModifier sends its
        ''' AddNode, RemoveNode, CreateAndAddNode and ResolveNodeFromParent calls through this
        ''' property, so replacing it changes how every node is attached, removed and copied.
        ''' </summary>
        Private Shared _utilDataModelGenericModification As Framework.Utilities.DataModel.UtilDataModelGenericModification = New Framework.Utilities.DataModel.UtilDataModelGenericModification
        Private Shared _utilDataModelId As IdGenerator = New IdGenerator
        Private Shared _utilDataModelIO As ValueAccessor = New ValueAccessor
        ''' <summary>
        ''' The DataModelModifier built here uses the UtilDataModelGenericModification and
        ''' UtilDataModelExploring properties of this same class, so the helpers depend on one
        ''' another only through these shared slots.
        ''' </summary>
        Private Shared _utilDataModelModification As DataModelModifier = New DataModelModifier
        Private Shared _utilDataModelSerialisation As DataModelSerializer = New DataModelSerializer
        Private Shared _utilDataModelValidation As RangeChecker = New RangeChecker
        Private Shared _utilDataModelXPathHelper As XPathResolver = New XPathResolver

        ''' <summary>
        ''' Getters return the current shared instance directly. If a setter has replaced it, the
        ''' replacement is what every caller sees from then on.
        ''' </summary>
        Public Shared Property UtilDataModel() As NodeHierarchyHelper
            Get
                Return DataModelUtilities._utilDataModel
            End Get
            Set(ByVal value As NodeHierarchyHelper)
                ' Rejecting Nothing here keeps the invariant that callers can dereference the
                ' property without a null check. The same guard is repeated in every setter below.
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModel = value
            End Set
        End Property

        Public Shared Property UtilDataModelDataModification() As DataChangeNotifier
            Get
                Return DataModelUtilities._utilDataModelDataModification
            End Get
            Set(ByVal value As DataChangeNotifier)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelDataModification = value
            End Set
        End Property

        Public Shared Property UtilDataModelDisplay() As NodeDisplayHelper
            Get
                Return DataModelUtilities._utilDataModelDisplay
            End Get
            Set(ByVal value As NodeDisplayHelper)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelDisplay = value
            End Set
        End Property

        ''' <summary>
        ''' IdGenerator.GetExistingIds and the counting, clearing and deleting steps in
        ''' DataModelModifier all read children through this helper's GetChildObjectsByName and
        ''' GetCollectionByName, so a replacement must keep the same notion of "direct children with
        ''' this schema name".
        ''' </summary>
        Public Shared Property UtilDataModelExploring() As DataModelTraversal
            Get
                Return DataModelUtilities._utilDataModelExploring
            End Get
            Set(ByVal value As DataModelTraversal)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelExploring = value
            End Set
        End Property

        Public Shared Property UtilDataModelGenericModification() As Framework.Utilities.DataModel.UtilDataModelGenericModification
            Get
                Return DataModelUtilities._utilDataModelGenericModification
            End Get
            Set(ByVal value As Framework.Utilities.DataModel.UtilDataModelGenericModification)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelGenericModification = value
            End Set
        End Property

        ''' <summary>
        ''' IdGenerator holds no state of its own, so replacing this instance changes only which
        ''' overrides of GetIdScheme apply, because that method is Overridable.
        ''' </summary>
        Public Shared Property UtilDataModelId() As IdGenerator
            Get
                Return DataModelUtilities._utilDataModelId
            End Get
            Set(ByVal value As IdGenerator)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelId = value
            End Set
        End Property

        Public Shared Property UtilDataModelIO() As ValueAccessor
            Get
                Return DataModelUtilities._utilDataModelIO
            End Get
            Set(ByVal value As ValueAccessor)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelIO = value
            End Set
        End Property

        Public Shared Property UtilDataModelModification() As DataModelModifier
            Get
                Return DataModelUtilities._utilDataModelModification
            End Get
            Set(ByVal value As DataModelModifier)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelModification = value
            End Set
        End Property

        Public Shared Property UtilDataModelSerialisation() As DataModelSerializer
            Get
                Return DataModelUtilities._utilDataModelSerialisation
            End Get
            Set(ByVal value As DataModelSerializer)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelSerialisation = value
            End Set
        End Property

        Public Shared Property UtilDataModelValidation() As RangeChecker
            Get
                Return DataModelUtilities._utilDataModelValidation
            End Get
            Set(ByVal value As RangeChecker)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelValidation = value
            End Set
        End Property

        Public Shared Property UtilDataModelXPathHelper() As XPathResolver
            Get
                Return DataModelUtilities._utilDataModelXPathHelper
            End Get
            Set(ByVal value As XPathResolver)
                If value Is Nothing Then Throw New Exception("Item Cannot be Null!")
                DataModelUtilities._utilDataModelXPathHelper = value
            End Set
        End Property


    End Class
End Namespace
