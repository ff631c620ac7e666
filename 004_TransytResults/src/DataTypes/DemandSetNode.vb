Imports Core
Imports SchemaModel
Imports App.Serialization

Namespace DataTypes
''' <summary>
''' The schema type for OLD demand set data
''' </summary>
Public Class DemandSetNode
    Implements IDataItem, ISimpleDataSource

    Private _parent As IModelObject
    Private _schema As SchemaElement = Nothing

    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

    ''' <summary>
    ''' Keyed by each DemandSetData Index attribute. Each inner dictionary maps a child element name
    ''' to that element's full outer XML. A repeated Index, or a repeated element name under one
    ''' index, makes Dictionary.Add throw while loading.
    ''' </summary>
    Private _data As New Dictionary(Of Integer, Dictionary(Of String, String))

    ''' <summary>
    ''' Gets the parent of this type instance.
    ''' </summary>
    Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent

        Get
            Return _parent
        End Get

    End Property

    ''' <summary>
    ''' Gets the schema of this type instance.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema

        Get
            Return _schema
        End Get

    End Property

    Public ReadOnly Property dataSimple() As Dictionary(Of Integer, Dictionary(Of String, String)) Implements ISimpleDataSource.dataSimple
        Get
            Return _data
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)

        _parent = parentIn
        ' Parent is read back from _parent, so the assignment above must come first, and parentIn
        ' must not be Nothing.
        _schema = Parent.Schema.Children(schemaNameIn)

    End Sub

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)

        _parent = parentIn
        _schema = schemaIn

    End Sub

    ''' <summary>
    ''' Releases all the resources used by this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        ' _data is cleared to Nothing as well, so this instance must not be read, written or
        ' copied after Dispose.
        _parent = Nothing
        _data = Nothing

    End Sub

    ' Basic clone techniques follow.

    ''' <summary>
    ''' Reads an XML node to initialise this object.
    ''' </summary>
    Public Sub ReadXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml

        ' To be compatible with existing archives, no change in XML content is allowed.
        _data.Clear()

        ' If the Index attribute is missing, the Attributes lookup returns Nothing and the
        ' InnerText read throws.
        For Each dataNode As Xml.XmlNode In node.SelectNodes("DemandSetData")
            Dim key As Integer = XmlHelpers.UtilXmlIO.ParseInteger(dataNode.Attributes("Index").InnerText)
            Dim simpleXML As String = dataNode.SelectSingleNode("InnerXML").InnerText 'get content of text node

            ' An entry whose InnerXML is empty is not added, so it is also dropped on the next
            ' save.
            If simpleXML <> "" Then
                _data.Add(key, New Dictionary(Of String, String))
                Dim rootNode As Xml.XmlNode = ParseXmlNode(simpleXML)

                For Each childNode As Xml.XmlNode In rootNode.SelectNodes("*") ' iterate data children of root node 
                    'internal table is keyed by unique element names
                    _data(key).Add(childNode.Name, childNode.OuterXml) ' copy Xml to restore quickly viable as we just index and filter, and never displayed
                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Writes this object to an archive string.
    ''' </summary>
    Public Function GetXmlText() As String Implements IDataItem.GetXmlText

        Dim sb As New System.Text.StringBuilder()

        ' Each index is written back inside an element named after the parent's schema name. The
        ' reader ignores the root's name and only walks its children.
        For Each kvpair As KeyValuePair(Of Integer, Dictionary(Of String, String)) In _data

            Dim sb2 As New System.Text.StringBuilder()

            sb2.Append("<" & Parent.Schema.Name & ">")

            For Each kvpair2 As KeyValuePair(Of String, String) In kvpair.Value
                sb2.Append(kvpair2.Value)
            Next

            sb2.Append("</" & Parent.Schema.Name & ">")

            ' Escaping keeps the fragment as plain text inside InnerXML. For example, "<A/>"
            ' becomes "&lt;A/&gt;", and ReadXml gets the markup back from InnerText.
            Dim data As String = System.Security.SecurityElement.Escape(sb2.ToString)
            sb.AppendLine("<DemandSetData Index=""" & kvpair.Key & """>" & "<InnerXML>" & data & "</InnerXML></DemandSetData>")

        Next


        Return sb.ToString

    End Function

    ''' <summary>
    ''' This replaces the current contents rather than merging into them. The source must be a
    ''' DemandSetNode or the cast throws. Each inner dictionary is rebuilt, so later edits to one
    ''' node's index do not show in the other.
    ''' </summary>
    Public Sub AddChild(ByVal source As IHierarchyNode) Implements IDataItem.AddChild
        Dim other As DemandSetNode = source

        _data.Clear()
        For Each keyValuePair As KeyValuePair(Of Integer, Dictionary(Of String, String)) In other._data
            _data.Add(keyValuePair.Key, New Dictionary(Of String, String)(keyValuePair.Value))
        Next

    End Sub

    ''' <summary>
    ''' Reads an intermediate string to provide the root node to processing
    ''' </summary>
    Protected Function ParseXmlNode(ByVal simplexml As String) As Xml.XmlNode

        ' Only Nothing is rejected here. The caller already skips empty text, and malformed text
        ' makes LoadXml throw.
        If simplexml Is Nothing Then
            Throw New System.Exception("Error Missing Data Node")
        End If

        Dim d As New System.Xml.XmlDocument()
        d.LoadXml(simplexml)

        Return d.ChildNodes(0)
    End Function

End Class
End Namespace
