' Reads and writes plain numbers, text, booleans, colours and dates on data-model value nodes by
' testing each node's concrete type and setting or reading its Value. Types that are not handled
' read as 0 and throw when set.
Imports Core
Imports DataTypes

Namespace Utilities
Friend Class ValueAccessor

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    ''' Types other than DoubleField and IntNode, including Nothing, return 0, so a result of 0 can
    ''' mean an unreadable node.
    ''' </summary>
    Public Function GetDouble(item As IXmlTextSerializable) As Double
        If (TypeOf item Is DoubleField) Then Return CType(item, DoubleField).Value
        If (TypeOf item Is IntNode) Then Return CType(item, IntNode).Value
        Return 0
    End Function
    ''' <summary>
    ''' Same fallback as GetDouble: 0 for any other type.
    ''' </summary>
    Public Function GetInt(item As IXmlTextSerializable) As Integer
        If (TypeOf item Is IntNode) Then Return CType(item, IntNode).Value
        If (TypeOf item Is IntValueField) Then Return CType(item, IntValueField).Value
        Return 0
    End Function

    ''' <summary>
    ''' CInt rounds halves to even, so 2.5 stores 2 and 3.5 stores 4. A BoolDataItem becomes True
    ''' only for positive numbers; 0 and negatives give False.
    ''' </summary>
    Public Sub SetDouble(item As IXmlTextSerializable, number As Double)
        If (TypeOf item Is IntNode) Then CType(item, IntNode).Value = CInt(number) : Exit Sub
        If (TypeOf item Is DoubleField) Then CType(item, DoubleField).Value = number : Exit Sub
        If (TypeOf item Is Framework.DataModel.Types.MetaString) Then Throw New Exception("THIS TYPE CANNOT BE SET! (to a double)")
        If (TypeOf item Is BoolDataItem) Then
            If (number > 0) Then CType(item, BoolDataItem).Value = True Else CType(item, BoolDataItem).Value = False
        Else
            Throw New Exception("Unsupported Set Type")
        End If
    End Sub
    ''' <summary>
    ''' Empty text becomes a per-type default before parsing: "0" for numbers, "false" for booleans,
    ''' "#000000" for colours, and the current time for dates. A MetaString stores the text
    ''' unchanged, empty included.
    ''' </summary>
    Public Sub SetString(item As IXmlTextSerializable, text As String)
        If TypeOf item Is IntNode Then If text = "" Then text = "0"
        If TypeOf item Is IntNode Then CType(item, IntNode).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(text) : Exit Sub
        If TypeOf item Is DoubleField Then If text = "" Then text = "0"
        If TypeOf item Is DoubleField Then CType(item, DoubleField).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(text) : Exit Sub
        If TypeOf item Is Framework.DataModel.Types.MetaString Then CType(item, Framework.DataModel.Types.MetaString).Value = text : Exit Sub
        If TypeOf item Is BoolDataItem Then If text = "" Then text = "false"
        If TypeOf item Is BoolDataItem Then CType(item, BoolDataItem).Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseBoolean(text) : Exit Sub

        If (TypeOf item Is ColourDataItem) Then
            If text = "" Then text = "#000000"
            CType(item, ColourDataItem).Value = App.Serialization.XmlHelpers.UtilXmlIO.ConvertStringToColour(text)
            Exit Sub
        End If
        If (TypeOf item Is DateTimeNode) Then
            If (text = "") Then text = DateTime.Now.ToString()
        Else
            Throw New Exception("Unsupported Set Type")
        End If
        ' CDate parses with the current culture, the same culture DateTime.Now.ToString() uses for
        ' the empty-text default.
        CType(item, DateTimeNode).Value = CDate(text)

    End Sub

End Class
End Namespace
