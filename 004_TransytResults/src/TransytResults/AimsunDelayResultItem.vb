' Holds one result row (index, name, multiplier and a CSV result) under an AimsunDelayResults
' parent, with its schema taken from the parent's "ResultItem" child schema. Each of the four
' values is a field object owned by this item, and their change events are relayed through one
' item-level DataChangedEvent. WriteXml loads values from an XML node, WriteText writes them out
' as a ResultItem element, and Merge with AddChild copies them between items. Dispose releases the
' four fields and the parent link, after which the properties return Nothing.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class AimsunDelayResultItem
        Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, INamedItem, IResultItemBasic

        ''' <summary>
        ''' Cleared by Dispose, so Parent and the IHierarchyNode view of it return Nothing
        ''' afterwards.
        ''' </summary>
        Private _Parent As AimsunDelayResults
        Private ReadOnly _Schema As SchemaElement
        ''' <summary>
        ''' Only changed through IsInCollection; no constructor here sets it, so every new or merged
        ''' item starts as False.
        ''' </summary>
        Private _IsInCollection As Boolean = False
        Private _IsDisposed As Boolean

#Region " Properties "
        Public ReadOnly Property Parent() As AimsunDelayResults
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent as an IModelObject for IHierarchyNode callers, while the public
        ''' Parent keeps the concrete AimsunDelayResults type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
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

#Region " Attributes "
#Region " Index "
        ''' <summary>
        ''' Declared WithEvents so DataChangedProxy receives its changes; setting it to Nothing in
        ''' Dispose also drops that handler.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField

        <CollectionItem(True, False)> _
        Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property
#End Region

#Region "Name"
        Private WithEvents _Name As Framework.DataModel.Types.MetaString

        <CollectionItem(True, False)> _
        Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements IResultItemBasic.Name, INamedItem.Name
            Get
                Return _Name
            End Get
        End Property
#End Region

#Region "Multiplier"
        Private WithEvents _Multiplier As DoubleField

        <CollectionItem(True, False)> _
        Public ReadOnly Property Multiplier() As DoubleField Implements IResultItemBasic.Multiplier
            Get
                Return _Multiplier
            End Get
        End Property
#End Region

#Region "Result"
        Private WithEvents _Result As Framework.DataModel.Types.MetaCSV

        <CollectionItem(True, False)> _
        Public ReadOnly Property Result() As Framework.DataModel.Types.MetaCSV Implements IResultItemBasic.Result
            Get
                Return _Result
            End Get
        End Property
#End Region
#End Region

#Region " Methods "
#Region " New "

        Public Sub New(ByVal parentIn As AimsunDelayResults)
            ' Delegates with SetDefaults True, so items built this way start with initialized
            ' field values.
            Me.New(parentIn, True)

        End Sub

        Public Sub New(ByVal parentIn As AimsunDelayResults, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            ' Throws if the parent has no schema or the schema has no "ResultItem" child, because
            ' the lookup result is used unchecked.
            _Schema = _Parent.Schema.Children("ResultItem")

            ' Fields are created with string names here, unlike the clone constructor, which
            ' passes existing field schemas.
            _AttIndex = New ResultIntField(Me, "Index")

            _Name = New Framework.DataModel.Types.MetaString(Me, "Name")

            _Multiplier = New DoubleField(Me, "Multiplier")

            _Result = New Framework.DataModel.Types.MetaCSV(Me, "Result")

            ' With SetDefaults False the fields keep whatever their constructors give them, which
            ' suits callers that load values straight afterwards.
            If SetDefaults = True Then
                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)

                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)

                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Multiplier)

                Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Result)

            End If
        End Sub

        ''' <summary>
        ''' Shares the source item's schemas but copies no values; Merge relies on a following
        ''' AddChild call to fill them.
        ''' </summary>
        Public Sub New(ByVal parentIn As AimsunDelayResults, ByVal itemToClone As AimsunDelayResultItem)
            _Parent = parentIn
            _Schema = itemToClone.Schema

            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)

            _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)

            _Multiplier = New DoubleField(Me, itemToClone._Multiplier.Schema)

            _Result = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Result.Schema)

        End Sub

#End Region

#Region " Dispose "

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' A second Dispose call skips releasing the fields, which would otherwise throw on the
            ' Nothing references.
            If Not _IsDisposed Then
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing
                    _Name.Dispose()
                    _Name = Nothing
                    _Multiplier.Dispose()
                    _Multiplier = Nothing
                    _Result.Dispose()
                    _Result = Nothing
                    _Parent = Nothing
                End If
            End If
            ' The flag is set even when disposing is False, so a later Dispose(True) no longer
            ' releases the fields.
            _IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " Clone "

        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The new item takes this item's schemas through the cloning constructor, and AddChild
            ' then copies the four values into it. parentIn must be a AimsunDelayResults or the cast
            ' throws.
            Dim newItem As AimsunDelayResultItem = New AimsunDelayResultItem(CType(parentIn, AimsunDelayResults), Me)
            ' Copies values from Me, the source, into the new item, not the other way round.
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' This copies the Index, Name, Multiplier and Result values from obj into this item and
        ''' adds nothing to a hierarchy. obj must be a AimsunDelayResultItem or the cast throws.
        ''' </summary>
        Public Sub AddChild(ByVal obj As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim objBack As AimsunDelayResultItem = CType(obj, AimsunDelayResultItem)

            Me._AttIndex.CopyFrom(objBack._AttIndex)

            Me._Name.CopyFrom(objBack._Name)

            Me._Multiplier.CopyFrom(objBack._Multiplier)

            Me._Result.CopyFrom(objBack._Result)

        End Sub

#End Region

#Region " CreateNode "

        Public Sub WriteXml(ByVal xnNode As XmlNode) Implements IModelObject.WriteXml

            ' Index is read from an attribute and the other values from child elements, the same
            ' layout WriteText writes; a missing node leaves that value as it was.
            Dim xnAtIndex As XmlNode = xnNode.SelectSingleNode("@Index")
            If (xnAtIndex Is Nothing) = False Then
                _AttIndex.LoadFromXml(xnAtIndex)
            End If

            Dim xnName As XmlNode = xnNode.SelectSingleNode("Name")
            If (xnName Is Nothing) = False Then
                _Name.ReadXml(xnName)
            End If

            Dim xnMultiplier As XmlNode = xnNode.SelectSingleNode("Multiplier")
            If (xnMultiplier Is Nothing) = False Then
                _Multiplier.LoadFromXml(xnMultiplier)
            End If

            Dim xnResult As XmlNode = xnNode.SelectSingleNode("Result")
            If (xnResult Is Nothing) = False Then
                _Result.ReadXml(xnResult)
            End If

        End Sub

#End Region

#Region " HTML "

        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

            ' When the checker rejects this item's schema, nothing at all is written for the item.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = False Then
                Exit Sub
            End If

            Dim strNode As String
            ' Index always appears as an attribute, even when its XML value is empty, which gives
            ' Index="".
            streamWriter.Write("<ResultItem")
            streamWriter.Write(" Index=""")
            streamWriter.Write(_AttIndex.ToXmlValue)
            streamWriter.Write("""")
            streamWriter.WriteLine(">")

            strNode = _Name.GetXmlText
            ' An empty value becomes a self-closing tag, so a blank Name writes "<Name/>" instead
            ' of "<Name></Name>".
            If strNode = "" Then
                streamWriter.Write("<Name/>")
            Else
                ' Name, Multiplier and Result use Write, not WriteLine, so all three land on the
                ' line after the opening tag.
                streamWriter.Write("<Name>" & strNode & "</Name>")
            End If

            strNode = _Multiplier.ToXmlValue
            If strNode = "" Then
                streamWriter.Write("<Multiplier/>")
            Else
                streamWriter.Write("<Multiplier>" & strNode & "</Multiplier>")
            End If

            ' The CSV field builds its own text; whatever it returns is placed between the Result
            ' tags without further change.
            strNode = _Result.WriteXml
            If strNode = "" Then
                streamWriter.Write("<Result/>")
            Else
                streamWriter.Write("<Result>" & strNode & "</Result>")
            End If

            streamWriter.WriteLine("</ResultItem>")

        End Sub

#End Region

#End Region

#Region " Events "

        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
        ''' <summary>
        ''' The field is passed on as sender, so a handler of this item's event sees which of the
        ''' four fields changed, not the item itself.
        ''' </summary>
        Private Sub DataChangedProxy(ByVal sender As IHierarchyNode, ByVal EventData As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Result.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, EventData)
        End Sub

#End Region

    End Class

End Namespace
