Option Explicit On
Option Strict On

Imports Core
Imports SchemaModel
Imports System.Text
Imports System.Xml

Namespace DataTypes

    ''' <summary>Describes a ResultSet stored in a Tag in the Data File</summary>
    Public Class ResultSetField : Implements IDataItem, ISimpleDataSource

#Region "Declarations"
        ''' <summary>The DataChanged Event attached by the Display Layer</summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

        Private _parent As IModelObject

        ''' <summary>The parent node of this Data Model element</summary>
        Public ReadOnly Property Parent() As IModelObject Implements IDataItem.Parent
            Get
                Return _parent
            End Get
        End Property

        Private _schema As SchemaElement = Nothing

        ''' <summary>The Schema object which describes this Data Model Element</summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IDataItem.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>A Dictionary Container for all the string values held within a ResultSetData Call</summary>
        Private _resultSets As New Dictionary(Of Integer, Dictionary(Of String, String))

        ''' <summary>A Handle on the Internal Collection </summary>
        Public ReadOnly Property dataSimple() As Dictionary(Of Integer, Dictionary(Of String, String)) Implements ISimpleDataSource.dataSimple
            Get
                ' This is the live dictionary, not a copy. Changes made through it raise no change
                ' event.
                Return _resultSets
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaNameIn">This is a string of the child name of the above element i.e. the name of the class</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            _parent = parentIn
            _schema = Parent.Schema.Children(schemaNameIn)
        End Sub

        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            _parent = parentIn
            _schema = schemaIn
        End Sub

#End Region

#Region "Dispose"

        ''' <summary>Disposes of This Data Model Branch Element , deleting it from the Data Model</summary>
        Public Sub Dispose() Implements IDataItem.Dispose
            _parent = Nothing
        End Sub

#End Region

#Region "Import Export"

        ''' <summary>Loads Data from the XmlNode</summary>
        ''' <param name="node">The XmlNode which has been extracted before calling this function.</param>
        Public Sub ReadXml(ByVal node As System.Xml.XmlNode) Implements IDataItem.ReadXml
            ' Previous results are discarded before loading.
            _resultSets.Clear()
            Dim index As Integer
            Dim innerXML As String

            For Each [iN] As XmlNode In node.SelectNodes("ResultSetData")
                ' Each ResultSetData element must have an Index attribute, or Attributes("Index")
                ' is Nothing and this throws. A repeated index makes Dictionary.Add throw below.
                index = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger([iN].Attributes("Index").InnerText)
                ' A missing InnerXML child throws.
                innerXML = [iN].SelectSingleNode("InnerXML").InnerText

                ' An empty InnerXML leaves that index out entirely, so the set does not appear
                ' when saved again.
                If Not innerXML = "" Then
                    _resultSets.Add(index, New Dictionary(Of String, String))
                    ' InnerText has already undone the escaping, so the text parses as XML. Its
                    ' element children are stored keyed by element name with their full markup;
                    ' children with the same name (the items of a list, one for each time segment)
                    ' are stored together under it, one after another, as GetXmlText wrote them.
                    Dim dxml As System.Xml.XmlNode = ParseXmlNode(innerXML)

                    ' "*" selects element children only; text and comments are skipped.
                    For Each dxmlIter As XmlNode In dxml.SelectNodes("*")
                        If _resultSets(index).ContainsKey(dxmlIter.Name) Then
                            _resultSets(index)(dxmlIter.Name) &= dxmlIter.OuterXml
                        Else
                            _resultSets(index).Add(dxmlIter.Name, dxmlIter.OuterXml)
                        End If
                    Next
                End If
            Next

        End Sub

        Protected Function ParseXmlNode(ByVal xmlText As String) As System.Xml.XmlNode
            ' Nothing is rejected here. Malformed text makes LoadXml throw XmlException.
            If xmlText Is Nothing Then
                Throw New Exception("Error Missing Data Node")
            End If

            'Instantiate a new XmlDocument object and load the xml text into it
            Dim newDoc As Xml.XmlDocument = New Xml.XmlDocument()
            ' With no resolver, external resources such as DTDs referenced by the text are not
            ' fetched.
            newDoc.XmlResolver = Nothing
            ' The first child node is returned, so the text must begin with the wrapper element
            ' itself.
            newDoc.LoadXml(xmlText)

            'Return Point - This is the New Returned Node from the LoadData Function
            Return newDoc.ChildNodes(0)
        End Function

        ''' <summary>Gives the text saved to the static entity in the Data File that is completely overwritten.</summary>
        Public Function GetXmlText() As String Implements IDataItem.GetXmlText
            Dim strBuilder As New StringBuilder
            For Each kvIter As KeyValuePair(Of Integer, Dictionary(Of String, String)) In _resultSets
                Dim strBuilder2 As New StringBuilder
                ' The wrapper is named after the parent's schema. When reading, the wrapper name
                ' is not checked, only its children.
                strBuilder2.Append("<" & Parent.Schema.Name & ">")
                For Each kvIter2 As KeyValuePair(Of String, String) In kvIter.Value
                    strBuilder2.Append(kvIter2.Value)
                Next
                strBuilder2.Append("</" & Parent.Schema.Name & ">")
                ' Escaped so the markup is held as text inside InnerXML, and ReadXml's InnerText
                ' reverses it. Example: <A>1</A> becomes &lt;A&gt;1&lt;/A&gt;.
                Dim innerXML As String = System.Security.SecurityElement.Escape(strBuilder2.ToString)
                strBuilder.AppendLine("<ResultSetData Index=""" & kvIter.Key & """><InnerXML>" & innerXML & "</InnerXML></ResultSetData>")
            Next
            GetXmlText = strBuilder.ToString
        End Function

        ''' <summary>A Function to copy the data from another equivalent object to this object.</summary>
        ''' <param name="source">The source object. This must be of the same Type as this object</param>
        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IDataItem.AddChild
            ' Throws InvalidCastException unless source is a ResultSetField.
            Dim rso As ResultSetField = DirectCast(source, ResultSetField)

            _resultSets.Clear()
            For Each kvIter As KeyValuePair(Of Integer, Dictionary(Of String, String)) In rso._resultSets
                ' Each inner dictionary is copied, so later changes to one field's sets do not
                ' show in the other.
                _resultSets.Add(kvIter.Key, New Dictionary(Of String, String)(kvIter.Value))
            Next
        End Sub

#End Region

    End Class

End Namespace
