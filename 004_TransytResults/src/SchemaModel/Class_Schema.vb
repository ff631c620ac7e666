' Models schema enumerations read from an XML schema: each allowed value has a raw display name
' that is translated when read, and a spacing flag. The Enumeration constructor walks the children
' of the element's simple schema node and keys each item by its value attribute. It rejects a
' missing node, a child with no value, and an empty list. WithoutItem and WithReplacedDisplayName
' copy the dictionary into a new Enumeration and leave the original unchanged.
Imports System.Xml

Namespace SchemaModel

    ''' <summary>
    ''' One allowed value of an enumeration; ItemValue is also its key in Enumeration.Items.
    ''' </summary>
    Public Class EnumerationItem
        Public ItemValue As String
        Public RawDisplayName As String
        Public HasSpaceAfter As Boolean

        Public ReadOnly Property Item() As String
            Get
                Return ItemValue
            End Get
        End Property

        ''' <summary>
        ''' Translated on every read, while ToString and RawDisplayName keep the untranslated text.
        ''' </summary>
        Public ReadOnly Property DisplayName() As String
            Get
                Return Localisation.Translator.Translate(RawDisplayName)
            End Get
        End Property

        Public ReadOnly Property SpaceAfter() As Boolean
            Get
                Return HasSpaceAfter
            End Get
        End Property

        Public Sub New(ByVal itemIn As String, ByVal displayNameRawUntranslatedIn As String, ByVal spaceAfterIn As Boolean)
            ItemValue = itemIn
            RawDisplayName = displayNameRawUntranslatedIn
            HasSpaceAfter = spaceAfterIn
        End Sub

        ''' <summary>
        ''' Returns Raw untranslated value here
        ''' </summary>
        Public Overrides Function ToString() As String
            Return RawDisplayName
        End Function
    End Class

    Public Class Enumeration
        Private itemsValue As Dictionary(Of String, EnumerationItem)

        Public ReadOnly Property Items() As IDictionary(Of String, EnumerationItem)
            Get
                Return itemsValue
            End Get
        End Property

        ''' <summary>
        ''' The name, with its "b:" prefix removed, is used only in error messages. A duplicate
        ''' value attribute makes Dictionary.Add throw.
        ''' </summary>
        Public Sub New(ByVal xschema As SchemaElement)
            Dim name As String
            name = Replace(xschema.SchemaNode.Attributes("type").Value, "b:", "")

            Dim simpleNode As XmlNode
            simpleNode = xschema.SimpleSchemaNode

            If simpleNode Is Nothing Then
                Throw New Exception(String.Format("Error, Missing enumeration schema node: {0}", name))
            End If

            itemsValue = New Dictionary(Of String, EnumerationItem)
            Dim itemValue As String
            Dim distPropName As String
            For Each childNode As XmlNode In simpleNode.ChildNodes
                itemValue = ""
                distPropName = ""
                If Not childNode.Attributes("value") Is Nothing Then
                    itemValue = childNode.Attributes("value").Value
                    distPropName = GetDisplayName(childNode)
                    distPropName = distPropName
                    Dim spaceAfter As Boolean
                    ' Presence alone sets the flag; the attribute's value is never read.
                    spaceAfter = childNode.Attributes("b:spaceafter") IsNot Nothing
                    itemsValue.Add(itemValue, New EnumerationItem(itemValue, distPropName, spaceAfter))
                Else
                    Throw New Exception(String.Format("Error, Missing value for child node of enumeration: {0}", name))
                End If
            Next childNode
            If itemsValue.Count = 0 Then
                Throw New Exception("Error, Empty enumeration list")
            End If
        End Sub

        ''' <summary>
        ''' Falls back to the value attribute when there is no b:displayname. Example: value="X"
        ''' with no display name gives "X".
        ''' </summary>
        Private Function GetDisplayName(ByVal node As XmlNode) As String
            Dim itemValue As String
            itemValue = ""
            If node.Attributes("value") Is Nothing Then
                Throw New Exception("Error, Schema Error, Missing Value For Enumeration Item")
            End If
            itemValue = node.Attributes("value").Value

            If Not node.Attributes("b:displayname") Is Nothing Then
                itemValue = node.Attributes("b:displayname").Value
            End If

            Return itemValue
        End Function

        'for the removeing ids from the enumeration
        Private Sub New(ByVal itemsIn As Dictionary(Of String, EnumerationItem))
            ' Stores the given dictionary without copying it; both callers pass a freshly built
            ' copy.
            itemsValue = itemsIn
        End Sub

        ''' <summary>
        ''' Items(item) throws if the key is absent. The dictionary copy is shallow, so the
        ''' remaining EnumerationItem objects are shared with the original.
        ''' </summary>
        Public Function WithoutItem(ByVal item As String) As Enumeration
            Dim itemToRemove As EnumerationItem = Items(item)
            Dim newitems As Dictionary(Of String, EnumerationItem) = New Dictionary(Of String, EnumerationItem)(itemsValue)
            newitems.Remove(itemToRemove.Item)
            Return New Enumeration(newitems)
        End Function

        ''' <summary>
        ''' The replacement item keeps the same key but always gets spaceAfter False, whatever the
        ''' original had.
        ''' </summary>
        Public Function WithReplacedDisplayName(ByVal item As String, ByVal newdisplayname As String) As Enumeration
            Dim itemToChange As EnumerationItem = Items(item)
            Dim newitems As Dictionary(Of String, EnumerationItem) = New Dictionary(Of String, EnumerationItem)(itemsValue)
            newitems.Remove(itemToChange.Item)
            Dim newIdAndDIsplay As EnumerationItem = New EnumerationItem(itemToChange.Item, newdisplayname, False)
            newitems.Add(itemToChange.Item, newIdAndDIsplay)
            Return New Enumeration(newitems)
        End Function
    End Class
End Namespace
