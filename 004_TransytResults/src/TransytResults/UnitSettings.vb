' Holds the unit choices for a results options section: cost, speed, distance, fuel economy, fuel
' rate, mass, traffic input and results, flow, average, total and rate-of-delay units. Each choice
' is a child setting object created with this node as its owner and named after the XML element it
' maps to. The class handles creating, cloning, reading from an XML node, writing XML text and
' disposing all twelve children together. Change events from every child are re-raised as this
' node's own DataChangedEvent, so listeners above only need to subscribe here.
Imports Framework.DataModel
Imports Framework.DataModel.Types

Namespace TransytResults


  ''' <summary>
  ''' Node in the data model hierarchy whose parent is an OptionsSection and whose schema is that
  ''' section's "Units" child schema.
  ''' </summary>
  Public Class UnitSettings
    Implements IDisposable, Core.IModelObject


    ''' <summary>
    ''' Raised for every change in any of the twelve child settings, passing on the original sender
    ''' and change arguments unchanged.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Owning section; it supplies the schema in the default constructor and is cleared on dispose.
    ''' </summary>
    Private mParent As OptionsSection
    Public ReadOnly Property Parent() As OptionsSection
      Get
        Return mParent
      End Get
    End Property

    ''' <summary>
    ''' Gives the same parent through the IHierarchyNode interface, typed as IModelObject, so
    ''' generic hierarchy code can walk up without knowing OptionsSection.
    ''' </summary>
    Private ReadOnly Property _Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
      Get
        Return mParent
      End Get
    End Property

    ''' <summary>
    ''' Set once in a constructor, either looked up from the parent's schema or shared with the item
    ''' being cloned.
    ''' </summary>
    Private ReadOnly mSchema As SchemaModel.SchemaElement
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
      Get
        Return mSchema
      End Get
    End Property
    'Attributes:------------------------------------------------------------------------------------
    'Variables
    Private WithEvents _CostUnits As MetaString
    ''' <summary>
    ''' CostUnits is a MetaString, unlike the other settings, so it is read with ReadXml and written
    ''' with GetXmlText rather than LoadFromXml and SaveToXml.
    ''' </summary>
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CostUnits() As MetaString
      Get
        Return _CostUnits
      End Get
    End Property
    Private WithEvents _SpeedUnits As SpeedUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SpeedUnits() As SpeedUnitsSetting
      Get
        Return _SpeedUnits
      End Get
    End Property
    Private WithEvents _DistanceUnits As DistanceUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property DistanceUnits() As DistanceUnitsSetting
      Get
        Return _DistanceUnits
      End Get
    End Property
    Private WithEvents _FuelEconomyUnits As FuelEconomyUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelEconomyUnits() As FuelEconomyUnitsSetting
      Get
        Return _FuelEconomyUnits
      End Get
    End Property
    Private WithEvents _FuelRateUnits As FuelRateUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FuelRateUnits() As FuelRateUnitsSetting
      Get
        Return _FuelRateUnits
      End Get
    End Property
    Private WithEvents _MassUnits As MassUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property MassUnits() As MassUnitsSetting
      Get
        Return _MassUnits
      End Get
    End Property
    ''' <summary>
    ''' Input and results traffic units share the TrafficUnitsSetting type; only their schema name
    ''' ("TrafficUnitsInput" or "TrafficUnitsResults") and XML element tell them apart.
    ''' </summary>
    Private WithEvents _TrafficUnitsInput As TrafficUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficUnitsInput() As TrafficUnitsSetting
      Get
        Return _TrafficUnitsInput
      End Get
    End Property
    Private WithEvents _TrafficUnitsResults As TrafficUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficUnitsResults() As TrafficUnitsSetting
      Get
        Return _TrafficUnitsResults
      End Get
    End Property
    Private WithEvents _FlowUnits As FlowUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FlowUnits() As FlowUnitsSetting
      Get
        Return _FlowUnits
      End Get
    End Property
    Private WithEvents _AverageDelayUnits As AverageDelayUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AverageDelayUnits() As AverageDelayUnitsSetting
      Get
        Return _AverageDelayUnits
      End Get
    End Property
    Private WithEvents _TotalDelayUnits As TotalDelayUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TotalDelayUnits() As TotalDelayUnitsSetting
      Get
        Return _TotalDelayUnits
      End Get
    End Property
    ''' <summary>
    ''' The rate of delay setting uses the general DelayUnitsSetting type, not a type of its own.
    ''' </summary>
    Private WithEvents _RateOfDelayUnits As DelayUnitsSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property RateOfDelayUnits() As DelayUnitsSetting
      Get
        Return _RateOfDelayUnits
      End Get
    End Property

    ''' <summary>
    ''' Set by Dispose and reported through IsDisposed.
    ''' </summary>
    Private mDisposed As Boolean

    'Constructors-----------------------------------------------------------------------------------
    Public Sub New(ByVal parentIn As OptionsSection)
      ' Creates a node with default values, as if SetDefaults were True.
      Me.New(parentIn, True)
    End Sub
    Public Sub New(ByVal parentIn As OptionsSection, ByVal SetDefaults As Boolean)
      mParent = parentIn
      ' Needs a parent that is not Nothing and whose schema has a child named "Units"; the lookup
      ' happens before any child is created.
      mSchema = mParent.Schema.Children("Units")

      ' Because the fields are WithEvents, each assignment here hooks ChildDataChanged, so changes
      ' made later in this constructor are already forwarded through DataChangedEvent. The string
      ' passed to each child is its schema name and matches the element name used when reading and
      ' writing XML.
      _CostUnits = New MetaString(Me, "CostUnits")
      _SpeedUnits = New SpeedUnitsSetting(Me, "SpeedUnits")
      _DistanceUnits = New DistanceUnitsSetting(Me, "DistanceUnits")
      _FuelEconomyUnits = New FuelEconomyUnitsSetting(Me, "FuelEconomyUnits")
      _FuelRateUnits = New FuelRateUnitsSetting(Me, "FuelRateUnits")
      _MassUnits = New MassUnitsSetting(Me, "MassUnits")
      _TrafficUnitsInput = New TrafficUnitsSetting(Me, "TrafficUnitsInput")
      _TrafficUnitsResults = New TrafficUnitsSetting(Me, "TrafficUnitsResults")
      _FlowUnits = New FlowUnitsSetting(Me, "FlowUnits")
      _AverageDelayUnits = New AverageDelayUnitsSetting(Me, "AverageDelayUnits")
      _TotalDelayUnits = New TotalDelayUnitsSetting(Me, "TotalDelayUnits")
      _RateOfDelayUnits = New DelayUnitsSetting(Me, "RateOfDelayUnits")


      ' When False, this class does not call InitializeFieldValue, so each child keeps only
      ' whatever state its own constructor gives it.
      If SetDefaults Then
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CostUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SpeedUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DistanceUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelEconomyUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FuelRateUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MassUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficUnitsInput)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficUnitsResults)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FlowUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AverageDelayUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TotalDelayUnits)
        Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RateOfDelayUnits)
      End If
    End Sub
    ''' <summary>
    ''' Copy constructor: it shares the schema of the source node and of each source child but
    ''' copies no values; AddChild fills in the values afterwards.
    ''' </summary>
    Public Sub New(ByVal parentIn As OptionsSection, ByVal itemToClone As UnitSettings)
      mParent = parentIn
      mSchema = itemToClone.Schema

      ' Each child is built from the matching source child's schema object instead of a name
      ' lookup, so the copy needs no parent schema.
      _CostUnits = New MetaString(Me, itemToClone._CostUnits.Schema)
      _SpeedUnits = New SpeedUnitsSetting(Me, itemToClone._SpeedUnits.Schema)
      _DistanceUnits = New DistanceUnitsSetting(Me, itemToClone._DistanceUnits.Schema)
      _FuelEconomyUnits = New FuelEconomyUnitsSetting(Me, itemToClone._FuelEconomyUnits.Schema)
      _FuelRateUnits = New FuelRateUnitsSetting(Me, itemToClone._FuelRateUnits.Schema)
      _MassUnits = New MassUnitsSetting(Me, itemToClone._MassUnits.Schema)
      _TrafficUnitsInput = New TrafficUnitsSetting(Me, itemToClone._TrafficUnitsInput.Schema)
      _TrafficUnitsResults = New TrafficUnitsSetting(Me, itemToClone._TrafficUnitsResults.Schema)
      _FlowUnits = New FlowUnitsSetting(Me, itemToClone._FlowUnits.Schema)
      _AverageDelayUnits = New AverageDelayUnitsSetting(Me, itemToClone._AverageDelayUnits.Schema)
      _TotalDelayUnits = New TotalDelayUnitsSetting(Me, itemToClone._TotalDelayUnits.Schema)
      _RateOfDelayUnits = New DelayUnitsSetting(Me, itemToClone._RateOfDelayUnits.Schema)
    End Sub

    'Disposal---------------------------------------------------------------------------------------
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
      Get
        Return mDisposed
      End Get
    End Property
    ''' <summary>
    ''' With disposing True, disposes each child and then sets the field to Nothing, which also
    ''' removes the WithEvents handler, so a disposed child can no longer raise events through this
    ''' node.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not mDisposed Then
        If disposing Then
          _CostUnits.Dispose()
          _CostUnits = Nothing
          _SpeedUnits.Dispose()
          _SpeedUnits = Nothing
          _DistanceUnits.Dispose()
          _DistanceUnits = Nothing
          _FuelEconomyUnits.Dispose()
          _FuelEconomyUnits = Nothing
          _FuelRateUnits.Dispose()
          _FuelRateUnits = Nothing
          _MassUnits.Dispose()
          _MassUnits = Nothing
          _TrafficUnitsInput.Dispose()
          _TrafficUnitsInput = Nothing
          _TrafficUnitsResults.Dispose()
          _TrafficUnitsResults = Nothing
          _FlowUnits.Dispose()
          _FlowUnits = Nothing
          _AverageDelayUnits.Dispose()
          _AverageDelayUnits = Nothing
          _TotalDelayUnits.Dispose()
          _TotalDelayUnits = Nothing
          _RateOfDelayUnits.Dispose()
          _RateOfDelayUnits = Nothing
          ' Releases the link to the owning section once the children are gone.
          mParent = Nothing
        End If
      End If
      ' The flag is set even when disposing is False, so a later Dispose(True) call skips child
      ' cleanup.
      mDisposed = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      ' Stops the runtime from calling a finalizer for this object, since the cleanup above has
      ' already run.
      GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new node owned by parentIn that has this node's schemas and values: the copy
    ''' constructor sets up the children, then AddChild(Me) copies their values. DirectCast throws
    ''' InvalidCastException if parentIn is not an OptionsSection.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
      Dim parentSection As OptionsSection = DirectCast(parentIn, OptionsSection)
      Dim cloned As New UnitSettings(parentSection, Me)
      ' Values are copied after construction because the copy constructor only shares schemas.
      cloned.AddChild(Me)
      Return cloned
    End Function
    ''' <summary>
    ''' Despite its name, copies the values of every child setting from the given node into this
    ''' node's matching children; nothing is added to any collection. The argument must be a
    ''' UnitSettings, or DirectCast throws.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneIn As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
      Dim itemToClone As UnitSettings = DirectCast(itemToCloneIn, UnitSettings)

      ' Each CopyFrom targets an existing child, so the node must not have been disposed, since
      ' Dispose sets these fields to Nothing.
      _CostUnits.CopyFrom(itemToClone._CostUnits)
      _SpeedUnits.CopyFrom(itemToClone._SpeedUnits)
      _DistanceUnits.CopyFrom(itemToClone._DistanceUnits)
      _FuelEconomyUnits.CopyFrom(itemToClone._FuelEconomyUnits)
      _FuelRateUnits.CopyFrom(itemToClone._FuelRateUnits)
      _MassUnits.CopyFrom(itemToClone._MassUnits)
      _TrafficUnitsInput.CopyFrom(itemToClone._TrafficUnitsInput)
      _TrafficUnitsResults.CopyFrom(itemToClone._TrafficUnitsResults)
      _FlowUnits.CopyFrom(itemToClone._FlowUnits)
      _AverageDelayUnits.CopyFrom(itemToClone._AverageDelayUnits)
      _TotalDelayUnits.CopyFrom(itemToClone._TotalDelayUnits)
      _RateOfDelayUnits.CopyFrom(itemToClone._RateOfDelayUnits)

    End Sub
    'Deserialisation--------------------------------------------------------------------------------
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
      'Optional Attributes
      Dim CostUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("CostUnits")
      ' Although named WriteXml, this method reads: it finds each child element by name under
      ' xmlNode and loads its content into the matching setting. A missing element is skipped and
      ' leaves that setting as it was; when several elements share a name, SelectSingleNode
      ' returns the first.
      If CostUnitsNode IsNot Nothing Then _CostUnits.ReadXml(CostUnitsNode)

      Dim SpeedUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("SpeedUnits")
      ' Every setting except CostUnits loads through LoadFromXml; the element names match the
      ' schema names used in the default constructor.
      If SpeedUnitsNode IsNot Nothing Then _SpeedUnits.LoadFromXml(SpeedUnitsNode)

      Dim DistanceUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("DistanceUnits")
      If DistanceUnitsNode IsNot Nothing Then _DistanceUnits.LoadFromXml(DistanceUnitsNode)

      Dim FuelEconomyUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelEconomyUnits")
      If FuelEconomyUnitsNode IsNot Nothing Then _FuelEconomyUnits.LoadFromXml(FuelEconomyUnitsNode)

      Dim FuelRateUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("FuelRateUnits")
      If FuelRateUnitsNode IsNot Nothing Then _FuelRateUnits.LoadFromXml(FuelRateUnitsNode)

      Dim MassUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("MassUnits")
      If MassUnitsNode IsNot Nothing Then _MassUnits.LoadFromXml(MassUnitsNode)

      Dim TrafficUnitsInputNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("TrafficUnitsInput")
      If TrafficUnitsInputNode IsNot Nothing Then _TrafficUnitsInput.LoadFromXml(TrafficUnitsInputNode)

      Dim TrafficUnitsResultsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("TrafficUnitsResults")
      If TrafficUnitsResultsNode IsNot Nothing Then _TrafficUnitsResults.LoadFromXml(TrafficUnitsResultsNode)

      Dim FlowUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("FlowUnits")
      If FlowUnitsNode IsNot Nothing Then _FlowUnits.LoadFromXml(FlowUnitsNode)

      Dim AverageDelayUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("AverageDelayUnits")
      If AverageDelayUnitsNode IsNot Nothing Then _AverageDelayUnits.LoadFromXml(AverageDelayUnitsNode)

      Dim TotalDelayUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("TotalDelayUnits")
      If TotalDelayUnitsNode IsNot Nothing Then _TotalDelayUnits.LoadFromXml(TotalDelayUnitsNode)

      Dim RateOfDelayUnitsNode As System.Xml.XmlNode = xmlNode.SelectSingleNode("RateOfDelayUnits")
      If RateOfDelayUnitsNode IsNot Nothing Then _RateOfDelayUnits.LoadFromXml(RateOfDelayUnitsNode)
    End Sub

    'Serialisation----------------------------------------------------------------------------------
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
      ' When the permission check rejects this node's schema, the method returns before anything
      ' is written, so not even the <Units> wrapper appears.
      If Not PermittedTrafficChecker.IsSchemaPermitted(Me, mSchema) Then Exit Sub
      streamWriter.WriteLine("<Units>")
      Dim strTemp As String

      ' An empty value is written as a self-closing element, so every child element is always
      ' written, even when empty. For example, an empty cost value gives <CostUnits/>, and a value
      ' v gives <CostUnits>v</CostUnits>.
      strTemp = _CostUnits.GetXmlText
      ' The inner text is written as returned, with no escaping here, so any escaping depends on
      ' GetXmlText and SaveToXml.
      If strTemp = "" Then
        streamWriter.Write("<CostUnits/>")
      Else
        streamWriter.Write("<CostUnits>" & strTemp & "</CostUnits>")
      End If

      ' Child elements are written with Write, not WriteLine, so all twelve end up on one line
      ' between the <Units> and </Units> lines.
      strTemp = _SpeedUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<SpeedUnits/>")
      Else
        streamWriter.Write("<SpeedUnits>" & strTemp & "</SpeedUnits>")
      End If

      strTemp = _DistanceUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<DistanceUnits/>")
      Else
        streamWriter.Write("<DistanceUnits>" & strTemp & "</DistanceUnits>")
      End If

      strTemp = _FuelEconomyUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<FuelEconomyUnits/>")
      Else
        streamWriter.Write("<FuelEconomyUnits>" & strTemp & "</FuelEconomyUnits>")
      End If

      strTemp = _FuelRateUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<FuelRateUnits/>")
      Else
        streamWriter.Write("<FuelRateUnits>" & strTemp & "</FuelRateUnits>")
      End If

      strTemp = _MassUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<MassUnits/>")
      Else
        streamWriter.Write("<MassUnits>" & strTemp & "</MassUnits>")
      End If

      strTemp = _TrafficUnitsInput.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<TrafficUnitsInput/>")
      Else
        streamWriter.Write("<TrafficUnitsInput>" & strTemp & "</TrafficUnitsInput>")
      End If

      strTemp = _TrafficUnitsResults.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<TrafficUnitsResults/>")
      Else
        streamWriter.Write("<TrafficUnitsResults>" & strTemp & "</TrafficUnitsResults>")
      End If

      strTemp = _FlowUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<FlowUnits/>")
      Else
        streamWriter.Write("<FlowUnits>" & strTemp & "</FlowUnits>")
      End If

      strTemp = _AverageDelayUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<AverageDelayUnits/>")
      Else
        streamWriter.Write("<AverageDelayUnits>" & strTemp & "</AverageDelayUnits>")
      End If

      strTemp = _TotalDelayUnits.SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<TotalDelayUnits/>")
      Else
        streamWriter.Write("<TotalDelayUnits>" & strTemp & "</TotalDelayUnits>")
      End If

      ' SaveToXml is called through the DataTypes.StringNodeBase view of the field, so the call
      ' goes to the member visible on that type rather than to one that DelayUnitsSetting might
      ' declare.
      strTemp = CType(_RateOfDelayUnits, DataTypes.StringNodeBase).SaveToXml
      If strTemp = "" Then
        streamWriter.Write("<RateOfDelayUnits/>")
      Else
        streamWriter.Write("<RateOfDelayUnits>" & strTemp & "</RateOfDelayUnits>")
      End If

      ' Closes the wrapper opened at the start; the child elements are written in the same order
      ' as the fields are declared.
      streamWriter.WriteLine("</Units>")
    End Sub

    'Events-----------------------------------------------------------------------------------------
    Private Sub ChildDataChanged(ByVal sender As Core.IHierarchyNode, ByVal changedEventArgs As Core.IDataChangeArgs) _
        Handles _CostUnits.DataChangedEvent, _SpeedUnits.DataChangedEvent, _DistanceUnits.DataChangedEvent, _
        _FuelEconomyUnits.DataChangedEvent, _FuelRateUnits.DataChangedEvent, _MassUnits.DataChangedEvent, _
        _TrafficUnitsInput.DataChangedEvent, _TrafficUnitsResults.DataChangedEvent, _FlowUnits.DataChangedEvent, _
        _AverageDelayUnits.DataChangedEvent, _TotalDelayUnits.DataChangedEvent, _RateOfDelayUnits.DataChangedEvent
      ' Passes on the child as sender, not Me, so listeners can see which setting changed.
      RaiseEvent DataChangedEvent(sender, changedEventArgs)
    End Sub
  End Class

End Namespace
