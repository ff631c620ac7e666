' Keeps a set of error results as a node in the data model. An ErrorResultSet sits under an
' ErrorResultsContainer and owns a results filename, a file-present flag and a collection of
' ErrorResultItem children, each with an index, name, multiplier, present flag and CSV result.
' Both classes load their values from an XmlNode in WriteXml and write themselves out as tagged
' text in WriteText. Merge deep-copies an object by building a clone that takes only the schemas
' and then filling in the values with AddChild. Each owner re-raises its fields' DataChangedEvent,
' and disposing a set disposes every item it holds.
Imports System.Xml
Imports System.IO

Namespace TransytResults

    ''' <summary>
    ''' One block of error results: the filename and present flag for a results file, plus the list
    ''' of error items read from it, all tied to the "VErrorResults" schema element under the parent
    ''' container.
    ''' </summary>
    Public Class ErrorResultSet
        Implements IDisposable, Core.IModelObject, IResultsFile

#Region " Events "

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#End Region

#Region " Member Variables "

        ''' <summary>
        ''' Set by every constructor and cleared on Dispose, so Parent returns Nothing after
        ''' disposal.
        ''' </summary>
        Private m_ParentNetwork As ErrorResultsContainer
        ''' <summary>
        ''' Comes from the parent's schema in the normal constructors and from the source object in
        ''' the clone constructor, so merged copies keep the same schema element.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaModel.SchemaElement

#End Region

        Public ReadOnly Property Parent As ErrorResultsContainer
            Get
                Return m_ParentNetwork
            End Get
        End Property

        Private ReadOnly Property HierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me.m_ParentNetwork
            End Get
        End Property

#Region " Data Model Children (Attributes) "

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property ResultsFilename As Framework.DataModel.Types.MetaString Implements IResultsFile.ResultsFilename
            Get
                Return Me._ResultsFilename
            End Get
        End Property
        ''' <summary>
        ''' Declared WithEvents so RaiseGenericChangedEvent picks up its changes; setting it to
        ''' Nothing in Dispose also unhooks that handler.
        ''' </summary>
        Private WithEvents _ResultsFilename As Framework.DataModel.Types.MetaString

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property FilePresent As DataTypes.BoolDataItem Implements IResultsFile.FilePresent
            Get
                Return Me._FilePresent
            End Get
        End Property
        Private WithEvents _FilePresent As DataTypes.BoolDataItem

#End Region

#Region " Data Model Children (Elements) "

        ''' <summary>
        ''' Returns the same collection as ResultItems, seen through IResultsFile as an enumerable
        ''' of IResultItem, so code using the interface and code using the class see the same items.
        ''' </summary>
        Private ReadOnly Property ResultsFile_ResultItem As Core.ISchemaEnumerable(Of IResultItem) Implements IResultsFile.ResultItem
            Get
                Return Me._ResultItems
            End Get
        End Property

        <Core.CollectionItemAttribute(True, True)> Public ReadOnly Property ResultItems As Core.ISortableList(Of ErrorResultItem)
            Get
                Return Me._ResultItems
            End Get
        End Property
        Private WithEvents _ResultItems As Core.DataCollection(Of ErrorResultItem)

#End Region

#Region " Constructor. "

        Public Sub New(ByVal ParentIn As ErrorResultsContainer)
            Me.New(ParentIn, True)
        End Sub

        ''' <summary>
        ''' Looks up the schema by name on the parent, so ParentIn must not be Nothing and its
        ''' schema must have a "VErrorResults" child. The string names given to each field must
        ''' match the tags that WriteXml reads and WriteText writes.
        ''' </summary>
        Public Sub New(ByVal ParentIn As ErrorResultsContainer, ByVal SetDefaults As Boolean)
            Me.m_ParentNetwork = ParentIn
            Me.m_Schema = Me.m_ParentNetwork.Schema.Children("VErrorResults")

            Me._ResultsFilename = New Framework.DataModel.Types.MetaString(Me, "ResultsFilename")
            Me._FilePresent = New DataTypes.BoolDataItem(Me, "FilePresent")
            Me._ResultItems = New Core.DataCollection(Of ErrorResultItem)(Me, "ResultItem")

            ' Defaults are skipped when the caller is about to load values, as WriteXml does for
            ' its items.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ResultsFilename)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FilePresent)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor: it takes the schemas from ItemToClone but copies none of its values
        ''' and sets no defaults. Merge uses it and then calls AddChild to fill in the data.
        ''' </summary>
        Public Sub New(ByVal ParentIn As ErrorResultsContainer, ByVal ItemToClone As ErrorResultSet)
            Me.m_ParentNetwork = ParentIn
            Me.m_Schema = ItemToClone.Schema

            Me._ResultsFilename = New Framework.DataModel.Types.MetaString(Me, ItemToClone._ResultsFilename.Schema)
            Me._FilePresent = New DataTypes.BoolDataItem(Me, ItemToClone._FilePresent.Schema)
            Me._ResultItems = New Core.DataCollection(Of ErrorResultItem)(Me, ItemToClone._ResultItems.Schema)
        End Sub

#End Region

#Region " Disposal "

        Private m_Disposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return Me.m_Disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes the owned fields and every item, then drops the parent link. The m_Disposed
        ''' check makes a second call a no-op for the children.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_Disposed Then
                If disposing Then
                    Me._ResultsFilename.Dispose()
                    Me._ResultsFilename = Nothing

                    Me._FilePresent.Dispose()
                    Me._FilePresent = Nothing

                    ' Items are disposed before the collection is cleared, so no item is left
                    ' orphaned but still alive.
                    For Each checkResult As ErrorResultItem In Me._ResultItems
                        checkResult.Dispose()
                    Next
                    Me._ResultItems.Clear()
                    Me._ResultItems = Nothing

                    Me.m_ParentNetwork = Nothing
                End If
            End If
            ' Set outside the checks, so the object counts as disposed even when called with
            ' disposing False.
            Me.m_Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " Merge "

        ''' <summary>
        ''' Produces an independent copy parented to newParent, which must be an
        ''' ErrorResultsContainer or the CType fails. The clone takes schemas, AddChild copies
        ''' values, and items are merged one by one, so nothing is shared with this set.
        ''' </summary>
        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim errors As New ErrorResultSet(CType(newParent, ErrorResultsContainer), Me)
            errors.AddChild(Me)
            Return errors
        End Function

#End Region

#Region " AddChild "

        ''' <summary>
        ''' Replaces this set's contents with those of source, which must be an ErrorResultSet; any
        ''' other node type makes CType throw.
        ''' </summary>
        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            With CType(source, ErrorResultSet)
                Me._ResultsFilename.CopyFrom(._ResultsFilename)
                Me._FilePresent.CopyFrom(._FilePresent)

                ' Clearing first means repeated calls replace the items rather than add to them.
                ' Each source item is merged with Me as its parent, so a source with 3 items
                ' leaves this set with exactly 3 new item objects.
                Me._ResultItems.Clear()
                For Each checkResult As ErrorResultItem In ._ResultItems
                    Me._ResultItems.Add(DirectCast(checkResult.Merge(Me), ErrorResultItem))
                Next
            End With
        End Sub

#End Region

#Region " WriteXml "

        ''' <summary>
        ''' Loads values from sourceNode. A missing "ResultsFilename" or "FilePresent" child leaves
        ''' that field's current value unchanged.
        ''' </summary>
        Public Sub WriteXml(ByVal sourceNode As XmlNode) Implements Core.IModelObject.WriteXml

            Dim node As XmlNode

            node = sourceNode.SelectSingleNode("ResultsFilename")
            If node IsNot Nothing Then Me._ResultsFilename.ReadXml(node)

            node = sourceNode.SelectSingleNode("FilePresent")
            If node IsNot Nothing Then Me._FilePresent.ReadXml(node)

            ' Unlike the two fields above, the items are always replaced in full. A node with no
            ' "ResultItem" children leaves the collection empty, and the items keep their document
            ' order.
            Me._ResultItems.Clear()
            For Each resultItemNode As XmlNode In sourceNode.SelectNodes("ResultItem")
                ' Built without defaults so that only values present in the XML are set on the new
                ' item.
                Dim checkResult As New ErrorResultItem(Me, False) 'false to prevent defaults being set
                checkResult.WriteXml(resultItemNode)
                Me._ResultItems.Add(checkResult)
            Next
        End Sub

#End Region

#Region " WriteText "

        ''' <summary>
        ''' Writes the set as tagged text. Nothing at all is written, items included, when
        ''' PermittedTrafficChecker rejects this schema.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) = False Then Exit Sub

            writer.WriteLine("<VErrorResults>")
            Dim tempString As String

            ' An empty value becomes a self-closing tag; for example a filename of run1.out gives
            ' <ResultsFilename>run1.out</ResultsFilename>, while an empty one gives
            ' <ResultsFilename/>.
            tempString = Me._ResultsFilename.GetXmlText
            If tempString = "" Then
                writer.Write("<ResultsFilename/>")
            Else
                writer.Write("<ResultsFilename>" & tempString & "</ResultsFilename>")
            End If

            tempString = Me._FilePresent.WriteXml
            If tempString = "" Then
                writer.Write("<FilePresent/>")
            Else
                writer.Write("<FilePresent>" & tempString & "</FilePresent>")
            End If

            ' Each item runs its own permission check, so some items may be left out even when the
            ' set itself is written.
            For Each errorResult As ErrorResultItem In Me._ResultItems
                errorResult.WriteText(writer)
            Next

            writer.WriteLine("</VErrorResults>")
        End Sub

#End Region

#Region " Raise Generic Changed Event "

        ''' <summary>
        ''' Forwards the original sender and change arguments unchanged, so listeners on the set can
        ''' still tell which field or the item collection changed.
        ''' </summary>
        Private Sub RaiseGenericChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal changeType As Core.IDataChangeArgs) Handles _ResultsFilename.DataChangedEvent, _FilePresent.DataChangedEvent, _ResultItems.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, changeType)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' One error result entry inside an ErrorResultSet, tied to the "ResultItem" schema element
    ''' under its parent set's schema.
    ''' </summary>
    Public Class ErrorResultItem
        Implements IDisposable, Core.IModelObject, Framework.DataModel.IHasIndex, Core.IMembershipItem, Core.INamedItem, IResultItem

#Region " Events "

        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

#End Region

#Region " Member Variables "

        Private m_ParentErrorResults As ErrorResultSet
        Private ReadOnly m_Schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' Tracks membership for IMembershipItem. It starts as False and is changed only through
        ''' the IsInCollection setter.
        ''' </summary>
        Private m_isInCollection As Boolean = False

#End Region

        Public ReadOnly Property Parent As ErrorResultSet
            Get
                Return m_ParentErrorResults
            End Get
        End Property

        Private ReadOnly Property HierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return Me.m_ParentErrorResults
            End Get
        End Property

#Region " Data Model Children (Attributes) "

        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
            Get
                Return Me.m_Schema
            End Get
        End Property

        Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
            Get
                Return Me.m_isInCollection
            End Get
            Set(ByVal value As Boolean)
                Me.m_isInCollection = value
            End Set
        End Property

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Index As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return Me._AttIndex
            End Get
        End Property
        Private WithEvents _AttIndex As DataTypes.ResultIntField

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements IResultItem.Name, Core.INamedItem.Name
            Get
                Return Me._Name
            End Get
        End Property
        Private WithEvents _Name As Framework.DataModel.Types.MetaString

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Multiplier As DataTypes.DoubleField Implements IResultItem.Multiplier
            Get
                Return Me._Multiplier
            End Get
        End Property
        Private WithEvents _Multiplier As DataTypes.DoubleField

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Present As DataTypes.BoolDataItem Implements IResultItem.Present
            Get
                Return Me._Present
            End Get
        End Property
        Private WithEvents _Present As DataTypes.BoolDataItem

        <Core.CollectionItemAttribute(True, False)> Public ReadOnly Property Result As Framework.DataModel.Types.MetaCSV Implements IResultItem.Result
            Get
                Return Me._Result
            End Get
        End Property
        Private WithEvents _Result As Framework.DataModel.Types.MetaCSV

#End Region

#Region " Constructor. "

        Public Sub New(ByVal parentIn As ErrorResultSet)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Needs a non-Nothing parent whose schema has a "ResultItem" child. setDefaults False is
        ''' used when loading from XML so that the loaded values are not mixed with defaults.
        ''' </summary>
        Public Sub New(ByVal parentIn As ErrorResultSet, ByVal setDefaults As Boolean)
            Me.m_ParentErrorResults = parentIn
            Me.m_Schema = Me.m_ParentErrorResults.Schema.Children("ResultItem")

            Me._AttIndex = New DataTypes.ResultIntField(Me, "Index")
            Me._Name = New Framework.DataModel.Types.MetaString(Me, "Name")
            Me._Multiplier = New DataTypes.DoubleField(Me, "Multiplier")
            Me._Present = New DataTypes.BoolDataItem(Me, "Present")
            Me._Result = New Framework.DataModel.Types.MetaCSV(Me, "Result")

            If setDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Name)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Multiplier)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Present)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Result)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor: it copies the schemas of itemToClone's fields but no values. Merge
        ''' relies on AddChild afterwards to copy the data.
        ''' </summary>
        Public Sub New(ByVal parentIn As ErrorResultSet, ByVal itemToClone As ErrorResultItem)
            Me.m_ParentErrorResults = parentIn
            Me.m_Schema = itemToClone.Schema

            Me._AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
            Me._Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
            Me._Multiplier = New DataTypes.DoubleField(Me, itemToClone._Multiplier.Schema)
            Me._Present = New DataTypes.BoolDataItem(Me, itemToClone._Present.Schema)
            Me._Result = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Result.Schema)
        End Sub

#End Region

#Region " Disposal "

        Private m_Disposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return Me.m_Disposed
            End Get
        End Property

        ''' <summary>
        ''' Disposes all five fields and clears the parent link once. m_Disposed is set even when
        ''' disposing is False.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.m_Disposed Then
                If disposing Then
                    Me._AttIndex.Dispose()
                    Me._AttIndex = Nothing
                    Me._Name.Dispose()
                    Me._Name = Nothing
                    Me._Multiplier.Dispose()
                    Me._Multiplier = Nothing
                    Me._Present.Dispose()
                    Me._Present = Nothing
                    Me._Result.Dispose()
                    Me._Result = Nothing

                    Me.m_ParentErrorResults = Nothing
                End If
            End If
            Me.m_Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " Merge "

        ''' <summary>
        ''' Returns a new item parented to newParent, which must be an ErrorResultSet.
        ''' ErrorResultSet.AddChild calls this for each item so that copies belong to the new set.
        ''' </summary>
        Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim errorItem As New ErrorResultItem(CType(newParent, ErrorResultSet), Me)
            errorItem.AddChild(Me)
            Return errorItem
        End Function

#End Region

#Region " AddChild "

        ''' <summary>
        ''' Copies every field value from source, which must be an ErrorResultItem or the CType
        ''' throws. It does not change the parent or IsInCollection.
        ''' </summary>
        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            With CType(source, ErrorResultItem)
                Me._AttIndex.CopyFrom(._AttIndex)
                Me._Name.CopyFrom(._Name)
                Me._Multiplier.CopyFrom(._Multiplier)
                Me._Present.CopyFrom(._Present)
                Me._Result.CopyFrom(._Result)
            End With
        End Sub

#End Region

#Region " WriteXml "

        ''' <summary>
        ''' Loads values from sourceNode, reading Index from the XML attribute and the other fields
        ''' from child elements. Any part that is missing leaves the current value untouched.
        ''' </summary>
        Public Sub WriteXml(ByVal sourceNode As Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim nodeItem As XmlNode

            nodeItem = sourceNode.SelectSingleNode("@Index")
            If nodeItem IsNot Nothing Then Me._AttIndex.LoadFromXml(nodeItem)

            nodeItem = sourceNode.SelectSingleNode("Name")
            If nodeItem IsNot Nothing Then Me._Name.ReadXml(nodeItem)

            nodeItem = sourceNode.SelectSingleNode("Multiplier")
            If nodeItem IsNot Nothing Then Me._Multiplier.LoadFromXml(nodeItem)

            nodeItem = sourceNode.SelectSingleNode("Present")
            If nodeItem IsNot Nothing Then Me._Present.ReadXml(nodeItem)

            nodeItem = sourceNode.SelectSingleNode("Result")
            If nodeItem IsNot Nothing Then Me._Result.ReadXml(nodeItem)

        End Sub

#End Region

#Region " WriteText "

        ''' <summary>
        ''' Skips the whole item when its schema is not permitted. Index is always written as an
        ''' attribute, even when empty, so a blank index comes out as Index="".
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_Schema) = False Then Exit Sub

            writer.Write("<ResultItem")

            writer.Write(" Index=""" & Me._AttIndex.ToXmlValue & """")

            writer.WriteLine(">")
            Dim tempString As String

            tempString = Me._Name.GetXmlText
            If tempString = "" Then
                writer.Write("<Name/>")
            Else
                writer.Write("<Name>" & tempString & "</Name>")
            End If

            ' The same empty-value rule as the other fields: an empty ToXmlValue gives
            ' <Multiplier/>, otherwise the text is placed between the tags.
            tempString = Me._Multiplier.ToXmlValue
            If tempString = "" Then
                writer.Write("<Multiplier/>")
            Else
                writer.Write("<Multiplier>" & tempString & "</Multiplier>")
            End If

            tempString = Me._Present.WriteXml
            If tempString = "" Then
                writer.Write("<Present/>")
            Else
                writer.Write("<Present>" & tempString & "</Present>")
            End If

            tempString = Me._Result.WriteXml
            If tempString = "" Then
                writer.Write("<Result/>")
            Else
                writer.Write("<Result>" & tempString & "</Result>")
            End If

            writer.WriteLine("</ResultItem>")

        End Sub

#End Region

#Region " Raise Generic Changed Event "

        ''' <summary>
        ''' Re-raises changes from all five fields with the original sender, so the owning set's
        ''' collection can report which item field changed.
        ''' </summary>
        Private Sub RaiseGenericChangedEvent(ByVal sender As Core.IHierarchyNode, ByVal changeType As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Present.DataChangedEvent, _Result.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, changeType)
        End Sub

#End Region

    End Class

End Namespace
