' Holds the signal settings of an exit link as four values under the parent's "Signals" schema
' child: a controller stream, a phase, a flag for a second phase, and that second phase.
' Construction creates the four fields and can initialize them. Merge pairs the cloning
' constructor, which only creates empty fields with matching schemas, with AddChild, which copies
' the values. WriteXml loads each value from a child node of the same name, and WriteText emits a
' <Signals> element when PermittedTrafficChecker allows the schema. Change events from any of the
' four fields are re-raised as this object's DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports SchemaModel
Imports Utilities
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
Public Class SignalsSettings
    Implements IDisposable
    Implements IModelObject
    Implements ISignalSettings

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private mParent As ExitLink

    Private mbIsDisposed As Boolean

    Public Sub New(parentIn As ExitLink)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its Schema is read at once. Each field is bound by
    ''' name to a child of the "Signals" schema; with SetDefaults False they keep the state their
    ''' constructors give them.
    ''' </summary>
    Public Sub New(parentIn As ExitLink, SetDefaults As Boolean)
        mParent = parentIn
        mSchema = mParent.Schema.Children("Signals")

        _ControllerStream = New MetaString(Me, "ControllerStream")
        _Phase = New MetaString(Me, "Phase")
        _Phase2Enabled = New BoolDataItem(Me, "Phase2Enabled")
        _Phase2 = New MetaString(Me, "Phase2")

        If SetDefaults Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ControllerStream)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2Enabled)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Phase2)
        End If
    End Sub

    ''' <summary>
    ''' Creates fields that share the schemas of itemToClone's fields but copies no values; Merge
    ''' calls AddChild afterwards to fill them. parentIn is only stored, so Nothing is accepted.
    ''' </summary>
    Public Sub New(parentIn As ExitLink, itemToClone As SignalsSettings)
        mParent = parentIn
        mSchema = itemToClone.Schema

        _ControllerStream = New MetaString(Me, itemToClone.ControllerStream.Schema)
        _Phase = New MetaString(Me, itemToClone.Phase.Schema)
        _Phase2Enabled = New BoolDataItem(Me, itemToClone.Phase2Enabled.Schema)
        _Phase2 = New MetaString(Me, itemToClone.Phase2.Schema)
    End Sub

    ''' <summary>
    ''' True if the object has been disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
        Get
            Return mbIsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Dispose the object.
    ''' </summary>
    ''' <param name="disposing">True if explicitly being disposed.</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Repeat calls only set the flag again. After disposal, the four field properties and
        ' Parent all return Nothing.
        If Not mbIsDisposed Then
            If disposing Then
                ' Setting each WithEvents field to Nothing also detaches OnChildDataChanged from
                ' the disposed item.
                _ControllerStream.Dispose()
                _ControllerStream = Nothing
                _Phase.Dispose()
                _Phase = Nothing
                _Phase2Enabled.Dispose()
                _Phase2Enabled = Nothing
                _Phase2.Dispose()
                _Phase2 = Nothing

                mParent = Nothing
            End If
        End If

        mbIsDisposed = True
    End Sub

    ''' <summary>
    ''' Dispose the object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Create a new object that is a copy of the current instance.
    ''' </summary>
    ''' <returns>A new object that is a copy of this instance.</returns>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' Throws InvalidCastException unless parentIn is an ExitLink or Nothing. The copy belongs
        ' to that parent.
        Dim typedParent As ExitLink = DirectCast(parentIn, ExitLink)
        Dim newObject As New SignalsSettings(typedParent, Me)
        ' Must follow construction, because the cloned fields hold none of this instance's values
        ' until AddChild copies them.
        newObject.AddChild(Me)

        Return newObject
    End Function

    ''' <summary>
    ''' Copy all properties from another instance of the object.
    ''' </summary>
    ''' <param name="objectToCopy">The object to copy from.</param>
    Public Sub AddChild(objectToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild

        ' Throws InvalidCastException for any other type. Nothing passes the cast but then fails
        ' on the first property access.
        Dim typedObjectToCopy As SignalsSettings = DirectCast(objectToCopy, SignalsSettings)

        ' Values are copied field by field into the existing items, so the target keeps its own
        ' instances and event handlers. Phase2 is copied whatever the value of Phase2Enabled.
        ControllerStream.CopyFrom(typedObjectToCopy.ControllerStream)
        Phase.CopyFrom(typedObjectToCopy.Phase)
        Phase2Enabled.CopyFrom(typedObjectToCopy.Phase2Enabled)
        Phase2.CopyFrom(typedObjectToCopy.Phase2)

    End Sub

    Public ReadOnly Property Parent() As ExitLink
        Get
            Return mParent
        End Get
    End Property

    Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return mParent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return mSchema
        End Get
    End Property

    Private ReadOnly mSchema As SchemaElement

    Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
        ' Loads rather than writes. Each child node is optional and is looked up by exact name
        ' relative to xmlNode; a missing node leaves that field's current value unchanged.
        Dim controllerStreamNode As XmlNode = xmlNode.SelectSingleNode("ControllerStream")
        If controllerStreamNode IsNot Nothing Then
            ControllerStream.ReadXml(controllerStreamNode)
        End If
        Dim phaseNode As XmlNode = xmlNode.SelectSingleNode("Phase")
        If phaseNode IsNot Nothing Then
            Phase.ReadXml(phaseNode)
        End If
        Dim phase2EnabledNode As XmlNode = xmlNode.SelectSingleNode("Phase2Enabled")
        If phase2EnabledNode IsNot Nothing Then
            Phase2Enabled.ReadXml(phase2EnabledNode)
        End If
        Dim phase2Node As XmlNode = xmlNode.SelectSingleNode("Phase2")
        If phase2Node IsNot Nothing Then
            Phase2.ReadXml(phase2Node)
        End If
    End Sub

    Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText
        ' If the schema is not permitted, nothing is written.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
            streamWriter.WriteLine("<Signals>")
            Dim dataText As String
            ' Each field becomes one element, self-closing when its text is empty. The opening and
            ' closing tags each end with a line break, but the four elements share one line. For
            ' example, with Phase and Phase2 empty:
            ' "<ControllerStream>abc</ControllerStream><Phase/><Phase2Enabled>…</Phase2Enabled><Phase2/>".
            ' Text is inserted as returned, with no escaping here.
            dataText = ControllerStream.GetXmlText()
            If dataText = "" Then
                streamWriter.Write("<ControllerStream/>")
            Else
                streamWriter.Write("<ControllerStream>" + dataText + "</ControllerStream>")
            End If
            dataText = Phase.GetXmlText()
            If dataText = "" Then
                streamWriter.Write("<Phase/>")
            Else
                streamWriter.Write("<Phase>" + dataText + "</Phase>")
            End If
            ' The boolean item is serialized through WriteXml, while the three string items use
            ' GetXmlText.
            dataText = Phase2Enabled.WriteXml()
            If dataText = "" Then
                streamWriter.Write("<Phase2Enabled/>")
            Else
                streamWriter.Write("<Phase2Enabled>" + dataText + "</Phase2Enabled>")
            End If
            dataText = Phase2.GetXmlText()
            If dataText = "" Then
                streamWriter.Write("<Phase2/>")
            Else
                streamWriter.Write("<Phase2>" + dataText + "</Phase2>")
            End If
            streamWriter.WriteLine("</Signals>")
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all four fields. It passes on the original sender so listeners can tell
    ''' which field changed.
    ''' </summary>
    Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _ControllerStream.DataChangedEvent, _Phase.DataChangedEvent, _Phase2Enabled.DataChangedEvent, _Phase2.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

#Region "Parameters"

    Private WithEvents _ControllerStream As MetaString
    Private WithEvents _Phase As MetaString
    Private WithEvents _Phase2Enabled As BoolDataItem
    Private WithEvents _Phase2 As MetaString

    <CollectionItem(True, False)> _
    Public ReadOnly Property ControllerStream As MetaString Implements ISignalSettings.ControllerStream
        Get
            Return _ControllerStream
        End Get
    End Property

    <CollectionItem(True, False)> _
    Public ReadOnly Property Phase As MetaString Implements ISignalSettings.Phase
        Get
            Return _Phase
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property Phase2Enabled As BoolDataItem Implements ISignalSettings.Phase2Enabled
        Get
            Return _Phase2Enabled
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property Phase2 As MetaString Implements ISignalSettings.Phase2
        Get
            Return _Phase2
        End Get
    End Property

#End Region

End Class
End Namespace
