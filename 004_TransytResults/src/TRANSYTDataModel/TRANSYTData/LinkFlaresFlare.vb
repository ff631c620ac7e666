' Represents one flare entry held by a LinkFlaresCollection as a set of typed data fields, each
' created against its own schema child. The constructors build the fields and can give most of
' them initial values. Merge makes a copy by building empty fields with the source's schemas and
' then filling them through AddChild. WriteXml loads field values from an XML element, and
' WriteText emits them as a <Flare> element. Change events from every field are forwarded as this
' object's own DataChangedEvent.
Option Explicit On

Imports Core
Imports DataTypes
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData


    ''' <summary>
    ''' Implements IFlare through the field properties below, so callers using the interface reach
    ''' the same field objects held here.
    ''' </summary>
    Public Class LinkFlaresFlare
        Implements IDisposable, IModelObject, IHasIndex, IMembershipItem, IFlare


        ''' <summary>
        ''' Raised whenever any of the eight child fields raises its own change event; the sender
        ''' passed on is the child field, not this flare.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent


        ''' <summary>
        ''' Owning collection; in the defaulting constructor its schema supplies this flare's
        ''' schema, and it is set to Nothing on disposal.
        ''' </summary>
        Private _Parent As LinkFlaresCollection
        Public ReadOnly Property Parent As LinkFlaresCollection
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' Explicit interface view of the parent, so hierarchy code can walk upward without knowing
        ''' the concrete collection type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property


        ''' <summary>
        ''' Set once in a constructor, either from the parent's "Flare" schema child or copied from
        ''' the item being cloned.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        ''' <summary>
        ''' Starts False and is not changed anywhere in this class.
        ''' </summary>
        Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection


        ''' <summary>
        ''' Declared WithEvents, like the other fields below, so Item_DataChanged handles its
        ''' DataChangedEvent; VB attaches or detaches the handler whenever the field is assigned,
        ''' including when Dispose sets it to Nothing.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField
        <CollectionItem(True, False)>
        Public ReadOnly Property Index As ResultIntField Implements IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        Private WithEvents _Description As MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property Description As MetaString Implements IFlare.Description
            Get
                Return _Description
            End Get
        End Property

        Private WithEvents _SaturationFlow As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow As FlowPcuNode Implements IFlare.SaturationFlow
            Get
                Return _SaturationFlow
            End Get
        End Property

        Private WithEvents _UseQueProb As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property UseQueProb As BoolDataItem Implements IFlare.UseQueProb
            Get
                Return _UseQueProb
            End Get
        End Property

        Private WithEvents _MaximumVehicles As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaximumVehicles As ScalarNode Implements IFlare.MaximumVehicles
            Get
                Return _MaximumVehicles
            End Get
        End Property

        Private WithEvents _PercentageOfTraffic As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property PercentageOfTraffic As IntNode Implements IFlare.PercentageOfTraffic
            Get
                Return _PercentageOfTraffic
            End Get
        End Property

        Private WithEvents _EffectiveStorage As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property EffectiveStorage As ScalarNode Implements IFlare.EffectiveStorage
            Get
                Return _EffectiveStorage
            End Get
        End Property

        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements IFlare.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#Region " Constructors "

        ''' <summary>
        ''' Overload that always applies default values.
        ''' </summary>
        Public Sub New(ByVal parentIn As LinkFlaresCollection)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Each field is created with this flare as owner and the name of its schema child.
        ''' </summary>
        Public Sub New(ByVal parentIn As LinkFlaresCollection, ByVal SetDefaults As Boolean)
            _Parent = parentIn
            Schema = _Parent.Schema.Children("Flare")


            _AttIndex = New ResultIntField(Me, "Index")
            _Description = New MetaString(Me, "Description")
            _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
            _UseQueProb = New BoolDataItem(Me, "UseQueProb")
            _MaximumVehicles = New ScalarNode(Me, "MaximumVehicles")
            _PercentageOfTraffic = New IntNode(Me, "PercentageOfTraffic")
            _EffectiveStorage = New ScalarNode(Me, "EffectiveStorage")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")


            ' With SetDefaults False the fields keep their values as constructed;
            ' AnalysisSetDataGroup is not passed to InitializeFieldValue in either case.
            If SetDefaults Then

                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseQueProb)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaximumVehicles)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOfTraffic)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_EffectiveStorage)

            End If
        End Sub

        ''' <summary>
        ''' Builds fields from the source's schemas but copies no values; Merge follows this with
        ''' AddChild to copy them. The source's parent is not used, so the copy can sit under a
        ''' different collection.
        ''' </summary>
        Public Sub New(ByVal parentIn As LinkFlaresCollection, ByVal itemToClone As LinkFlaresFlare)
            _Parent = parentIn
            Schema = itemToClone.Schema


            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Description = New MetaString(Me, itemToClone._Description.Schema)
            _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
            _UseQueProb = New BoolDataItem(Me, itemToClone._UseQueProb.Schema)
            _MaximumVehicles = New ScalarNode(Me, itemToClone._MaximumVehicles.Schema)
            _PercentageOfTraffic = New IntNode(Me, itemToClone._PercentageOfTraffic.Schema)
            _EffectiveStorage = New ScalarNode(Me, itemToClone._EffectiveStorage.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

        End Sub

#End Region


#Region " IDisposable Support "

        ''' <summary>
        ''' Set at the end of every Dispose(Boolean) call, so a second call skips releasing the
        ''' fields.
        ''' </summary>
        Private _IsDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing False the object is only marked disposed and the fields are left
        ''' untouched. Otherwise each field is disposed and then set to Nothing, which also detaches
        ''' its WithEvents handler.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me._IsDisposed Then
                If disposing Then
                    _AttIndex.Dispose()
                    _AttIndex = Nothing

                    _Description.Dispose()
                    _Description = Nothing

                    _SaturationFlow.Dispose()
                    _SaturationFlow = Nothing

                    _UseQueProb.Dispose()
                    _UseQueProb = Nothing

                    _MaximumVehicles.Dispose()
                    _MaximumVehicles = Nothing

                    _PercentageOfTraffic.Dispose()
                    _PercentageOfTraffic = Nothing

                    _EffectiveStorage.Dispose()
                    _EffectiveStorage = Nothing

                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing

                    _Parent = Nothing
                End If

            End If
            Me._IsDisposed = True
        End Sub

        ''' <summary>
        ''' GC.SuppressFinalize runs after cleanup; the class declares no finalizer of its own.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " ICloneable "

        ''' <summary>
        ''' Produces a separate copy under parentIn in two steps: the cloning constructor creates
        ''' empty fields with matching schemas, then AddChild copies each value from this instance.
        ''' Debug.Assert only fires in debug builds; in a release build a wrong parent type fails at
        ''' the CType cast instead.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Debug.Assert(TypeOf parentIn Is LinkFlaresCollection)
            Dim typedParent As LinkFlaresCollection = CType(parentIn, LinkFlaresCollection)
            Dim clone As New LinkFlaresFlare(typedParent, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Copies values field by field from another LinkFlaresFlare, including Index, so the copy
        ''' keeps the same index; DirectCast throws if itemToCopy is any other type.
        ''' AnalysisSetDataGroup is copied with AddChild rather than CopyFrom.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim typeditem As LinkFlaresFlare = DirectCast(itemToCopy, LinkFlaresFlare)
            _AttIndex.CopyFrom(typeditem._AttIndex)
            _Description.CopyFrom(typeditem._Description)
            _SaturationFlow.CopyFrom(typeditem._SaturationFlow)
            _UseQueProb.CopyFrom(typeditem._UseQueProb)
            _MaximumVehicles.CopyFrom(typeditem._MaximumVehicles)
            _PercentageOfTraffic.CopyFrom(typeditem._PercentageOfTraffic)
            _EffectiveStorage.CopyFrom(typeditem._EffectiveStorage)
            _AnalysisSetDataGroup.AddChild(typeditem._AnalysisSetDataGroup)
        End Sub

#End Region

#Region " XML out "


        ''' <summary>
        ''' Re-raises each child change as this flare's event and keeps the original sender, so
        ''' listeners can tell which field changed.
        ''' </summary>
        Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _SaturationFlow.DataChangedEvent, _UseQueProb.DataChangedEvent, _MaximumVehicles.DataChangedEvent, _PercentageOfTraffic.DataChangedEvent, _EffectiveStorage.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

        ''' <summary>
        ''' Reads values from xmlNode into the fields: Index comes from an attribute, and the rest
        ''' come from child elements of the same name. A missing attribute or element leaves that
        ''' field's current value unchanged, so it keeps whatever the constructor gave it.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml

            Dim node As Xml.XmlNode
            node = xmlNode.SelectSingleNode("@Index")
            If node IsNot Nothing Then
                _AttIndex.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("Description")
            If node IsNot Nothing Then
                _Description.ReadXml(node)
            End If


            node = xmlNode.SelectSingleNode("SaturationFlow")
            If node IsNot Nothing Then
                _SaturationFlow.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("UseQueProb")
            If node IsNot Nothing Then
                _UseQueProb.ReadXml(node)
            End If

            node = xmlNode.SelectSingleNode("MaximumVehicles")
            If node IsNot Nothing Then
                _MaximumVehicles.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("PercentageOfTraffic")
            If node IsNot Nothing Then
                _PercentageOfTraffic.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("EffectiveStorage")
            If node IsNot Nothing Then
                _EffectiveStorage.LoadFromXml(node)
            End If

            node = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If node IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(node)
            End If

        End Sub

        ''' <summary>
        ''' Emits nothing at all when PermittedTrafficChecker rejects this flare's schema. Otherwise
        ''' it writes the opening tag with the Index attribute on its own line, then every child
        ''' element back to back on one line, then the closing tag.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

            If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

                streamWriter.Write("<Flare")

                Dim resultToWrite As String
                streamWriter.Write(" Index=""")
                streamWriter.Write(_AttIndex.ToXmlValue())
                streamWriter.Write("""")
                streamWriter.WriteLine(">")

                ' A field whose text is empty is written as a self-closing element, so every
                ' element is always present; for example, a text of "1800" gives
                ' <SaturationFlow>1800</SaturationFlow>, while "" gives <SaturationFlow/>.
                resultToWrite = _Description.GetXmlText()
                If resultToWrite = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & resultToWrite & "</Description>")
                End If

                resultToWrite = _SaturationFlow.ToXmlValue()
                If resultToWrite = "" Then
                    streamWriter.Write("<SaturationFlow/>")
                Else
                    streamWriter.Write("<SaturationFlow>" & resultToWrite & "</SaturationFlow>")
                End If

                ' The fields produce their text through different calls (ToXmlValue, GetXmlText,
                ' WriteXml, SaveToXml), but each returns a string that goes through the same empty
                ' check.
                resultToWrite = _UseQueProb.WriteXml()
                If resultToWrite = "" Then
                    streamWriter.Write("<UseQueProb/>")
                Else
                    streamWriter.Write("<UseQueProb>" & resultToWrite & "</UseQueProb>")
                End If


                resultToWrite = _MaximumVehicles.ToXmlValue()
                If resultToWrite = "" Then
                    streamWriter.Write("<MaximumVehicles/>")
                Else
                    streamWriter.Write("<MaximumVehicles>" & resultToWrite & "</MaximumVehicles>")
                End If


                resultToWrite = _PercentageOfTraffic.SaveToXml()
                If resultToWrite = "" Then
                    streamWriter.Write("<PercentageOfTraffic/>")
                Else
                    streamWriter.Write("<PercentageOfTraffic>" & resultToWrite & "</PercentageOfTraffic>")
                End If

                resultToWrite = _EffectiveStorage.ToXmlValue()
                If resultToWrite = "" Then
                    streamWriter.Write("<EffectiveStorage/>")
                Else
                    streamWriter.Write("<EffectiveStorage>" & resultToWrite & "</EffectiveStorage>")
                End If

                resultToWrite = _AnalysisSetDataGroup.GetXmlText()
                If resultToWrite = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & resultToWrite & "</AnalysisSetDataGroup>")
                End If

                streamWriter.WriteLine("</Flare>")
            End If
        End Sub

#End Region

    End Class

End Namespace
