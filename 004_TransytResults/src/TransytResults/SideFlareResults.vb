' Holds the flare result values for one side result: whether a flare is present, its components,
' degree of saturation, mean max queue, calculated capacity and practical reserve capacity. Each
' value is a data item that this object owns. The schema comes from the parent's "Flare" child, or
' from the source item when cloning. Merge builds a copy with empty fields through the cloning
' constructor, then fills its values with AddChild, so the copy has to exist before values are
' copied into it. WriteXml loads values from matching child elements of a node. WriteText emits a
' <Flare> element only when the permission check passes. Change events from every field are
' re-raised as this object's own DataChangedEvent.
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities
Imports Framework.DataModel.Types
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class SideFlareResults
    Implements IDisposable, IModelObject, IResultsFlare
#Region " Private Data "
    ''' <summary>
    ''' The owning side result. The constructors set it, the defaulting constructor reads the schema
    ''' from it, and Dispose clears the reference without disposing the parent.
    ''' </summary>
    Private _Parent As SideResults
    ''' <summary>
    ''' WithEvents on each field lets the Handles clause of OnDataChanged subscribe to its
    ''' DataChangedEvent. A new field without WithEvents and a Handles entry would change without
    ''' notifying anyone upstream.
    ''' </summary>
    Private WithEvents _FlarePresent As BoolDataItem
    Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
    Private WithEvents _DegreeOfSaturation As DoubleField
    Private WithEvents _MeanMaxQueue As ScalarNode
    Private WithEvents _CalculatedCapacity As FlowPcuNode
    Private WithEvents _PracticalReserveCapacity As DoubleField
#End Region
#Region " Public interface  "
    Public ReadOnly Property Parent() As SideResults
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' Explicit interface form of Parent. Callers that see only IHierarchyNode get the same
    ''' SideResults, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me._Parent
        End Get
    End Property

    ''' <summary>
    ''' Every public field property carries the same CollectionItem(True, False) attribute. A new
    ''' field should copy it so that code reading the attribute treats the field like the others.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property FlarePresent() As BoolDataItem Implements IResultsFlare.FlarePresent
        Get
            Return Me._FlarePresent
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements IResultsFlare.FlareComponents
        Get
            Return Me._FlareComponents
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation() As DoubleField Implements IResultsFlare.DegreeOfSaturation
        Get
            Return Me._DegreeOfSaturation
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue() As ScalarNode Implements IResultsFlare.MeanMaxQueue
        Get
            Return Me._MeanMaxQueue
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedCapacity() As FlowPcuNode Implements IResultsFlare.CalculatedCapacity
        Get
            Return Me._CalculatedCapacity
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property PracticalReserveCapacity() As DoubleField Implements IResultsFlare.PracticalReserveCapacity
        Get
            Return Me._PracticalReserveCapacity
        End Get
    End Property

#End Region
#Region " Constructors "
    ''' <summary>
    ''' Same as passing SetDefaults True, so every field gets its initial value.
    ''' </summary>
    Public Sub New(ByVal parentIn As SideResults)
        Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As SideResults, ByVal SetDefaults As Boolean)

        ' Init parent
        Me._Parent = parentIn
        ' The parent must already have a schema with a "Flare" child. _Schema is set before any
        ' field is created, so it is already in place when each field is handed Me.
        Me._Schema = Me._Parent.Schema.Children("Flare")

        ' Create list
        Me._FlarePresent = New BoolDataItem(Me, "FlarePresent")
        Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
        Me._DegreeOfSaturation = New DoubleField(Me, "DegreeOfSaturation")
        Me._MeanMaxQueue = New ScalarNode(Me, "MeanMaxQueue")
        Me._CalculatedCapacity = New FlowPcuNode(Me, "CalculatedCapacity")
        Me._PracticalReserveCapacity = New DoubleField(Me, "PracticalReserveCapacity")

        ' With SetDefaults False the fields are still created, but InitializeFieldValue is skipped
        ' for all of them.
        If (SetDefaults) Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlarePresent)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FlareComponents)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._DegreeOfSaturation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MeanMaxQueue)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CalculatedCapacity)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PracticalReserveCapacity)
        End If
    End Sub

    '----------------------------------------------------------------------------------

    Public Sub New(ByVal parentIn As SideResults, ByVal itemToClone As SideFlareResults)

        ' Init parent
        Me._Parent = parentIn
        ' Cloning constructor: it shares the source's schema and builds each field from the
        ' matching source field's schema, but copies no values. Merge follows it with AddChild to
        ' copy the values.
        Me._Schema = itemToClone.Schema

        ' Create list
        Me._FlarePresent = New BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        Me._FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
        Me._DegreeOfSaturation = New DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        Me._MeanMaxQueue = New ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        Me._CalculatedCapacity = New FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        Me._PracticalReserveCapacity = New DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)
    End Sub


#End Region
#Region " XML "

    ''' <summary>
    ''' Loads rather than writes: for each field it looks up a child element of xmlNode named after
    ''' that field.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements IModelObject.WriteXml

        Dim XmlNode_FlarePresent As System.Xml.XmlNode
        Dim XmlNode_FlareComponents As System.Xml.XmlNode
        Dim XmlNode_DegreeOfSaturation As System.Xml.XmlNode
        Dim XmlNode_MeanMaxQueue As System.Xml.XmlNode
        Dim XmlNode_CalculatedCapacity As System.Xml.XmlNode
        Dim XmlNode_PracticalReserveCapacity As System.Xml.XmlNode

        ' Try to find data
        XmlNode_FlarePresent = xmlNode.SelectSingleNode("FlarePresent")
        XmlNode_FlareComponents = xmlNode.SelectSingleNode("FlareComponents")
        XmlNode_DegreeOfSaturation = xmlNode.SelectSingleNode("DegreeOfSaturation")
        XmlNode_MeanMaxQueue = xmlNode.SelectSingleNode("MeanMaxQueue")
        XmlNode_CalculatedCapacity = xmlNode.SelectSingleNode("CalculatedCapacity")
        XmlNode_PracticalReserveCapacity = xmlNode.SelectSingleNode("PracticalReserveCapacity")

        ' Process data if found
        If (Not XmlNode_FlarePresent Is Nothing) Then Me._FlarePresent.ReadXml(XmlNode_FlarePresent)
        If (Not XmlNode_FlareComponents Is Nothing) Then Me._FlareComponents.ReadXml(XmlNode_FlareComponents)
        ' The numeric fields use LoadFromXml, while the flag and the component string above use
        ' ReadXml. In every case a missing element leaves that field's current value as it was, so
        ' a partial node updates only the fields it contains.
        If (Not XmlNode_DegreeOfSaturation Is Nothing) Then Me._DegreeOfSaturation.LoadFromXml(XmlNode_DegreeOfSaturation)
        If (Not XmlNode_MeanMaxQueue Is Nothing) Then Me._MeanMaxQueue.LoadFromXml(XmlNode_MeanMaxQueue)
        If (Not XmlNode_CalculatedCapacity Is Nothing) Then Me._CalculatedCapacity.LoadFromXml(XmlNode_CalculatedCapacity)
        If (Not XmlNode_PracticalReserveCapacity Is Nothing) Then Me._PracticalReserveCapacity.LoadFromXml(XmlNode_PracticalReserveCapacity)
    End Sub

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

        Dim strData As String

        ' When the permission check rejects this schema, nothing at all is written, not even an
        ' empty Flare element.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) Then

            ' Start element
            streamWriter.WriteLine("<Flare>")

            ' Fields are written in a fixed order with Write rather than WriteLine, so all the
            ' children sit on one line between the opening and closing Flare lines. Empty value
            ' text gives a self-closing tag such as <FlarePresent/>.
            strData = Me._FlarePresent.WriteXml()
            If (strData = "") Then
                streamWriter.Write("<FlarePresent/>")
            Else
                streamWriter.Write("<FlarePresent>" & strData & "</FlarePresent>")
            End If

            ' FlareComponents supplies its text through GetXmlText rather than ToXmlValue. The
            ' text is concatenated as is, so any escaping depends on that method.
            strData = Me._FlareComponents.GetXmlText()
            If (strData = "") Then
                streamWriter.Write("<FlareComponents/>")
            Else
                streamWriter.Write("<FlareComponents>" & strData & "</FlareComponents>")
            End If

            ' Non-empty text is wrapped unchanged. For example, value text "85.2" becomes
            ' <DegreeOfSaturation>85.2</DegreeOfSaturation>.
            strData = Me._DegreeOfSaturation.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<DegreeOfSaturation/>")
            Else
                streamWriter.Write("<DegreeOfSaturation>" & strData & "</DegreeOfSaturation>")
            End If

            strData = Me._MeanMaxQueue.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<MeanMaxQueue/>")
            Else
                streamWriter.Write("<MeanMaxQueue>" & strData & "</MeanMaxQueue>")
            End If

            strData = Me._CalculatedCapacity.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<CalculatedCapacity/>")
            Else
                streamWriter.Write("<CalculatedCapacity>" & strData & "</CalculatedCapacity>")
            End If

            strData = Me._PracticalReserveCapacity.ToXmlValue()
            If (strData = "") Then
                streamWriter.Write("<PracticalReserveCapacity/>")
            Else
                streamWriter.Write("<PracticalReserveCapacity>" & strData & "</PracticalReserveCapacity>")
            End If

            ' End Element
            streamWriter.WriteLine("</Flare>")

        End If

    End Sub

#End Region
#Region " Add Item + Reset + Schema "

    ''' <summary>
    ''' Assigned once in a constructor and never reassigned. Clones point to the same SchemaElement
    ''' as their source.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return Me._Schema
        End Get
    End Property

#End Region
#Region " Dispose  "
    Private _isdisposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me._isdisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes and clears each owned field only when _disposing is True. With False, nothing is
    ''' released, but the object is still marked disposed. A second call skips the body because of
    ''' the guard.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal _disposing As Boolean)

        If Not Me._isdisposed Then

            If (_disposing) Then

                ' Call Dispose on dispose of any owned data
                Me._FlarePresent.Dispose()
                Me._FlarePresent = Nothing
                Me._FlareComponents.Dispose()
                Me._FlareComponents = Nothing
                Me._DegreeOfSaturation.Dispose()
                Me._DegreeOfSaturation = Nothing
                Me._MeanMaxQueue.Dispose()
                Me._MeanMaxQueue = Nothing
                Me._CalculatedCapacity.Dispose()
                Me._CalculatedCapacity = Nothing
                Me._PracticalReserveCapacity.Dispose()
                Me._PracticalReserveCapacity = Nothing

                ' Only the reference is dropped. The parent is not owned here, so it is not
                ' disposed.
                Me._Parent = Nothing

            End If

        End If

        ' Set outside both checks, so IsDisposed becomes True on any call.
        Me._isdisposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal _disposing As Boolean) above.
        Dispose(True)
        ' After explicit cleanup, this tells the garbage collector not to run a finalizer for this
        ' object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#Region " Clone_ "

    ''' <summary>
    ''' NewParent must be a SideResults, or DirectCast throws. The order matters: the cloning
    ''' constructor first gives empty fields with matching schemas, and only then does AddChild(Me)
    ''' copy every value from this object. Skipping AddChild would return a copy with no values.
    ''' </summary>
    Public Function Merge(ByVal NewParent As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim NewParentResults As SideResults = DirectCast(NewParent, SideResults)
        Dim NewFlare As New SideFlareResults(NewParentResults, Me)
        NewFlare.AddChild(Me)
        Return NewFlare
    End Function

    '----------------------------------------------------------------------------------

    Public Sub AddChild(ByVal CopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' CopyFrom must be a SideFlareResults, or DirectCast throws. Each field takes its value from
        ' the matching field, and nothing is added as a new child.
        With DirectCast(CopyFrom, SideFlareResults)
            Me._FlarePresent.CopyFrom(._FlarePresent)
            Me._FlareComponents.CopyFrom(._FlareComponents)

            Me._DegreeOfSaturation.CopyFrom(._DegreeOfSaturation)
            Me._MeanMaxQueue.CopyFrom(._MeanMaxQueue)
            Me._CalculatedCapacity.CopyFrom(._CalculatedCapacity)
            Me._PracticalReserveCapacity.CopyFrom(._PracticalReserveCapacity)
        End With

    End Sub

#End Region

#Region "DataChanged Event"

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Forwards any field's change without altering it, keeping the field itself as sender, so
    ''' listeners upstream can tell which value changed.
    ''' </summary>
    Private Sub OnDataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub


#End Region

End Class
End Namespace
