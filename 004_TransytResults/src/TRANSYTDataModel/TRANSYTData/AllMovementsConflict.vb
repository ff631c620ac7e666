' Holds the result fields of a single conflict entry beneath an AllMovements parent, one framework
' field object per value, and keeps them in step with the model's schema, events and XML. Each
' constructor builds every field against the "Conflict" schema element, or against the schemas of
' an item being cloned. Changes raised by any field are re-raised through this object's own
' DataChangedEvent. WriteXml pulls values in from an XML node, WriteText streams them back out as
' a Conflict element, and Merge/AddChild copy values between instances. GetControllingObject
' climbs the parent chain to resolve the link or traffic stream that ControllingType points at.
Imports Framework.DataModel
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Implements the model-object, indexed-item, membership and IConflict contracts, so collections
''' and result views can treat it through those interfaces rather than its concrete type.
''' </summary>
Public Class AllMovementsConflict
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements Core.IMembershipItem
    Implements TransytResults.IConflict


#Region "All Movements Conflict Member Variables "
    ''' <summary>
    ''' Owning AllMovements node, set once by each constructor and cleared by Dispose;
    ''' GetControllingObject starts its climb up the hierarchy from here.
    ''' </summary>
    Private _Parent As TransytResults.AllMovements
    ''' <summary>
    ''' Set in the constructors and never reassigned; it is either the parent's "Conflict" child
    ''' schema or the schema shared with a cloned item.
    ''' </summary>
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Plain stored flag that starts False; nothing in this class changes it apart from the setter.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    Private _IsDisposed As Boolean

    ''' <summary>
    ''' Raised only from DataChangedHandler, carrying the original sender and arguments from
    ''' whichever child field changed.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region

#Region "All Movements Conflict Properties"
    Public ReadOnly Property Parent() As TransytResults.AllMovements
        Get
            Return _Parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent through IHierarchyNode as a plain IModelObject, so the public Parent
    ''' property can stay strongly typed as AllMovements.
    ''' </summary>
    Private ReadOnly Property ParentNode() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return _Schema
        End Get
    End Property

    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(ByVal value As Boolean)
            _IsInCollection = value
        End Set
    End Property
#End Region

#Region "All Movements Conflict Constructors"
    ' Constructor
    ' Default constructor called in normal code
    Public Sub New(ByVal parentIn As TransytResults.AllMovements)
        ' Delegates with SetDefaults True, so every field gets its initial value.
        Me.New(parentIn, True)
    End Sub

    ' Constructor
    ' SetDefaults if called from a merge or equivalient routine 
    ' that does set defaults as appropriate for the context
    Public Sub New(ByVal parentIn As TransytResults.AllMovements, ByVal SetDefaults As Boolean)
        ' parentIn must not be Nothing, because the next line reads its Schema.
        _Parent = parentIn

        ' Looks the schema up by the name "Conflict", so the parent's schema must have a child of
        ' that name or construction fails here.
        _Schema = _Parent.Schema.Children("Conflict")

        ' Assigning to the WithEvents fields also hooks each one to DataChangedHandler, so a field
        ' raising a change during construction is already forwarded.
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _ControllingType = New TransytResults.ControllingTypeNode(Me, "ControllingType")
        _ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
        _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
        _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingFromTrafficStream")
        _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingToTrafficStream")
        _PercentageOpposing = New DataTypes.IntNode(Me, "PercentageOpposing")
        _SlopeCoefficient = New DataTypes.DoubleField(Me, "SlopeCoefficient")
        _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, "UpstreamSignalsVisible")
        _ConflictShift = New DataTypes.IntNode(Me, "ConflictShift")
        _ConflictDuration = New DataTypes.IntNode(Me, "ConflictDuration")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")


        ' Callers such as merge routines pass False to skip these calls, because they supply
        ' values themselves straight afterwards; AnalysisSetDataGroup is created but does not pass
        ' through InitializeFieldValue here.
        If SetDefaults Then
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingLink)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingFromTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllingToTrafficStream)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOpposing)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SlopeCoefficient)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UpstreamSignalsVisible)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictShift)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConflictDuration)
        End If
    End Sub

    ' Constructor
    ' Used when cloning, takes the schema of the item to clone
    Public Sub New(ByVal parentIn As TransytResults.AllMovements, ByVal itemToClone As AllMovementsConflict)
        ' Clone path: the new item takes the same schema objects as itemToClone but copies no
        ' values and sets no defaults; Merge fills the values in afterwards through AddChild.
        _Parent = parentIn

        ' Reuses the source item's schema, so the clone does not need the parent's "Conflict"
        ' child lookup.
        _Schema = itemToClone.Schema

        ' Every field schema is read from itemToClone, so that item must not have been disposed;
        ' its fields would be Nothing and this line would throw NullReferenceException.
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _ControllingType = New TransytResults.ControllingTypeNode(Me, itemToClone._ControllingType.Schema)
        _ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
        _ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
        _ControllingFromTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingFromTrafficStream.Schema)
        _ControllingToTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingToTrafficStream.Schema)
        _PercentageOpposing = New DataTypes.IntNode(Me, itemToClone._PercentageOpposing.Schema)
        _SlopeCoefficient = New DataTypes.DoubleField(Me, itemToClone._SlopeCoefficient.Schema)
        _UpstreamSignalsVisible = New DataTypes.BoolDataItem(Me, itemToClone._UpstreamSignalsVisible.Schema)
        _ConflictShift = New DataTypes.IntNode(Me, itemToClone._ConflictShift.Schema)
        _ConflictDuration = New DataTypes.IntNode(Me, itemToClone._ConflictDuration.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub
#End Region

#Region "All Movements Conflict Dispose routines"
    ' Dispose Routine. Since this class references 
    ' Siblings and Parents it MUST support Dispose to 
    ' prevent memory leaks, as well as dispose of any 
    ' other owned classes
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IMembershipItem.IsDisposed
        Get
            Return _IsDisposed
        End Get
    End Property
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' A repeat call finds the flag already set and skips all cleanup, so each field is
        ' disposed at most once.
        If Not _IsDisposed Then
            If disposing Then
                ' dispose of all owned attributes, compounds and collections here
                ' then set the parent to null

                _AttIndex.Dispose()
                ' Setting a WithEvents field to Nothing also detaches DataChangedHandler from it,
                ' so a disposed field can no longer push change events through this object.
                _AttIndex = Nothing


                _Description.Dispose()
                _Description = Nothing


                _ControllingType.Dispose()
                _ControllingType = Nothing


                _ControllingLink.Dispose()
                _ControllingLink = Nothing


                _ControllingTrafficStream.Dispose()
                _ControllingTrafficStream = Nothing


                _ControllingFromTrafficStream.Dispose()
                _ControllingFromTrafficStream = Nothing


                _ControllingToTrafficStream.Dispose()
                _ControllingToTrafficStream = Nothing


                _PercentageOpposing.Dispose()
                _PercentageOpposing = Nothing


                _SlopeCoefficient.Dispose()
                _SlopeCoefficient = Nothing


                _UpstreamSignalsVisible.Dispose()
                _UpstreamSignalsVisible = Nothing


                _ConflictShift.Dispose()
                _ConflictShift = Nothing


                _ConflictDuration.Dispose()
                _ConflictDuration = Nothing


                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing


                ' Cleared last, after the children, so the parent reference is dropped only once
                ' nothing owned still hangs off this node; after this GetControllingObject cannot
                ' walk the hierarchy.
                _Parent = Nothing
            End If
        End If
        ' Set outside the disposing branch, so a call with disposing False marks the object
        ' disposed without releasing any field.
        _IsDisposed = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "All Movements Conflict Clone and Merge routines"
    ' Clone Routine only used for compound items instantiated automatically.
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' parentIn must be an AllMovements; any other IModelObject makes CType throw
        ' InvalidCastException.
        Dim typedParent As TransytResults.AllMovements = CType(parentIn, TransytResults.AllMovements)
        ' The clone constructor only creates empty fields with matching schemas under the new
        ' parent.
        Dim clonedItemToReturn As New AllMovementsConflict(typedParent, Me)
        ' Copying happens after construction and goes from this item into the clone; without this
        ' step the returned item would carry no values.
        clonedItemToReturn.AddChild(Me)
        Return clonedItemToReturn
    End Function

    ' Merge routine only used for compound items instantiated automatically.
    Public Sub AddChild(ByVal dataObjectIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        ' Accepts only another AllMovementsConflict; other node types throw InvalidCastException
        ' on this cast.
        Dim iM As TRANSYTDataModel.TRANSYTData.AllMovementsConflict = CType(dataObjectIn, TRANSYTDataModel.TRANSYTData.AllMovementsConflict)
        ' Each value is copied from the incoming item into this item's existing field objects, so
        ' this item keeps its own field instances, parent and event hooks.
        _AttIndex.CopyFrom(iM._AttIndex)
        _Description.CopyFrom(iM._Description)
        _ControllingType.CopyFrom(iM._ControllingType)
        _ControllingLink.CopyFrom(iM._ControllingLink)
        _ControllingTrafficStream.CopyFrom(iM._ControllingTrafficStream)
        _ControllingFromTrafficStream.CopyFrom(iM._ControllingFromTrafficStream)
        _ControllingToTrafficStream.CopyFrom(iM._ControllingToTrafficStream)
        _PercentageOpposing.CopyFrom(iM._PercentageOpposing)
        _SlopeCoefficient.CopyFrom(iM._SlopeCoefficient)
        _UpstreamSignalsVisible.CopyFrom(iM._UpstreamSignalsVisible)
        _ConflictShift.CopyFrom(iM._ConflictShift)
        _ConflictDuration.CopyFrom(iM._ConflictDuration)
        ' AnalysisSetDataGroup is a SimpleDataItem and is combined through AddChild instead of
        ' CopyFrom, unlike every other field.
        _AnalysisSetDataGroup.AddChild(iM._AnalysisSetDataGroup)
    End Sub

    ' Merge routine only used for compound items instantiated automatically.
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        ' Despite its name, this method reads values from xmlNode into the fields; nothing is
        ' written to the node.
        Dim tempXmlNode As System.Xml.XmlNode

        ' Load the attributes
        tempXmlNode = xmlNode.SelectSingleNode("@Index")
        ' Index is read from an attribute, not an element; when the attribute is absent the field
        ' keeps whatever value it already had.
        If Not tempXmlNode Is Nothing Then
            _AttIndex.LoadFromXml(tempXmlNode)
        End If

        ' Load the owned metaSimpleString elements
        ' Load Owned simple type variables (without datatypes)
        tempXmlNode = xmlNode.SelectSingleNode("Description")
        ' Each child element is optional; a missing element leaves the matching field untouched,
        ' so a partial node updates only the values it contains. MetaString and SimpleDataItem
        ' fields load through ReadXml, while the typed nodes use LoadFromXml.
        If Not tempXmlNode Is Nothing Then
            _Description.ReadXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ControllingType")
        If Not tempXmlNode Is Nothing Then
            _ControllingType.LoadFromXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ControllingLink")
        If Not tempXmlNode Is Nothing Then
            _ControllingLink.ReadXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ControllingTrafficStream")
        If Not tempXmlNode Is Nothing Then
            _ControllingTrafficStream.ReadXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ControllingFromTrafficStream")
        If Not tempXmlNode Is Nothing Then
            _ControllingFromTrafficStream.ReadXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ControllingToTrafficStream")
        If Not tempXmlNode Is Nothing Then
            _ControllingToTrafficStream.ReadXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("PercentageOpposing")
        If Not tempXmlNode Is Nothing Then
            _PercentageOpposing.LoadFromXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("SlopeCoefficient")
        If Not tempXmlNode Is Nothing Then
            _SlopeCoefficient.LoadFromXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("UpstreamSignalsVisible")
        If Not tempXmlNode Is Nothing Then
            _UpstreamSignalsVisible.ReadXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ConflictShift")
        If Not tempXmlNode Is Nothing Then
            _ConflictShift.LoadFromXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("ConflictDuration")
        If Not tempXmlNode Is Nothing Then
            _ConflictDuration.LoadFromXml(tempXmlNode)
        End If
        tempXmlNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not tempXmlNode Is Nothing Then
            _AnalysisSetDataGroup.ReadXml(tempXmlNode)
        End If
    End Sub

    ' Write routine only used for compound items instantiated automatically.
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim initialStringValue As String


        ' When the checker rejects this schema, nothing at all is written, not even an empty
        ' Conflict tag.
        If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

            ' Start the class tag
            streamWriter.Write("<Conflict")

            ' Write the attributes
            streamWriter.Write(" Index=""")
            ' Index is emitted as an attribute on the opening tag, matching the "@Index" attribute
            ' that WriteXml reads back.
            streamWriter.Write(_AttIndex.ToXmlValue())
            streamWriter.Write("""")

            ' Close the class tag
            streamWriter.WriteLine(">")

            initialStringValue = _Description.GetXmlText()
            ' An empty value becomes a self-closing tag: "" produces "<Description/>", while "abc"
            ' produces "<Description>abc</Description>"; the child elements are written without
            ' line breaks between them.
            If initialStringValue = "" Then
                streamWriter.Write("<Description/>")
            Else
                streamWriter.Write("<Description>" + initialStringValue + "</Description>")
            End If
            ' ControllingType is serialised through its StringNodeBase view with SaveToXml,
            ' whereas the other string fields use GetXmlText.
            initialStringValue = CType(_ControllingType, DataTypes.StringNodeBase).SaveToXml()
            If initialStringValue = "" Then
                streamWriter.Write("<ControllingType/>")
            Else
                streamWriter.Write("<ControllingType>" + initialStringValue + "</ControllingType>")
            End If
            initialStringValue = _ControllingLink.GetXmlText()
            If initialStringValue = "" Then
                streamWriter.Write("<ControllingLink/>")
            Else
                streamWriter.Write("<ControllingLink>" + initialStringValue + "</ControllingLink>")
            End If
            initialStringValue = _ControllingTrafficStream.GetXmlText()
            If initialStringValue = "" Then
                streamWriter.Write("<ControllingTrafficStream/>")
            Else
                streamWriter.Write("<ControllingTrafficStream>" + initialStringValue + "</ControllingTrafficStream>")
            End If
            initialStringValue = _ControllingFromTrafficStream.GetXmlText()
            If initialStringValue = "" Then
                streamWriter.Write("<ControllingFromTrafficStream/>")
            Else
                streamWriter.Write("<ControllingFromTrafficStream>" + initialStringValue + "</ControllingFromTrafficStream>")
            End If
            initialStringValue = _ControllingToTrafficStream.GetXmlText()
            If initialStringValue = "" Then
                streamWriter.Write("<ControllingToTrafficStream/>")
            Else
                streamWriter.Write("<ControllingToTrafficStream>" + initialStringValue + "</ControllingToTrafficStream>")
            End If
            ' The numeric, boolean and group fields each supply their own text through their
            ' type's method (SaveToXml, ToXmlValue, WriteXml or GetXmlText), and the same
            ' empty-to-self-closing rule applies to each.
            initialStringValue = _PercentageOpposing.SaveToXml()
            If initialStringValue = "" Then
                streamWriter.Write("<PercentageOpposing/>")
            Else
                streamWriter.Write("<PercentageOpposing>" + initialStringValue + "</PercentageOpposing>")
            End If
            initialStringValue = _SlopeCoefficient.ToXmlValue()
            If initialStringValue = "" Then
                streamWriter.Write("<SlopeCoefficient/>")
            Else
                streamWriter.Write("<SlopeCoefficient>" + initialStringValue + "</SlopeCoefficient>")
            End If
            initialStringValue = _UpstreamSignalsVisible.WriteXml()
            If initialStringValue = "" Then
                streamWriter.Write("<UpstreamSignalsVisible/>")
            Else
                streamWriter.Write("<UpstreamSignalsVisible>" + initialStringValue + "</UpstreamSignalsVisible>")
            End If
            initialStringValue = _ConflictShift.SaveToXml()
            If initialStringValue = "" Then
                streamWriter.Write("<ConflictShift/>")
            Else
                streamWriter.Write("<ConflictShift>" + initialStringValue + "</ConflictShift>")
            End If
            initialStringValue = _ConflictDuration.SaveToXml()
            If initialStringValue = "" Then
                streamWriter.Write("<ConflictDuration/>")
            Else
                streamWriter.Write("<ConflictDuration>" + initialStringValue + "</ConflictDuration>")
            End If
            initialStringValue = _AnalysisSetDataGroup.GetXmlText()
            If initialStringValue = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" + initialStringValue + "</AnalysisSetDataGroup>")
            End If
            ' Close the class tag
            streamWriter.WriteLine("</Conflict>")

        End If

    End Sub

#End Region

#Region "All Movements Conflict Data Changed/Child Property Changed routines"
    ' Child property changed routine
    Private Sub DataChangedHandler(ByVal dataObject As Core.IHierarchyNode, ByVal CollectionChangeInfoIn As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _ControllingTrafficStream.DataChangedEvent, _ControllingFromTrafficStream.DataChangedEvent, _ControllingToTrafficStream.DataChangedEvent, _PercentageOpposing.DataChangedEvent, _SlopeCoefficient.DataChangedEvent, _UpstreamSignalsVisible.DataChangedEvent, _ConflictShift.DataChangedEvent, _ConflictDuration.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        ' Handles the change event of all thirteen child fields and passes on the original sender
        ' and arguments, so listeners above can tell which field changed.
        RaiseEvent DataChangedEvent(dataObject, CollectionChangeInfoIn)
    End Sub

#End Region

#Region "All Movements Conflict Attributes"
    ''' <summary>
    ''' Exposed as the IHasIndex index; its value round-trips through the Index attribute of the
    ''' Conflict element.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    ''' <summary>
    ''' Each of these read-only properties returns the live field object, not a copy of its value,
    ''' so callers edit the stored value in place and their changes raise DataChangedEvent.
    ''' </summary>
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements TransytResults.IConflict.Description
        Get
            Return _Description
        End Get
    End Property

    Private WithEvents _ControllingType As TransytResults.ControllingTypeNode
    ''' <summary>
    ''' The value of this node decides which of the ControllingLink, ControllingTrafficStream or
    ''' ControllingFromTrafficStream fields GetControllingObject reads.
    ''' </summary>
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ControllingType() As TransytResults.ControllingTypeNode Implements TransytResults.IConflict.ControllingType
        Get
            Return _ControllingType
        End Get
    End Property

    Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ControllingLink() As Framework.DataModel.Types.MetaString Implements TransytResults.IConflict.ControllingLink
        Get
            Return _ControllingLink
        End Get
    End Property

    Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ControllingTrafficStream() As Framework.DataModel.Types.MetaString Implements TransytResults.IConflict.ControllingTrafficStream
        Get
            Return _ControllingTrafficStream
        End Get
    End Property

    Private WithEvents _ControllingFromTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ControllingFromTrafficStream() As Framework.DataModel.Types.MetaString Implements TransytResults.IConflict.ControllingFromTrafficStream
        Get
            Return _ControllingFromTrafficStream
        End Get
    End Property

    Private WithEvents _ControllingToTrafficStream As Framework.DataModel.Types.MetaString
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ControllingToTrafficStream() As Framework.DataModel.Types.MetaString Implements TransytResults.IConflict.ControllingToTrafficStream
        Get
            Return _ControllingToTrafficStream
        End Get
    End Property

    Private WithEvents _PercentageOpposing As DataTypes.IntNode
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property PercentageOpposing() As DataTypes.IntNode Implements TransytResults.IConflict.PercentageOpposing
        Get
            Return _PercentageOpposing
        End Get
    End Property

    Private WithEvents _SlopeCoefficient As DataTypes.DoubleField
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property SlopeCoefficient() As DataTypes.DoubleField Implements TransytResults.IConflict.SlopeCoefficient
        Get
            Return _SlopeCoefficient
        End Get
    End Property

    Private WithEvents _UpstreamSignalsVisible As DataTypes.BoolDataItem
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property UpstreamSignalsVisible() As DataTypes.BoolDataItem Implements TransytResults.IConflict.UpstreamSignalsVisible
        Get
            Return _UpstreamSignalsVisible
        End Get
    End Property

    Private WithEvents _ConflictShift As DataTypes.IntNode
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ConflictShift() As DataTypes.IntNode Implements TransytResults.IConflict.ConflictShift
        Get
            Return _ConflictShift
        End Get
    End Property

    Private WithEvents _ConflictDuration As DataTypes.IntNode
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ConflictDuration() As DataTypes.IntNode Implements TransytResults.IConflict.ConflictDuration
        Get
            Return _ConflictDuration
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements TransytResults.IConflict.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

#End Region

#Region "All Movements Conflict public methods"

    Public Function GetControllingObject() As Object
        Dim controllingObjectToReturn As Object

        ' Branches on the controlling kind; each case reads a different identifier field, and only
        ' one of them is used per call.
        Select Case ControllingType.Value

            Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                ' Climbs seven Parent levels up to the object that offers FindLink and
                ' FindTrafficStream, so this only works while the full chain of parents is
                ' attached. Link and LinkShare both look up ControllingLink and return that link's
                ' MajorLinkObj.
                controllingObjectToReturn = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.FindLink(ControllingLink.Value).MajorLinkObj
            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                ' A TrafficStream controller is found by wrapping the ControllingTrafficStream
                ' text in an ArmTrafficStreamId.
                controllingObjectToReturn = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(ControllingTrafficStream.Value))
            Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                ' For a movement, the stream is looked up from ControllingFromTrafficStream alone;
                ' ControllingToTrafficStream plays no part in the lookup.
                controllingObjectToReturn = Me.Parent.Parent.Parent.Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(ControllingFromTrafficStream.Value))
            Case Else
                ' Any ControllingType value outside the listed kinds throws
                ' NotImplementedException instead of returning Nothing.
                Throw New System.NotImplementedException("Unknown Control Item")
        End Select
        Return controllingObjectToReturn

    End Function

#End Region

End Class
End Namespace
