' Holds the network-wide flare results as six child value nodes under a NetworkResults parent: a
' flag, a text item and four numeric nodes. Construction finds the Flare schema under the parent
' and builds each child on it. Merge makes an empty shell with the clone constructor and then
' copies values into it through AddChild. WriteXml loads values from XML child elements, and
' WriteText writes them out as an XML fragment only when the permitted-traffic check allows this
' schema. Change events from every child are passed up through this node's own event, while the
' flag and text children use different read and write calls from the numeric ones.
Imports System.Xml

Namespace TransytResults
Public Class NetworkResultsFlare
    Implements IDisposable,
               Core.IModelObject,
               TRANSYTDataModel.TRANSYTData.IResultsFlare

    #Region "Events"
    ''' <summary>
    ''' Re-raised for every change in any of the six children, with the child kept as sender.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    #End Region

    #Region "Parent Object"
    ''' <summary>
    ''' Typed as the data-model NetworkResults even though this class sits in another namespace. It
    ''' is set in each constructor and set to Nothing by Dispose(True).
    ''' </summary>
    Private _parent As TRANSYTDataModel.TRANSYTData.NetworkResults
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.NetworkResults
        Get
            Return _parent
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent to callers that reach this node only through the hierarchy
    ''' interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property
    #End Region

    ''' <summary>
    ''' Fixed at construction: either the parent schema's child named Flare, or the schema object
    ''' shared with the node being cloned.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _schema
        End Get
    End Property

    #Region "Sub Class Instances"
    ''' <summary>
    ''' WithEvents ties this field to OnChildDataChanged, and assigning Nothing in Dispose unhooks
    ''' it.
    ''' </summary>
    Private WithEvents _FlarePresent As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlarePresent() As DataTypes.BoolDataItem Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlarePresent
        Get
            Return _FlarePresent
        End Get
    End Property

    ''' <summary>
    ''' Comes from the framework types rather than DataTypes, so it is loaded with ReadXml and
    ''' written with GetXmlText instead of the calls the numeric fields use.
    ''' </summary>
    Private WithEvents _FlareComponents As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property FlareComponents() As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.FlareComponents
        Get
            Return _FlareComponents
        End Get
    End Property

    Private WithEvents _DegreeOfSaturation As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturation() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.DegreeOfSaturation
        Get
            Return _DegreeOfSaturation
        End Get
    End Property

    Private WithEvents _MeanMaxQueue As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property MeanMaxQueue() As DataTypes.ScalarNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.MeanMaxQueue
        Get
            Return _MeanMaxQueue
        End Get
    End Property

    Private WithEvents _CalculatedCapacity As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property CalculatedCapacity() As DataTypes.FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.CalculatedCapacity
        Get
            Return _CalculatedCapacity
        End Get
    End Property

    Private WithEvents _PracticalReserveCapacity As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property PracticalReserveCapacity() As DataTypes.DoubleField Implements TRANSYTDataModel.TRANSYTData.IResultsFlare.PracticalReserveCapacity
        Get
            Return _PracticalReserveCapacity
        End Get
    End Property
    #End Region

    #Region "private member variables"
    Private _disposed As Boolean
    #End Region

    #Region "Constructors"
    ''' <summary>
    ''' Shortcut for a node whose six fields are all run through InitializeFieldValue.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.NetworkResults)
        Call Me.New(parentIn, True)
    End Sub 'New


    ''' <summary>
    ''' parentIn must already have its schema, since the Flare child is looked up there before any
    ''' field exists.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.NetworkResults, ByVal SetDefaults As Boolean)
        _parent = parentIn
        _schema = _parent.Schema.Children.Item("Flare")

        ' _schema is set first, because every child is handed this node as its owner while it is
        ' being built.
        _FlarePresent = New DataTypes.BoolDataItem(Me, "FlarePresent")
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, "FlareComponents")
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, "DegreeOfSaturation")
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, "MeanMaxQueue")
        _CalculatedCapacity = New DataTypes.FlowPcuNode(Me, "CalculatedCapacity")
        _PracticalReserveCapacity = New DataTypes.DoubleField(Me, "PracticalReserveCapacity")

        ' When SetDefaults is False, no field is initialised here and each keeps the state its own
        ' constructor left.
        If SetDefaults Then
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlarePresent)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlareComponents)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturation)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MeanMaxQueue)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CalculatedCapacity)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_PracticalReserveCapacity)
        End If
    End Sub


    ''' <summary>
    ''' Creates fields on the source's schema objects without copying any values. Merge supplies the
    ''' values afterwards through AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.NetworkResults, ByVal itemToClone As NetworkResultsFlare)
        _parent = parentIn
        _schema = itemToClone.Schema

        _FlarePresent = New DataTypes.BoolDataItem(Me, itemToClone._FlarePresent.Schema)
        _FlareComponents = New Framework.DataModel.Types.MetaString(Me, itemToClone._FlareComponents.Schema)
        _DegreeOfSaturation = New DataTypes.DoubleField(Me, itemToClone._DegreeOfSaturation.Schema)
        _MeanMaxQueue = New DataTypes.ScalarNode(Me, itemToClone._MeanMaxQueue.Schema)
        _CalculatedCapacity = New DataTypes.FlowPcuNode(Me, itemToClone._CalculatedCapacity.Schema)
        _PracticalReserveCapacity = New DataTypes.DoubleField(Me, itemToClone._PracticalReserveCapacity.Schema)

    End Sub
    #End Region

    #Region "Dispose"
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _disposed
        End Get
    End Property 'IsDisposed


    ''' <summary>
    ''' Child disposal happens only on the first call and only when disposing is True. _disposed
    ''' becomes True regardless, so repeat calls are no-ops.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not _disposed Then
            If disposing Then
                Call _FlarePresent.Dispose()
                _FlarePresent = Nothing

                Call _FlareComponents.Dispose()
                _FlareComponents = Nothing

                Call _DegreeOfSaturation.Dispose()
                _DegreeOfSaturation = Nothing

                Call _MeanMaxQueue.Dispose()
                _MeanMaxQueue = Nothing

                Call _CalculatedCapacity.Dispose()
                _CalculatedCapacity = Nothing

                Call _PracticalReserveCapacity.Dispose()
                _PracticalReserveCapacity = Nothing


                '     Note that owner objects are responsible for disposing parent objects
                '     No need to call it here.
                _parent = Nothing
            End If
        End If
        _disposed = True
    End Sub 'Dispose


    ''' <summary>
    ''' After this call Parent and every child property return Nothing.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Call Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub 'Dispose


    #End Region

    #Region "Clone"
    ''' <summary>
    ''' parentIn is converted to the data-model NetworkResults at run time, so any other
    ''' IModelObject throws InvalidCastException here.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim newParent As TRANSYTDataModel.TRANSYTData.NetworkResults = parentIn
        Dim newCopy As New NetworkResultsFlare(newParent, Me)
        ' Values flow from this object into the new copy. The original is not altered and remains
        ' attached to its own parent.
        newCopy.AddChild(Me)
        Return newCopy
    End Function 'Merge


    ''' <summary>
    ''' Overwrites the six fields with the values held by original rather than adding a child.
    ''' original must be a NetworkResultsFlare or the conversion throws.
    ''' </summary>
    Public Sub AddChild(ByVal original As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim _original As NetworkResultsFlare = original
        Call _FlarePresent.CopyFrom(_original._FlarePresent)
        Call _FlareComponents.CopyFrom(_original._FlareComponents)
        Call _DegreeOfSaturation.CopyFrom(_original._DegreeOfSaturation)
        Call _MeanMaxQueue.CopyFrom(_original._MeanMaxQueue)
        Call _CalculatedCapacity.CopyFrom(_original._CalculatedCapacity)
        Call _PracticalReserveCapacity.CopyFrom(_original._PracticalReserveCapacity)
    End Sub 'AddChild
    #End Region

    #Region "Setup with Xml"
    ''' <summary>
    ''' Loads values instead of writing them. Each field is filled from the direct child element of
    ''' parentNode with its name, and a missing element leaves that field untouched.
    ''' </summary>
    Public Sub WriteXml(ByVal parentNode As XmlNode) Implements Core.IModelObject.WriteXml
        Dim node As XmlNode

        ' The flag and text fields read through ReadXml, while the four numeric fields below use
        ' LoadFromXml.
        node = parentNode.SelectSingleNode("FlarePresent")
        If Not (node Is Nothing) Then
            Call _FlarePresent.ReadXml(node)
        End If

        node = parentNode.SelectSingleNode("FlareComponents")
        If Not (node Is Nothing) Then
            Call _FlareComponents.ReadXml(node)
        End If

        node = parentNode.SelectSingleNode("DegreeOfSaturation")
        If Not (node Is Nothing) Then
            Call _DegreeOfSaturation.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("MeanMaxQueue")
        If Not (node Is Nothing) Then
            Call _MeanMaxQueue.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("CalculatedCapacity")
        If Not (node Is Nothing) Then
            Call _CalculatedCapacity.LoadFromXml(node)
        End If

        node = parentNode.SelectSingleNode("PracticalReserveCapacity")
        If Not (node Is Nothing) Then
            Call _PracticalReserveCapacity.LoadFromXml(node)
        End If
    End Sub 'WriteXml


    Public Sub WriteText(ByVal writer As IO.StreamWriter) Implements Core.IModelObject.WriteText
        ' Writes nothing when the permitted-traffic check rejects this schema. Otherwise it writes
        ' the Flare open and close tags on their own lines, with the six children in a fixed order
        ' between them and no line breaks.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            '   Start the XML Node
            writer.WriteLine("<" & "Flare" & ">")

            '   Write the children
            Dim strChild As String
            ' The flag's WriteXml returns text to embed rather than writing to a node. An empty
            ' result still yields <FlarePresent/>, so every child element is always present in the
            ' output.
            strChild = _FlarePresent.WriteXml()
            If strChild = "" Then
                writer.Write("<" & "FlarePresent" & "/>")
            Else
                writer.Write("<" & "FlarePresent" & ">" & strChild & "</" & "FlarePresent" & ">")
            End If

            ' A text value whose GetXmlText is empty is written as <FlareComponents/>. For
            ' example, a returned value of A+B gives <FlareComponents>A+B</FlareComponents>.
            strChild = _FlareComponents.GetXmlText()
            If strChild = "" Then
                writer.Write("<" & "FlareComponents" & "/>")
            Else
                writer.Write("<" & "FlareComponents" & ">" & strChild & "</" & "FlareComponents" & ">")
            End If

            ' The numeric children below all follow the same rule: an empty ToXmlValue becomes a
            ' self-closing element, and anything else is wrapped in open and close tags.
            strChild = _DegreeOfSaturation.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "DegreeOfSaturation" & "/>")
            Else
                writer.Write("<" & "DegreeOfSaturation" & ">" & strChild & "</" & "DegreeOfSaturation" & ">")
            End If

            strChild = _MeanMaxQueue.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "MeanMaxQueue" & "/>")
            Else
                writer.Write("<" & "MeanMaxQueue" & ">" & strChild & "</" & "MeanMaxQueue" & ">")
            End If

            strChild = _CalculatedCapacity.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "CalculatedCapacity" & "/>")
            Else
                writer.Write("<" & "CalculatedCapacity" & ">" & strChild & "</" & "CalculatedCapacity" & ">")
            End If

            strChild = _PracticalReserveCapacity.ToXmlValue()
            If strChild = "" Then
                writer.Write("<" & "PracticalReserveCapacity" & "/>")
            Else
                writer.Write("<" & "PracticalReserveCapacity" & ">" & strChild & "</" & "PracticalReserveCapacity" & ">")
            End If

            '   End the XML node
            writer.WriteLine("</" & "Flare" & ">")
        End If
    End Sub 'WriteText
    #End Region

    #Region "Event Handlers"
    ''' <summary>
    ''' A single handler covers all six children and passes sender and args through unchanged.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _FlarePresent.DataChangedEvent, _FlareComponents.DataChangedEvent, _DegreeOfSaturation.DataChangedEvent, _MeanMaxQueue.DataChangedEvent, _CalculatedCapacity.DataChangedEvent, _PracticalReserveCapacity.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, args)
    End Sub 'OnChildDataChanged
    #End Region

End Class 'NetworkResultsFlare
End Namespace
