Imports Core
Imports SchemaModel
Imports App.Utilities

Namespace Framework.DataModel.Types
''' <summary>stores a MetaCSV object which is a csv that can be in 2 forms 
''' Class the csv simple vector class or magic string checking and coversion, user supplied no checking are attempted.
''' </summary>
Public Class MetaCSV
    Implements IDataItem

    ''' <summary>data changed event</summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

    ''' <summary>parent</summary>
    Private parent_ As IModelObject
    ''' <summary>schema object</summary>
    Private schema_ As SchemaElement = Nothing
    ''' <summary>Main storage for the class</summary>
    Private value_ As String
    ''' <summary>retrieve the parent of this class</summary>
    Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent
        Get
            Return Me.parent_
        End Get
    End Property
    ''' <summary>Get the schema object that defines the XML data</summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema
        Get
            Return Me.schema_
        End Get
    End Property

    ''' <summary>the string value</summary>
    Public Property Value() As String
        Get
            Return value_
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so changing between them raises
            ' no event.
            If (Me.value_ <> value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of String)(Me.value_, value))
            End If
            Me.value_ = value
        End Set
    End Property

    ''' <summary>Get/set the items in the list as a base items class refrence that contains a simple vector of objects.</summary>
    Public Property ValueCsv As List(Of String)
        Get

            'stores the last value of the vector list
            Static stringLastListCsv As String = ""
            'stores the last value of the vector class item 
            Static listCsv As List(Of String) = Nothing

            ' Static locals in an instance member are kept per instance, so each MetaCSV caches
            ' its own last parse. The list is rebuilt only on the first call or when the text
            ' differs from the last text parsed.
            If (stringLastListCsv <> Me.value_ Or listCsv Is Nothing) Then
                'load last string of items
                stringLastListCsv = Me.value_
                'load a list class from a csv string.
                listCsv = New CommaSeparatedList(Me.value_, False).ListItems
            End If

            ' Returns a copy so callers can edit the list without touching the cache. Edits only
            ' take effect when written back through the setter.
            Return New List(Of String)(listCsv)

        End Get
        Set(ByVal value As List(Of String))
            ' Writes the field directly, so setting the list raises no DataChangedEvent, unlike
            ' Value.
            Me.value_ = New CommaSeparatedList(value, False).ToString
        End Set
    End Property

    ''' <summary>Main Class constructor</summary>
    ''' <param name="parentIn"></param>
    ''' <param name="schemaNameIn"></param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        Me.parent_ = parentIn
        Me.schema_ = Me.Parent.Schema.Children(schemaNameIn)
    End Sub

    ''' <summary>Main Class constructor</summary>
    ''' <param name="parentIn"></param>
    ''' <param name="schemaIn"></param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        Me.parent_ = parentIn
        Me.schema_ = schemaIn
    End Sub

    Public Sub Dispose() Implements IDataItem.Dispose
        Me.parent_ = Nothing
    End Sub

    ''' <summary>build the data from an xmlNode object</summary>
    ''' <param name="xmlNode"></param>
    ''' <remarks></remarks>
    Public Sub ReadXml(ByVal xmlNode As System.Xml.XmlNode) Implements IDataItem.ReadXml
        ' Loading raises no DataChangedEvent. The next ValueCsv read reparses the text if it
        ' differs from the last parse.
        Me.value_ = xmlNode.InnerText
    End Sub

    ''' <summary>create an xml representation of elements data</summary>
    ''' <remarks></remarks>
    Public Function WriteXml() As String Implements IDataItem.GetXmlText
        Return System.Security.SecurityElement.Escape(Me.value_)
    End Function

    ''' <summary>get the data from the inputted object and copy to this one.</summary>
    ''' <param name="inputs"></param>
    ''' <remarks></remarks>
    Public Sub CopyFrom(ByVal inputs As IHierarchyNode) Implements IDataItem.AddChild

        ' Throws InvalidCastException if inputs is not a MetaCSV.
        Dim input As MetaCSV = DirectCast(inputs, MetaCSV)

        Me.value_ = input.value_

    End Sub

End Class
End Namespace
