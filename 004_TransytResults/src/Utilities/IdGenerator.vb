' Builds, checks and assigns identifier strings for child nodes. Uniqueness is judged only against
' the IDs of the parent's direct children that share the node's schema name, which GetExistingIds
' collects through DataModelUtilities.UtilDataModelExploring. PromptForNewId asks the user for an
' ID and asks again until it is short enough and unused. AssignUniqueId keeps a node's current ID
' unless it is blank, "0", or held by a sibling; otherwise it increments the highest existing ID.
' MakeUniqueId is the final guard that appends "-n" until no sibling matches. FindTimesegment is
' separate and walks up the parent chain.
Imports Core
Imports SchemaModel
Imports Framework.DataModel.Types

Namespace Utilities
    ''' <summary>
    ''' Common methods for sensing and altering data in the data model, specifically to do with generating unique ID's
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class IdGenerator

        Protected Friend Sub New()

        End Sub
        ''' <summary>
        ''' Requires the schema to have a child element named "ID". The result is sanitised before
        ''' any check. A blank entry, including a cancelled InputBox, returns Nothing, and every
        ''' invalid entry recurses into a fresh prompt.
        ''' </summary>
        Public Function PromptForNewId(ByVal parent As IModelObject, ByVal schema As SchemaElement) As String
            ' Get ID Sub-element
            Dim idSchema As SchemaElement = schema.Children("ID")
            ' Prompt user for new Node ID.
            Dim newID As String = SanitiseId(InputBox(String.Format(Localisation.Translator.Translate("Enter new {0} ID"), schema.DisplayName), My.Application.Info.Title))

            ' Check that the string id given by the user is less than the maximum string length (if this is specified in the schema.)
            If idSchema.StringMaxLengthPresent Then
                ' The length limit is checked against the sanitised text, so characters stripped
                ' by SanitiseId do not count toward it.
                Dim maxLen As Integer = idSchema.StringMaxLength
                If Len(newID) > maxLen Then
                    MsgBox(String.Format(Localisation.Translator.Translate("{0} ID too long; please try again. Max Length: {1}"), schema.DisplayName, maxLen), MsgBoxStyle.Critical, My.Application.Info.Title)
                    Return PromptForNewId(parent, schema)
                End If
            End If


            ' Check that ID doesn't already exist.
            If Trim(newID) = "" Then
                Return Nothing
            End If

            Dim dict As IDictionary(Of IModelObject, String) = Me.GetExistingIds(parent, schema)

            ' This duplicate test is exact and case-sensitive, unlike MakeUniqueId, which compares
            ' lower-cased values. For example, "a1" is accepted here even when a sibling already
            ' has "A1".
            If dict.Values.Contains(newID) Then
                MsgBox(String.Format(Localisation.Translator.Translate("{0} already exists."), schema.DisplayName), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                Return PromptForNewId(parent, schema)
            Else
                Return newID
            End If
        End Function

        ''' <summary>
        ''' Does nothing when the parent is Nothing or the node does not implement
        ''' IUniquelyIdentified. The new value is written directly into the node's MetaUniqueID.
        ''' </summary>
        Public Sub AssignUniqueId(ByVal parent As IModelObject, ByVal node As IModelObject)
            If parent Is Nothing Then
                Exit Sub
            End If
            If TypeOf (node) Is IUniquelyIdentified Then
                Dim metaUniqueID As MetaUniqueID = CType(node, IUniquelyIdentified).UniqueID

                ' "0" and "" count as unassigned, so they always fall through to generating a
                ' fresh ID.
                If metaUniqueID.Value <> "0" And metaUniqueID.Value <> "" Then
                    Dim flag As Boolean = False
                    Dim dict As IDictionary(Of IModelObject, String) = GetExistingIds(parent, node.Schema)
                    For Each current As KeyValuePair(Of IModelObject, String) In dict
                        ' The node itself is skipped, so a node already listed among the parent's
                        ' children does not clash with its own ID.
                        If Not current.Key.Equals(node) And current.Value = metaUniqueID.Value Then
                            flag = True
                        End If
                    Next

                    If Not flag Then
                        Exit Sub
                    End If
                End If

                Dim highestId As String = ""
                Dim newId As String = ""
                ' The base GetIdScheme always returns Numeric, so the alphabetic branch runs only
                ' for a subclass that overrides it.
                If Me.GetIdScheme(node) = IdScheme.Alphabetic Then
                    highestId = FindHighestAlphabeticId(parent, node.Schema)
                    newId = IncrementAlphabeticId(highestId)
                Else
                    highestId = FindHighestNumericId(parent, node.Schema, "")
                    newId = IncrementNumericId(highestId)
                End If

                If newId = "" Then
                    highestId = FindHighestNumericId(parent, node.Schema, "")
                    newId = IncrementNumericId(highestId)
                End If
                ' Index 0 tries newId unchanged first. Suffixes are added only if a sibling
                ' already holds it, which can happen because the comparer's ordering decides what
                ' counted as "highest".
                newId = MakeUniqueId(parent, node.Schema, newId, 0)
                metaUniqueID.Value = newId
            End If
        End Sub

        Public Overridable Function GetIdScheme(ByVal node As IModelObject) As IdScheme
            Return IdScheme.Numeric
        End Function

        ''' <summary>
        ''' Only the longest all-upper-case IDs are candidates, and the last one after sorting is
        ''' returned. For example, IDs A, Z and AB give the candidate list [AB], so the next ID is
        ''' AC. With no candidates the result is "", which IncrementAlphabeticId turns into "A".
        ''' </summary>
        Private Function FindHighestAlphabeticId(ByVal parent As IModelObject, ByVal schema As SchemaElement) As String
            Dim dictionary As IDictionary(Of IModelObject, String) = GetExistingIds(parent, schema)
            Dim list As List(Of String) = New List(Of String)
            Dim num As Integer = 0
            For Each id As String In dictionary.Values
                If id.Length > num And IsAllUpperCase(id) Then
                    num = id.Length
                End If
            Next

            For Each id As String In dictionary.Values
                If id.Length = num And IsAllUpperCase(id) Then
                    list.Add(id)
                End If
            Next

            list.Sort(App.Common.AppState.Comparer)
            Dim result As String
            If list.Count < 1 Then
                result = ""
            Else
                result = list(list.Count - 1)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Returns True for an empty string, and False as soon as any character, such as a digit,
        ''' is not upper case.
        ''' </summary>
        Private Function IsAllUpperCase(ByVal text As String) As Boolean
            Dim array As Char() = text.ToCharArray()
            For i As Integer = 0 To array.Length - 1
                If Not Char.IsUpper(array(i)) Then
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' With an empty prefix, only IDs that IsNumeric accepts are kept. Duplicates are dropped,
        ''' and the last value in comparer order wins. If none qualify, the result is prefix &amp;
        ''' "0", so the first generated ID becomes "1".
        ''' </summary>
        Private Function FindHighestNumericId(ByVal parent As IModelObject, ByVal schema As SchemaElement, ByVal prefix As String) As String
            Dim dictionary As IDictionary(Of IModelObject, String) = GetExistingIds(parent, schema)
            Dim list As List(Of String) = New List(Of String)
            For Each current As String In dictionary.Values
                If current.StartsWith(prefix) AndAlso (prefix <> "" Or IsNumeric(current)) AndAlso (Not list.Contains(current)) Then
                    list.Add(current)
                End If
            Next

            list.Sort(App.Common.AppState.Comparer)
            Dim result As String
            If list.Count < 1 Then
                result = prefix & "0"
            Else
                result = list(list.Count - 1)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Works like a base-26 increment with carry. For example, "C" becomes "D", "AZ" becomes
        ''' IncrementAlphabeticId("A") &amp; "A", which is "BA", and "ZZ" becomes "AAA".
        ''' </summary>
        Private Function IncrementAlphabeticId(ByVal id As String) As String
            If id.Length > 1 Then
                If id.Substring(id.Length - 1, 1) = "Z" Then
                    Return IncrementAlphabeticId(id.Substring(0, id.Length - 1)) & "A"
                End If
                Return id.Substring(0, id.Length - 1) & Chr(Asc(id.Substring(id.Length - 1, 1)) + 1)
            Else
                If id = "" Then
                    Return "A"
                End If
                If id = "Z" Then
                    Return "AA"
                End If
                Return Chr(Asc(id) + 1)
            End If
        End Function

        ''' <summary>
        ''' Increments only the trailing run of digits and keeps the prefix. For example, "Link9"
        ''' becomes "Link10" and "12" becomes "13". An ID with no trailing digit, such as "ABC",
        ''' gets " 1" and becomes "ABC 1". The final Trim turns an empty input into "1".
        ''' </summary>
        Private Function IncrementNumericId(ByVal id As String) As String
            Dim reversedId As String = StrReverse(id)
            Dim numberSuffix As String = ""
            Dim flag As Boolean = True
            Dim i As Integer = 1
            While flag And i <= Len(reversedId)
                Dim character As String = Mid(reversedId, i, 1)
                flag = IsNumeric(character)
                If flag Then
                    numberSuffix = character & numberSuffix
                End If
                i += 1
            End While

            Dim prefix As String = Left(id, Len(id) - Len(numberSuffix))
            If Len(numberSuffix) = 0 Then
                numberSuffix = " 1"
            Else
                ' The Double result is implicitly converted back to a String when it is assigned,
                ' so "09" becomes "10" and loses any leading zero.
                numberSuffix = CDbl(numberSuffix) + 1.0
            End If

            Return (prefix & numberSuffix).Trim()
        End Function

        ''' <summary>
        ''' Strips quotes, path and wildcard characters, pipes, ampersands and commas, plus square
        ''' brackets when asked, then trims. For example, "A/B, C" becomes "AB C".
        ''' </summary>
        Public Function SanitiseId(ByVal id As String, Optional ByVal removeBrackets As Boolean = False) As String
            id = id.Replace("""", "")
            id = id.Replace("'", "")
            id = id.Replace("`", "")
            id = id.Replace("/", "")
            id = id.Replace("\", "")
            id = id.Replace(":", "")
            id = id.Replace("*", "")
            id = id.Replace("?", "")
            id = id.Replace("<", "")
            id = id.Replace(">", "")
            id = id.Replace("|", "")
            id = id.Replace("&", "")
            id = id.Replace(",", "")
            If removeBrackets Then
                id = id.Replace("[", "")
                id = id.Replace("]", "")
            End If
            id = Trim(id)
            Return id
        End Function

        Public Function GenerateUniqueId(ByVal parent As IModelObject, ByVal schema As SchemaElement, ByVal id As String) As String
            Return MakeUniqueId(parent, schema, id, 0)
        End Function

        ''' <summary>
        ''' Recurses with a growing index until no sibling matches, ignoring case. At index above 0
        ''' the base is cut to three characters. For example, "Junction" taken becomes "Jun-1", then
        ''' "Jun-2". An ID that is blank after sanitising becomes "1".
        ''' </summary>
        Private Function MakeUniqueId(ByVal parent As IModelObject, ByVal schema As SchemaElement, ByVal id As String, ByVal index As Integer) As String
            id = Me.SanitiseId(id)
            If id = "" Or id = " " Then
                id = "1"
            End If

            Dim autoGeneratedName As String = id
            If index > 0 Then
                If autoGeneratedName.Length > 3 Then
                    autoGeneratedName = Left(autoGeneratedName, 3)
                End If

                autoGeneratedName = autoGeneratedName & "-" & CStr(index)
            End If

            If Me.GetExistingIds(parent, schema).Where(Function(kvp) kvp.Value.ToLower = autoGeneratedName.ToLower).Count() = 0 Then
                Return autoGeneratedName
            End If

            Return MakeUniqueId(parent, schema, id, index + 1)
        End Function

        ''' <summary>
        ''' Each key is a node, so duplicate ID strings held by different siblings are all kept as
        ''' separate values. A child that lacks IUniquelyIdentified makes the whole lookup throw.
        ''' </summary>
        Private Function GetExistingIds(ByVal parent As IModelObject, ByVal schema As SchemaElement) As IDictionary(Of IModelObject, String)
            ' Dictionary of nodes and their corresponding unique ID's
            Dim dictionary As IDictionary(Of IModelObject, String) = New Dictionary(Of IModelObject, String)
            For Each current As IModelObject In DataModelUtilities.UtilDataModelExploring.GetChildObjectsByName(parent, schema.Name)
                ' Get unique ID
                Dim identified As IUniquelyIdentified = TryCast(current, IUniquelyIdentified)
                If identified IsNot Nothing Then
                    dictionary.Add(current, identified.UniqueID.Value)
                Else
                    Throw New Exception("MISSING ID ELEMENT!")
                End If
            Next
            Return dictionary
        End Function

        ''' <summary>
        ''' Find the timesegment containing the node.  This will return nothing if:
        ''' a - this is a global record
        ''' b - this is part of an item not attached to a timesegment
        ''' </summary>
        ''' <param name="node"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FindTimesegment(ByVal node As IModelObject) As DataTypes.ReportedIntField
            ' Walks up through Parent until a node implementing ITimeSegmentItem is found. It
            ' returns Nothing for a Nothing node or when the root is reached without finding one.
            If TypeOf node Is ITimeSegmentItem Then
                Return CType(node, ITimeSegmentItem).AttTimesegment
            Else
                If (Not node Is Nothing) AndAlso (Not node.Parent Is Nothing) Then
                    Return FindTimesegment(node.Parent)
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' GetIdScheme returns a value of this enum to choose between the letter sequence A, B, …,
        ''' Z, AA and the trailing-number increment.
        ''' </summary>
        Public Enum IdScheme
            Alphabetic = 0
            Numeric = 1
        End Enum

    End Class

End Namespace
