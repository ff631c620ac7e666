' Holds one journey-time result entry inside a JourneyTimeResults collection: an Index attribute
' plus Name, Multiplier, Present and a CSV Result field. Its schema element is the parent's
' "ResultItem" child, the same name the parent uses for these entries in XML. WriteXml reads field
' values from a ResultItem node and WriteText writes one back, with Index as an attribute and the
' other fields as child elements. Merge copies the entry under a new parent through the cloning
' constructor and AddChild. Value changes in any of the five fields are re-raised as this object's
' DataChangedEvent.
Namespace TransytResults

Public Class VissimJourneyTimeResultItem
    Implements System.IDisposable
    Implements Core.IModelObject
    Implements Framework.DataModel.IHasIndex
    Implements Core.IMembershipItem
    Implements Core.INamedItem
    Implements IResultItem

    ''' <summary>
    ''' Typed as JourneyTimeResults; the constructors take this entry's schema from it.
    ''' </summary>
    Private _Parent As JourneyTimeResults
    Private ReadOnly _Schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Only stored here. It is set through IsInCollection from outside, starts False and is not
    ''' copied by the cloning constructor or AddChild.
    ''' </summary>
    Private _IsInCollection As Boolean = False
    ''' <summary>
    ''' Exposed as Index for IHasIndex. It is read from and written to the "Index" attribute rather
    ''' than a child element.
    ''' </summary>
    Private WithEvents _AttIndex As DataTypes.ResultIntField
    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    Private WithEvents _Multiplier As DataTypes.DoubleField
    Private WithEvents _Present As DataTypes.BoolDataItem
    Private WithEvents _Result As Framework.DataModel.Types.MetaCSV

    ' Event raised when values are changed within this object or its children.
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    Public Overloads ReadOnly Property Parent() As JourneyTimeResults
        Get
            Return _Parent
        End Get
    End Property

    Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return _Schema
        End Get
    End Property

    Public Property IsInCollection() As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return _IsInCollection
        End Get
        Set(ByVal value As Boolean)
            _IsInCollection = value
        End Set

    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property Index() As DataTypes.ResultIntField Implements Framework.DataModel.IHasIndex.Index
        Get
            Return _AttIndex
        End Get
    End Property

    ''' <summary>
    ''' The same field serves both IResultItem.Name and INamedItem.Name, so the two views never
    ''' diverge.
    ''' </summary>
    <Core.CollectionItem(True, False)> Public ReadOnly Property Name() As Framework.DataModel.Types.MetaString Implements IResultItem.Name, Core.INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property Multiplier() As DataTypes.DoubleField Implements IResultItem.Multiplier
        Get
            Return _Multiplier
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property Present() As DataTypes.BoolDataItem Implements IResultItem.Present
        Get
            Return _Present
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property Result() As Framework.DataModel.Types.MetaCSV Implements IResultItem.Result
        Get
            Return _Result
        End Get
    End Property

    Public Sub New(ByVal parentIn As JourneyTimeResults)
        Call Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' JourneyTimeResults.WriteXml passes False here, so fields hold no defaults before the XML
    ''' values are loaded.
    ''' </summary>
    Public Sub New(ByVal parentIn As JourneyTimeResults, ByVal SetDefaults As Boolean)

        _Parent = parentIn

        ' The parent must be non-null with a schema holding a "ResultItem" child, since the lookup
        ' goes through it.
        _Schema = _Parent.Schema.Children("ResultItem")
        _AttIndex = New DataTypes.ResultIntField(Me, "Index")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Multiplier = New DataTypes.DoubleField(Me, "Multiplier")
        _Present = New DataTypes.BoolDataItem(Me, "Present")
        _Result = New Framework.DataModel.Types.MetaCSV(Me, "Result")

        If SetDefaults = True Then
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AttIndex)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Multiplier)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Present)
            Call Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Result)
        End If

    End Sub

    ''' <summary>
    ''' Copies only the schema elements of each field; the values arrive later, through AddChild,
    ''' when called from Merge.
    ''' </summary>
    Public Sub New(ByVal parentIn As JourneyTimeResults, ByVal itemToClone As VissimJourneyTimeResultItem)

        _Parent = parentIn

        _Schema = itemToClone.Schema
        _AttIndex = New DataTypes.ResultIntField(Me, itemToClone._AttIndex.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Multiplier = New DataTypes.DoubleField(Me, itemToClone._Multiplier.Schema)
        _Present = New DataTypes.BoolDataItem(Me, itemToClone._Present.Schema)
        _Result = New Framework.DataModel.Types.MetaCSV(Me, itemToClone._Result.Schema)
    End Sub

    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return Me._IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes all five fields and drops the parent link. A repeat call does nothing, and the
    ''' object must not be used afterwards because its fields are Nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposeManagedResources As Boolean)
        If Not Me._IsDisposed Then
            If disposeManagedResources Then
                ' MEMBER AUTO DISPOSE BLOCK START

                _AttIndex.Dispose()
                _AttIndex = Nothing

                _Name.Dispose()
                _Name = Nothing

                _Multiplier.Dispose()
                _Multiplier = Nothing

                _Present.Dispose()
                _Present = Nothing

                _Result.Dispose()
                _Result = Nothing

                Me._Parent = Nothing

                ' MEMBER AUTO DISPOSE BLOCK FINISH
            End If

            ' Release unmanaged resources here (alway release unmanaged resources even during finalization
            ' from the Finalize method).
        End If
        ' Set outside the test, so Dispose(False) also marks the object disposed.
        Me._IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub

    Public Function Merge(ByVal newParent As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' CType throws if newParent is not a JourneyTimeResults.
        Dim cloneItem As VissimJourneyTimeResultItem = New VissimJourneyTimeResultItem(CType(newParent, JourneyTimeResults), Me)
        Call cloneItem.AddChild(Me)
        Return cloneItem
    End Function

    ''' <summary>
    ''' Copies all five field values from source. This object's parent and IsInCollection flag are
    ''' left as they were.
    ''' </summary>
    Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim sourceItem As VissimJourneyTimeResultItem = CType(source, VissimJourneyTimeResultItem)
        _AttIndex.CopyFrom(sourceItem._AttIndex)
        _Name.CopyFrom(sourceItem._Name)
        _Multiplier.CopyFrom(sourceItem._Multiplier)
        _Present.CopyFrom(sourceItem._Present)
        _Result.CopyFrom(sourceItem._Result)
    End Sub

    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

        ' The "@Index" path selects the attribute node, not a child element.
        Dim nodeIndex As System.Xml.XmlNode = xmlNode.SelectSingleNode("@Index")
        If IsNothing(nodeIndex) = False Then
            ' Index and Multiplier load through LoadFromXml, while the other fields use ReadXml,
            ' following the API of each field type.
            _AttIndex.LoadFromXml(nodeIndex)
        End If
        ' Any missing node leaves that field as it was, which is unset when the item was built
        ' without defaults.
        Dim nodeName As System.Xml.XmlNode = xmlNode.SelectSingleNode("Name")
        If IsNothing(nodeName) = False Then
            _Name.ReadXml(nodeName)
        End If
        Dim nodeMultiplier As System.Xml.XmlNode = xmlNode.SelectSingleNode("Multiplier")
        If IsNothing(nodeMultiplier) = False Then
            _Multiplier.LoadFromXml(nodeMultiplier)
        End If
        Dim nodePresent As System.Xml.XmlNode = xmlNode.SelectSingleNode("Present")
        If IsNothing(nodePresent) = False Then
            _Present.ReadXml(nodePresent)
        End If
        Dim nodeResult As System.Xml.XmlNode = xmlNode.SelectSingleNode("Result")
        If IsNothing(nodeResult) = False Then
            _Result.ReadXml(nodeResult)
        End If
    End Sub

    ''<summary>
    ''Writes this object and its child objects to the Xml text stream.
    ''</summary>
    ''<param name="streamWriter">The stream to write the Xml text to.</param>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

        ' When not permitted, the whole ResultItem element is left out.
        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) = True Then

            ' Write the file header
            Call streamWriter.Write("<ResultItem")
            ' Index is always written as an attribute, even when empty; a value of "3" gives the
            ' header <ResultItem Index="3"> followed by a line break.
            Call streamWriter.Write(" Index=""" & _AttIndex.ToXmlValue() & """")
            Call streamWriter.WriteLine(">")

            ' Each field that follows becomes a self-closing element when its text is empty, and
            ' Write keeps them all on one line.
            Dim tempString As String = _Name.GetXmlText()
            If tempString = "" Then
                Call streamWriter.Write("<Name/>")
            Else
                Call streamWriter.Write("<Name>" & tempString & "</Name>")
            End If
            ' The Multiplier text comes from ToXmlValue, the same method used for the Index
            ' attribute.
            tempString = _Multiplier.ToXmlValue()
            If tempString = "" Then
                Call streamWriter.Write("<Multiplier/>")
            Else
                Call streamWriter.Write("<Multiplier>" & tempString & "</Multiplier>")
            End If
            tempString = _Present.WriteXml()
            If tempString = "" Then
                Call streamWriter.Write("<Present/>")
            Else
                Call streamWriter.Write("<Present>" & tempString & "</Present>")
            End If
            ' The Result text is written exactly as the CSV field returns it.
            tempString = _Result.WriteXml()
            If tempString = "" Then
                Call streamWriter.Write("<Result/>")
            Else
                Call streamWriter.Write("<Result>" & tempString & "</Result>")
            End If

            ' Write the file footer
            Call streamWriter.WriteLine("</ResultItem>")
        End If
    End Sub

    ' Handles any change in values within this object or its children.
    Private Sub DataChangedHandler(ByVal sender As Core.IHierarchyNode, ByVal eventData As Core.IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _Name.DataChangedEvent, _Multiplier.DataChangedEvent, _Present.DataChangedEvent, _Result.DataChangedEvent
        ' The original sender is passed on, so the parent can forward the change with the source
        ' intact.
        RaiseEvent DataChangedEvent(sender, eventData)
    End Sub

End Class

End Namespace
