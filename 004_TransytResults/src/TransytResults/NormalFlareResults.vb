' Holds the flare results of one NormalResults parent as six typed fields and moves them between
' XML, text output and other instances. A constructor resolves the "Flare" schema from the parent
' and creates each field, optionally setting defaults. WriteXml then fills the fields from child
' elements of an XML node, and WriteText emits them as a <Flare> element when the schema is
' permitted. Merge builds a copy under a new parent by running the clone constructor and then
' AddChild. Every field is declared WithEvents, so its DataChangedEvent is relayed upward through
' this object's own event.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' The property getters hand out the field objects themselves, so a change made through
    ''' FlarePresent or any other property alters this instance and raises its DataChangedEvent.
    ''' </summary>
    Public Class NormalFlareResults
        Implements System.IDisposable, IModelObject, TRANSYTDataModel.TRANSYTData.IResultsFlare

        ''' <summary>
        ''' Typed view of the owning NormalResults; it reads Nothing once Dispose(True) has run.
        ''' </summary>
        Public ReadOnly Property Parent() As NormalResults
            Get
                Return _Parent
            End Get
        End Property
        Private _Parent As NormalResults

        ''' <summary>
        ''' Private implementation of IHierarchyNode.Parent, so hierarchy code reaches the same
        ''' _Parent as an IModelObject without a second public property.
        ''' </summary>
        Private ReadOnly Property ParentNode() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property
        ''' <summary>
        ''' Assigned only in the constructors: from the parent's "Flare" child in the normal path,
        ''' or taken from the source object when cloning.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' BoolDataItem Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property FlarePresent() As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlarePresent
            Get
                Return _FlarePresent
            End Get
        End Property
        ''' <summary>
        ''' Because the field is WithEvents, assigning it also moves the NotifyParent handler to the
        ''' new object, and setting it to Nothing in Dispose unhooks that handler.
        ''' </summary>
        Private WithEvents _FlarePresent As BoolDataItem

        ''' <summary>
        ''' MetaString Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlareComponents
            Get
                Return _FlareComponents
            End Get
        End Property
        Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString

        ''' <summary>
        ''' DoubleField Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.DegreeOfSaturation
            Get
                Return _DegreeOfSaturation
            End Get
        End Property
        Private WithEvents _DegreeOfSaturation As DoubleField

        ''' <summary>
        ''' ScalarNode Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.MeanMaxQueue
            Get
                Return _MeanMaxQueue
            End Get
        End Property
        Private WithEvents _MeanMaxQueue As ScalarNode

        ''' <summary>
        ''' FlowPcuNode Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.CalculatedCapacity
            Get
                Return _CalculatedCapacity
            End Get
        End Property
        Private WithEvents _CalculatedCapacity As FlowPcuNode

        ''' <summary>
        ''' DoubleField Property
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.PracticalReserveCapacity
            Get
                Return _PracticalReserveCapacity
            End Get
        End Property
        Private WithEvents _PracticalReserveCapacity As DoubleField

        ''' <summary>
        ''' Creates a flare result with every field set to its default, the same as passing True for
        ''' SetDefaults.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' parentIn must not be Nothing and its schema must have a "Flare" child, because both are
        ''' used before any field exists; each field is given the same element name that WriteXml
        ''' and WriteText use for it.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults, ByVal SetDefaults As Boolean)
            _Parent = parentIn

            _Schema = _Parent.Schema.Children("Flare")

            ' Create New Object Properties
            _FlarePresent = New BoolDataItem(Me, "FlarePresent")
            _FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
            _DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
            _MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
            _CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
            _PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

            ' With SetDefaults False, each field keeps only what its own constructor gave it, and
            ' nothing here sets a value.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlarePresent)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlareComponents)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)            'Set the default value against the default context
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)            'Set the default value against the default context
            End If

        End Sub

        ''' <summary>
        ''' Builds an instance under parentIn whose fields use the source's schema elements but
        ''' carry none of its values and get no defaults; Merge fills in the values straight after
        ''' with AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As NormalResults, ByVal itemToClone As NormalFlareResults)
            ' Constructor used when cloning from another object of the same type

            _Parent = parentIn

            ' The schema is taken from the source rather than looked up from parentIn, so
            ' parentIn's schema is not read on this path.
            _Schema = itemToClone.Schema

            _FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
            _FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
            _DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
            _MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
            _CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
            _PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)

        End Sub

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Set at the end of Dispose(Boolean) and never cleared, so a disposed instance stays
        ''' marked as disposed.
        ''' </summary>
        Private _IsDisposed As Boolean

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' This guard makes a second Dispose call do nothing, so fields already set to Nothing
            ' are not touched again.
            If Not _IsDisposed Then
                If disposing Then
                    _FlarePresent.Dispose()
                    _FlarePresent = Nothing
                    _FlareComponents.Dispose()
                    _FlareComponents = Nothing
                    _DegreeOfSaturation.Dispose()
                    _DegreeOfSaturation = Nothing
                    _MeanMaxQueue.Dispose()
                    _MeanMaxQueue = Nothing
                    _CalculatedCapacity.Dispose()
                    _CalculatedCapacity = Nothing
                    _PracticalReserveCapacity.Dispose()
                    _PracticalReserveCapacity = Nothing

                    ' Once the parent reference is dropped, both Parent and the IHierarchyNode
                    ' parent return Nothing.
                    _Parent = Nothing
                End If
            End If
            ' The object is marked disposed even when disposing is False; in that case the fields
            ' and the parent are left as they are.
            _IsDisposed = True
        End Sub

        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a new instance belonging to parentIn that holds a copy of this object's field
        ''' values; this instance is left unchanged and still belongs to its own parent.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' DirectCast throws InvalidCastException when parentIn is not a NormalResults, before
            ' anything is created.
            Dim parentResults As NormalResults = DirectCast(parentIn, NormalResults)
            Dim NewFlare As NormalFlareResults = New NormalFlareResults(parentResults, Me)
            ' Here AddChild copies the values from Me into the fresh object rather than attaching
            ' a child, which completes the clone.
            NewFlare.AddChild(Me)
            Return NewFlare
        End Function

        ''' <summary>
        ''' Overwrites every field with the values from itemToCopy and adds no child. itemToCopy
        ''' must be a NormalFlareResults, or DirectCast throws.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim copyFlare As NormalFlareResults = DirectCast(itemToCopy, NormalFlareResults)
            _FlarePresent.CopyFrom(copyFlare._FlarePresent)
            _FlareComponents.CopyFrom(copyFlare._FlareComponents)
            _DegreeOfSaturation.CopyFrom(copyFlare._DegreeOfSaturation)
            _MeanMaxQueue.CopyFrom(copyFlare._MeanMaxQueue)
            _CalculatedCapacity.CopyFrom(copyFlare._CalculatedCapacity)
            _PracticalReserveCapacity.CopyFrom(copyFlare._PracticalReserveCapacity)
        End Sub

        ''' <summary>
        ''' Loads values into the fields: each field is filled from the child element of xmlNode
        ''' that bears its name.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Process nodes
            Dim nodeFlarePresent As System.Xml.XmlNode = xmlNode.SelectSingleNode("FlarePresent")
            ' A missing element leaves that field as it was, so a partial node updates only the
            ' fields it contains; for example, a node holding only <DegreeOfSaturation> changes
            ' that one field.
            If nodeFlarePresent IsNot Nothing Then _FlarePresent.ReadXml(nodeFlarePresent)
            Dim nodeFlareComponents As System.Xml.XmlNode = xmlNode.SelectSingleNode("FlareComponents")
            If nodeFlareComponents IsNot Nothing Then _FlareComponents.ReadXml(nodeFlareComponents)
            Dim nodeDegreeOfSaturation As System.Xml.XmlNode = xmlNode.SelectSingleNode("DegreeOfSaturation")
            ' FlarePresent and FlareComponents are read with ReadXml and the other four fields
            ' with LoadFromXml, so changing a field's type means changing its call here.
            If nodeDegreeOfSaturation IsNot Nothing Then _DegreeOfSaturation.LoadFromXml(nodeDegreeOfSaturation)
            Dim nodeMeanMaxQueue As System.Xml.XmlNode = xmlNode.SelectSingleNode("MeanMaxQueue")
            If nodeMeanMaxQueue IsNot Nothing Then _MeanMaxQueue.LoadFromXml(nodeMeanMaxQueue)
            Dim nodeCalculatedCapacity As System.Xml.XmlNode = xmlNode.SelectSingleNode("CalculatedCapacity")
            If nodeCalculatedCapacity IsNot Nothing Then _CalculatedCapacity.LoadFromXml(nodeCalculatedCapacity)
            Dim nodePracticalReserveCapacity As System.Xml.XmlNode = xmlNode.SelectSingleNode("PracticalReserveCapacity")
            If nodePracticalReserveCapacity IsNot Nothing Then _PracticalReserveCapacity.LoadFromXml(nodePracticalReserveCapacity)

        End Sub

        ''' <summary>
        ''' Writes the flare results as text markup to streamWriter, or writes nothing at all when
        ''' PermittedTrafficChecker rejects this object's schema.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                ' Only the opening and closing tags end with a newline; the six children are
                ' written with Write, so they share one line, in the order below, and the closing
                ' </Flare> ends that line.
                streamWriter.WriteLine("<Flare>")

                ' Child Elements
                Dim ymlFlarePresent As String = _FlarePresent.WriteXml()
                ' An empty string from the field becomes a self-closing tag, so "" gives
                ' <FlarePresent/>, while "1" gives <FlarePresent>1</FlarePresent>; the text is
                ' inserted exactly as the field returns it.
                If ymlFlarePresent = "" Then
                    streamWriter.Write("<FlarePresent/>")
                Else
                    streamWriter.Write("<FlarePresent>" & ymlFlarePresent & "</FlarePresent>")
                End If
                ' Each field type supplies its text through a different method: WriteXml for the
                ' flag, GetXmlText for the string and ToXmlValue for the rest.
                Dim ymlFlareComponents As String = _FlareComponents.GetXmlText()
                If ymlFlareComponents = "" Then
                    streamWriter.Write("<FlareComponents/>")
                Else
                    streamWriter.Write("<FlareComponents>" & ymlFlareComponents & "</FlareComponents>")
                End If
                Dim ymlDegreeOfSaturation As String = _DegreeOfSaturation.ToXmlValue()
                If ymlDegreeOfSaturation = "" Then
                    streamWriter.Write("<DegreeOfSaturation/>")
                Else
                    streamWriter.Write("<DegreeOfSaturation>" & ymlDegreeOfSaturation & "</DegreeOfSaturation>")
                End If
                Dim ymlMeanMaxQueue As String = _MeanMaxQueue.ToXmlValue()
                If ymlMeanMaxQueue = "" Then
                    streamWriter.Write("<MeanMaxQueue/>")
                Else
                    streamWriter.Write("<MeanMaxQueue>" & ymlMeanMaxQueue & "</MeanMaxQueue>")
                End If
                Dim ymlCalculatedCapacity As String = _CalculatedCapacity.ToXmlValue()
                If ymlCalculatedCapacity = "" Then
                    streamWriter.Write("<CalculatedCapacity/>")
                Else
                    streamWriter.Write("<CalculatedCapacity>" & ymlCalculatedCapacity & "</CalculatedCapacity>")
                End If
                Dim ymlPracticalReserveCapacity As String = _PracticalReserveCapacity.ToXmlValue()
                If ymlPracticalReserveCapacity = "" Then
                    streamWriter.Write("<PracticalReserveCapacity/>")
                Else
                    streamWriter.Write("<PracticalReserveCapacity>" & ymlPracticalReserveCapacity & "</PracticalReserveCapacity>")
                End If

                streamWriter.WriteLine("</Flare>")
            End If

        End Sub

        ''' <summary>
        ''' Raised for any change in the six fields, with the changed field passed through as the
        ''' sender.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Private Sub NotifyParent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
            ' The original sender and arguments are forwarded unchanged, so listeners see which
            ' field changed rather than this object.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

    End Class
End Namespace
