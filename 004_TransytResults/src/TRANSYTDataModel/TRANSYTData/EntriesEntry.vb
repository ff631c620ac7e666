' Holds one record of the Entry schema element: thirty-one typed field objects, the container that
' owns the record, and the schema node for it. A record gets its values in one of three ways: the
' main constructor applies defaults, AddChild copies them from another record (Merge uses this
' after calling the clone constructor), or WriteXml loads them from an XML node. WriteText goes
' the other way and writes an <Entry> element with one child element per field, but only when the
' schema check allows it. Every field raises DataChangedEvent, and OnChildDataChanged re-raises it
' from the record. Dispose releases the fields and the parent link once, guarded by _IsDisposed.
Namespace TRANSYTDataModel.TRANSYTData

    ''' <summary>
    ''' Each instance is one record under an EntriesContainer. Through the Core interfaces, generic
    ''' model code can name it, identify it, track its collection membership, copy it, serialise it
    ''' and dispose of it without knowing this concrete type.
    ''' </summary>
    Public Class EntriesEntry
        Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.INamedItem, Core.IUniquelyIdentified

#Region " Event Handler Methods (one for each table in the model) "

        ''' <summary>
        ''' Raised only by OnChildDataChanged, which passes on each field's event with the original
        ''' sender and arguments. A listener on the record therefore hears about a change in any
        ''' field without subscribing to all thirty-one.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

#Region " Parent "
        ''' <summary>
        ''' Owning container, set by a constructor and cleared in Dispose. Both Parent properties
        ''' return it, and the main constructor reads its schema to find this record's schema.
        ''' </summary>
        Private DataSource As TransytResults.EntriesContainer

        ''' <summary>
        ''' Returns the container given at construction, or Nothing once Dispose(True) has run.
        ''' </summary>
        Public ReadOnly Property Parent() As TransytResults.EntriesContainer
            Get
                Return DataSource
            End Get
        End Property
        ''' <summary>
        ''' Returns the same object as Parent, typed as IModelObject for the hierarchy interface.
        ''' Because it is Private, it can only be reached through Core.IHierarchyNode.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return DataSource
            End Get
        End Property
#End Region

#Region " Schema "
        ''' <summary>
        ''' Schema node for the Entry element, fixed at construction. The main constructor looks it
        ''' up under the parent's schema, the clone constructor takes the source record's node, and
        ''' WriteText passes it to the permission check.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property
        Private ReadOnly _Schema As SchemaModel.SchemaElement
#End Region

#Region " IsInCollection "
        ''' <summary>
        ''' Flag kept for IMembershipItem. Nothing in this class reads or sets it. It starts False,
        ''' including on records built by Merge or the clone constructor, since neither carries it
        ''' over.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(ByVal Value As Boolean)
                _IsInCollection = Value
            End Set
        End Property
        Private _IsInCollection As Boolean = False
#End Region

#Region " Column Data Members "

#Region " ID "
        ''' <summary>
        ''' Declared WithEvents, like every field here. Assigning it in a constructor therefore
        ''' attaches OnChildDataChanged, and setting it to Nothing in Dispose detaches it; assigning
        ''' a different object later would move the subscription to that object.
        ''' </summary>
        Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
        ''' <summary>
        ''' Private, so callers reach the identifier only through IUniquelyIdentified. On the copy
        ''' path it goes through CopyFrom exactly like the other fields, and it is read with ReadXml
        ''' and written with GetXmlText.
        ''' </summary>
        <Core.CollectionItem(True, False)> _
        Private ReadOnly Property UniqueID() As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property
#End Region

#Region " Name "
        ''' <summary>
        ''' The MetaString fields (Name, Description, Entry and the four Circulating fields) are
        ''' loaded with ReadXml and written with GetXmlText. The numeric node types further down use
        ''' LoadFromXml and ToXmlValue instead.
        ''' </summary>
        Private WithEvents _Name As Framework.DataModel.Types.MetaString
        ''' <summary>
        ''' ReadOnly fixes which field object is returned, not what it holds. This is the member
        ''' that INamedItem exposes as the record's name.
        ''' </summary>
        <Core.CollectionItem(True, False)> ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
            Get
                Return _Name
            End Get
        End Property
#End Region

#Region " Description "
        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        <Core.CollectionItem(True, False)> ReadOnly Property Description() As Framework.DataModel.Types.MetaString
            Get
                Return _Description
            End Get
        End Property
#End Region

#Region " AutoAssignPriority "
        ''' <summary>
        ''' BoolDataItem fields (this one, CalculateSlopeIntercept and mi_KCI) are loaded with
        ''' ReadXml. They are saved through their own WriteXml, which returns the text that
        ''' WriteText places inside the element.
        ''' </summary>
        Private WithEvents _AutoAssignPriority As DataTypes.BoolDataItem
        <Core.CollectionItem(True, False)> ReadOnly Property AutoAssignPriority() As DataTypes.BoolDataItem
            Get
                Return _AutoAssignPriority
            End Get
        End Property
#End Region

#Region " Type "
        ''' <summary>
        ''' Loaded with LoadFromXml and saved with SaveToXml. NumberOfCirculatingItems uses the same
        ''' pair.
        ''' </summary>
        Private WithEvents _Type As TransytResults.TrafficStreamTypeSetting
        <Core.CollectionItem(True, False)> ReadOnly Property Type() As TransytResults.TrafficStreamTypeSetting
            Get
                Return _Type
            End Get
        End Property
#End Region

#Region " Entry "
        ''' <summary>
        ''' The XML element for this field is also called Entry, so WriteText nests an &lt;Entry&gt;
        ''' child inside the &lt;Entry&gt; record. When reading, SelectSingleNode("Entry") is
        ''' evaluated relative to the record node, so it finds that child and not the record itself.
        ''' </summary>
        Private WithEvents _Entry As Framework.DataModel.Types.MetaString
        <Core.CollectionItem(True, False)> ReadOnly Property Entry() As Framework.DataModel.Types.MetaString
            Get
                Return _Entry
            End Get
        End Property
#End Region

#Region " NumberOfCirculatingItems "
        ''' <summary>
        ''' Handled like Type: built with Me and its element name, loaded with LoadFromXml, saved
        ''' with SaveToXml, copied with CopyFrom.
        ''' </summary>
        Private WithEvents _NumberOfCirculatingItems As TransytResults.CirculatingItemsSetting
        <Core.CollectionItem(True, False)> ReadOnly Property NumberOfCirculatingItems() As TransytResults.CirculatingItemsSetting
            Get
                Return _NumberOfCirculatingItems
            End Get
        End Property
#End Region

#Region " Circulating "
        ''' <summary>
        ''' Circulating through Circulating4 are four separate MetaString fields that are handled
        ''' identically. Nothing in this class ties how many of them are used to the value of
        ''' NumberOfCirculatingItems.
        ''' </summary>
        Private WithEvents _Circulating As Framework.DataModel.Types.MetaString
        <Core.CollectionItem(True, False)> ReadOnly Property Circulating() As Framework.DataModel.Types.MetaString
            Get
                Return _Circulating
            End Get
        End Property
#End Region

#Region " Circulating2 "
        Private WithEvents _Circulating2 As Framework.DataModel.Types.MetaString
        <Core.CollectionItem(True, False)> ReadOnly Property Circulating2() As Framework.DataModel.Types.MetaString
            Get
                Return _Circulating2
            End Get
        End Property
#End Region

#Region " Circulating3 "
        Private WithEvents _Circulating3 As Framework.DataModel.Types.MetaString
        <Core.CollectionItem(True, False)> ReadOnly Property Circulating3() As Framework.DataModel.Types.MetaString
            Get
                Return _Circulating3
            End Get
        End Property
#End Region

#Region " Circulating4 "
        Private WithEvents _Circulating4 As Framework.DataModel.Types.MetaString
        <Core.CollectionItem(True, False)> ReadOnly Property Circulating4() As Framework.DataModel.Types.MetaString
            Get
                Return _Circulating4
            End Get
        End Property
#End Region

#Region " CalculateSlopeIntercept "
        ''' <summary>
        ''' Stored flag only. This class never computes Slope or Intercept, from this flag or from
        ''' any other field.
        ''' </summary>
        Private WithEvents _CalculateSlopeIntercept As DataTypes.BoolDataItem
        <Core.CollectionItem(True, False)> ReadOnly Property CalculateSlopeIntercept() As DataTypes.BoolDataItem
            Get
                Return _CalculateSlopeIntercept
            End Get
        End Property
#End Region

#Region " st_V "
        ''' <summary>
        ''' First of the st_ group: st_V, st_E, st_L, st_R and st_D are DistanceNode fields, and
        ''' st_PHI is a DoubleField. All six are loaded with LoadFromXml and saved with ToXmlValue.
        ''' </summary>
        Private WithEvents _stV As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property stV() As DataTypes.DistanceNode
            Get
                Return _stV
            End Get
        End Property
#End Region

#Region " st_E "
        Private WithEvents _stE As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property stE() As DataTypes.DistanceNode
            Get
                Return _stE
            End Get
        End Property
#End Region

#Region " st_L "
        Private WithEvents _stL As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property stL() As DataTypes.DistanceNode
            Get
                Return _stL
            End Get
        End Property
#End Region

#Region " st_R "
        Private WithEvents _stR As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property stR() As DataTypes.DistanceNode
            Get
                Return _stR
            End Get
        End Property
#End Region

#Region " st_D "
        Private WithEvents _stD As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property stD() As DataTypes.DistanceNode
            Get
                Return _stD
            End Get
        End Property
#End Region

#Region " st_PHI "
        ''' <summary>
        ''' DoubleField, unlike the five DistanceNode fields before it. It is read and written the
        ''' same way, through LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _stPHI As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> ReadOnly Property stPHI() As DataTypes.DoubleField
            Get
                Return _stPHI
            End Get
        End Property
#End Region

#Region " mi_VF "
        ''' <summary>
        ''' First of the mi_ group. mi_VF, mi_VM, mi_E, mi_LM, mi_DIST and mi_K are DistanceNode
        ''' fields, mi_G50 is a DoubleField and mi_KCI is a BoolDataItem.
        ''' </summary>
        Private WithEvents _miVF As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property miVF() As DataTypes.DistanceNode
            Get
                Return _miVF
            End Get
        End Property
#End Region

#Region " mi_VM "
        Private WithEvents _miVM As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property miVM() As DataTypes.DistanceNode
            Get
                Return _miVM
            End Get
        End Property
#End Region

#Region " mi_E "
        Private WithEvents _miE As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property miE() As DataTypes.DistanceNode
            Get
                Return _miE
            End Get
        End Property
#End Region

#Region " mi_LM "
        Private WithEvents _miLM As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property miLM() As DataTypes.DistanceNode
            Get
                Return _miLM
            End Get
        End Property
#End Region

#Region " mi_DIST "
        Private WithEvents _miDIST As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property miDIST() As DataTypes.DistanceNode
            Get
                Return _miDIST
            End Get
        End Property
#End Region

#Region " mi_K "
        Private WithEvents _miK As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property miK() As DataTypes.DistanceNode
            Get
                Return _miK
            End Get
        End Property
#End Region

#Region " mi_G50 "
        ''' <summary>
        ''' DoubleField in the mi_ group; it is serialised through LoadFromXml and ToXmlValue, like
        ''' its DistanceNode neighbours.
        ''' </summary>
        Private WithEvents _miG50 As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> ReadOnly Property miG50() As DataTypes.DoubleField
            Get
                Return _miG50
            End Get
        End Property
#End Region

#Region " mi_KCI "
        ''' <summary>
        ''' The only BoolDataItem in the mi_ group, so it reads with ReadXml and writes through its
        ''' own WriteXml, unlike the mi_ fields around it.
        ''' </summary>
        Private WithEvents _miKCI As DataTypes.BoolDataItem
        <Core.CollectionItem(True, False)> ReadOnly Property miKCI() As DataTypes.BoolDataItem
            Get
                Return _miKCI
            End Get
        End Property
#End Region

#Region " lr_CirculatingFlow "
        ''' <summary>
        ''' FlowPcuNode, the same type as Intercept. It goes through LoadFromXml and ToXmlValue.
        ''' </summary>
        Private WithEvents _lrCirculatingFlow As DataTypes.FlowPcuNode
        <Core.CollectionItem(True, False)> ReadOnly Property lrCirculatingFlow() As DataTypes.FlowPcuNode
            Get
                Return _lrCirculatingFlow
            End Get
        End Property
#End Region

#Region " lr_SEP "
        ''' <summary>
        ''' DistanceNode, although its neighbour lr_CirculatingFlow is a FlowPcuNode.
        ''' </summary>
        Private WithEvents _lrSEP As DataTypes.DistanceNode
        <Core.CollectionItem(True, False)> ReadOnly Property lrSEP() As DataTypes.DistanceNode
            Get
                Return _lrSEP
            End Get
        End Property
#End Region

#Region " Slope "
        ''' <summary>
        ''' Plain DoubleField, while its partner Intercept is a FlowPcuNode. This class never
        ''' derives either of them from other fields.
        ''' </summary>
        Private WithEvents _Slope As DataTypes.DoubleField
        <Core.CollectionItem(True, False)> ReadOnly Property Slope() As DataTypes.DoubleField
            Get
                Return _Slope
            End Get
        End Property
#End Region

#Region " Intercept "
        ''' <summary>
        ''' Stored as a FlowPcuNode, the same type as lr_CirculatingFlow, not as a DoubleField like
        ''' Slope.
        ''' </summary>
        Private WithEvents _Intercept As DataTypes.FlowPcuNode
        <Core.CollectionItem(True, False)> ReadOnly Property Intercept() As DataTypes.FlowPcuNode
            Get
                Return _Intercept
            End Get
        End Property
#End Region

#Region " AnalysisSetDataGroup "
        ''' <summary>
        ''' The only field that AddChild fills by calling the field's own AddChild instead of
        ''' CopyFrom. It reads with ReadXml and writes with GetXmlText.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
        <Core.CollectionItem(True, False)> ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property
#End Region

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Delegates with SetDefaults True. MyClass.New calls the overload declared in this class.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.EntriesContainer)
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Creates each field with Me as its owner and a literal element name. These are the same
        ''' strings that WriteXml looks up and WriteText uses as tags, so renaming one needs all
        ''' three places changed. Creating the field assigns the WithEvents variable, which attaches
        ''' its event to OnChildDataChanged.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.EntriesContainer, ByVal SetDefaults As Boolean)

            ' Must come before the next line, because the schema lookup reads the parent through
            ' DataSource.
            DataSource = parentIn
            ' Reads the parent's schema, so parentIn must not be Nothing. The child is looked up
            ' by the literal name Entry.
            _Schema = DataSource.Schema.Children("Entry")

            ' ID
            _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")

            ' Name
            _Name = New Framework.DataModel.Types.MetaString(Me, "Name")

            ' Description
            _Description = New Framework.DataModel.Types.MetaString(Me, "Description")

            ' AutoAssignPriority
            _AutoAssignPriority = New DataTypes.BoolDataItem(Me, "AutoAssignPriority")

            ' Type
            _Type = New TransytResults.TrafficStreamTypeSetting(Me, "Type")

            ' Entry
            _Entry = New Framework.DataModel.Types.MetaString(Me, "Entry")

            ' NumberOfCirculatingItems
            _NumberOfCirculatingItems = New TransytResults.CirculatingItemsSetting(Me, "NumberOfCirculatingItems")

            ' Circulating
            _Circulating = New Framework.DataModel.Types.MetaString(Me, "Circulating")

            ' Circulating2
            _Circulating2 = New Framework.DataModel.Types.MetaString(Me, "Circulating2")

            ' Circulating3
            _Circulating3 = New Framework.DataModel.Types.MetaString(Me, "Circulating3")

            ' Circulating4
            _Circulating4 = New Framework.DataModel.Types.MetaString(Me, "Circulating4")

            ' CalculateSlopeIntercept
            _CalculateSlopeIntercept = New DataTypes.BoolDataItem(Me, "CalculateSlopeIntercept")

            ' st_V
            _stV = New DataTypes.DistanceNode(Me, "st_V")

            ' st_E
            _stE = New DataTypes.DistanceNode(Me, "st_E")

            ' st_L
            _stL = New DataTypes.DistanceNode(Me, "st_L")

            ' st_R
            _stR = New DataTypes.DistanceNode(Me, "st_R")

            ' st_D
            _stD = New DataTypes.DistanceNode(Me, "st_D")

            ' st_PHI
            _stPHI = New DataTypes.DoubleField(Me, "st_PHI")

            ' mi_VF
            _miVF = New DataTypes.DistanceNode(Me, "mi_VF")

            ' mi_VM
            _miVM = New DataTypes.DistanceNode(Me, "mi_VM")

            ' mi_E
            _miE = New DataTypes.DistanceNode(Me, "mi_E")

            ' mi_LM
            _miLM = New DataTypes.DistanceNode(Me, "mi_LM")

            ' mi_DIST
            _miDIST = New DataTypes.DistanceNode(Me, "mi_DIST")

            ' mi_K
            _miK = New DataTypes.DistanceNode(Me, "mi_K")

            ' mi_G50
            _miG50 = New DataTypes.DoubleField(Me, "mi_G50")

            ' mi_KCI
            _miKCI = New DataTypes.BoolDataItem(Me, "mi_KCI")

            ' lr_CirculatingFlow
            _lrCirculatingFlow = New DataTypes.FlowPcuNode(Me, "lr_CirculatingFlow")

            ' lr_SEP
            _lrSEP = New DataTypes.DistanceNode(Me, "lr_SEP")

            ' Slope
            _Slope = New DataTypes.DoubleField(Me, "Slope")

            ' Intercept
            _Intercept = New DataTypes.FlowPcuNode(Me, "Intercept")

            ' AnalysisSetDataGroup
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")


            ' With SetDefaults False, each field keeps whatever state its own constructor gave it.
            ' This suits an entry whose values are about to be loaded or copied. Every field
            ' except AnalysisSetDataGroup goes through InitializeFieldValue here.
            If SetDefaults = True Then
                ' --- Default Values ---
                ' ID
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
                ' Name
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
                ' Description
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                ' AutoAssignPriority
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoAssignPriority)
                ' Type
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Type)
                ' Entry
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Entry)
                ' NumberOfCirculatingItems
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfCirculatingItems)
                ' Circulating
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Circulating)
                ' Circulating2
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Circulating2)
                ' Circulating3
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Circulating3)
                ' Circulating4
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Circulating4)
                ' CalculateSlopeIntercept
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculateSlopeIntercept)
                ' st_V
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_stV)
                ' st_E
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_stE)
                ' st_L
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_stL)
                ' st_R
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_stR)
                ' st_D
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_stD)
                ' st_PHI
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_stPHI)
                ' mi_VF
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miVF)
                ' mi_VM
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miVM)
                ' mi_E
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miE)
                ' mi_LM
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miLM)
                ' mi_DIST
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miDIST)
                ' mi_K
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miK)
                ' mi_G50
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miG50)
                ' mi_KCI
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_miKCI)
                ' lr_CirculatingFlow
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_lrCirculatingFlow)
                ' lr_SEP
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_lrSEP)
                ' Slope
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Slope)
                ' Intercept
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Intercept)
            End If

        End Sub

        ''' <summary>
        ''' Builds a new record under parentIn whose fields use this record's field schemas, then
        ''' copies this record's values into it with AddChild. The result is returned but not added
        ''' to parentIn here. DirectCast throws InvalidCastException if parentIn is an object that
        ''' is not an EntriesContainer.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' The clone constructor applies no defaults. The fields hold whatever their
            ' constructors gave them until the next line fills them.
            Dim newClass As New EntriesEntry(DirectCast(parentIn, TransytResults.EntriesContainer), Me)
            ' Copies values field by field from Me into the new record. The new record's
            ' IsInCollection stays False.
            newClass.AddChild(Me)
            Return newClass
        End Function

        ''' <summary>
        ''' Takes the record schema and every field's schema from itemToClone instead of looking
        ''' them up by name. parentIn is only stored, never read, and no InitializeFieldValue call
        ''' is made. Callers such as Merge follow this with AddChild to supply the values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.EntriesContainer, ByVal itemToClone As EntriesEntry)

            DataSource = parentIn
            ' itemToClone must not be Nothing. If it has been disposed, its fields are Nothing and
            ' reading their Schema below throws NullReferenceException.
            _Schema = itemToClone.Schema

            ' ID
            _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)

            ' Name
            _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)

            ' Description
            _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)

            ' AutoAssignPriority
            _AutoAssignPriority = New DataTypes.BoolDataItem(Me, itemToClone._AutoAssignPriority.Schema)

            ' Type
            _Type = New TransytResults.TrafficStreamTypeSetting(Me, itemToClone._Type.Schema)

            ' Entry
            _Entry = New Framework.DataModel.Types.MetaString(Me, itemToClone._Entry.Schema)

            ' NumberOfCirculatingItems
            _NumberOfCirculatingItems = New TransytResults.CirculatingItemsSetting(Me, itemToClone._NumberOfCirculatingItems.Schema)

            ' Circulating
            _Circulating = New Framework.DataModel.Types.MetaString(Me, itemToClone._Circulating.Schema)

            ' Circulating2
            _Circulating2 = New Framework.DataModel.Types.MetaString(Me, itemToClone._Circulating2.Schema)

            ' Circulating3
            _Circulating3 = New Framework.DataModel.Types.MetaString(Me, itemToClone._Circulating3.Schema)

            ' Circulating4
            _Circulating4 = New Framework.DataModel.Types.MetaString(Me, itemToClone._Circulating4.Schema)

            ' CalculateSlopeIntercept
            _CalculateSlopeIntercept = New DataTypes.BoolDataItem(Me, itemToClone._CalculateSlopeIntercept.Schema)

            ' st_V
            _stV = New DataTypes.DistanceNode(Me, itemToClone._stV.Schema)

            ' st_E
            _stE = New DataTypes.DistanceNode(Me, itemToClone._stE.Schema)

            ' st_L
            _stL = New DataTypes.DistanceNode(Me, itemToClone._stL.Schema)

            ' st_R
            _stR = New DataTypes.DistanceNode(Me, itemToClone._stR.Schema)

            ' st_D
            _stD = New DataTypes.DistanceNode(Me, itemToClone._stD.Schema)

            ' st_PHI
            _stPHI = New DataTypes.DoubleField(Me, itemToClone._stPHI.Schema)

            ' mi_VF
            _miVF = New DataTypes.DistanceNode(Me, itemToClone._miVF.Schema)

            ' mi_VM
            _miVM = New DataTypes.DistanceNode(Me, itemToClone._miVM.Schema)

            ' mi_E
            _miE = New DataTypes.DistanceNode(Me, itemToClone._miE.Schema)

            ' mi_LM
            _miLM = New DataTypes.DistanceNode(Me, itemToClone._miLM.Schema)

            ' mi_DIST
            _miDIST = New DataTypes.DistanceNode(Me, itemToClone._miDIST.Schema)

            ' mi_K
            _miK = New DataTypes.DistanceNode(Me, itemToClone._miK.Schema)

            ' mi_G50
            _miG50 = New DataTypes.DoubleField(Me, itemToClone._miG50.Schema)

            ' mi_KCI
            _miKCI = New DataTypes.BoolDataItem(Me, itemToClone._miKCI.Schema)

            ' lr_CirculatingFlow
            _lrCirculatingFlow = New DataTypes.FlowPcuNode(Me, itemToClone._lrCirculatingFlow.Schema)

            ' lr_SEP
            _lrSEP = New DataTypes.DistanceNode(Me, itemToClone._lrSEP.Schema)

            ' Slope
            _Slope = New DataTypes.DoubleField(Me, itemToClone._Slope.Schema)

            ' Intercept
            _Intercept = New DataTypes.FlowPcuNode(Me, itemToClone._Intercept.Schema)

            ' AnalysisSetDataGroup
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub

#End Region

#Region " IDisposable Implementation - Typical Visual Studio Generated Code "

        'Dispose()
        '  includes the call to Dispose(ByVal value As Boolean) 
        '  which is where the class is actually cleaned up.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose

            ' Dispose(True) releases the fields, and SuppressFinalize follows. A second call does
            ' nothing further, because Dispose(Boolean) checks _IsDisposed first.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub

        ' The class is already cleaned up, so don't clean it up again.
        Private _IsDisposed As Boolean
        ''' <summary>
        ''' Lets model code check the record before touching its properties, which return Nothing
        ''' once Dispose(True) has cleared the fields.
        ''' </summary>
        ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' When value is True, each field is disposed and then its reference dropped; dropping a
        ''' WithEvents reference also detaches OnChildDataChanged, so a later change in that field
        ''' no longer reaches this record. When value is False, only the flag is set.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal value As Boolean)
            ' Don't attempt to cleanup if the object has already been cleanup up
            If Not _IsDisposed Then
                If (value) Then
                    ' Each field is disposed before its variable is cleared. The body runs at most
                    ' once, so this path never calls a field's Dispose twice.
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
                    _Entry.Dispose()
                    _Entry = Nothing
                    _NumberOfCirculatingItems.Dispose()
                    _NumberOfCirculatingItems = Nothing
                    _Circulating.Dispose()
                    _Circulating = Nothing
                    _Circulating2.Dispose()
                    _Circulating2 = Nothing
                    _Circulating3.Dispose()
                    _Circulating3 = Nothing
                    _Circulating4.Dispose()
                    _Circulating4 = Nothing
                    _CalculateSlopeIntercept.Dispose()
                    _CalculateSlopeIntercept = Nothing
                    _stV.Dispose()
                    _stV = Nothing
                    _stE.Dispose()
                    _stE = Nothing
                    _stL.Dispose()
                    _stL = Nothing
                    _stR.Dispose()
                    _stR = Nothing
                    _stD.Dispose()
                    _stD = Nothing
                    _stPHI.Dispose()
                    _stPHI = Nothing
                    _miVF.Dispose()
                    _miVF = Nothing
                    _miVM.Dispose()
                    _miVM = Nothing
                    _miE.Dispose()
                    _miE = Nothing
                    _miLM.Dispose()
                    _miLM = Nothing
                    _miDIST.Dispose()
                    _miDIST = Nothing
                    _miK.Dispose()
                    _miK = Nothing
                    _miG50.Dispose()
                    _miG50 = Nothing
                    _miKCI.Dispose()
                    _miKCI = Nothing
                    _lrCirculatingFlow.Dispose()
                    _lrCirculatingFlow = Nothing
                    _lrSEP.Dispose()
                    _lrSEP = Nothing
                    _Slope.Dispose()
                    _Slope = Nothing
                    _Intercept.Dispose()
                    _Intercept = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    ' Parent link cleared last. Parent and IHierarchyNode.Parent return Nothing
                    ' from here on.
                    DataSource = Nothing
                End If
            End If

            ' Outside the If, so that any later call, with either argument, finds the flag set and
            ' skips the body instead of disposing fields that are already Nothing.
            _IsDisposed = True

        End Sub


#End Region

#Region " ICopyable Implementation "

        ''' <summary>
        ''' Overwrites every field of this record from the matching field of objectToCopy instead of
        ''' attaching a child node. AnalysisSetDataGroup is the exception: it is passed to that
        ''' field's own AddChild. Both records must still hold their fields, which means neither may
        ''' be disposed.
        ''' </summary>
        Public Sub AddChild(ByVal objectToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            ' Throws InvalidCastException if objectToCopy is not an EntriesEntry. If it is
            ' Nothing, DirectCast gives Nothing and the first field access throws.
            Dim SourceClass As EntriesEntry = DirectCast(objectToCopy, EntriesEntry)

            ' ID
            _ID.CopyFrom(SourceClass._ID)

            ' Name
            _Name.CopyFrom(SourceClass._Name)

            ' Description
            _Description.CopyFrom(SourceClass._Description)

            ' AutoAssignPriority
            _AutoAssignPriority.CopyFrom(SourceClass._AutoAssignPriority)

            ' Type
            _Type.CopyFrom(SourceClass._Type)

            ' Entry
            _Entry.CopyFrom(SourceClass._Entry)

            ' NumberOfCirculatingItems
            _NumberOfCirculatingItems.CopyFrom(SourceClass._NumberOfCirculatingItems)

            ' Circulating
            _Circulating.CopyFrom(SourceClass._Circulating)

            ' Circulating2
            _Circulating2.CopyFrom(SourceClass._Circulating2)

            ' Circulating3
            _Circulating3.CopyFrom(SourceClass._Circulating3)

            ' Circulating4
            _Circulating4.CopyFrom(SourceClass._Circulating4)

            ' CalculateSlopeIntercept
            _CalculateSlopeIntercept.CopyFrom(SourceClass._CalculateSlopeIntercept)

            ' st_V
            _stV.CopyFrom(SourceClass._stV)

            ' st_E
            _stE.CopyFrom(SourceClass._stE)

            ' st_L
            _stL.CopyFrom(SourceClass._stL)

            ' st_R
            _stR.CopyFrom(SourceClass._stR)

            ' st_D
            _stD.CopyFrom(SourceClass._stD)

            ' st_PHI
            _stPHI.CopyFrom(SourceClass._stPHI)

            ' mi_VF
            _miVF.CopyFrom(SourceClass._miVF)

            ' mi_VM
            _miVM.CopyFrom(SourceClass._miVM)

            ' mi_E
            _miE.CopyFrom(SourceClass._miE)

            ' mi_LM
            _miLM.CopyFrom(SourceClass._miLM)

            ' mi_DIST
            _miDIST.CopyFrom(SourceClass._miDIST)

            ' mi_K
            _miK.CopyFrom(SourceClass._miK)

            ' mi_G50
            _miG50.CopyFrom(SourceClass._miG50)

            ' mi_KCI
            _miKCI.CopyFrom(SourceClass._miKCI)

            ' lr_CirculatingFlow
            _lrCirculatingFlow.CopyFrom(SourceClass._lrCirculatingFlow)

            ' lr_SEP
            _lrSEP.CopyFrom(SourceClass._lrSEP)

            ' Slope
            _Slope.CopyFrom(SourceClass._Slope)

            ' Intercept
            _Intercept.CopyFrom(SourceClass._Intercept)

            ' AnalysisSetDataGroup
            _AnalysisSetDataGroup.AddChild(SourceClass._AnalysisSetDataGroup)

        End Sub
#End Region

#Region " IXmlReadable implementation "

        ''' <summary>
        ''' Loads rather than writes. For each field it looks for a child element of xmlData named
        ''' after the field and loads the field from it when one is found. A missing element is
        ''' skipped, so that field keeps its current value, defaults included. Fields are handled
        ''' one at a time in declaration order, and none depends on another.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlData As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            ' Reused for every field lookup; each SelectSingleNode call replaces the previous
            ' result.
            Dim XmlreadHelper As System.Xml.XmlNode

            ' ID
            XmlreadHelper = xmlData.SelectSingleNode("ID")
            ' With a bare name, SelectSingleNode returns the first direct child element of that
            ' name, so later duplicates are ignored. Nothing means the element is absent and the
            ' field is left untouched.
            If Not XmlreadHelper Is Nothing Then
                _ID.ReadXml(XmlreadHelper)
            End If

            ' Name
            XmlreadHelper = xmlData.SelectSingleNode("Name")
            If Not XmlreadHelper Is Nothing Then
                _Name.ReadXml(XmlreadHelper)
            End If

            ' Description
            XmlreadHelper = xmlData.SelectSingleNode("Description")
            If Not XmlreadHelper Is Nothing Then
                _Description.ReadXml(XmlreadHelper)
            End If

            ' AutoAssignPriority
            XmlreadHelper = xmlData.SelectSingleNode("AutoAssignPriority")
            If Not XmlreadHelper Is Nothing Then
                _AutoAssignPriority.ReadXml(XmlreadHelper)
            End If

            ' Type
            XmlreadHelper = xmlData.SelectSingleNode("Type")
            If Not XmlreadHelper Is Nothing Then
                ' Type uses LoadFromXml, the load method of the setting classes, where the
                ' MetaString fields use ReadXml.
                _Type.LoadFromXml(XmlreadHelper)
            End If

            ' Entry
            XmlreadHelper = xmlData.SelectSingleNode("Entry")
            If Not XmlreadHelper Is Nothing Then
                ' xmlData is the record element, so this reads only the nested child named Entry.
                _Entry.ReadXml(XmlreadHelper)
            End If

            ' NumberOfCirculatingItems
            XmlreadHelper = xmlData.SelectSingleNode("NumberOfCirculatingItems")
            If Not XmlreadHelper Is Nothing Then
                ' Setting field, loaded with LoadFromXml like Type.
                _NumberOfCirculatingItems.LoadFromXml(XmlreadHelper)
            End If

            ' Circulating
            XmlreadHelper = xmlData.SelectSingleNode("Circulating")
            If Not XmlreadHelper Is Nothing Then
                _Circulating.ReadXml(XmlreadHelper)
            End If

            ' Circulating2
            XmlreadHelper = xmlData.SelectSingleNode("Circulating2")
            If Not XmlreadHelper Is Nothing Then
                _Circulating2.ReadXml(XmlreadHelper)
            End If

            ' Circulating3
            XmlreadHelper = xmlData.SelectSingleNode("Circulating3")
            If Not XmlreadHelper Is Nothing Then
                _Circulating3.ReadXml(XmlreadHelper)
            End If

            ' Circulating4
            XmlreadHelper = xmlData.SelectSingleNode("Circulating4")
            If Not XmlreadHelper Is Nothing Then
                _Circulating4.ReadXml(XmlreadHelper)
            End If

            ' CalculateSlopeIntercept
            XmlreadHelper = xmlData.SelectSingleNode("CalculateSlopeIntercept")
            If Not XmlreadHelper Is Nothing Then
                _CalculateSlopeIntercept.ReadXml(XmlreadHelper)
            End If

            ' st_V
            XmlreadHelper = xmlData.SelectSingleNode("st_V")
            If Not XmlreadHelper Is Nothing Then
                ' DistanceNode fields load through LoadFromXml. WriteText writes them back with
                ' ToXmlValue.
                _stV.LoadFromXml(XmlreadHelper)
            End If

            ' st_E
            XmlreadHelper = xmlData.SelectSingleNode("st_E")
            If Not XmlreadHelper Is Nothing Then
                _stE.LoadFromXml(XmlreadHelper)
            End If

            ' st_L
            XmlreadHelper = xmlData.SelectSingleNode("st_L")
            If Not XmlreadHelper Is Nothing Then
                _stL.LoadFromXml(XmlreadHelper)
            End If

            ' st_R
            XmlreadHelper = xmlData.SelectSingleNode("st_R")
            If Not XmlreadHelper Is Nothing Then
                _stR.LoadFromXml(XmlreadHelper)
            End If

            ' st_D
            XmlreadHelper = xmlData.SelectSingleNode("st_D")
            If Not XmlreadHelper Is Nothing Then
                _stD.LoadFromXml(XmlreadHelper)
            End If

            ' st_PHI
            XmlreadHelper = xmlData.SelectSingleNode("st_PHI")
            If Not XmlreadHelper Is Nothing Then
                ' DoubleField, also loaded with LoadFromXml, so its handling matches the
                ' DistanceNode fields around it.
                _stPHI.LoadFromXml(XmlreadHelper)
            End If

            ' mi_VF
            XmlreadHelper = xmlData.SelectSingleNode("mi_VF")
            If Not XmlreadHelper Is Nothing Then
                _miVF.LoadFromXml(XmlreadHelper)
            End If

            ' mi_VM
            XmlreadHelper = xmlData.SelectSingleNode("mi_VM")
            If Not XmlreadHelper Is Nothing Then
                _miVM.LoadFromXml(XmlreadHelper)
            End If

            ' mi_E
            XmlreadHelper = xmlData.SelectSingleNode("mi_E")
            If Not XmlreadHelper Is Nothing Then
                _miE.LoadFromXml(XmlreadHelper)
            End If

            ' mi_LM
            XmlreadHelper = xmlData.SelectSingleNode("mi_LM")
            If Not XmlreadHelper Is Nothing Then
                _miLM.LoadFromXml(XmlreadHelper)
            End If

            ' mi_DIST
            XmlreadHelper = xmlData.SelectSingleNode("mi_DIST")
            If Not XmlreadHelper Is Nothing Then
                _miDIST.LoadFromXml(XmlreadHelper)
            End If

            ' mi_K
            XmlreadHelper = xmlData.SelectSingleNode("mi_K")
            If Not XmlreadHelper Is Nothing Then
                _miK.LoadFromXml(XmlreadHelper)
            End If

            ' mi_G50
            XmlreadHelper = xmlData.SelectSingleNode("mi_G50")
            If Not XmlreadHelper Is Nothing Then
                _miG50.LoadFromXml(XmlreadHelper)
            End If

            ' mi_KCI
            XmlreadHelper = xmlData.SelectSingleNode("mi_KCI")
            If Not XmlreadHelper Is Nothing Then
                ' mi_KCI is a BoolDataItem, so it uses ReadXml even though the mi_ fields around
                ' it use LoadFromXml.
                _miKCI.ReadXml(XmlreadHelper)
            End If

            ' lr_CirculatingFlow
            XmlreadHelper = xmlData.SelectSingleNode("lr_CirculatingFlow")
            If Not XmlreadHelper Is Nothing Then
                ' FlowPcuNode, loaded with LoadFromXml like the distance and double fields.
                _lrCirculatingFlow.LoadFromXml(XmlreadHelper)
            End If

            ' lr_SEP
            XmlreadHelper = xmlData.SelectSingleNode("lr_SEP")
            If Not XmlreadHelper Is Nothing Then
                _lrSEP.LoadFromXml(XmlreadHelper)
            End If

            ' Slope
            XmlreadHelper = xmlData.SelectSingleNode("Slope")
            If Not XmlreadHelper Is Nothing Then
                _Slope.LoadFromXml(XmlreadHelper)
            End If

            ' Intercept
            XmlreadHelper = xmlData.SelectSingleNode("Intercept")
            If Not XmlreadHelper Is Nothing Then
                _Intercept.LoadFromXml(XmlreadHelper)
            End If

            ' AnalysisSetDataGroup
            XmlreadHelper = xmlData.SelectSingleNode("AnalysisSetDataGroup")
            If Not XmlreadHelper Is Nothing Then
                ' Read with ReadXml. This field also differs from the others on the copy path in
                ' AddChild.
                _AnalysisSetDataGroup.ReadXml(XmlreadHelper)
            End If


        End Sub

        ''' <summary>
        ''' Writes this record as XML text. If IsSchemaPermitted rejects it, nothing is written.
        ''' Otherwise the method writes an &lt;Entry&gt; line, then one element per field in
        ''' declaration order, then a closing line. Each field supplies its inner text through the
        ''' method that matches its type, and this method adds the tags.
        ''' </summary>
        Public Sub WriteText(ByVal xmlFile As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

            ' A rejected record leaves the stream untouched, so the output has no element for it
            ' at all, not even an empty one.
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then
                ' WriteLine ends the line after the opening tag. The field elements below use
                ' Write, so they all share a single line up to </Entry>.
                xmlFile.WriteLine("<Entry>")


                ' Reused for every field; each assignment replaces the previous field's text.
                Dim ValueToWrite As String = ""

                ' ID
                ValueToWrite = _ID.GetXmlText()
                ' Empty text gives a self-closing tag, so every field's element appears whenever
                ' the record is written. For example, a Name whose text is A produces
                ' <Name>A</Name>, and an empty one produces <Name/>.
                If ValueToWrite = "" Then
                    xmlFile.Write("<ID/>")
                Else
                    xmlFile.Write("<ID>" & ValueToWrite & "</ID>")
                End If
                ' Name
                ValueToWrite = _Name.GetXmlText()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Name/>")
                Else
                    xmlFile.Write("<Name>" & ValueToWrite & "</Name>")
                End If
                ' Description
                ValueToWrite = _Description.GetXmlText()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Description/>")
                Else
                    xmlFile.Write("<Description>" & ValueToWrite & "</Description>")
                End If
                ' AutoAssignPriority
                ValueToWrite = _AutoAssignPriority.WriteXml()
                ' The BoolDataItem's WriteXml returns a string here; it is the save-side
                ' counterpart of the ReadXml call used when loading.
                If ValueToWrite = "" Then
                    xmlFile.Write("<AutoAssignPriority/>")
                Else
                    xmlFile.Write("<AutoAssignPriority>" & ValueToWrite & "</AutoAssignPriority>")
                End If
                ' Type
                ValueToWrite = _Type.SaveToXml()
                ' SaveToXml is the counterpart of the LoadFromXml call that WriteXml uses for this
                ' field.
                If ValueToWrite = "" Then
                    xmlFile.Write("<Type/>")
                Else
                    xmlFile.Write("<Type>" & ValueToWrite & "</Type>")
                End If
                ' Entry
                ValueToWrite = _Entry.GetXmlText()
                ' Produces the nested <Entry> child inside the record's own <Entry> element, which
                ' the reader finds again with a relative lookup.
                If ValueToWrite = "" Then
                    xmlFile.Write("<Entry/>")
                Else
                    xmlFile.Write("<Entry>" & ValueToWrite & "</Entry>")
                End If
                ' NumberOfCirculatingItems
                ValueToWrite = _NumberOfCirculatingItems.SaveToXml()
                ' Setting field, saved with SaveToXml like Type.
                If ValueToWrite = "" Then
                    xmlFile.Write("<NumberOfCirculatingItems/>")
                Else
                    xmlFile.Write("<NumberOfCirculatingItems>" & ValueToWrite & "</NumberOfCirculatingItems>")
                End If
                ' Circulating
                ValueToWrite = _Circulating.GetXmlText()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Circulating/>")
                Else
                    xmlFile.Write("<Circulating>" & ValueToWrite & "</Circulating>")
                End If
                ' Circulating2
                ValueToWrite = _Circulating2.GetXmlText()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Circulating2/>")
                Else
                    xmlFile.Write("<Circulating2>" & ValueToWrite & "</Circulating2>")
                End If
                ' Circulating3
                ValueToWrite = _Circulating3.GetXmlText()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Circulating3/>")
                Else
                    xmlFile.Write("<Circulating3>" & ValueToWrite & "</Circulating3>")
                End If
                ' Circulating4
                ValueToWrite = _Circulating4.GetXmlText()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Circulating4/>")
                Else
                    xmlFile.Write("<Circulating4>" & ValueToWrite & "</Circulating4>")
                End If
                ' CalculateSlopeIntercept
                ValueToWrite = _CalculateSlopeIntercept.WriteXml()
                If ValueToWrite = "" Then
                    xmlFile.Write("<CalculateSlopeIntercept/>")
                Else
                    xmlFile.Write("<CalculateSlopeIntercept>" & ValueToWrite & "</CalculateSlopeIntercept>")
                End If
                ' st_V
                ValueToWrite = _stV.ToXmlValue()
                ' ToXmlValue is the save method for the DistanceNode, DoubleField and FlowPcuNode
                ' fields, paired with their LoadFromXml.
                If ValueToWrite = "" Then
                    xmlFile.Write("<st_V/>")
                Else
                    xmlFile.Write("<st_V>" & ValueToWrite & "</st_V>")
                End If
                ' st_E
                ValueToWrite = _stE.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<st_E/>")
                Else
                    xmlFile.Write("<st_E>" & ValueToWrite & "</st_E>")
                End If
                ' st_L
                ValueToWrite = _stL.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<st_L/>")
                Else
                    xmlFile.Write("<st_L>" & ValueToWrite & "</st_L>")
                End If
                ' st_R
                ValueToWrite = _stR.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<st_R/>")
                Else
                    xmlFile.Write("<st_R>" & ValueToWrite & "</st_R>")
                End If
                ' st_D
                ValueToWrite = _stD.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<st_D/>")
                Else
                    xmlFile.Write("<st_D>" & ValueToWrite & "</st_D>")
                End If
                ' st_PHI
                ValueToWrite = _stPHI.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<st_PHI/>")
                Else
                    xmlFile.Write("<st_PHI>" & ValueToWrite & "</st_PHI>")
                End If
                ' mi_VF
                ValueToWrite = _miVF.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_VF/>")
                Else
                    xmlFile.Write("<mi_VF>" & ValueToWrite & "</mi_VF>")
                End If
                ' mi_VM
                ValueToWrite = _miVM.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_VM/>")
                Else
                    xmlFile.Write("<mi_VM>" & ValueToWrite & "</mi_VM>")
                End If
                ' mi_E
                ValueToWrite = _miE.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_E/>")
                Else
                    xmlFile.Write("<mi_E>" & ValueToWrite & "</mi_E>")
                End If
                ' mi_LM
                ValueToWrite = _miLM.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_LM/>")
                Else
                    xmlFile.Write("<mi_LM>" & ValueToWrite & "</mi_LM>")
                End If
                ' mi_DIST
                ValueToWrite = _miDIST.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_DIST/>")
                Else
                    xmlFile.Write("<mi_DIST>" & ValueToWrite & "</mi_DIST>")
                End If
                ' mi_K
                ValueToWrite = _miK.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_K/>")
                Else
                    xmlFile.Write("<mi_K>" & ValueToWrite & "</mi_K>")
                End If
                ' mi_G50
                ValueToWrite = _miG50.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_G50/>")
                Else
                    xmlFile.Write("<mi_G50>" & ValueToWrite & "</mi_G50>")
                End If
                ' mi_KCI
                ValueToWrite = _miKCI.WriteXml()
                ' mi_KCI is a BoolDataItem, so it writes through WriteXml, unlike the mi_ fields
                ' around it that use ToXmlValue.
                If ValueToWrite = "" Then
                    xmlFile.Write("<mi_KCI/>")
                Else
                    xmlFile.Write("<mi_KCI>" & ValueToWrite & "</mi_KCI>")
                End If
                ' lr_CirculatingFlow
                ValueToWrite = _lrCirculatingFlow.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<lr_CirculatingFlow/>")
                Else
                    xmlFile.Write("<lr_CirculatingFlow>" & ValueToWrite & "</lr_CirculatingFlow>")
                End If
                ' lr_SEP
                ValueToWrite = _lrSEP.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<lr_SEP/>")
                Else
                    xmlFile.Write("<lr_SEP>" & ValueToWrite & "</lr_SEP>")
                End If
                ' Slope
                ValueToWrite = _Slope.ToXmlValue()
                If ValueToWrite = "" Then
                    xmlFile.Write("<Slope/>")
                Else
                    xmlFile.Write("<Slope>" & ValueToWrite & "</Slope>")
                End If
                ' Intercept
                ValueToWrite = _Intercept.ToXmlValue()
                ' Intercept is a FlowPcuNode, so its text comes from ToXmlValue, the same as
                ' lr_CirculatingFlow.
                If ValueToWrite = "" Then
                    xmlFile.Write("<Intercept/>")
                Else
                    xmlFile.Write("<Intercept>" & ValueToWrite & "</Intercept>")
                End If
                ' AnalysisSetDataGroup
                ValueToWrite = _AnalysisSetDataGroup.GetXmlText()
                ' Written with GetXmlText, matching the ReadXml used when loading this field.
                If ValueToWrite = "" Then
                    xmlFile.Write("<AnalysisSetDataGroup/>")
                Else
                    xmlFile.Write("<AnalysisSetDataGroup>" & ValueToWrite & "</AnalysisSetDataGroup>")
                End If
                ' Closed with WriteLine, so each record ends its own line and the next record
                ' starts on a new one.
                xmlFile.WriteLine("</Entry>")
            End If

        End Sub

#End Region

        ''' <summary>
        ''' A single handler serves all thirty-one fields through the Handles list. A new field
        ''' needs adding here as well as to both constructors, Dispose, AddChild, WriteXml and
        ''' WriteText, or that step will leave it out without any error.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _
            _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _
            _AutoAssignPriority.DataChangedEvent, _Type.DataChangedEvent, _Entry.DataChangedEvent, _
            _NumberOfCirculatingItems.DataChangedEvent, _Circulating.DataChangedEvent, _
            _Circulating2.DataChangedEvent, _Circulating3.DataChangedEvent, _Circulating4.DataChangedEvent, _
            _CalculateSlopeIntercept.DataChangedEvent, _stV.DataChangedEvent, _stE.DataChangedEvent, _
            _stL.DataChangedEvent, _stR.DataChangedEvent, _stD.DataChangedEvent, _stPHI.DataChangedEvent, _
            _miVF.DataChangedEvent, _miVM.DataChangedEvent, _miE.DataChangedEvent, _miLM.DataChangedEvent, _
            _miDIST.DataChangedEvent, _miK.DataChangedEvent, _miG50.DataChangedEvent, _miKCI.DataChangedEvent, _
            _lrCirculatingFlow.DataChangedEvent, _lrSEP.DataChangedEvent, _Slope.DataChangedEvent, _
            _Intercept.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            ' Re-raised with the child as sender rather than Me, so listeners can tell which field
            ' changed. The event is raised synchronously, so an exception from a listener
            ' propagates back to the field that reported the change.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
