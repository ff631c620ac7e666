' Holds a diagram's node display settings as eight typed fields: two doubles, two colours and four
' booleans, each owned by this item. The first constructor builds the fields by name under the
' parent's "Nodes" schema and can give them initial values. The second constructor reuses the
' schemas of an existing item, so that Merge can copy values across through AddChild. XML input is
' read field by field from child elements, and WriteText streams the fields back out as a Nodes
' element. Change events from every field are relayed through the item's own DataChangedEvent, and
' Dispose releases all eight fields.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
  Public Class NodeItem
    Implements IDisposable, IModelObject

    ''' <summary>
    ''' Raised from Data_OnDataChanged whenever any of the eight fields reports a change, carrying
    ''' that field as sender rather than this item.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Public ReadOnly Property Parent() As DiagramSettings
      Get
        Return mParent
      End Get
    End Property

    ''' <summary>
    ''' Private implementation of IHierarchyNode.Parent, returning the same DiagramSettings as
    ''' Parent but typed as IModelObject for callers that hold the interface.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return mParent
      End Get
    End Property

    ''' <summary>
    ''' Cleared by Dispose, so Parent and Parent1 return Nothing afterward.
    ''' </summary>
    Private mParent As DiagramSettings

    Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return mSchema
      End Get
    End Property
    ''' <summary>
    ''' Set once in a constructor, either as the "Nodes" child of the parent's schema or taken from
    ''' the item being cloned; WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly mSchema As SchemaElement


    ''' <summary>
    ''' Declared WithEvents so the Handles clause of Data_OnDataChanged subscribes to it; assigning
    ''' Nothing in Dispose detaches that handler. The same holds for the other seven fields.
    ''' </summary>
    Private WithEvents _NodeSize As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeSize() As DoubleField
      Get
        Return _NodeSize
      End Get
    End Property


    Private WithEvents _NodeIDSize As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeIDSize() As DoubleField
      Get
        Return _NodeIDSize
      End Get
    End Property


    Private WithEvents _NodeColourTrafficCone As ColourDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeColourTrafficCone() As ColourDataItem
      Get
        Return _NodeColourTrafficCone
      End Get
    End Property


    Private WithEvents _NodeColourSignalsCone As ColourDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeColourSignalsCone() As ColourDataItem
      Get
        Return _NodeColourSignalsCone
      End Get
    End Property


    Private WithEvents _NodeSignalsCone As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeSignalsCone() As BoolDataItem
      Get
        Return _NodeSignalsCone
      End Get
    End Property


    Private WithEvents _NodeSignalsBox As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeSignalsBox() As BoolDataItem
      Get
        Return _NodeSignalsBox
      End Get
    End Property


    Private WithEvents _NodeTrafficCone As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeTrafficCone() As BoolDataItem
      Get
        Return _NodeTrafficCone
      End Get
    End Property


    Private WithEvents _NodeCurrentStage As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NodeCurrentStage() As BoolDataItem
      Get
        Return _NodeCurrentStage
      End Get
    End Property


    Public Sub New(ByVal parentIn As DiagramSettings)
      ' Delegates with SetDefaults set to True, so fields created this way get initial values.
      Me.New(parentIn, True)
    End Sub

    Public Sub New(ByVal parentIn As DiagramSettings, ByVal SetDefaults As Boolean)

      ' Must be assigned before the schema lookup below, which reads mParent.Schema; a Nothing
      ' parent fails there.
      mParent = parentIn

      mSchema = mParent.Schema.Children("Nodes")

      ' Each field receives this item as its owner and its element name, the same names WriteXml
      ' looks up and WriteText emits.
      _NodeSize = New DoubleField(Me, "Node_Size")
      _NodeIDSize = New DoubleField(Me, "Node_IDSize")
      _NodeColourTrafficCone = New ColourDataItem(Me, "Node_Colour_TrafficCone")
      _NodeColourSignalsCone = New ColourDataItem(Me, "Node_Colour_SignalsCone")
      _NodeSignalsCone = New BoolDataItem(Me, "Node_SignalsCone")
      _NodeSignalsBox = New BoolDataItem(Me, "Node_SignalsBox")
      _NodeTrafficCone = New BoolDataItem(Me, "Node_TrafficCone")
      _NodeCurrentStage = New BoolDataItem(Me, "Node_CurrentStage")
      ' With False, the fields are created but left without initial values, for callers that load
      ' or copy values next.
      If SetDefaults Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeIDSize)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeColourTrafficCone)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeColourSignalsCone)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeSignalsCone)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeSignalsBox)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeTrafficCone)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NodeCurrentStage)
      End If
    End Sub

    ''' <summary>
    ''' Builds an empty twin that shares the schema objects of itemToClone and its fields; no values
    ''' are copied and no defaults are set, and Merge supplies the values afterward with AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIn As DiagramSettings, ByVal itemToClone As NodeItem)

      mParent = parentIn

      ' The schema comes from the source item, not from parentIn, so the clone keeps the source
      ' schema even under a different parent.
      mSchema = itemToClone.Schema

      _NodeSize = New DoubleField(Me, itemToClone._NodeSize.Schema)
      _NodeIDSize = New DoubleField(Me, itemToClone._NodeIDSize.Schema)
      _NodeColourTrafficCone = New ColourDataItem(Me, itemToClone._NodeColourTrafficCone.Schema)
      _NodeColourSignalsCone = New ColourDataItem(Me, itemToClone._NodeColourSignalsCone.Schema)
      _NodeSignalsCone = New BoolDataItem(Me, itemToClone._NodeSignalsCone.Schema)
      _NodeSignalsBox = New BoolDataItem(Me, itemToClone._NodeSignalsBox.Schema)
      _NodeTrafficCone = New BoolDataItem(Me, itemToClone._NodeTrafficCone.Schema)
      _NodeCurrentStage = New BoolDataItem(Me, itemToClone._NodeCurrentStage.Schema)
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
      Get
        Return mIsDisposed
      End Get
    End Property
    Private mIsDisposed As Boolean

    ''' <summary>
    ''' Disposes and releases the fields only when disposing is True and this is the first call;
    ''' mIsDisposed is set on every call, so a second Dispose does nothing. After disposal the field
    ''' properties return Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not mIsDisposed Then
        If disposing Then
          _NodeSize.Dispose()
          _NodeSize = Nothing
          _NodeIDSize.Dispose()
          _NodeIDSize = Nothing
          _NodeColourTrafficCone.Dispose()
          _NodeColourTrafficCone = Nothing
          _NodeColourSignalsCone.Dispose()
          _NodeColourSignalsCone = Nothing
          _NodeSignalsCone.Dispose()
          _NodeSignalsCone = Nothing
          _NodeSignalsBox.Dispose()
          _NodeSignalsBox = Nothing
          _NodeTrafficCone.Dispose()
          _NodeTrafficCone = Nothing
          _NodeCurrentStage.Dispose()
          _NodeCurrentStage = Nothing

          mParent = Nothing
        End If
      End If
      mIsDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      ' Tells the runtime not to run a finalizer for this object, since its cleanup has already
      ' run.
      GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Returns a new NodeItem under parentIn whose fields carry this item's schemas and values, and
    ''' leaves this item unchanged. CType raises InvalidCastException when parentIn is not a
    ''' DiagramSettings.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim parentIn1 As DiagramSettings = CType(parentIn, DiagramSettings)
      Dim clone1 As NodeItem = New NodeItem(parentIn1, Me)
      ' Copies the values from Me into the clone, because the clone constructor only created empty
      ' fields.
      clone1.AddChild(Me)

      Return clone1
    End Function

    ''' <summary>
    ''' Overwrites each of this item's fields with the matching field of itemToCopy via CopyFrom,
    ''' and nothing is appended; itemToCopy must be a NodeItem or the cast throws.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As IHierarchyNode) Implements IHierarchyNode.AddChild
      Dim itemToCopy1 As NodeItem = CType(itemToCopy, NodeItem)


      _NodeSize.CopyFrom(itemToCopy1._NodeSize)
      _NodeIDSize.CopyFrom(itemToCopy1._NodeIDSize)
      _NodeColourTrafficCone.CopyFrom(itemToCopy1._NodeColourTrafficCone)
      _NodeColourSignalsCone.CopyFrom(itemToCopy1._NodeColourSignalsCone)
      _NodeSignalsCone.CopyFrom(itemToCopy1._NodeSignalsCone)
      _NodeSignalsBox.CopyFrom(itemToCopy1._NodeSignalsBox)
      _NodeTrafficCone.CopyFrom(itemToCopy1._NodeTrafficCone)
      _NodeCurrentStage.CopyFrom(itemToCopy1._NodeCurrentStage)
    End Sub

    ''' <summary>
    ''' Loads values from the child elements of xmlNode, looking each one up by name; when an
    ''' element is absent, the matching field keeps its current value. The two doubles use
    ''' LoadFromXml, while the other six use ReadXml.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml

      Dim xmlNodeNodeSize As XmlNode = xmlNode.SelectSingleNode("Node_Size")
      If Not xmlNodeNodeSize Is Nothing Then
        _NodeSize.LoadFromXml(xmlNodeNodeSize)
      End If
      Dim xmlNodeNodeIDSize As XmlNode = xmlNode.SelectSingleNode("Node_IDSize")
      If Not xmlNodeNodeIDSize Is Nothing Then
        _NodeIDSize.LoadFromXml(xmlNodeNodeIDSize)
      End If
      Dim xmlNodeNodeColourTrafficCone As XmlNode = xmlNode.SelectSingleNode("Node_Colour_TrafficCone")
      If Not xmlNodeNodeColourTrafficCone Is Nothing Then
        _NodeColourTrafficCone.ReadXml(xmlNodeNodeColourTrafficCone)
      End If
      Dim xmlNodeNodeColourSignalsCone As XmlNode = xmlNode.SelectSingleNode("Node_Colour_SignalsCone")
      If Not xmlNodeNodeColourSignalsCone Is Nothing Then
        _NodeColourSignalsCone.ReadXml(xmlNodeNodeColourSignalsCone)
      End If
      Dim xmlNodeNodeSignalsCone As XmlNode = xmlNode.SelectSingleNode("Node_SignalsCone")
      If Not xmlNodeNodeSignalsCone Is Nothing Then
        _NodeSignalsCone.ReadXml(xmlNodeNodeSignalsCone)
      End If
      Dim xmlNodeNodeSignalsBox As XmlNode = xmlNode.SelectSingleNode("Node_SignalsBox")
      If Not xmlNodeNodeSignalsBox Is Nothing Then
        _NodeSignalsBox.ReadXml(xmlNodeNodeSignalsBox)
      End If
      Dim xmlNodeNodeTrafficCone As XmlNode = xmlNode.SelectSingleNode("Node_TrafficCone")
      If Not xmlNodeNodeTrafficCone Is Nothing Then
        _NodeTrafficCone.ReadXml(xmlNodeNodeTrafficCone)
      End If
      Dim xmlNodeNodeCurrentStage As XmlNode = xmlNode.SelectSingleNode("Node_CurrentStage")
      If Not xmlNodeNodeCurrentStage Is Nothing Then
        _NodeCurrentStage.ReadXml(xmlNodeNodeCurrentStage)
      End If
    End Sub

    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText
      ' When the schema is not permitted for this item, nothing at all is written, not even an
      ' empty Nodes element.
      If Not PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then
        Exit Sub
      End If
      ' WriteLine adds a line break only after the opening and closing Nodes tags, so the eight
      ' field elements between them are written on one line.
      streamWriter.WriteLine("<Nodes>")

      ' An empty value becomes a self-closing element; otherwise the text goes between the tags
      ' with no escaping added here, so a value of "12.5" is written as
      ' <Node_Size>12.5</Node_Size>.
      Dim strNodeSize As String = _NodeSize.ToXmlValue()
      If strNodeSize = "" Then
        streamWriter.Write("<Node_Size/>")
      Else
        streamWriter.Write("<Node_Size>" & strNodeSize & "</Node_Size>")
      End If

      Dim strNodeIDSize As String = _NodeIDSize.ToXmlValue()
      If strNodeIDSize = "" Then
        streamWriter.Write("<Node_IDSize/>")
      Else
        streamWriter.Write("<Node_IDSize>" & strNodeIDSize & "</Node_IDSize>")
      End If

      ' The colour and boolean fields supply their text through WriteXml and the doubles through
      ' ToXmlValue; both follow the same rule that an empty value gives a self-closing element.
      Dim strNodeColourTrafficCone As String = _NodeColourTrafficCone.WriteXml()
      If strNodeColourTrafficCone = "" Then
        streamWriter.Write("<Node_Colour_TrafficCone/>")
      Else
        streamWriter.Write("<Node_Colour_TrafficCone>" & strNodeColourTrafficCone & "</Node_Colour_TrafficCone>")
      End If

      Dim strNodeColourSignalsCone As String = _NodeColourSignalsCone.WriteXml()
      If strNodeColourSignalsCone = "" Then
        streamWriter.Write("<Node_Colour_SignalsCone/>")
      Else
        streamWriter.Write("<Node_Colour_SignalsCone>" & strNodeColourSignalsCone & "</Node_Colour_SignalsCone>")
      End If

      Dim strNodeSignalsCone As String = _NodeSignalsCone.WriteXml()
      If strNodeSignalsCone = "" Then
        streamWriter.Write("<Node_SignalsCone/>")
      Else
        streamWriter.Write("<Node_SignalsCone>" & strNodeSignalsCone & "</Node_SignalsCone>")
      End If

      Dim strNodeSignalsBox As String = _NodeSignalsBox.WriteXml()
      If strNodeSignalsBox = "" Then
        streamWriter.Write("<Node_SignalsBox/>")
      Else
        streamWriter.Write("<Node_SignalsBox>" & strNodeSignalsBox & "</Node_SignalsBox>")
      End If

      Dim strNodeTrafficCone As String = _NodeTrafficCone.WriteXml()
      If strNodeTrafficCone = "" Then
        streamWriter.Write("<Node_TrafficCone/>")
      Else
        streamWriter.Write("<Node_TrafficCone>" & strNodeTrafficCone & "</Node_TrafficCone>")
      End If

      Dim strNodeCurrentStage As String = _NodeCurrentStage.WriteXml()
      If strNodeCurrentStage = "" Then
        streamWriter.Write("<Node_CurrentStage/>")
      Else
        streamWriter.Write("<Node_CurrentStage>" & strNodeCurrentStage & "</Node_CurrentStage>")
      End If
      streamWriter.WriteLine("</Nodes>")
    End Sub

    ''' <summary>
    ''' Forwards the original sender and arguments unchanged, so listeners on this item can tell
    ''' which field changed.
    ''' </summary>
    Private Sub Data_OnDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _NodeSize.DataChangedEvent, _NodeIDSize.DataChangedEvent, _NodeColourTrafficCone.DataChangedEvent, _NodeColourSignalsCone.DataChangedEvent, _NodeSignalsCone.DataChangedEvent, _NodeSignalsBox.DataChangedEvent, _NodeTrafficCone.DataChangedEvent, _NodeCurrentStage.DataChangedEvent
      RaiseEvent DataChangedEvent(sender, e)
    End Sub

  End Class
End Namespace
