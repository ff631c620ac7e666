' Holds the controller details of one ControllerStream as nine child data items. Each item is
' built with this object as its owner, under a schema node taken from the parent's "Properties"
' schema child. Values arrive through the XML loader or through Merge, which builds a twin that
' shares the same schema nodes and then copies the values field by field through AddChild.
' WriteText writes the same nine items back out as a Properties element, but only when the
' permitted-traffic check allows it. Change events from any child are forwarded through this
' object's own DataChangedEvent, and Dispose releases every child and the parent link.
Namespace TRANSYTDataModel.TRANSYTData
Public Class Properties
    Implements IDisposable, Core.IModelObject, BendContracts.IControllerDetails
#Region " Declarations "
    ''' <summary>
    ''' Raised with the original child item as sender whenever any of the nine items reports a
    ''' change; see OnChildDataChanged.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
#End Region ' Declarations

#Region " IParent implementation "
    ''' <summary>
    ''' Set once by each constructor and cleared by Dispose, so Parent returns Nothing after
    ''' disposal.
    ''' </summary>
    Private parentStream As ControllerStream
    Public ReadOnly Property Parent() As ControllerStream
        Get
            Return parentStream
        End Get
    End Property
    ''' <summary>
    ''' Exposes the same parent through the hierarchy interface, typed as the general model object.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return parentStream
        End Get
    End Property
#End Region ' IParent implementation

#Region " Schema "
    ''' <summary>
    ''' Either looked up by name from the parent's schema or shared with the object being cloned,
    ''' and never reassigned after construction.
    ''' </summary>
    Private ReadOnly schemaNode As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Return schemaNode
        End Get
    End Property
#End Region ' Schema

#Region " Properties "
    ''' <summary>
    ''' Each item field is declared WithEvents so that OnChildDataChanged can handle its change
    ''' event; assigning Nothing to it in Dispose also unhooks that handler.
    ''' </summary>
    Private WithEvents _ManufacturerName As BendContracts.ManufacturerNameSetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ManufacturerName() As BendContracts.ManufacturerNameSetting Implements BendContracts.IControllerDetails.ManufacturerName
        Get
            Return _ManufacturerName
        End Get
    End Property

    Private WithEvents _ManufacturerNameCustom As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ManufacturerNameCustom() As Framework.DataModel.Types.MetaString Implements BendContracts.IControllerDetails.ManufacturerNameCustom
        Get
            Return _ManufacturerNameCustom
        End Get
    End Property

    Private WithEvents _Type As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property Type() As Framework.DataModel.Types.MetaString Implements BendContracts.IControllerDetails.Type
        Get
            Return _Type
        End Get
    End Property

    Private WithEvents _ModelNumber As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property ModelNumber() As Framework.DataModel.Types.MetaString Implements BendContracts.IControllerDetails.ModelNumber
        Get
            Return _ModelNumber
        End Get
    End Property

    Private WithEvents _LineNumber As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property LineNumber() As Framework.DataModel.Types.MetaString Implements BendContracts.IControllerDetails.LineNumber
        Get
            Return _LineNumber
        End Get
    End Property

    Private WithEvents _SiteNumber As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property SiteNumber() As Framework.DataModel.Types.MetaString Implements BendContracts.IControllerDetails.SiteNumber
        Get
            Return _SiteNumber
        End Get
    End Property

    Private WithEvents _GridReference As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property GridReference() As Framework.DataModel.Types.MetaString Implements BendContracts.IControllerDetails.GridReference
        Get
            Return _GridReference
        End Get
    End Property

    ''' <summary>
    ''' Like ManufacturerName, this setting type is loaded and saved through LoadFromXml and
    ''' SaveToXml rather than the ReadXml and GetXmlText used by the string items.
    ''' </summary>
    Private WithEvents _GainingDelayType As BendContracts.GainingDelaySetting
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property GainingDelayType() As BendContracts.GainingDelaySetting Implements BendContracts.IControllerDetails.GainingDelayType
        Get
            Return _GainingDelayType
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other eight items, this one is merged with AddChild rather than CopyFrom, and the
    ''' constructor gives it no default value.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements BendContracts.IControllerDetails.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
#End Region ' Properties

#Region " Constructor "
    ''' <summary>
    ''' Shorthand for a fresh object with default values applied.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStream)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' The schema lookup dereferences parentIn, so a Nothing parent fails here with a
    ''' NullReferenceException before any item is built.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStream, ByVal SetDefaults As Boolean)
        parentStream = parentIn
        schemaNode = parentStream.Schema.Children("Properties")

        ' Each item receives this object as its owner plus its field name, and these names match
        ' the XML element names used by the loader and by WriteText.
        _ManufacturerName = New BendContracts.ManufacturerNameSetting(Me, "ManufacturerName")
        _ManufacturerNameCustom = New Framework.DataModel.Types.MetaString(Me, "ManufacturerNameCustom")
        _Type = New Framework.DataModel.Types.MetaString(Me, "Type")
        _ModelNumber = New Framework.DataModel.Types.MetaString(Me, "ModelNumber")
        _LineNumber = New Framework.DataModel.Types.MetaString(Me, "LineNumber")
        _SiteNumber = New Framework.DataModel.Types.MetaString(Me, "SiteNumber")
        _GridReference = New Framework.DataModel.Types.MetaString(Me, "GridReference")
        _GainingDelayType = New BendContracts.GainingDelaySetting(Me, "GainingDelayType")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' With False, every item keeps whatever state its own constructor gave it.
        If SetDefaults Then
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ManufacturerName)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ManufacturerNameCustom)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Type)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ModelNumber)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LineNumber)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SiteNumber)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_GridReference)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_GainingDelayType)
        End If

    End Sub
    ''' <summary>
    ''' Builds an empty twin for Merge: each item reuses the matching schema node of itemToClone,
    ''' but no values are copied here, because AddChild does that afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As ControllerStream, ByVal itemToClone As Properties)
        parentStream = parentIn
        schemaNode = itemToClone.Schema

        _ManufacturerName = New BendContracts.ManufacturerNameSetting(Me, itemToClone._ManufacturerName.Schema)
        _ManufacturerNameCustom = New Framework.DataModel.Types.MetaString(Me, itemToClone._ManufacturerNameCustom.Schema)
        _Type = New Framework.DataModel.Types.MetaString(Me, itemToClone._Type.Schema)
        _ModelNumber = New Framework.DataModel.Types.MetaString(Me, itemToClone._ModelNumber.Schema)
        _LineNumber = New Framework.DataModel.Types.MetaString(Me, itemToClone._LineNumber.Schema)
        _SiteNumber = New Framework.DataModel.Types.MetaString(Me, itemToClone._SiteNumber.Schema)
        _GridReference = New Framework.DataModel.Types.MetaString(Me, itemToClone._GridReference.Schema)
        _GainingDelayType = New BendContracts.GainingDelaySetting(Me, itemToClone._GainingDelayType.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub

#End Region ' Constructor

#Region " IDisposable implementation "
    Private disposedValue As Boolean   ' To detect redundant calls
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Child cleanup runs only on the first call, and only when disposing is True. disposedValue is
    ''' set in either case, so a call with disposing False marks the object disposed without
    ''' releasing its children, and every later call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.disposedValue Then
            ' If disposing is True, dispose managed resources.
            If disposing Then
                ' Dispose managed resources.
                Me._ManufacturerName.Dispose()
                ' Each item is disposed before its reference is cleared, and the disposedValue
                ' guard keeps a repeated call from reaching the cleared fields.
                Me._ManufacturerName = Nothing
                Me._ManufacturerNameCustom.Dispose()
                Me._ManufacturerNameCustom = Nothing
                Me._Type.Dispose()
                Me._Type = Nothing
                Me._ModelNumber.Dispose()
                Me._ModelNumber = Nothing
                Me._LineNumber.Dispose()
                Me._LineNumber = Nothing
                Me._SiteNumber.Dispose()
                Me._SiteNumber = Nothing
                Me._GridReference.Dispose()
                Me._GridReference = Nothing
                Me._GainingDelayType.Dispose()
                Me._GainingDelayType = Nothing
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing

                ' Dropping the parent link makes both Parent properties return Nothing afterwards.
                Me.parentStream = Nothing

            End If

        End If
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to finalize this object, since cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region ' IDisposable Support
#End Region ' IDisposable implementation

#Region " IClonable implementation "
    ''' <summary>
    ''' Produces a copy of this object attached to parentNode. The clone constructor gives the copy
    ''' the same schema nodes, then AddChild pulls every value from this instance into it.
    ''' parentNode must be a ControllerStream, or DirectCast throws InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentNode As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim dataparent As ControllerStream = DirectCast(parentNode, ControllerStream)
        Dim cloneObject As New Properties(dataparent, Me)
        cloneObject.AddChild(Me)
        Return cloneObject
    End Function
    ''' <summary>
    ''' Copies values into this object from another Properties instance; any other node type makes
    ''' DirectCast throw. Eight items use CopyFrom, while the group item is merged through its own
    ''' AddChild.
    ''' </summary>
    Public Sub AddChild(ByVal dataNode As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim dataToClone As Properties = DirectCast(dataNode, Properties)

        _ManufacturerName.CopyFrom(dataToClone._ManufacturerName)
        _ManufacturerNameCustom.CopyFrom(dataToClone._ManufacturerNameCustom)
        _Type.CopyFrom(dataToClone._Type)
        _ModelNumber.CopyFrom(dataToClone._ModelNumber)
        _LineNumber.CopyFrom(dataToClone._LineNumber)
        _SiteNumber.CopyFrom(dataToClone._SiteNumber)
        _GridReference.CopyFrom(dataToClone._GridReference)
        _GainingDelayType.CopyFrom(dataToClone._GainingDelayType)
        _AnalysisSetDataGroup.AddChild(dataToClone._AnalysisSetDataGroup)

    End Sub

#End Region ' IClonable implementation

#Region " Load / Save "
    ''' <summary>
    ''' Despite its name, this method reads: it looks up each field's element under sourceNode by
    ''' name and loads it into the matching item. An absent element leaves that item's current value
    ''' untouched, whether default or earlier, so a partial document loads without error.
    ''' </summary>
    Public Sub WriteXml(ByVal sourceNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNode As System.Xml.XmlNode

        ' A bare element name as the XPath matches only direct children of sourceNode, so nested
        ' elements of the same name are not found.
        xmlNode = sourceNode.SelectSingleNode("ManufacturerName")
        If Not xmlNode Is Nothing Then
            ' The two setting types load through LoadFromXml, while the string items and the group
            ' use ReadXml.
            _ManufacturerName.LoadFromXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("ManufacturerNameCustom")
        If Not xmlNode Is Nothing Then
            _ManufacturerNameCustom.ReadXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("Type")
        If Not xmlNode Is Nothing Then
            _Type.ReadXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("ModelNumber")
        If Not xmlNode Is Nothing Then
            _ModelNumber.ReadXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("LineNumber")
        If Not xmlNode Is Nothing Then
            _LineNumber.ReadXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("SiteNumber")
        If Not xmlNode Is Nothing Then
            _SiteNumber.ReadXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("GridReference")
        If Not xmlNode Is Nothing Then
            _GridReference.ReadXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("GainingDelayType")
        If Not xmlNode Is Nothing Then
            _GainingDelayType.LoadFromXml(xmlNode)
        End If

        xmlNode = sourceNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not xmlNode Is Nothing Then
            _AnalysisSetDataGroup.ReadXml(xmlNode)
        End If

    End Sub
    ''' <summary>
    ''' Writes this object as a Properties element only when the permitted-traffic check accepts
    ''' this object with its schema node; otherwise nothing is written, not even an empty element.
    ''' </summary>
    Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, schemaNode) Then
            Dim dataString As String
            ' Only the enclosing tags end with a line break; the nine field elements are written
            ' with Write, so they all sit on one line between them.
            writer.WriteLine("<Properties>")


            dataString = _ManufacturerName.SaveToXml()
            ' An empty result becomes a self-closing tag. For example, an empty model number is
            ' written as <ModelNumber/>, while the text 12A gives <ModelNumber>12A</ModelNumber>.
            ' The returned text is inserted as is, with no escaping in this method.
            If dataString = "" Then
                writer.Write("<ManufacturerName/>")
            Else
                writer.Write("<ManufacturerName>" & dataString & "</ManufacturerName>")
            End If

            dataString = _ManufacturerNameCustom.GetXmlText()
            If dataString = "" Then
                writer.Write("<ManufacturerNameCustom/>")
            Else
                writer.Write("<ManufacturerNameCustom>" & dataString & "</ManufacturerNameCustom>")
            End If

            dataString = _Type.GetXmlText()
            If dataString = "" Then
                writer.Write("<Type/>")
            Else
                writer.Write("<Type>" & dataString & "</Type>")
            End If

            dataString = _ModelNumber.GetXmlText()
            If dataString = "" Then
                writer.Write("<ModelNumber/>")
            Else
                writer.Write("<ModelNumber>" & dataString & "</ModelNumber>")
            End If

            dataString = _LineNumber.GetXmlText()
            If dataString = "" Then
                writer.Write("<LineNumber/>")
            Else
                writer.Write("<LineNumber>" & dataString & "</LineNumber>")
            End If

            dataString = _SiteNumber.GetXmlText()
            If dataString = "" Then
                writer.Write("<SiteNumber/>")
            Else
                writer.Write("<SiteNumber>" & dataString & "</SiteNumber>")
            End If

            dataString = _GridReference.GetXmlText()
            If dataString = "" Then
                writer.Write("<GridReference/>")
            Else
                writer.Write("<GridReference>" & dataString & "</GridReference>")
            End If

            ' Like the manufacturer name, the gaining delay setting is serialized through
            ' SaveToXml rather than GetXmlText.
            dataString = _GainingDelayType.SaveToXml()
            If dataString = "" Then
                writer.Write("<GainingDelayType/>")
            Else
                writer.Write("<GainingDelayType>" & dataString & "</GainingDelayType>")
            End If

            ' The group item's text is nested inside its element in the same way, so any markup it
            ' returns becomes child content of AnalysisSetDataGroup.
            dataString = _AnalysisSetDataGroup.GetXmlText()
            If dataString = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & dataString & "</AnalysisSetDataGroup>")
            End If

            writer.WriteLine("</Properties>")

        End If

    End Sub
#End Region ' Load / Save

#Region " Events "
    ''' <summary>
    ''' One handler serves all nine items and passes the sender and arguments through unchanged, so
    ''' listeners on this object can tell from the sender which item changed.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _ManufacturerName.DataChangedEvent, _ManufacturerNameCustom.DataChangedEvent, _Type.DataChangedEvent, _ModelNumber.DataChangedEvent, _LineNumber.DataChangedEvent, _SiteNumber.DataChangedEvent, _GridReference.DataChangedEvent, _GainingDelayType.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
#End Region ' Events

End Class


End Namespace
