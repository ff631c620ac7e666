' Holds the result values of one flare as eight child data fields, placed under the parent
' FlareGroup's "Flare" schema element. Each field is built either by name (optionally with
' defaults) or from another flare's field schemas. Merge pairs that cloning constructor with
' AddChild to produce a copy under a new parent. WriteXml fills the fields from an existing XML
' node, and WriteText writes them back out as a Flare element. A change raised by any field is
' re-raised as this object's own DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    Public Class FeederPathSegmentFlare
        Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, IFlare

#Region " Events "

        ''' <summary>
        ''' Raised only by ChildDataChanged, so it fires whenever any of the eight fields raises its
        ''' own DataChangedEvent.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region " Parent & Schema "

        Public ReadOnly Property Parent() As FlareGroup
            Get
                Return _Parent
            End Get
        End Property
        ''' <summary>
        ''' Set by the constructors and set to Nothing by Dispose(True), so Parent returns Nothing
        ''' once the object is disposed.
        ''' </summary>
        Private _Parent As FlareGroup
        ''' <summary>
        ''' Explicit interface member that returns the same parent as Parent, typed as IModelObject
        ''' for generic hierarchy walking.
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
        ''' <summary>
        ''' For a newly built flare this comes from the parent's "Flare" child schema; for a clone
        ''' it is the same schema object the source item uses.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Both main constructors reset this to False; nothing else in this class changes it, so
        ''' any other value has to be set by whoever adds the flare to a collection.
        ''' </summary>
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
#End Region

#Region " I Value Cell "

#End Region

#Region " Attributes "

        ''' <summary>
        ''' Every field below is declared WithEvents so that ChildDataChanged can handle its
        ''' DataChangedEvent; replacing a field instance re-hooks the handler to the new object.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField
        <CollectionItem(True, False)>
        Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                Return _AttIndex
            End Get
        End Property

        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IFlare.Description
            Get
                Return _Description
            End Get
        End Property

        Private WithEvents _SaturationFlow As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow() As FlowPcuNode Implements IFlare.SaturationFlow
            Get
                Return _SaturationFlow
            End Get
        End Property

        Private WithEvents _UseQueProb As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property UseQueProb() As BoolDataItem Implements IFlare.UseQueProb
            Get
                Return _UseQueProb
            End Get
        End Property

        Private WithEvents _MaximumVehicles As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property MaximumVehicles() As ScalarNode Implements IFlare.MaximumVehicles
            Get
                Return _MaximumVehicles
            End Get
        End Property

        Private WithEvents _PercentageOfTraffic As IntNode
        <CollectionItem(True, False)>
        Public ReadOnly Property PercentageOfTraffic() As IntNode Implements IFlare.PercentageOfTraffic
            Get
                Return _PercentageOfTraffic
            End Get
        End Property

        Private WithEvents _EffectiveStorage As ScalarNode
        <CollectionItem(True, False)>
        Public ReadOnly Property EffectiveStorage() As ScalarNode Implements IFlare.EffectiveStorage
            Get
                Return _EffectiveStorage
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other seven fields, this one is not given a default value in the constructor,
        ''' and AddChild merges it with AddChild instead of CopyFrom.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements IFlare.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Delegates with SetDefaults True, so every field except AnalysisSetDataGroup is given its
        ''' initial value.
        ''' </summary>
        Public Sub New(ByVal parentIn As FlareGroup)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Builds each field by name under this object; with SetDefaults False the fields are left
        ''' exactly as their constructors make them.
        ''' </summary>
        Public Sub New(ByVal parentIn As FlareGroup, ByVal SetDefaults As Boolean)
            IsInCollection = False

            _Parent = parentIn
            ' _Parent has to be assigned first because the schema is looked up through it; a
            ' Nothing parentIn fails here with a NullReferenceException.
            _Schema = _Parent.Schema.Children("Flare")

            _AttIndex = New ResultIntField(Me, "Index")
            _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
            _UseQueProb = New BoolDataItem(Me, "UseQueProb")
            _MaximumVehicles = New ScalarNode(Me, "MaximumVehicles")
            _PercentageOfTraffic = New IntNode(Me, "PercentageOfTraffic")
            _EffectiveStorage = New ScalarNode(Me, "EffectiveStorage")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Seven of the eight fields are initialised here; AnalysisSetDataGroup is left as its
            ' constructor made it.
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
        ''' Creates empty fields that share the source's field schemas, so no lookup by name is
        ''' needed. No values are copied and no defaults are set; Merge calls AddChild right after
        ''' this to fill them.
        ''' </summary>
        Public Sub New(ByVal parentIn As FlareGroup, ByVal itemToClone As FeederPathSegmentFlare)
            IsInCollection = False

            _Parent = parentIn
            _Schema = itemToClone.Schema

            _AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
            _UseQueProb = New BoolDataItem(Me, itemToClone._UseQueProb.Schema)
            _MaximumVehicles = New ScalarNode(Me, itemToClone._MaximumVehicles.Schema)
            _PercentageOfTraffic = New IntNode(Me, itemToClone._PercentageOfTraffic.Schema)
            _EffectiveStorage = New ScalarNode(Me, itemToClone._EffectiveStorage.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

#End Region

#Region " IDispose "

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Set at the end of Dispose(Boolean) whichever branch runs. It guards against a second
        ''' pass, so repeat calls do nothing.
        ''' </summary>
        Private _IsDisposed As Boolean

        ''' <summary>
        ''' Disposes each field, then drops the references to the fields and to the parent. After
        ''' this, every field property returns Nothing, so callers must check IsDisposed before
        ''' touching them.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _IsDisposed Then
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

                ' Release unmanaged resources. If disposing is false,
                ' only the following code is executed.

                ' Note that this is not thread safe.
                ' Worst case scenario is Dispose is called a few times.
            End If
            ' Assigned outside the guard, so the flag is set even when disposing is False and the
            ' managed fields were left alone.
            _IsDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Call Dispose(disposing As Boolean) to help cleanup.
            Dispose(True)
            ' Take yourself off the Finalization queue
            ' to prevent finalization code for this object
            ' from executing a second time.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region " CopyFrom "

        ''' <summary>
        ''' The parent must be a FlareGroup or DirectCast throws InvalidCastException. The method
        ''' builds a field-for-field clone shell under that parent and then copies this item's
        ''' values into it. It returns the new flare and leaves Me unchanged. The new item is not
        ''' added to the parent's collection here.
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim o As FlareGroup = DirectCast(parent, FlareGroup)
            Dim newItem As New FeederPathSegmentFlare(o, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function
        ''' <summary>
        ''' sourceItem must be a FeederPathSegmentFlare. Every field except AnalysisSetDataGroup is copied with
        ''' CopyFrom; that group is taken in through its own AddChild.
        ''' </summary>
        Public Sub AddChild(ByVal sourceItem As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Any other IHierarchyNode type throws InvalidCastException. Each copy overwrites the
            ' value this item currently holds.
            Dim strongTypedSourceItem As FeederPathSegmentFlare = DirectCast(sourceItem, FeederPathSegmentFlare)

            _AttIndex.CopyFrom(strongTypedSourceItem._AttIndex)
            _Description.CopyFrom(strongTypedSourceItem._Description)
            _SaturationFlow.CopyFrom(strongTypedSourceItem._SaturationFlow)
            _UseQueProb.CopyFrom(strongTypedSourceItem._UseQueProb)
            _MaximumVehicles.CopyFrom(strongTypedSourceItem._MaximumVehicles)
            _PercentageOfTraffic.CopyFrom(strongTypedSourceItem._PercentageOfTraffic)
            _EffectiveStorage.CopyFrom(strongTypedSourceItem._EffectiveStorage)
            _AnalysisSetDataGroup.AddChild(strongTypedSourceItem._AnalysisSetDataGroup)
        End Sub

#End Region

#Region " Read XML "

        ''' <summary>
        ''' Loads rather than saves: each field is filled from xmlNode. Index comes from an
        ''' attribute and every other field from a child element with the field's own name. Any
        ''' attribute or element that is missing leaves that field with its current value, so a
        ''' flare built with defaults keeps them.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            Dim n As XmlNode
            Dim temp As XmlNode

            ' Read as an attribute because WriteText puts Index on the Flare start tag instead of
            ' writing it as a child element.
            n = xmlNode.SelectSingleNode("@Index")
            If n IsNot Nothing Then
                _AttIndex.LoadFromXml(n)
            End If

            temp = xmlNode.SelectSingleNode("Description")
            If temp IsNot Nothing Then
                _Description.ReadXml(temp)
            End If

            temp = xmlNode.SelectSingleNode("SaturationFlow")
            If temp IsNot Nothing Then
                _SaturationFlow.LoadFromXml(temp)
            End If

            temp = xmlNode.SelectSingleNode("UseQueProb")
            If temp IsNot Nothing Then
                _UseQueProb.ReadXml(temp)
            End If

            temp = xmlNode.SelectSingleNode("MaximumVehicles")
            If temp IsNot Nothing Then
                _MaximumVehicles.LoadFromXml(temp)
            End If

            temp = xmlNode.SelectSingleNode("PercentageOfTraffic")
            If temp IsNot Nothing Then
                _PercentageOfTraffic.LoadFromXml(temp)
            End If

            temp = xmlNode.SelectSingleNode("EffectiveStorage")
            If temp IsNot Nothing Then
                _EffectiveStorage.LoadFromXml(temp)
            End If

            ' Read last, in the same order that WriteText writes the child elements.
            temp = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If temp IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(temp)
            End If

        End Sub


#End Region

#Region " Write XML "

        ''' <summary>
        ''' Writes the flare as hand-built XML text, and only when PermittedTrafficChecker allows
        ''' this schema; otherwise nothing at all is written. Each field's text is placed between
        ''' tags without further processing. An empty value gives a self-closing tag, for example an
        ''' empty description gives &lt;Description/&gt;.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            Dim value As String

            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

                streamWriter.Write("<Flare")
                streamWriter.Write(" Index=""")
                streamWriter.Write(_AttIndex.ToXmlValue())
                streamWriter.Write("""")
                ' The start tag ends a line, but the child elements follow on a single line, and
                ' the closing tag then ends it.
                streamWriter.WriteLine(">")

                value = _Description.GetXmlText
                If value = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & value & "</Description>")
                End If

                value = _SaturationFlow.ToXmlValue
                If value = "" Then
                    streamWriter.Write("<SaturationFlow/>")
                Else
                    streamWriter.Write("<SaturationFlow>" & value & "</SaturationFlow>")
                End If

                ' UseQueProb and PercentageOfTraffic produce their text through WriteXml and
                ' SaveToXml, whereas the scalar and flow fields use ToXmlValue; each field type
                ' has its own text method.
                value = _UseQueProb.WriteXml
                If value = "" Then
                    streamWriter.Write("<UseQueProb/>")
                Else
                    streamWriter.Write("<UseQueProb>" & value & "</UseQueProb>")
                End If

                value = _MaximumVehicles.ToXmlValue
                If value = "" Then
                    streamWriter.Write("<MaximumVehicles/>")
                Else
                    streamWriter.Write("<MaximumVehicles>" & value & "</MaximumVehicles>")
                End If

                value = _PercentageOfTraffic.SaveToXml
                If value = "" Then
                    streamWriter.Write("<PercentageOfTraffic/>")
                Else
                    streamWriter.Write("<PercentageOfTraffic>" & value & "</PercentageOfTraffic>")
                End If

                value = _EffectiveStorage.ToXmlValue
                If value = "" Then
                    streamWriter.Write("<EffectiveStorage/>")
                Else
                    streamWriter.Write("<EffectiveStorage>" & value & "</EffectiveStorage>")
                End If

                value = _AnalysisSetDataGroup.GetXmlText
                If value = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
                End If

                ' WriteLine keeps consecutive flares on separate lines when a parent writes
                ' several in a row.
                streamWriter.WriteLine("</Flare>")
            End If
        End Sub

#End Region

#Region " Child Events "

        ''' <summary>
        ''' A single handler covers all eight fields and passes on the original sender, so listeners
        ''' can tell which field changed.
        ''' </summary>
        Private Sub ChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Description.DataChangedEvent, _SaturationFlow.DataChangedEvent, _UseQueProb.DataChangedEvent, _MaximumVehicles.DataChangedEvent, _PercentageOfTraffic.DataChangedEvent, _EffectiveStorage.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region

    End Class
End Namespace
