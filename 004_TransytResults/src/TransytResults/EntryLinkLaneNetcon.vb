Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports BendContracts
Imports Framework.DataModel.Types

Namespace TransytResults

    Public Class EntryLinkLaneNetcon
        Implements IDisposable
        Implements IModelObject
        Implements IMovementSettings

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Dim _Parent As EntryLinkLane
        Private ReadOnly _Schema As SchemaElement

        Private WithEvents _Bends As EntryLinkLaneNetconBends
        Private WithEvents _LeftUserMovement As BoolDataItem
        Private WithEvents _AheadUserMovement As BoolDataItem
        Private WithEvents _RightUserMovement As BoolDataItem
        Private WithEvents _AutoSetUserMovements As BoolDataItem
        Private WithEvents _ShowPedDoubleHead As BoolDataItem

        Private _IsDisposed As Boolean

        Public ReadOnly Property Parent() As EntryLinkLane
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' This is the same parent seen through IHierarchyNode. It becomes Nothing after Dispose.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        Private ReadOnly Property IMovementSettings_Bends() As IBendCollection Implements IMovementSettings.Bends
            Get
                Return _Bends
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property Bends() As EntryLinkLaneNetconBends
            Get
                Return _Bends
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property LeftUserMovement() As BoolDataItem Implements IMovementSettings.LeftUserMovement
            Get
                Return _LeftUserMovement
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property AheadUserMovement() As BoolDataItem Implements IMovementSettings.AheadUserMovement
            Get
                Return _AheadUserMovement
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property RightUserMovement() As BoolDataItem Implements IMovementSettings.RightUserMovement
            Get
                Return _RightUserMovement
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property AutoSetUserMovements() As BoolDataItem Implements IMovementSettings.AutoSetUserMovements
            Get
                Return _AutoSetUserMovements
            End Get
        End Property

        ''' <summary>
        ''' For each controlled network node, sets whether to show and optimise a pedestrian stage movement as double headed green/green or single headed.
        ''' </summary>
        <CollectionItem(True, False)> Public ReadOnly Property ShowPedDoubleHead() As BoolDataItem Implements IMovementSettings.ShowPedDoubleHead
            Get
                Return _ShowPedDoubleHead
            End Get
        End Property

        ''' <remarks>Constructor for new instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLane)
            ' This always applies defaults. Use the two-argument form with False when the values
            ' will be loaded straight after, as EntryLinkLaneNetconBends.WriteXml does for bends.
            Me.New(parentIn, True)
        End Sub

        ''' <remarks>Constructor for new instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLane, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' The schema is looked up by element name under the parent's schema, so parentIn must
            ' not be Nothing here.
            _Schema = _Parent.Schema.Children("Netcon")

            ' SetDefaults is passed on. With True the new Netcon starts with two default bends;
            ' with False its bend list starts empty and the five switches are not defaulted.
            _Bends = New EntryLinkLaneNetconBends(Me, SetDefaults)
            _LeftUserMovement = New BoolDataItem(Me, "LeftUserMovement")
            _AheadUserMovement = New BoolDataItem(Me, "AheadUserMovement")
            _RightUserMovement = New BoolDataItem(Me, "RightUserMovement")
            _AutoSetUserMovements = New BoolDataItem(Me, "AutoSetUserMovements")
            _ShowPedDoubleHead = New BoolDataItem(Me, "ShowPedDoubleHead")

            'default attributes
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_LeftUserMovement)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AheadUserMovement)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_RightUserMovement)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoSetUserMovements)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ShowPedDoubleHead)
            End If
        End Sub

        ''' <remarks>Constructor for cloned instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLane, ByVal itemToClone As EntryLinkLaneNetcon)
            ' Only schemas are taken from itemToClone here, not values, and parentIn is never
            ' read. A caller that wants the data must follow with AddChild, as Merge does.
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _Bends = New EntryLinkLaneNetconBends(Me, itemToClone._Bends)

            'clone attributes
            _LeftUserMovement = New BoolDataItem(Me, itemToClone._LeftUserMovement.Schema)

            _AheadUserMovement = New BoolDataItem(Me, itemToClone._AheadUserMovement.Schema)

            _RightUserMovement = New BoolDataItem(Me, itemToClone._RightUserMovement.Schema)

            _AutoSetUserMovements = New BoolDataItem(Me, itemToClone._AutoSetUserMovements.Schema)

            _ShowPedDoubleHead = New BoolDataItem(Me, itemToClone._ShowPedDoubleHead.Schema)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        'IMPLEMENTATION OF IDisposable
        ''' <summary> Dispose(bool disposing) executes in two distinct scenarios.
        ''' If disposing equals true, the method has been called directly
        ''' or indirectly by a user's code. Managed and unmanaged resources
        ''' can be disposed.
        ''' If disposing equals false, the method has been called by the 
        ''' runtime from inside the finalizer and you should not reference 
        ''' other objects. Only unmanaged resources can be disposed.</summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Check to see if Dispose has already been called.
            If Not Me._IsDisposed Then
                ' If disposing equals true, dispose all managed and unmanaged resources.
                If disposing Then
                    ' Dispose managed resources.

                    'Dispose children
                    _Bends.Dispose()
                    ' Clearing a WithEvents field also detaches This_DataChanged from the disposed
                    ' child. After Dispose every item property returns Nothing, so callers should
                    ' check IsDisposed first.
                    _Bends = Nothing

                    _LeftUserMovement.Dispose()
                    _LeftUserMovement = Nothing

                    _AheadUserMovement.Dispose()
                    _AheadUserMovement = Nothing

                    _RightUserMovement.Dispose()
                    _RightUserMovement = Nothing

                    _AutoSetUserMovements.Dispose()
                    _AutoSetUserMovements = Nothing

                    _ShowPedDoubleHead.Dispose()
                    _ShowPedDoubleHead = Nothing

                    _Parent = Nothing

                End If
            End If
            ' This is set even when disposing is False, so any later Dispose call skips all the
            ' work above.
            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' Dispose Method, invoked directly or indirectly by user code.
        ''' It calls the Dispose(Boolean disposed) method, passing in a value of true - 
        ''' this indicates that the method is called directly or indirectly by user code. 
        ''' It is essential to call System.GC.SuppressFinalize because we are doing the work of disposing so we don't want the finalizer to run.
        ''' </summary>
        ''' <remarks>Do not make this method overridable. A derived class should not be able to override this method.</remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Take this object off the finalization queue
            ' and prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' This makes a copy under a new parent. The clone constructor builds empty items that
        ''' share this object's schemas, and AddChild then copies the values across. parentIn must
        ''' be a EntryLinkLane or Nothing, otherwise DirectCast throws InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim returnValue As New EntryLinkLaneNetcon(DirectCast(parentIn, EntryLinkLane), Me)
            returnValue.AddChild(Me)
            Return returnValue
        End Function

        Public Sub AddChild(ByVal newObject As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As EntryLinkLaneNetcon = DirectCast(newObject, EntryLinkLaneNetcon)
            ' The bends are replaced, not merged, so the target ends up with exactly the source's
            ' bends.
            _Bends.AddChild(source._Bends)

            ' CopyFrom reads from source only, so the source Netcon is unchanged by AddChild.
            _LeftUserMovement.CopyFrom(source._LeftUserMovement)
            _AheadUserMovement.CopyFrom(source._AheadUserMovement)
            _RightUserMovement.CopyFrom(source._RightUserMovement)
            _AutoSetUserMovements.CopyFrom(source._AutoSetUserMovements)
            _ShowPedDoubleHead.CopyFrom(source._ShowPedDoubleHead)
        End Sub

        ''' <summary>
        ''' This fills the object from outerXMLNode rather than writing to it. Each item reads the
        ''' child element with its own name. A missing element leaves that item as it was, so a
        ''' Netcon built with defaults keeps them, including its two default bends when there is no
        ''' Bends element.
        ''' </summary>
        Public Sub WriteXml(ByVal outerXMLNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            Dim innerNode As System.Xml.XmlNode

            innerNode = outerXMLNode.SelectSingleNode("Bends")
            If Not innerNode Is Nothing Then _Bends.WriteXml(innerNode)

            innerNode = outerXMLNode.SelectSingleNode("LeftUserMovement")
            If Not innerNode Is Nothing Then _LeftUserMovement.ReadXml(innerNode)

            innerNode = outerXMLNode.SelectSingleNode("AheadUserMovement")
            If Not innerNode Is Nothing Then _AheadUserMovement.ReadXml(innerNode)

            innerNode = outerXMLNode.SelectSingleNode("RightUserMovement")
            If Not innerNode Is Nothing Then _RightUserMovement.ReadXml(innerNode)

            innerNode = outerXMLNode.SelectSingleNode("AutoSetUserMovements")
            If Not innerNode Is Nothing Then _AutoSetUserMovements.ReadXml(innerNode)

            innerNode = outerXMLNode.SelectSingleNode("ShowPedDoubleHead")
            If Not innerNode Is Nothing Then _ShowPedDoubleHead.ReadXml(innerNode)
        End Sub

        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' 
            ' decide if this object needs to be saved
            ' 
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                writer.WriteLine("<Netcon>")

                _Bends.WriteText(writer)

                Dim contents As String
                ' An empty value is written as a self-closing element, so every switch element is
                ' present whenever this Netcon is written. These five use Write rather than
                ' WriteLine, so they all land on the line that ends with the closing Netcon tag.
                contents = _LeftUserMovement.WriteXml()
                If contents = "" Then
                    writer.Write("<LeftUserMovement/>")
                Else
                    writer.Write("<LeftUserMovement>" & contents & "</LeftUserMovement>")
                End If

                contents = _AheadUserMovement.WriteXml()
                If contents = "" Then
                    ' The element names written here match the names WriteXml selects, so renaming
                    ' one side alone makes that switch silently keep its old value on reload.
                    writer.Write("<AheadUserMovement/>")
                Else
                    writer.Write("<AheadUserMovement>" & contents & "</AheadUserMovement>")
                End If

                contents = _RightUserMovement.WriteXml()
                If contents = "" Then
                    writer.Write("<RightUserMovement/>")
                Else
                    writer.Write("<RightUserMovement>" & contents & "</RightUserMovement>")
                End If

                contents = _AutoSetUserMovements.WriteXml()
                If contents = "" Then
                    writer.Write("<AutoSetUserMovements/>")
                Else
                    writer.Write("<AutoSetUserMovements>" & contents & "</AutoSetUserMovements>")
                End If

                contents = _ShowPedDoubleHead.WriteXml()
                If contents = "" Then
                    writer.Write("<ShowPedDoubleHead/>")
                Else
                    writer.Write("<ShowPedDoubleHead>" & contents & "</ShowPedDoubleHead>")
                End If

                writer.WriteLine("</Netcon>")
            End If
        End Sub

        ''' <summary>
        ''' The original sender is forwarded, not Me, so listeners higher up can see which item
        ''' changed. The Handles clause is bound to the WithEvents fields, so setting a field to
        ''' Nothing in Dispose stops its events arriving here.
        ''' </summary>
        Private Sub This_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Bends.DataChangedEvent, _LeftUserMovement.DataChangedEvent, _AheadUserMovement.DataChangedEvent, _RightUserMovement.DataChangedEvent, _AutoSetUserMovements.DataChangedEvent, _ShowPedDoubleHead.DataChangedEvent
            ' pass events on up the tree.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

    Public Class EntryLinkLaneNetconBends
        Implements IDisposable
        Implements IModelObject
        Implements IBendList
        Implements IBendCollection

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private _Parent As EntryLinkLaneNetcon
        Private ReadOnly _Schema As SchemaElement

        Private WithEvents _Bends As DataCollection(Of EntryLinkLaneNetconBend)

        Private _IsDisposed As Boolean

        Public ReadOnly Property Parent() As EntryLinkLaneNetcon
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Both interfaces hand out the same list instance as Bends, so a change made through one
        ''' is seen through the others.
        ''' </summary>
        Private ReadOnly Property IBendList_Bend() As ISchemaEnumerable(Of IIndexedBend) Implements IBendList.Bend
            Get
                Return _Bends
            End Get
        End Property

        Private ReadOnly Property IBendCollection_Bend() As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.IBend) Implements IBendCollection.Bend
            Get
                Return _Bends
            End Get
        End Property

        ''' <summary>
        '''The collection of bend items
        ''' </summary>
        <CollectionItem(True, True)> Public ReadOnly Property Bends() As ISortableList(Of EntryLinkLaneNetconBend)
            Get
                Return _Bends
            End Get
        End Property

        ''' <remarks>Constructor for new instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLaneNetcon)
            ' This always adds the two default bends. Pass False when the list will be filled from
            ' XML or by AddChild.
            Me.New(parentIn, True)
        End Sub

        ''' <remarks>Constructor for new instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLaneNetcon, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Bends")
            _Bends = New DataCollection(Of EntryLinkLaneNetconBend)(Me, "Bend")

            ' Defaults mean exactly two bends, each given its own schema defaults. Nothing here
            ' gives them distinct Index values.
            If SetDefaults Then
                'add defaults to this list
                Dim NewObject As EntryLinkLaneNetconBend
                NewObject = New EntryLinkLaneNetconBend(Me, SetDefaults)
                _Bends.Add(NewObject)

                NewObject = New EntryLinkLaneNetconBend(Me, SetDefaults)
                _Bends.Add(NewObject)
            End If
        End Sub

        ''' <remarks>Constructor for cloned instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLaneNetcon, ByVal itemToClone As EntryLinkLaneNetconBends)
            ' The list starts empty whatever itemToClone holds. Bends arrive only through
            ' AddChild.
            _Parent = parentIn
            _Schema = itemToClone.Schema
            _Bends = New DataCollection(Of EntryLinkLaneNetconBend)(Me, itemToClone._Bends.Schema)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        'IMPLEMENTATION OF IDisposable
        ''' <summary> Dispose(bool disposing) executes in two distinct scenarios.
        ''' If disposing equals true, the method has been called directly
        ''' or indirectly by a user's code. Managed and unmanaged resources
        ''' can be disposed.
        ''' If disposing equals false, the method has been called by the 
        ''' runtime from inside the finalizer and you should not reference 
        ''' other objects. Only unmanaged resources can be disposed.</summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Check to see if Dispose has already been called.
            If Not Me._IsDisposed Then
                ' If disposing equals true, dispose all managed and unmanaged resources.
                If disposing Then
                    ' Dispose managed resources.

                    'Dispose children
                    For Each ListItem As EntryLinkLaneNetconBend In _Bends
                        ' Each bend is disposed before the list is cleared. Clearing alone would
                        ' drop the references without disposing them.
                        ListItem.Dispose()
                    Next
                    _Bends.Clear()
                    _Bends = Nothing
                    _Parent = Nothing
                End If
            End If

            ' This is set after the children are disposed. A second Dispose then never touches the
            ' list, which by then is Nothing.
            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' Dispose Method, invoked directly or indirectly by user code.
        ''' It calls the Dispose(Boolean disposed) method, passing in a value of true - 
        ''' this indicates that the method is called directly or indirectly by user code. 
        ''' It is essential to call System.GC.SuppressFinalize because we are doing the work of disposing so we don't want the finalizer to run.
        ''' </summary>
        ''' <remarks>Do not make this method overridable. A derived class should not be able to override this method.</remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Take this object off the finalization queue
            ' and prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim returnValue As New EntryLinkLaneNetconBends(DirectCast(parentIn, EntryLinkLaneNetcon), Me)
            returnValue.AddChild(Me)
            Return returnValue
        End Function

        ''' <summary>
        ''' This replaces rather than appends. Afterwards the list holds one new EntryLinkLaneNetconBend per source
        ''' bend, in source order, each owned by this collection. The source list is only read.
        ''' </summary>
        Public Sub AddChild(ByVal newObject As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim source As EntryLinkLaneNetconBends = DirectCast(newObject, EntryLinkLaneNetconBends)
            'Clear List
            _Bends.Clear()
            'add cloned
            For Each clonedBend As EntryLinkLaneNetconBend In source._Bends
                ' Merge gives each bend a fresh copy whose Parent is Me. Adding the source bend
                ' itself would leave its Parent pointing at the source collection, because Parent
                ' is fixed at construction.
                _Bends.Add(DirectCast(clonedBend.Merge(Me), EntryLinkLaneNetconBend))
            Next
        End Sub

        ''' <summary>
        ''' This replaces the whole list from outerXMLNode. The list is cleared first, so a Bends
        ''' node with no Bend children leaves it empty. Bends are added in document order.
        ''' </summary>
        Public Sub WriteXml(ByVal outerXMLNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            'clear list
            _Bends.Clear()
            For Each innerNode As System.Xml.XmlNode In outerXMLNode.SelectNodes("Bend")
                Dim NewObject As EntryLinkLaneNetconBend
                ' Each bend is built without defaults, so a Bend element lacking the Index
                ' attribute or the Position element leaves that field unset rather than taking its
                ' schema default.
                NewObject = New EntryLinkLaneNetconBend(Me, False)
                NewObject.WriteXml(innerNode)
                _Bends.Add(NewObject)
            Next
        End Sub

        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' 
            ' decide if this list needs to be saved
            ' 
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                writer.WriteLine("<Bends>")
                For Each ListItem As EntryLinkLaneNetconBend In _Bends
                    ListItem.WriteText(writer)
                Next
                writer.WriteLine("</Bends>")
            End If
        End Sub

        ''' <summary>
        ''' Changes from any bend in the list reach this handler through the collection's single
        ''' event, and are passed on with the bend's own sender.
        ''' </summary>
        Private Sub This_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _Bends.DataChangedEvent
            ' pass events on up the tree.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

    Public Class EntryLinkLaneNetconBend
        Implements IDisposable
        Implements IModelObject
        Implements Framework.DataModel.IHasIndex
        Implements IMembershipItem
        Implements IIndexedBend
        Implements TRANSYTDataModel.TRANSYTData.IBend

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private _Parent As EntryLinkLaneNetconBends
        Private ReadOnly _Schema As SchemaElement

        Private _InCollection As Boolean = False

        Private WithEvents _AttIndex As ResultIntField
        Private WithEvents _Position As MetaVector

        Private _IsDisposed As Boolean

        Public ReadOnly Property Parent() As EntryLinkLaneNetconBends
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' The value is only stored here. It is set from outside through IMembershipItem and
        ''' nothing in this class reads it.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _InCollection
            End Get
            Set(ByVal Value As Boolean)
                _InCollection = Value
            End Set
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property Position() As MetaVector Implements IIndexedBend.Position, TRANSYTDataModel.TRANSYTData.IBend.Position
            Get
                Return _Position
            End Get
        End Property

        ''' <remarks>Constructor for new instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLaneNetconBends)
            Me.New(parentIn, True)
        End Sub

        ''' <remarks>Constructor for new instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLaneNetconBends, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Bend")

            _AttIndex = New ResultIntField(Me, "Index")
            _Position = New MetaVector(Me, "Position")

            'default attributes
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Position)
            End If
        End Sub

        ''' <remarks>Constructor for cloned instances</remarks>
        Public Sub New(ByVal parentIn As EntryLinkLaneNetconBends, ByVal itemToClone As EntryLinkLaneNetconBend)
            ' Index and Position take only their schemas from itemToClone. They stay unset until
            ' AddChild copies the values.
            _Parent = parentIn
            _Schema = itemToClone.Schema
            'clone attributes
            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Position = New MetaVector(Me, itemToClone._Position.Schema)
        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        'IMPLEMENTATION OF IDisposable
        ''' <summary> Dispose(bool disposing) executes in two distinct scenarios.
        ''' If disposing equals true, the method has been called directly
        ''' or indirectly by a user's code. Managed and unmanaged resources
        ''' can be disposed.
        ''' If disposing equals false, the method has been called by the 
        ''' runtime from inside the finalizer and you should not reference 
        ''' other objects. Only unmanaged resources can be disposed.</summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Check to see if Dispose has already been called.
            If Not Me._IsDisposed Then
                ' If disposing equals true, dispose all managed and unmanaged resources.
                If disposing Then
                    ' Dispose managed resources.

                    'dispose child attributes
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _Position.Dispose()
                    ' After this, Index and Position return Nothing, so EntryLinkLaneNetconBend must not be written
                    ' or merged once disposed.
                    _Position = Nothing

                    _Parent = Nothing

                End If
            End If

            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' Dispose Method, invoked directly or indirectly by user code.
        ''' It calls the Dispose(Boolean disposed) method, passing in a value of true - 
        ''' this indicates that the method is called directly or indirectly by user code. 
        ''' It is essential to call System.GC.SuppressFinalize because we are doing the work of disposing so we don't want the finalizer to run.
        ''' </summary>
        ''' <remarks>Do not make this method overridable. A derived class should not be able to override this method.</remarks>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Take this object off the finalization queue
            ' and prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)
        End Sub

        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim returnValue As New EntryLinkLaneNetconBend(DirectCast(parentIn, EntryLinkLaneNetconBends), Me)
            returnValue.AddChild(Me)
            Return returnValue
        End Function

        Public Sub AddChild(ByVal newObject As IHierarchyNode) Implements IHierarchyNode.AddChild
            'populate attributes
            Dim source As EntryLinkLaneNetconBend = DirectCast(newObject, EntryLinkLaneNetconBend)
            ' This copies the values into the existing fields, so the WithEvents handlers stay
            ' attached to the same objects.
            _AttIndex.CopyFrom(source._AttIndex)
            _Position.CopyFrom(source._Position)
        End Sub

        Public Sub WriteXml(ByVal outerXMLNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            'populate attributes
            Dim selectedNode As System.Xml.XmlNode
            ' Index is read from an attribute and Position from a child element. If either is
            ' missing, that field is left as it stands.
            selectedNode = outerXMLNode.SelectSingleNode("@Index")
            If Not selectedNode Is Nothing Then _AttIndex.LoadFromXml(selectedNode)
            selectedNode = outerXMLNode.SelectSingleNode("Position")
            If Not selectedNode Is Nothing Then _Position.LoadFromXml(selectedNode)
        End Sub

        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements IModelObject.WriteText
            ' 
            ' decide if this object needs to be saved
            ' 
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                ' Index is written as an attribute on every saved bend, matching the Index
                ' attribute read back in WriteXml. Position goes out as a child element,
                ' self-closing when its saved text is empty.
                writer.Write("<Bend")

                'write attributes
                writer.Write(" Index=""")
                writer.Write(_AttIndex.ToXmlValue())
                writer.Write("""")

                writer.WriteLine(">")
                Dim contents As String
                contents = _Position.SaveToXml()
                If contents = "" Then
                    writer.Write("<Position/>")
                Else
                    writer.Write("<Position>" & contents & "</Position>")
                End If

                writer.WriteLine("</Bend>")
            End If
        End Sub

        Private Sub This_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Position.DataChangedEvent
            ' pass events on up the tree.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class

End Namespace
