' Holds one stage sequence record as ten schema-backed field objects: an ID, a name, cycling
' settings, stage ID and stage end lists for normal and multiple cycling, a minimum cycle time and
' an exclusion flag. The object is owned by a StageSequenceSet, which supplies its schema and,
' through its own parent, the library stages. Constructors only build the field objects. Values
' then come from defaults, from XML via WriteXml, or from another sequence via AddChild, which is
' how Merge makes a copy. WriteText writes the fields back out as XML text, and every field's
' change event is relayed through the sequence's own DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports BendContracts
Imports DataTypes
Imports TransytResults
Imports SchemaModel
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Each field is a separate node object that carries its own schema and raises its own change
''' event, so this class mostly wires ten such nodes together and forwards work to them in a fixed
''' field order.
''' </summary>
Public Class StageSequence
    Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified, IStageSequence


#Region "Constructors"

    ''' <summary>
    ''' Builds a new sequence with every field initialised to its default, by delegating with
    ''' SetDefaults True.
    ''' </summary>
    Public Sub New(ByVal parentIn As StageSequenceSet)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' With SetDefaults False the fields are created but left uninitialised, which fits a caller
    ''' that fills them right after from XML or from another sequence.
    ''' </summary>
    Public Sub New(ByVal parentIn As StageSequenceSet, ByVal SetDefaults As Boolean)
        _parentScenario = parentIn
        ' The parent is stored first because the schema is read through it; the parent's schema
        ' must have a "StageSequence" child.
        mySchema = _parentScenario.Schema.Children("StageSequence")

        ' Each field gets this object as owner plus its element name, and WriteXml and WriteText
        ' use the same names.
        Me._ID = New MetaUniqueID(Me, "ID")

        Me._Name = New MetaString(Me, "Name")

        Me._MultipleCycling = New CyclingMultiplicity(Me, "MultipleCycling")

        Me._EqualLengthMultipleCycling = New BoolDataItem(Me, "EqualLengthMultipleCycling")

        Me._StageIDs = New MetaCSV(Me, "StageIDs")

        Me._StageEnds = New MetaCSV(Me, "StageEnds")

        Me._MultipleCyclingStageIDs = New MetaCSV(Me, "MultipleCyclingStageIDs")

        Me._MultipleCyclingStageEnds = New MetaCSV(Me, "MultipleCyclingStageEnds")

        Me._MinimumPossibleCycleTime = New IntNode(Me, "MinimumPossibleCycleTime")

        Me._ExcludeFromAnalysis = New BoolDataItem(Me, "ExcludeFromAnalysis")


        ' InitializeFieldValue is called once per field in declaration order; skipping this leaves
        ' fields in whatever state their constructors give them.
        If SetDefaults = True Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MultipleCycling)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_EqualLengthMultipleCycling)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageIDs)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_StageEnds)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MultipleCyclingStageIDs)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MultipleCyclingStageEnds)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MinimumPossibleCycleTime)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcludeFromAnalysis)
        End If

    End Sub
    ''' <summary>
    ''' Builds an empty shell shaped like itemToClone by reusing its schema objects rather than
    ''' looking them up in parentIn's schema, so the copy keeps the source's schema even under a
    ''' different parent. No values are copied here; Merge calls AddChild afterwards for that.
    ''' </summary>
    Public Sub New(ByVal parentIn As StageSequenceSet, ByVal itemToClone As StageSequence)
        _parentScenario = parentIn

        mySchema = itemToClone.Schema

        Me._ID = New MetaUniqueID(Me, itemToClone._ID.Schema)

        Me._Name = New MetaString(Me, itemToClone._Name.Schema)

        Me._MultipleCycling = New CyclingMultiplicity(Me, itemToClone._MultipleCycling.Schema)

        Me._EqualLengthMultipleCycling = New BoolDataItem(Me, itemToClone._EqualLengthMultipleCycling.Schema)

        Me._StageIDs = New MetaCSV(Me, itemToClone._StageIDs.Schema)

        Me._StageEnds = New MetaCSV(Me, itemToClone._StageEnds.Schema)

        Me._MultipleCyclingStageIDs = New MetaCSV(Me, itemToClone._MultipleCyclingStageIDs.Schema)

        Me._MultipleCyclingStageEnds = New MetaCSV(Me, itemToClone._MultipleCyclingStageEnds.Schema)

        Me._MinimumPossibleCycleTime = New IntNode(Me, itemToClone._MinimumPossibleCycleTime.Schema)

        Me._ExcludeFromAnalysis = New BoolDataItem(Me, itemToClone._ExcludeFromAnalysis.Schema)

    End Sub
#End Region


#Region "Data Members"

    ''' <summary>
    ''' Raised with the changing field as sender, not this sequence, whenever any of the ten fields
    ''' reports a change.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    Private _parentScenario As StageSequenceSet
    Public ReadOnly Property Parent() As StageSequenceSet
        Get
            Return _parentScenario
        End Get
    End Property
    ''' <summary>
    ''' Gives the hierarchy interface the same parent as Parent, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property parent_dataObject() As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _parentScenario
        End Get
    End Property

    Private ReadOnly mySchema As SchemaElement
    Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
        Get
            Return mySchema
        End Get
    End Property
    ''' <summary>
    ''' Auto-implemented; nothing in this class reads or writes it.
    ''' </summary>
    Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection


    Private WithEvents _ID As MetaUniqueID
    <CollectionItem(True, False)>
    Public ReadOnly Property UniqueID() As MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return _ID
        End Get
    End Property

    Private WithEvents _Name As MetaString
    <CollectionItem(True, False)>
    Public ReadOnly Property Name() As MetaString Implements IStageSequence.Name, INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    Private WithEvents _MultipleCycling As CyclingMultiplicity
    <CollectionItem(True, False)>
    Public ReadOnly Property MultipleCycling() As CyclingMultiplicity Implements IStageSequence.MultipleCycling
        Get
            Return _MultipleCycling
        End Get
    End Property

    Private WithEvents _EqualLengthMultipleCycling As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property EqualLengthMultipleCycling() As BoolDataItem Implements IStageSequence.EqualLengthMultipleCycling
        Get
            Return _EqualLengthMultipleCycling
        End Get
    End Property

    Private WithEvents _StageIDs As MetaCSV
    <CollectionItem(True, False)>
    Public ReadOnly Property StageIDs() As MetaCSV Implements IStageSequence.StageIDs
        Get
            Return _StageIDs
        End Get
    End Property

    Private WithEvents _StageEnds As MetaCSV
    <CollectionItem(True, False)>
    Public ReadOnly Property StageEnds() As MetaCSV Implements IStageSequence.StageEnds
        Get
            Return _StageEnds
        End Get
    End Property

    Private WithEvents _MultipleCyclingStageIDs As MetaCSV
    <CollectionItem(True, False)>
    Public ReadOnly Property MultipleCyclingStageIDs() As MetaCSV Implements IStageSequence.MultipleCyclingStageIDs
        Get
            Return _MultipleCyclingStageIDs
        End Get
    End Property

    Private WithEvents _MultipleCyclingStageEnds As MetaCSV
    <CollectionItem(True, False)>
    Public ReadOnly Property MultipleCyclingStageEnds() As MetaCSV Implements IStageSequence.MultipleCyclingStageEnds
        Get
            Return _MultipleCyclingStageEnds
        End Get
    End Property

    ''' <summary>
    ''' This field and ExcludeFromAnalysis are exposed only through the class, not through
    ''' IStageSequence, so code holding the interface cannot reach them.
    ''' </summary>
    Private WithEvents _MinimumPossibleCycleTime As IntNode
    <CollectionItem(True, False)>
    Public ReadOnly Property MinimumPossibleCycleTime() As IntNode
        Get
            Return _MinimumPossibleCycleTime
        End Get
    End Property

    Private WithEvents _ExcludeFromAnalysis As BoolDataItem
    <CollectionItem(True, False)>
    Public ReadOnly Property ExcludeFromAnalysis() As BoolDataItem
        Get
            Return _ExcludeFromAnalysis
        End Get
    End Property


#End Region


#Region "Dispose Pattern"
    ''' <summary>
    ''' Set once by Dispose(Boolean) and never cleared, so a disposed sequence stays disposed.
    ''' </summary>
    Private disposed As Boolean = False
	Public ReadOnly Property IsDisposed As Boolean Implements IMembershipItem.IsDisposed
		Get
			Return disposed
		End Get
	End Property
	''' <summary>
	''' Disposes each field and sets it to Nothing, which also detaches the Handles wiring of the
	''' WithEvents fields, so no further change events are relayed. A second call skips all of this
	''' because of the flag. With disposing False, only the flag is set. Afterwards the field
	''' properties and Parent return Nothing.
	''' </summary>
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposed Then
			If disposing Then

				_ID.Dispose()
				_ID = Nothing

				_Name.Dispose()
				_Name = Nothing

				_MultipleCycling.Dispose()
				_MultipleCycling = Nothing

				_EqualLengthMultipleCycling.Dispose()
				_EqualLengthMultipleCycling = Nothing

				_StageIDs.Dispose()
				_StageIDs = Nothing

				_StageEnds.Dispose()
				_StageEnds = Nothing

				_MultipleCyclingStageIDs.Dispose()
				_MultipleCyclingStageIDs = Nothing

				_MultipleCyclingStageEnds.Dispose()
				_MultipleCyclingStageEnds = Nothing

				_MinimumPossibleCycleTime.Dispose()
				_MinimumPossibleCycleTime = Nothing

				_ExcludeFromAnalysis.Dispose()
				_ExcludeFromAnalysis = Nothing


				_parentScenario = Nothing
			End If
		End If
		Me.disposed = True
	End Sub
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region


#Region "Cloneable Pattern"

    ''' <summary>
    ''' parentIn must be a StageSequenceSet, or DirectCast throws InvalidCastException. The
    ''' duplicate is built first so its fields exist, then filled from this object by AddChild. The
    ''' result is tied to parentSet, but this method does not add it to that set.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim parentSet = DirectCast(parentIn, StageSequenceSet)
        Dim _duplicate = New StageSequence(parentSet, Me)
        _duplicate.AddChild(Me)
        Return _duplicate
    End Function


    'AddChild
    Public Sub AddChild(ByVal otherObject As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim other_StageSequence As StageSequence = DirectCast(otherObject, StageSequence)

        ' Field order here matches the constructors, Dispose, WriteXml and WriteText; a new field
        ' must be added to each of them.
        _ID.CopyFrom(other_StageSequence._ID)

        _Name.CopyFrom(other_StageSequence._Name)

        _MultipleCycling.CopyFrom(other_StageSequence._MultipleCycling)

        _EqualLengthMultipleCycling.CopyFrom(other_StageSequence._EqualLengthMultipleCycling)

        _StageIDs.CopyFrom(other_StageSequence._StageIDs)

        _StageEnds.CopyFrom(other_StageSequence._StageEnds)

        _MultipleCyclingStageIDs.CopyFrom(other_StageSequence._MultipleCyclingStageIDs)

        _MultipleCyclingStageEnds.CopyFrom(other_StageSequence._MultipleCyclingStageEnds)

        _MinimumPossibleCycleTime.CopyFrom(other_StageSequence._MinimumPossibleCycleTime)

        _ExcludeFromAnalysis.CopyFrom(other_StageSequence._ExcludeFromAnalysis)

    End Sub

#End Region


#Region "Load In"
    ''' <summary>
    ''' Reads child elements of node into the fields. Each element is optional: a missing one leaves
    ''' that field at its current value, whether a default, a copied value or an earlier load.
    ''' SelectSingleNode with a bare name takes only the first matching direct child.
    ''' </summary>
    Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml

        Dim ID_node As XmlNode = node.SelectSingleNode("ID")
        If ID_node IsNot Nothing Then _ID.ReadXml(ID_node)

        Dim Name_node As XmlNode = node.SelectSingleNode("Name")
        If Name_node IsNot Nothing Then _Name.ReadXml(Name_node)

        Dim MultipleCycling_node As XmlNode = node.SelectSingleNode("MultipleCycling")
        ' MultipleCycling and MinimumPossibleCycleTime are read with LoadFromXml, paired with
        ' SaveToXml in WriteText; the other fields use ReadXml, paired with GetXmlText or
        ' WriteXml.
        If MultipleCycling_node IsNot Nothing Then _MultipleCycling.LoadFromXml(MultipleCycling_node)

        Dim EqualLengthMultipleCycling_node As XmlNode = node.SelectSingleNode("EqualLengthMultipleCycling")
        If EqualLengthMultipleCycling_node IsNot Nothing Then _EqualLengthMultipleCycling.ReadXml(EqualLengthMultipleCycling_node)

        Dim StageIDs_node As XmlNode = node.SelectSingleNode("StageIDs")
        If StageIDs_node IsNot Nothing Then _StageIDs.ReadXml(StageIDs_node)

        Dim StageEnds_node As XmlNode = node.SelectSingleNode("StageEnds")
        If StageEnds_node IsNot Nothing Then _StageEnds.ReadXml(StageEnds_node)

        Dim MultipleCyclingStageIDs_node As XmlNode = node.SelectSingleNode("MultipleCyclingStageIDs")
        If MultipleCyclingStageIDs_node IsNot Nothing Then _MultipleCyclingStageIDs.ReadXml(MultipleCyclingStageIDs_node)

        Dim MultipleCyclingStageEnds_node As XmlNode = node.SelectSingleNode("MultipleCyclingStageEnds")
        If MultipleCyclingStageEnds_node IsNot Nothing Then _MultipleCyclingStageEnds.ReadXml(MultipleCyclingStageEnds_node)

        Dim MinimumPossibleCycleTime_node As XmlNode = node.SelectSingleNode("MinimumPossibleCycleTime")
        If MinimumPossibleCycleTime_node IsNot Nothing Then _MinimumPossibleCycleTime.LoadFromXml(MinimumPossibleCycleTime_node)

        Dim ExcludeFromAnalysis_node As XmlNode = node.SelectSingleNode("ExcludeFromAnalysis")
        If ExcludeFromAnalysis_node IsNot Nothing Then _ExcludeFromAnalysis.ReadXml(ExcludeFromAnalysis_node)

    End Sub
#End Region


#Region "Write Out"
    ''' <summary>
    ''' Writes nothing at all if PermittedTrafficChecker rejects this object and schema. Otherwise
    ''' the opening tag goes on its own line, all ten elements follow on one line, and the closing
    ''' tag ends that line.
    ''' </summary>
    Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, mySchema) Then

            writer.WriteLine("<StageSequence>")

            ' Each field's text is wrapped in its element as returned, so any escaping rests with
            ' the field's own text method. For example, a name text of "Main" gives
            ' <Name>Main</Name>, and an empty text gives <Name/>.
            Dim str As String
            str = _ID.GetXmlText()
            If str = "" Then
                writer.Write("<ID/>")
            Else
                writer.Write("<ID>" & str & "</ID>")
            End If
            str = _Name.GetXmlText()
            If str = "" Then
                writer.Write("<Name/>")
            Else
                writer.Write("<Name>" & str & "</Name>")
            End If
            ' Output order matches WriteXml's reads, though WriteXml looks each element up by
            ' name, so it does not depend on that order.
            str = _MultipleCycling.SaveToXml()
            If str = "" Then
                writer.Write("<MultipleCycling/>")
            Else
                writer.Write("<MultipleCycling>" & str & "</MultipleCycling>")
            End If
            str = _EqualLengthMultipleCycling.WriteXml()
            If str = "" Then
                writer.Write("<EqualLengthMultipleCycling/>")
            Else
                writer.Write("<EqualLengthMultipleCycling>" & str & "</EqualLengthMultipleCycling>")
            End If
            str = _StageIDs.WriteXml()
            If str = "" Then
                writer.Write("<StageIDs/>")
            Else
                writer.Write("<StageIDs>" & str & "</StageIDs>")
            End If
            str = _StageEnds.WriteXml()
            If str = "" Then
                writer.Write("<StageEnds/>")
            Else
                writer.Write("<StageEnds>" & str & "</StageEnds>")
            End If
            str = _MultipleCyclingStageIDs.WriteXml()
            If str = "" Then
                writer.Write("<MultipleCyclingStageIDs/>")
            Else
                writer.Write("<MultipleCyclingStageIDs>" & str & "</MultipleCyclingStageIDs>")
            End If
            str = _MultipleCyclingStageEnds.WriteXml()
            If str = "" Then
                writer.Write("<MultipleCyclingStageEnds/>")
            Else
                writer.Write("<MultipleCyclingStageEnds>" & str & "</MultipleCyclingStageEnds>")
            End If
            str = _MinimumPossibleCycleTime.SaveToXml()
            If str = "" Then
                writer.Write("<MinimumPossibleCycleTime/>")
            Else
                writer.Write("<MinimumPossibleCycleTime>" & str & "</MinimumPossibleCycleTime>")
            End If
            str = _ExcludeFromAnalysis.WriteXml()
            If str = "" Then
                writer.Write("<ExcludeFromAnalysis/>")
            Else
                writer.Write("<ExcludeFromAnalysis>" & str & "</ExcludeFromAnalysis>")
            End If

            writer.WriteLine("</StageSequence>")

        End If

    End Sub
#End Region

    ''' <summary>
    ''' A single handler serves all ten fields through the Handles list; a new field declared
    ''' WithEvents must be added to that list or its changes are not forwarded.
    ''' </summary>
    Private Sub RaiseEvent_DataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _MultipleCycling.DataChangedEvent, _EqualLengthMultipleCycling.DataChangedEvent, _StageIDs.DataChangedEvent, _StageEnds.DataChangedEvent, _MultipleCyclingStageIDs.DataChangedEvent, _MultipleCyclingStageEnds.DataChangedEvent, _MinimumPossibleCycleTime.DataChangedEvent, _ExcludeFromAnalysis.DataChangedEvent


        RaiseEvent DataChangedEvent(sender, e)

    End Sub

#Region "Derived data"

    ''' <summary>
    ''' Returns the library stages of the sequence's stage IDs. Stage IDs that do not resolve to a library stage are left out.
    ''' </summary>
    Public Function GetLibraryStages() As ICollection(Of LibraryStage)

        ' Stage IDs from StageIDs come first, then those from MultipleCyclingStageIDs, each
        ' resolved through the set's parent. Duplicates are kept. For example, StageIDs "1,2" and
        ' MultipleCyclingStageIDs "1,5", where 5 has no library stage, give the stages for 1, 2
        ' and 1, in that order. The result is an array exposed as ICollection.
        Return (From stageID In Me.StageIDs.ValueCsv.Concat(Me.MultipleCyclingStageIDs.ValueCsv) Select New With {.id = stageID, .libraryStage = Me.Parent.Parent.getLibraryStageObjByID(stageID)}).
            Where(Function(i) i.libraryStage IsNot Nothing).Select(Function(j) j.libraryStage).ToArray()

    End Function

#End Region


End Class
End Namespace
