' A settings node under a DiagramSettings parent that holds ten numeric text-size values, one
' DoubleField each, all tied to the parent schema's "TextStyles" element. A new instance either
' resolves its schemas by element name, optionally applying field defaults, or borrows the schemas
' of an existing instance. Merge combines the two: it builds a schema-only clone under a new
' parent, then copies the values into it through AddChild. WriteXml reads values from matching
' child XML elements, and WriteText writes them back out under the same element names. Any field
' change is forwarded as this node's DataChangedEvent until Dispose releases the fields.
Imports Core
Imports SchemaModel
Imports DataTypes
Imports Utilities

Namespace TransytResults

  ''' <summary>
  ''' Owns its ten DoubleField instances and disposes them; the parent reference is held only until
  ''' disposal.
  ''' </summary>
  Public Class TextStyles : Implements IModelObject, IDisposable

    ''' <summary>
    ''' Raised only from ItemChanged, which passes on the changed field as sender, so a listener
    ''' sees the individual DoubleField rather than this node.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent As DiagramSettings
      Get
        Return parentObj
      End Get
    End Property
    ''' <summary>
    ''' Explicit interface member that returns the same object as Parent, typed as IModelObject;
    ''' both are Nothing after Dispose(True).
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
      Get
        Return parentObj
      End Get
    End Property

    ''' <summary>
    ''' Fixed at construction, either looked up from the parent's schema or taken from the instance
    ''' being cloned.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
      Get
        Return (schemaObj)
      End Get
    End Property

    ''' <summary>
    ''' This and the nine properties below it return their backing fields directly, so they return
    ''' Nothing once Dispose(True) has run.
    ''' </summary>
    <CollectionItem(True, False)> Public ReadOnly Property ConnectorTextSize As DoubleField
      Get
        Return _ConnectorTextSize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property LinkTextASize As DoubleField
      Get
        Return _LinkTextASize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property LinkTextBSize As DoubleField
      Get
        Return _LinkTextBSize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property LinkTextCSize As DoubleField
      Get
        Return _LinkTextCSize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property LinkTextDSize As DoubleField
      Get
        Return _LinkTextDSize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property LinkTextESize As DoubleField
      Get
        Return _LinkTextESize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property ArmTextASize As DoubleField
      Get
        Return _ArmTextASize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property ArmTextBSize As DoubleField
      Get
        Return _ArmTextBSize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property ArmTextCSize As DoubleField
      Get
        Return _ArmTextCSize
      End Get
    End Property

    <CollectionItem(True, False)> Public ReadOnly Property ArmTextESize As DoubleField
      Get
        Return _ArmTextESize
      End Get
    End Property

    Public Sub New(ByVal parentIn As DiagramSettings)
      ' Convenience form that always applies field defaults.
      Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As DiagramSettings, SetDefaults As Boolean)
      parentObj = parentIn

      ' The parent must be non-null and have a "TextStyles" schema child; this node's schema comes
      ' only from that lookup.
      schemaObj = parentObj.Schema.Children("TextStyles")

      ' These element names must match those used in WriteXml and WriteText, or values will not
      ' round-trip.
      _ConnectorTextSize = New DoubleField(Me, "ConnectorTextSize")
      _LinkTextASize = New DoubleField(Me, "Link_Text_ASize")
      _LinkTextBSize = New DoubleField(Me, "Link_Text_BSize")
      _LinkTextCSize = New DoubleField(Me, "Link_Text_CSize")
      _LinkTextDSize = New DoubleField(Me, "Link_Text_DSize")
      _LinkTextESize = New DoubleField(Me, "Link_Text_ESize")
      _ArmTextASize = New DoubleField(Me, "Arm_Text_ASize")
      _ArmTextBSize = New DoubleField(Me, "Arm_Text_BSize")
      _ArmTextCSize = New DoubleField(Me, "Arm_Text_CSize")
      _ArmTextESize = New DoubleField(Me, "Arm_Text_ESize")

      ' With False, InitializeFieldValue is skipped and each field stays exactly as the
      ' DoubleField constructor left it.
      If SetDefaults Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ConnectorTextSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextASize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextBSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextCSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextDSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_LinkTextESize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextASize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextBSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextCSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(_ArmTextESize)
      End If
    End Sub

    ''' <summary>
    ''' Copies only the schema references from itemToClone, not its values; Merge follows this with
    ''' AddChild to copy the data. itemToClone must not be disposed, because its properties would
    ''' then return Nothing and these lines would fail.
    ''' </summary>
    Public Sub New(parentIn As DiagramSettings, itemToClone As TextStyles)
      parentObj = parentIn
      schemaObj = itemToClone.Schema

      _ConnectorTextSize = New DoubleField(Me, itemToClone.ConnectorTextSize.Schema)
      _LinkTextASize = New DoubleField(Me, itemToClone.LinkTextASize.Schema)
      _LinkTextBSize = New DoubleField(Me, itemToClone.LinkTextBSize.Schema)
      _LinkTextCSize = New DoubleField(Me, itemToClone.LinkTextCSize.Schema)
      _LinkTextDSize = New DoubleField(Me, itemToClone.LinkTextDSize.Schema)
      _LinkTextESize = New DoubleField(Me, itemToClone.LinkTextESize.Schema)
      _ArmTextASize = New DoubleField(Me, itemToClone.ArmTextASize.Schema)
      _ArmTextBSize = New DoubleField(Me, itemToClone.ArmTextBSize.Schema)
      _ArmTextCSize = New DoubleField(Me, itemToClone.ArmTextCSize.Schema)
      _ArmTextESize = New DoubleField(Me, itemToClone.ArmTextESize.Schema)
    End Sub

    ''' <summary>
    ''' Becomes True at the end of Dispose(Boolean), whichever argument was passed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
      Get
        Return mbEnvironmentShutDown
      End Get
    End Property

    ' Implement IDisposable.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
      ' Disposing a second time skips the field teardown, because the flag is already set.
      If Not Me.mbEnvironmentShutDown Then
        If disposing Then
          ' Assigning Nothing to a WithEvents field also unhooks the ItemChanged handler for it,
          ' so disposed fields stop forwarding events.
          ConnectorTextSize.Dispose()
          _ConnectorTextSize = Nothing

          LinkTextASize.Dispose()
          _LinkTextASize = Nothing

          LinkTextBSize.Dispose()
          _LinkTextBSize = Nothing

          LinkTextCSize.Dispose()
          _LinkTextCSize = Nothing

          LinkTextDSize.Dispose()
          _LinkTextDSize = Nothing

          LinkTextESize.Dispose()
          _LinkTextESize = Nothing

          ArmTextASize.Dispose()
          _ArmTextASize = Nothing

          ArmTextBSize.Dispose()
          _ArmTextBSize = Nothing

          ArmTextCSize.Dispose()
          _ArmTextCSize = Nothing

          ArmTextESize.Dispose()
          _ArmTextESize = Nothing

          parentObj = Nothing
        End If
      End If
      ' Set outside the disposing branch, so even Dispose(False) marks the node disposed without
      ' releasing its fields.
      mbEnvironmentShutDown = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' parentIn must be a DiagramSettings, otherwise DirectCast throws InvalidCastException. The
    ''' clone gets new field objects that share this node's schemas, and AddChild then copies this
    ''' node's values into them, so the result is not tied to this instance's fields.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim asTextStyles As DiagramSettings = DirectCast(parentIn, DiagramSettings)
      Dim clone As New TextStyles(asTextStyles, Me)
      clone.AddChild(Me)
      Return clone
    End Function

    Public Sub AddChild(oInstance As IHierarchyNode) Implements IHierarchyNode.AddChild
      ' Throws for any node that is not a TextStyles; a Nothing argument passes the cast but fails
      ' at the first property access.
      Dim asTextStyles = DirectCast(oInstance, TextStyles)

      ' Each field copies from the matching field of the source; a change raised by CopyFrom would
      ' reach this node's listeners through ItemChanged.
      ConnectorTextSize.CopyFrom(asTextStyles.ConnectorTextSize)
      LinkTextASize.CopyFrom(asTextStyles.LinkTextASize)
      LinkTextBSize.CopyFrom(asTextStyles.LinkTextBSize)
      LinkTextCSize.CopyFrom(asTextStyles.LinkTextCSize)
      LinkTextDSize.CopyFrom(asTextStyles.LinkTextDSize)
      LinkTextESize.CopyFrom(asTextStyles.LinkTextESize)
      ArmTextASize.CopyFrom(asTextStyles.ArmTextASize)
      ArmTextBSize.CopyFrom(asTextStyles.ArmTextBSize)
      ArmTextCSize.CopyFrom(asTextStyles.ArmTextCSize)
      ArmTextESize.CopyFrom(asTextStyles.ArmTextESize)

    End Sub

    ''' <summary>
    ''' Despite its name, this loads values from xmlNode. Each expected child element that is
    ''' present is read, and a missing one leaves its field unchanged. For example, a node holding
    ''' only &lt;Arm_Text_BSize&gt; updates ArmTextBSize and nothing else.
    ''' </summary>
    Public Sub WriteXml(xmlNode As Xml.XmlNode) Implements IModelObject.WriteXml

      Dim xmlChild As Xml.XmlNode

      ' An unqualified name in SelectSingleNode is a relative XPath, so only direct children of
      ' xmlNode match; deeper elements with the same name are ignored.
      xmlChild = xmlNode.SelectSingleNode("ConnectorTextSize")
      If Not xmlChild Is Nothing Then
        ConnectorTextSize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Link_Text_ASize")
      If Not xmlChild Is Nothing Then
        LinkTextASize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Link_Text_BSize")
      If Not xmlChild Is Nothing Then
        LinkTextBSize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Link_Text_CSize")
      If Not xmlChild Is Nothing Then
        LinkTextCSize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Link_Text_DSize")
      If Not xmlChild Is Nothing Then
        LinkTextDSize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Link_Text_ESize")
      If Not xmlChild Is Nothing Then
        LinkTextESize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Arm_Text_ASize")
      If Not xmlChild Is Nothing Then
        ArmTextASize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Arm_Text_BSize")
      If Not xmlChild Is Nothing Then
        ArmTextBSize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Arm_Text_CSize")
      If Not xmlChild Is Nothing Then
        ArmTextCSize.LoadFromXml(xmlChild)
      End If

      xmlChild = xmlNode.SelectSingleNode("Arm_Text_ESize")
      If Not xmlChild Is Nothing Then
        ArmTextESize.LoadFromXml(xmlChild)
      End If

    End Sub

    Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText

      ' When the schema is not permitted, nothing is written, not even the wrapper element.
      If Not PermittedTrafficChecker.IsSchemaPermitted(Me, schemaObj) Then Exit Sub

      ' The wrapper is written with WriteLine and each child with Write, so all ten children end
      ' up on a single line between the opening and closing tags.
      streamWriter.WriteLine("<TextStyles>")

      Dim strChild As String

      strChild = ConnectorTextSize.ToXmlValue()
      ' An empty value becomes a self-closing element: "" gives <ConnectorTextSize/>, while "12"
      ' gives <ConnectorTextSize>12</ConnectorTextSize>. The element names match the ones WriteXml
      ' looks up.
      If strChild = "" Then
        streamWriter.Write("<ConnectorTextSize/>")
      Else
        streamWriter.Write("<ConnectorTextSize>" & strChild & "</ConnectorTextSize>")
      End If

      strChild = LinkTextASize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Link_Text_ASize/>")
      Else
        streamWriter.Write("<Link_Text_ASize>" & strChild & "</Link_Text_ASize>")
      End If

      strChild = LinkTextBSize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Link_Text_BSize/>")
      Else
        streamWriter.Write("<Link_Text_BSize>" & strChild & "</Link_Text_BSize>")
      End If

      strChild = LinkTextCSize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Link_Text_CSize/>")
      Else
        streamWriter.Write("<Link_Text_CSize>" & strChild & "</Link_Text_CSize>")
      End If

      strChild = LinkTextDSize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Link_Text_DSize/>")
      Else
        streamWriter.Write("<Link_Text_DSize>" & strChild & "</Link_Text_DSize>")
      End If

      strChild = LinkTextESize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Link_Text_ESize/>")
      Else
        streamWriter.Write("<Link_Text_ESize>" & strChild & "</Link_Text_ESize>")
      End If

      strChild = ArmTextASize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Arm_Text_ASize/>")
      Else
        streamWriter.Write("<Arm_Text_ASize>" & strChild & "</Arm_Text_ASize>")
      End If

      strChild = ArmTextBSize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Arm_Text_BSize/>")
      Else
        streamWriter.Write("<Arm_Text_BSize>" & strChild & "</Arm_Text_BSize>")
      End If

      strChild = ArmTextCSize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Arm_Text_CSize/>")
      Else
        streamWriter.Write("<Arm_Text_CSize>" & strChild & "</Arm_Text_CSize>")
      End If

      strChild = ArmTextESize.ToXmlValue()
      If strChild = "" Then
        streamWriter.Write("<Arm_Text_ESize/>")
      Else
        streamWriter.Write("<Arm_Text_ESize>" & strChild & "</Arm_Text_ESize>")
      End If

      ' The closing tag is written only on the permitted path, so the wrapper is always balanced.
      streamWriter.WriteLine("</TextStyles>")

    End Sub

    ''' <summary>
    ''' The Handles list must name every WithEvents field; a field left out of it would change
    ''' without notifying listeners of this node.
    ''' </summary>
    Private Sub ItemChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ConnectorTextSize.DataChangedEvent,
        _LinkTextASize.DataChangedEvent, _LinkTextBSize.DataChangedEvent, _LinkTextCSize.DataChangedEvent,
        _LinkTextDSize.DataChangedEvent, _LinkTextESize.DataChangedEvent, _ArmTextASize.DataChangedEvent,
        _ArmTextBSize.DataChangedEvent, _ArmTextCSize.DataChangedEvent, _ArmTextESize.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Not ReadOnly because Dispose clears it.
    ''' </summary>
    Private parentObj As DiagramSettings
    Private ReadOnly schemaObj As SchemaElement
    ''' <summary>
    ''' WithEvents is what connects each of these fields to the Handles clause on ItemChanged.
    ''' </summary>
    Private WithEvents _ConnectorTextSize As DoubleField
    Private WithEvents _LinkTextASize As DoubleField
    Private WithEvents _LinkTextBSize As DoubleField
    Private WithEvents _LinkTextCSize As DoubleField
    Private WithEvents _LinkTextDSize As DoubleField
    Private WithEvents _LinkTextESize As DoubleField
    Private WithEvents _ArmTextASize As DoubleField
    Private WithEvents _ArmTextBSize As DoubleField
    Private WithEvents _ArmTextCSize As DoubleField
    Private WithEvents _ArmTextESize As DoubleField
    ' Track whether Dispose has been called.
    Private mbEnvironmentShutDown As Boolean
  End Class

End Namespace
