Imports System.Security
Imports Core
Imports SchemaModel
Imports App.Serialization

Namespace DataTypes
''' <summary>
''' Holds, per analysis set index, a map from child element name to that element's full XML. Each
''' set travels in the file as escaped XML text inside an InnerXML element.
''' </summary>
Public Class SimpleDataItem
	Implements IDataItem, ISimpleDataSource

    ''' <summary>data changed event</summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IDataItem.DataChangedEvent

    ''' <summary>parent</summary>
    Private parent_ As IModelObject
    ''' <summary>schema object</summary>
    Private schema_ As SchemaElement = Nothing
    ''' <summary>return the parent of this class</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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

    ''' <summary>Main Class constructor</summary>
    ''' <param name="parentIn"></param>
    ''' <param name="schemaNameIn"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        Me.parent_ = parentIn
        Me.schema_ = Me.Parent.Schema.Children(schemaNameIn)
    End Sub

    ''' <summary>Main Class constructor</summary>
    ''' <param name="parentIn"></param>
    ''' <param name="schemaIn"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        Me.parent_ = parentIn
        Me.schema_ = schemaIn
    End Sub

    Public Sub Dispose() Implements IDataItem.Dispose
        Me.parent_ = Nothing
        Me.dataSimple_ = Nothing
    End Sub

    ''' <summary>creates the object from its xml representation</summary>
    ''' <param name="xmlNode"></param>
    ''' <remarks></remarks>
    Public Sub ReadXml(ByVal xmlNode As System.Xml.XmlNode) Implements IDataItem.ReadXml

        ' Cleared first so that reading replaces earlier data. A repeated Index attribute makes
        ' Add throw ArgumentException.
        Me.dataSimple_.Clear()

        'loop thru the entries in the Set
        For Each xmlNodeS As Xml.XmlNode In xmlNode.SelectNodes("AnalysisSetData")
            'Get the index of the set
            Dim num As Integer = XmlHelpers.UtilXmlIO.ParseInteger(xmlNodeS.Attributes("Index").InnerText)
            'get the string from within the InnerXml node.
            Dim strInnerXml As String = xmlNodeS.SelectSingleNode("InnerXML").InnerText
            ' A set with empty InnerXML gets no entry, so it is dropped on the next write.
            If strInnerXml <> "" Then        'if there is no data then don't add
                Me.dataSimple_.Add(num, New Dictionary(Of String, String))

                'convert this into node so can get child nodes
                Dim xmlNodeSet As Xml.XmlNode = LoadNode(strInnerXml)

                'loop thru the children of this node
                For Each xmlNodeChild As Xml.XmlNode In xmlNodeSet.SelectNodes("*")
                    ' Keyed by element name, so two children with the same name in one set make
                    ' Add throw.
                    Me.dataSimple_(num).Add(xmlNodeChild.Name, xmlNodeChild.OuterXml)
                Next
            End If

        Next

    End Sub

    ''' <summary>helper function to create a node from the string</summary>
    ''' <param name="inputStr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function LoadNode(ByVal inputStr As String) As Xml.XmlNode

        If inputStr Is Nothing Then Throw New Exception("Error Missing Data Node")

        Dim coreNodeDoc As New Xml.XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities.
        coreNodeDoc.XmlResolver = Nothing
        coreNodeDoc.LoadXml(inputStr)

        ' The fragment must start with its root element. A leading XML declaration or comment
        ' would be returned here instead.
        Return coreNodeDoc.ChildNodes(0)
    End Function

    ''' <summary>create an xml representation of the list</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetXmlText() As String Implements IDataItem.GetXmlText

        Dim xmlString As String = ""

        For Each kvp As KeyValuePair(Of Integer, Dictionary(Of String, String)) In Me.dataSimple_

            Dim strInnerXml As String = ""
            For Each kvp2 As KeyValuePair(Of String, String) In kvp.Value
                strInnerXml = strInnerXml + kvp2.Value
            Next

            ' Children are wrapped in an element named after the parent's schema and then escaped.
            ' For example, with schema name P, "<a>1</a>" becomes
            ' "&lt;P&gt;&lt;a&gt;1&lt;/a&gt;&lt;/P&gt;". ReadXml undoes this through InnerText and
            ' LoadNode.
            strInnerXml = String.Format("<{0}>{1}</{0}>", Me.Parent.Schema.Name, strInnerXml)
            Dim strInnerXmlEsc As String = SecurityElement.Escape(strInnerXml)

            xmlString = xmlString & String.Format("<AnalysisSetData Index=""{0}"">" _
                                                  & "<InnerXML>{1}</InnerXML>" _
                                                  & "</AnalysisSetData>" & vbNewLine,
                                                  kvp.Key, strInnerXmlEsc)

        Next

        Return xmlString
    End Function

    ''' <summary>get the data from the inputted object and copy to this one.</summary>
    ''' <param name="inputs"></param>
    ''' <remarks></remarks>
    Public Sub AddChild(ByVal inputs As IHierarchyNode) Implements IDataItem.AddChild

        Dim input As SimpleDataItem = DirectCast(inputs, SimpleDataItem)

        Me.dataSimple_.Clear()

        For Each kvp As KeyValuePair(Of Integer, Dictionary(Of String, String)) In input.dataSimple_
            ' Each inner map is copied into a new dictionary, so later edits to either item's sets
            ' do not reach the other.
            Me.dataSimple_.Add(kvp.Key, New Dictionary(Of String, String)(kvp.Value))
        Next

    End Sub

#Region "data"
    Private dataSimple_ As New Dictionary(Of Integer, Dictionary(Of String, String))
    ''' <summary>xml new simple data type is a dictionary(Int, String)</summary>
    Public ReadOnly Property dataSimple() As Dictionary(Of Integer, Dictionary(Of String, String)) Implements ISimpleDataSource.dataSimple
        Get
            ' Returns the live dictionary. Changes made through it raise no DataChangedEvent.
            Return dataSimple_
        End Get
    End Property
#End Region

End Class
End Namespace
