' Turns each element declaration of an XML schema into one node of a tree that records how the
' matching data item is shown, edited, checked and totalled. The constructor does all the work: it
' reads the node's attributes, resolves any "b:" user type to its complexType or simpleType,
' registers itself in its parent's Children dictionary, and copies many flags down from the
' parent. Because flags are inherited, a parent must be fully constructed before any of its
' children. After construction the element is read-only except for ChildUniqueId and HideID, which
' a later-built child can set. The shared helpers check occurrence limits against live data
' objects, and the indexer picks a unit converter from a data file.
Imports System.Xml
Imports Localisation
Imports Core
Imports Utilities
Imports DefaultBehaviour
Imports App.Common
Imports App.Serialization
Imports App.FileLoading
Imports DataEditorFields
Imports Totalling

Namespace SchemaModel
''' <summary>
''' One schema element with its parent link, its children keyed by name, and the settings read from
''' the schema attributes. Most flags are inherited, so a child can only turn a flag on (or, for
''' AffectsResults, off) relative to its parent.
''' </summary>
Public Class SchemaElement

    Public ReadOnly Property Parent As SchemaElement
        Get
            Return Me._parent
        End Get
    End Property

    ''' <summary>
    ''' Keyed by each child's Name. The dictionary is filled by the children's own constructors
    ''' through AddChild, not by this element.
    ''' </summary>
    Public ReadOnly Property Children As IDictionary(Of String, SchemaElement)
        Get
            Return Me._children
        End Get
    End Property

    ''' <summary>
    ''' Slash-separated path from the root, starting with "*"; the constructor compares it against
    ''' fixed paths to mark analysis-set and demand-set elements.
    ''' </summary>
    Public ReadOnly Property Lookup As String
        Get
            Return Me.value_LookUp
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing for the root element; set once in the constructor when a parent is passed.
    ''' </summary>
    Private ReadOnly _parent As SchemaElement = Nothing
    Private ReadOnly _children As New Dictionary(Of String, SchemaElement)

    Private ReadOnly value_DisplayName As String = ""
    Private ReadOnly value_LookUp As String

    Private ReadOnly value_VisibleInDataOutline As Boolean = False
    Private ReadOnly value_VisibleInDataEditor As Boolean = False

    ''' <summary>
    ''' Not ReadOnly because InitChildFlags assigns it, and ReadOnly fields can only be assigned
    ''' inside a constructor.
    ''' </summary>
    Private value_HasData As Boolean = False
    Private value_Haschildren As Boolean = False

    Private ReadOnly schema As SchemaLoader
    Private ReadOnly value_SchemaNode As System.Xml.XmlNode = Nothing
    Private ReadOnly value_ComplexSchemaNode As System.Xml.XmlNode = Nothing
    Private ReadOnly value_SimpleSchemaNode As System.Xml.XmlNode = Nothing

    Private ReadOnly value_Name As String = ""
    Private ReadOnly value_ElementType As String = ""
    ''' <summary>
    ''' -1 means the attribute was absent; MinMaxPresent and the occurrence checks rely on this
    ''' value.
    ''' </summary>
    Private ReadOnly value_MinOccurs As Integer = -1
    ''' <summary>
    ''' After construction this is never below MinOccurs, because the constructor takes the larger
    ''' of the two.
    ''' </summary>
    Private ReadOnly value_DefaultMinOccurs As Integer = -1
    Private ReadOnly value_MaxOccurs As Integer = -1

    Private ReadOnly value_UniqueId As Boolean = False
    ''' <summary>
    ''' Not ReadOnly: SetChildUniqueId replaces it with the value from the child that holds the
    ''' unique id.
    ''' </summary>
    Private value_hide_ID As Boolean = False
    Private ReadOnly value_compositeid As Boolean = False
    ''' <summary>
    ''' Set after this element is built, when a child that carries b:uniqueid runs its constructor.
    ''' </summary>
    Private value_ChildUniqueId As SchemaElement

    Private ReadOnly value_Tooltip As String = ""
    Private ReadOnly value_Units As String = ""

    Private ReadOnly value_EnumerationList As Enumeration = Nothing

    Private ReadOnly value_InResultsSet As Boolean = False
    Private ReadOnly value_InAnalysisSet As Boolean = False
    Private ReadOnly value_InAnalysisSetLockedOn As Boolean = False
    Private ReadOnly value_InAnalysisSetGroup As String = "" '[AnalysisSetGroupName]
    Private ReadOnly value_OnAnalysisSetElement As Boolean = False

    Private ReadOnly value_InDemandSet As Boolean = False
    Private ReadOnly value_InDemandSetLockedOn As Boolean = False
    Private ReadOnly value_InDemandSetGroup As String = "" 'DemandSetGroupName
    Private ReadOnly value_OnDemandSetElement As Boolean = False

    Private ReadOnly value_InTimesegment As Boolean = False

    Private ReadOnly value_Readonly As Boolean = False
    Private ReadOnly value_Result As Boolean = False
    Private ReadOnly value_IntermediateResult As Boolean = False
    Private ReadOnly value_Advanced As Boolean = False
    Private ReadOnly value_CustomDefault As Boolean = False
    Private ReadOnly value_Default As String = ""

    ''' <summary>
    ''' The -1 values for NumberMin and NumberMax are only placeholders; the matching Present flags
    ''' tell whether a limit was actually given, since -1 can also be a real limit.
    ''' </summary>
    Private ReadOnly value_NumberMin As Double = -1
    Private ReadOnly value_NumberMinPresent As Boolean = False
    Private ReadOnly value_NumberMax As Double = -1
    Private ReadOnly value_NumberMaxPresent As Boolean = False
    Private ReadOnly value_StringMinLength As Integer = -1
    Private ReadOnly value_StringMinLengthPresent As Boolean = False
    Private ReadOnly value_StringMaxLength As Integer = -1
    Private ReadOnly value_StringMaxLengthPresent As Boolean = False
    Private ReadOnly value_StringMultiline As Boolean = False
    Private ReadOnly value_numberFormat As String = ""
    Private ReadOnly value_numberFormatPresent As Boolean = False

    ''' <summary>
    ''' NotApplicable unless the schema names an aggregate type; the WeightedBy strings below stay
    ''' Nothing unless the type is "Weighted Average".
    ''' </summary>
    Private ReadOnly value_TotallingSpaceAggregateType As Totaliser.AggregateType
    Private ReadOnly value_TotallingTimeAggregateType As Totaliser.AggregateType
    Private ReadOnly value_TotallingSpaceWeightedBy As String
    Private ReadOnly value_TotallingTimeWeightedBy As String

    Private ReadOnly value_AffectsResults As Boolean

    ''' <summary>
    ''' Builds the element from its schema node. The statements run in a fixed order because later
    ''' steps read earlier results: Name must be set before AddChild uses it as the dictionary key,
    ''' ComplexSchemaNode before InitChildFlags, and LookUp before the analysis-set and demand-set
    ''' path checks. Any schema rule that is broken ends in an Exception, which stops the load.
    ''' </summary>
    Public Sub New(ByVal schemaIn As SchemaLoader, ByVal parentSchemaIn As SchemaElement, xschemaNodeIn As System.Xml.XmlNode)
        Me.schema = schemaIn
        Me.value_SchemaNode = xschemaNodeIn

        ' Without a type attribute, ElementType stays "", the internal type stays Text and the
        ' unit kind stays Blank.
        If (Me.value_SchemaNode.Attributes("type") IsNot Nothing) Then
            Me.value_ElementType = Me.value_SchemaNode.Attributes("type").Value
            Me.value_InternalType = GetReportKind(Me.value_ElementType)
            Me.value_UnitKind = SchemaElement.GetUnitKind(Me.value_ElementType)
        End If

        If (Me.value_SchemaNode.Attributes("name") IsNot Nothing) Then
            Me.value_Name = Me.value_SchemaNode.Attributes("name").Value
        End If

        If (Me.value_SchemaNode.Attributes("minOccurs") IsNot Nothing) Then
            Me.value_MinOccurs = XmlHelpers.UtilXmlIO.ParseInteger(Me.value_SchemaNode.Attributes("minOccurs").Value)
        End If

        ' Only the prefixed attribute name "b:defaultMinOccurs" is matched, as with all the other
        ' "b:" attributes below.
        If (Me.value_SchemaNode.Attributes("b:defaultMinOccurs") IsNot Nothing) Then
            Me.value_DefaultMinOccurs = XmlHelpers.UtilXmlIO.ParseInteger(Me.value_SchemaNode.Attributes("b:defaultMinOccurs").Value)
        End If

        ' Example: minOccurs 1 with no b:defaultMinOccurs gives Max(-1, 1) = 1; minOccurs 0 with
        ' b:defaultMinOccurs 2 gives 2; if neither attribute is present the result stays -1.
        Me.value_DefaultMinOccurs = Math.Max(Me.value_DefaultMinOccurs, Me.value_MinOccurs)

        If (Me.value_SchemaNode.Attributes("maxOccurs") IsNot Nothing) Then
            Me.value_MaxOccurs = XmlHelpers.UtilXmlIO.ParseInteger(Me.value_SchemaNode.Attributes("maxOccurs").Value)
        End If

        If parentSchemaIn IsNot Nothing Then
            Me._parent = parentSchemaIn
            ' Registers under Name, so two siblings with the same name make Dictionary.Add throw
            ' an ArgumentException. The parent sees this child before the rest of the constructor
            ' has finished.
            Me._parent.AddChild(Me)
        End If

        ' Outline visibility is the parent's value ANDed with this node's own test, so once an
        ' ancestor is hidden every element below it is hidden too. Example: parent visible and
        ' IsOutlineElement False gives False; parent hidden gives False whatever this node says.
        Me.value_VisibleInDataOutline = True
        If Me._parent IsNot Nothing Then
            Me.value_VisibleInDataOutline = Me._parent.VisibleInDataOutline
        End If
        Me.value_VisibleInDataOutline = Me.value_VisibleInDataOutline And IsOutlineElement(Me.value_SchemaNode)

        ' Same inheritance as the outline flag, but tested with IsVisibleElement, so plain data
        ' items can be visible in the editor while not appearing in the outline.
        Me.value_VisibleInDataEditor = True
        If Me._parent IsNot Nothing Then
            Me.value_VisibleInDataEditor = Me._parent.VisibleInDataEditor
        End If
        Me.value_VisibleInDataEditor = Me.value_VisibleInDataEditor And IsVisibleElement(Me.value_SchemaNode)

        Me.value_ComplexSchemaNode = FindComplexTypeNode(Me.ElementType)
        Me.value_SimpleSchemaNode = FindSimpleTypeRestriction(Me.ElementType)

        ' Every "b:" type, enumerations included, must resolve to a named complexType or a
        ' simpleType restriction in the loaded schema document; otherwise loading stops here.
        If Me.ElementType.StartsWith("b:") And Me.value_ComplexSchemaNode Is Nothing And Me.value_SimpleSchemaNode Is Nothing Then
            Throw New Exception(String.Format("Error With Schema, User type missing in schema: {0}", Me.ElementType))
        End If
        ' Must come after ComplexSchemaNode is set, because it scans that node's sequence for
        ' children.
        Me.InitChildFlags()
        Me.value_DisplayName = ReadDisplayName(Me.value_SchemaNode)

        ' The Enumeration receives this element before LookUp and the flags further down are
        ' assigned, so those members still hold their defaults at that moment.
        If Me.GetInternalType = ReportKind.Combo Then
            Me.value_EnumerationList = New Enumeration(Me)
        End If

        'LookUp
        If parentSchemaIn Is Nothing Then
            Me.value_LookUp = "*"
        Else
            Me.value_LookUp = parentSchemaIn.Lookup & "/" & Me.value_Name
        End If

        If (Me.value_SchemaNode.Attributes("b:uniqueid") IsNot Nothing) Then
            Me.value_UniqueId = XmlHelpers.UtilXmlIO.ParseBoolean(Me.value_SchemaNode.Attributes("b:uniqueid").Value)
        End If

        If (Me.value_SchemaNode.Attributes("b:hide_ID") IsNot Nothing) Then
            Me.value_hide_ID = XmlHelpers.UtilXmlIO.ParseBoolean(Me.value_SchemaNode.Attributes("b:hide_ID").Value)
        End If

        If (Me.value_SchemaNode.Attributes("b:compositeid") IsNot Nothing) Then
            Me.value_compositeid = XmlHelpers.UtilXmlIO.ParseBoolean(Me.value_SchemaNode.Attributes("b:compositeid").Value)
        End If

        'Set ChildUniqueId
        If Me.value_UniqueId Then
            If Me.Parent.ChildUniqueId IsNot Nothing Then
                ' A second uniqueid child under the same parent finds ChildUniqueId already set
                ' and stops the load.
                Throw New Exception("Only One UniqueID Column is allowed per element!")
            End If
            Me.Parent.SetChildUniqueId(Me)
        End If
        ' Naming an element "ID" makes b:uniqueid="true" compulsory.
        If Me.Name = "ID" And Me.value_UniqueId = False Then
            Throw New Exception("All ID items should have the attribute ""b:uniqueid"" set to true!")
        End If

        'AnalysisSet
        If Me.SchemaNode.Attributes("b:MAS") IsNot Nothing Then
            Me.value_InAnalysisSet = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InAnalysisSet Then
            Me.value_InAnalysisSet = True
        End If

        'AnalysisSetLockedOn
        If Me.SchemaNode.Attributes("b:MASLockedOn") IsNot Nothing Then
            Me.value_InAnalysisSetLockedOn = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InAnalysisSetLockedOn Then
            Me.value_InAnalysisSetLockedOn = True
        End If

        'AnalysisSetGroupName
        If Me.SchemaNode.Attributes("b:MASGroup") IsNot Nothing Then
            Me.value_InAnalysisSetGroup = Me.SchemaNode.Attributes("b:MASGroup").InnerText.Trim()
        End If
        ' When the parent is in an analysis set, the parent's group replaces this node's own
        ' b:MASGroup. Example: parent group "A" and child attribute "B" leaves the child in "A".
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InAnalysisSet Then
            Me.value_InAnalysisSetGroup = Me.Parent.InAnalysisSetGroup
        End If

        'OnAnalysisSetElement
        If Me.value_LookUp = "*/AnalysisSets/AnalysisSet" Then
            Me.value_OnAnalysisSetElement = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.OnAnalysisSetElement Then
            Me.value_OnAnalysisSetElement = True
        End If

        'DemandSet
        If Me.SchemaNode.Attributes("b:DS") IsNot Nothing Then
            Me.value_InDemandSet = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InDemandSet Then
            Me.value_InDemandSet = True
        End If

        'DemandSetLockedOn
        If Me.SchemaNode.Attributes("b:DSLockedOn") IsNot Nothing Then
            Me.value_InDemandSetLockedOn = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InDemandSetLockedOn Then
            Me.value_InDemandSetLockedOn = True
        End If

        'DemandSetGroupName
        If Me.SchemaNode.Attributes("b:DSGroup") IsNot Nothing Then
            Me.value_InDemandSetGroup = Me.SchemaNode.Attributes("b:DSGroup").InnerText.Trim()
        End If
        ' As with analysis sets, a parent that is in a demand set overrides this node's own
        ' b:DSGroup.
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InDemandSet Then
            Me.value_InDemandSetGroup = Me.Parent.InDemandSetGroup
        End If

        'OnDemandSetElement
        If Me.value_LookUp = "*/DemandSets/DemandSet" Then
            Me.value_OnDemandSetElement = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.OnDemandSetElement Then
            Me.value_OnDemandSetElement = True
        End If

        'Results
        If Me.SchemaNode.Attributes("b:RS") IsNot Nothing Then
            Me.value_InResultsSet = True
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InResultsSet Then
            Me.value_InResultsSet = True
        End If
        ' Defaults to True. It becomes False only when the attribute is present and reads false,
        ' or when the parent is False. Example: a parent with b:affectsResults="false" forces
        ' every descendant to False, even if a descendant says true.
        If Me.SchemaNode.Attributes("b:affectsResults") IsNot Nothing AndAlso Not (XmlHelpers.UtilXmlIO.ReadBoolean(Me.SchemaNode.Attributes("b:affectsResults"))) Then
            Me.value_AffectsResults = False
        Else
            Me.value_AffectsResults = True
        End If
        If Me.Parent IsNot Nothing AndAlso Not (Me.Parent.AffectsResults) Then
            Me.value_AffectsResults = False
        End If


        'Timesegment
        If Me.ComplexSchemaNode IsNot Nothing Then
            ' An element is time-segmented when its complex type declares an xs:attribute named
            ' TimeSegment; the flag is then inherited by all descendants.
            If Me.ComplexSchemaNode.SelectSingleNode("xs:attribute[@name='TimeSegment']", Me.schema.DocNameSpaceManager) IsNot Nothing Then
                Me.value_InTimesegment = True
            End If
        End If
        If Me.Parent IsNot Nothing AndAlso Me.Parent.InTimesegment Then
            Me.value_InTimesegment = True
        End If

        'Readonly
        If Me.SchemaNode.Attributes("b:readonly") IsNot Nothing Then
            Me.value_Readonly = XmlHelpers.UtilXmlIO.ReadBoolean(Me.SchemaNode.Attributes("b:readonly"))
        Else
            Me.value_Readonly = False
        End If

        'IntermediateResults
        If Me.SchemaNode.Attributes("b:intermediateResult") IsNot Nothing Then
            Me.value_IntermediateResult = XmlHelpers.UtilXmlIO.ReadBoolean(Me.SchemaNode.Attributes("b:intermediateResult"))
        Else
            Me.value_IntermediateResult = False
        End If

        'Results
        If Me.SchemaNode.Attributes("b:result") IsNot Nothing Then
            Me.value_Result = XmlHelpers.UtilXmlIO.ReadBoolean(Me.SchemaNode.Attributes("b:result"))
        Else
            Me.value_Result = False

            If parentSchemaIn IsNot Nothing Then
                Me.value_Result = parentSchemaIn.Result
            End If
        End If

        'Advanced
        If Me.SchemaNode.Attributes("b:advanced") IsNot Nothing Then
            Me.value_Advanced = True
        End If
        If parentSchemaIn IsNot Nothing AndAlso parentSchemaIn.Advanced Then
            Me.value_Advanced = True
        End If

        'Tooltip
        If Me.SchemaNode.Attributes("b:tooltip") Is Nothing Then
            Me.value_Tooltip = ""
        Else
            Me.value_Tooltip = Me.SchemaNode.Attributes("b:tooltip").Value
        End If

        'Units
        If Me.SchemaNode.Attributes("b:units") Is Nothing Then
            Me.value_Units = ""
        Else
            Me.value_Units = Me.SchemaNode.Attributes("b:units").Value
        End If

        'HasCustomDefault
        If Me.SchemaNode.Attributes("b:hascustomdefault") Is Nothing Then
            Me.value_CustomDefault = False
        Else
            Me.value_CustomDefault = XmlHelpers.UtilXmlIO.ReadBoolean(Me.SchemaNode.Attributes("b:hascustomdefault"))
        End If

        'Default
        If Me.SchemaNode.Attributes("b:default") Is Nothing Then
            Me.value_Default = ""
        Else
            Me.value_Default = Me.SchemaNode.Attributes("b:default").InnerText
        End If

        'Number Minimum Limit
        If Me.SchemaNode.Attributes("b:min") Is Nothing Then
            Me.value_NumberMinPresent = False : Me.value_NumberMin = -1
        Else
            Me.value_NumberMinPresent = True : Me.value_NumberMin = XmlHelpers.UtilXmlIO.ReadDouble(Me.SchemaNode.Attributes("b:min"))
        End If

        'Number Maximum Limit
        If Me.SchemaNode.Attributes("b:max") Is Nothing Then
            Me.value_NumberMaxPresent = False : Me.value_NumberMax = -1
        Else
            Me.value_NumberMaxPresent = True : Me.value_NumberMax = XmlHelpers.UtilXmlIO.ReadDouble(Me.SchemaNode.Attributes("b:max"))
        End If

        'Number Format
        If Me.SchemaNode.Attributes("b:format") Is Nothing Then
            Me.value_numberFormatPresent = False : Me.value_numberFormat = ""
        Else
            Me.value_numberFormatPresent = True : Me.value_numberFormat = Me.SchemaNode.Attributes("b:format").Value
        End If

        'String Minimum Length
        If (Me.SchemaNode.Attributes("b:minlength") IsNot Nothing) Then
            Me.value_StringMinLengthPresent = True : Me.value_StringMinLength = XmlHelpers.UtilXmlIO.ReadInteger(Me.SchemaNode.Attributes("b:minlength"))
        Else
            Me.value_StringMinLengthPresent = False : Me.value_StringMinLength = 0
        End If

        'String Maximum Length
        If (Me.SchemaNode.Attributes("b:maxlength") IsNot Nothing) Then
            Me.value_StringMaxLengthPresent = True : Me.value_StringMaxLength = XmlHelpers.UtilXmlIO.ReadInteger(Me.SchemaNode.Attributes("b:maxlength"))
        Else
            Me.value_StringMaxLengthPresent = False : Me.value_StringMaxLength = 9999
        End If

        'String Multiline
        If (Me.SchemaNode.Attributes("b:multiline") IsNot Nothing) Then
            Me.value_StringMultiline = XmlHelpers.UtilXmlIO.ParseBoolean(Me.SchemaNode.Attributes("b:multiline").Value)
        Else
            Me.value_StringMultiline = False
        End If

        ' Maps the schema words to Totaliser values: "Highest" becomes Maximum, "Lowest" Minimum,
        ' "TrueIfAnyTrue" AnyTrue and "FalseIfAnyFalse" AllTrue. The match is exact and
        ' case-sensitive, so any other spelling throws.
        If Me.SchemaNode.Attributes("b:spaceAggregateType") Is Nothing Then
            Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.NotApplicable

        Else
            Select Case Me.SchemaNode.Attributes("b:spaceAggregateType").InnerText

                Case "Average"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.Average

                Case "Highest"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.Maximum

                Case "Lowest"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.Minimum

                Case "TrueIfAnyTrue"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.AnyTrue

                Case "FalseIfAnyFalse"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.AllTrue

                Case "Special"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.Special

                Case "None"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.NotApplicable

                Case "Weighted Average"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.WeightedAverage
                    ' A weighted average needs b:SpaceWeightedBy to name the item used for the
                    ' weights; the text is stored as given.
                    If Me.SchemaNode.Attributes("b:SpaceWeightedBy") Is Nothing Then
                        Throw New Exception("Missing Total Weighting Item")
                    End If
                    Me.value_TotallingSpaceWeightedBy = (Me.SchemaNode.Attributes("b:SpaceWeightedBy").InnerText)

                Case "Sum"
                    Me.value_TotallingSpaceAggregateType = Totaliser.AggregateType.Sum

                Case Else
                    Throw New Exception("Unknown aggregate type in schema")

            End Select

        End If

        ' Same mapping as for space totalling, but it reads b:timeAggregateType and
        ' b:TimeWeightedBy.
        If Me.SchemaNode.Attributes("b:timeAggregateType") Is Nothing Then
            Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.NotApplicable

        Else

            Select Case Me.SchemaNode.Attributes("b:timeAggregateType").InnerText

                Case "Average"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.Average

                Case "Highest"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.Maximum

                Case "Lowest"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.Minimum

                Case "TrueIfAnyTrue"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.AnyTrue

                Case "FalseIfAnyFalse"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.AllTrue

                Case "Special"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.Special

                Case "None"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.NotApplicable

                Case "Weighted Average"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.WeightedAverage
                    If Me.SchemaNode.Attributes("b:TimeWeightedBy") Is Nothing Then
                        Throw New Exception("Missing Total Weighting Item")
                    End If
                    Me.value_TotallingTimeWeightedBy = (Me.SchemaNode.Attributes("b:TimeWeightedBy").InnerText)

                Case "Sum"
                    Me.value_TotallingTimeAggregateType = Totaliser.AggregateType.Sum

                Case Else
                    Throw New Exception("Unknown aggregate type in schema")

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only called from a child's constructor. It keys the child by Name, so the child must have
    ''' read its name attribute first.
    ''' </summary>
    Protected Sub AddChild(ByVal xschemaIn As SchemaElement)
        Me._children.Add(xschemaIn.Name, xschemaIn)
    End Sub

    ''' <summary>
    ''' Besides recording the child, this copies the child's HideID onto this element, replacing
    ''' whatever b:hide_ID the parent read itself.
    ''' </summary>
    Protected Sub SetChildUniqueId(ByVal xschemaIn As SchemaElement)
        Me.value_ChildUniqueId = xschemaIn
        Me.value_hide_ID = xschemaIn.HideID
    End Sub

    ''' <summary>
    ''' Gets the raw label before translation. It requires a name attribute and rejects the old
    ''' b:display_name spelling, and it uses b:displayname when present, otherwise a capitalised
    ''' copy of the name. DisplayName later formats and translates this value.
    ''' </summary>
    Private Function ReadDisplayName(ByVal xschemaNodeIn As System.Xml.XmlNode) As String

        If xschemaNodeIn.Attributes("b:display_name") IsNot Nothing Then
            Throw New Exception("'display_name' should not be used, Use 'displayname' instead!")
        End If

        'get the name of the node
        If (xschemaNodeIn.Attributes("name") Is Nothing) Then
            Throw New Exception(String.Format("Error Missing Name on Schema Element: {0}", xschemaNodeIn.OuterXml))
        End If
        ReadDisplayName = xschemaNodeIn.Attributes("name").Value

        'get the display name of the node.
        'If no display name is specified then capitalise the name.
        If xschemaNodeIn.Attributes("b:displayname") IsNot Nothing Then
            ReadDisplayName = xschemaNodeIn.Attributes("b:displayname").Value
        Else
            ReadDisplayName = Logger.MakeFirstLetterCapital(ReadDisplayName, False, False)
        End If

        'If we've translated into another language, then we should distinguish between the two entries.
        'While both entries exist, then this change in the datafile is ok, but once one entry has been removed 
        'then the datafile needs to adjust to the new name.
        If System.Threading.Thread.CurrentThread.CurrentUICulture IsNot System.Globalization.CultureInfo.InvariantCulture Then
            ReadDisplayName = String.Concat(System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, "_", ReadDisplayName)
        End If


    End Function

    Private Function FindComplexTypeNode(ByVal typeName As String) As System.Xml.XmlNode
        If typeName.StartsWith("b:") Then
            Dim complexNodeName As String = typeName.Remove(0, 2)
            Return schema.Doc.SelectSingleNode(String.Format("//xs:complexType[@name=""{0}""]", complexNodeName), schema.DocNameSpaceManager)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Same lookup as FindComplexTypeNode, but it returns the xs:restriction child of a named
    ''' simpleType rather than the type node.
    ''' </summary>
    Private Function FindSimpleTypeRestriction(ByVal typeName As String) As System.Xml.XmlNode
        If typeName.StartsWith("b:") Then
            Dim simpleNodeName As String = typeName.Remove(0, 2)
            Return schema.Doc.SelectSingleNode(String.Format("//xs:simpleType[@name='{0}']/xs:restriction", simpleNodeName), schema.DocNameSpaceManager)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Scans only the xs:element children inside the complex type's xs:sequence. HasChildren
    ''' becomes True if any of them is an outline element, and HasData if any is a data element.
    ''' Elements with no complex type keep both False.
    ''' </summary>
    Private Sub InitChildFlags()

        Dim xschemaNode As System.Xml.XmlNode = Me.value_ComplexSchemaNode
        Me.value_Haschildren = False
        Me.value_HasData = False
        If (xschemaNode IsNot Nothing) Then

            For Each xChild As System.Xml.XmlNode In xschemaNode.SelectNodes("xs:sequence/xs:element", Me.schema.DocNameSpaceManager)

                If Me.value_Haschildren = False Then
                    If IsOutlineElement(xChild) = True Then
                        Me.value_Haschildren = True
                    End If
                End If

                ' Once True the flag is not tested again, so one data child is enough.
                If Me.value_HasData = False Then
                    Me.value_HasData = IsDataElement(xChild)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' A child holds data when its type is built-in or an enumeration and it is not hidden. The
    ''' type attribute must be present here. b:debug_hide_element only hides
    ''' outside debug mode.
    ''' </summary>
    Private Function IsDataElement(ByVal xschemaNodeIn As System.Xml.XmlNode) As Boolean

        'check basic type
        If xschemaNodeIn.Attributes("type").InnerText.StartsWith("b:") And Not xschemaNodeIn.Attributes("type").InnerText.StartsWith("b:Enumeration") Then
            Return False
        End If

        'check hide_from_user flag
        If xschemaNodeIn.Attributes("b:hide_from_user") IsNot Nothing Then
            Return False
        End If

        'check debug_hide flag
        If AppState.DebugMode = False Then
            If xschemaNodeIn.Attributes("b:debug_hide_element") IsNot Nothing Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' The opposite of IsDataElement: only non-enumeration "b:" types, which are complex sections,
    ''' can appear in the outline, and then only if IsVisibleElement also allows them. The
    ''' debug_hide_section test runs first and is skipped in debug mode.
    ''' </summary>
    Private Function IsOutlineElement(ByVal xschemaNodeIn As System.Xml.XmlNode) As Boolean

        'check debug_hide flag
        If AppState.DebugMode = False Then
            If xschemaNodeIn.Attributes("b:debug_hide_section") IsNot Nothing Then
                Return False
            End If
        End If

        'check basic type
        If xschemaNodeIn.Attributes("type") Is Nothing Then
            Return False
        End If
        If xschemaNodeIn.Attributes("type").InnerText.StartsWith("b:") And Not xschemaNodeIn.Attributes("type").InnerText.StartsWith("b:Enumeration") Then
            Return IsVisibleElement(xschemaNodeIn)
        End If

        Return False

    End Function

    ''' <summary>
    ''' The first test looks at this element's own node, not the argument, so when this element
    ''' comes from an xs:attribute every call returns False. The two flag tests then use the node
    ''' passed in.
    ''' </summary>
    Private Function IsVisibleElement(ByVal xschemaNodeIn As System.Xml.XmlNode) As Boolean

        'Attributes (should be handled by the parent and not this function)
        If Me.value_SchemaNode.Name = "xs:attribute" Then
            Return False
        End If

        'check hide_from_user flag
        If (xschemaNodeIn.Attributes("b:hide_from_user") IsNot Nothing) Then
            Return False
        End If

        'check debug_hide flag
        If (xschemaNodeIn.Attributes("b:debug_hide_element") IsNot Nothing) Then
            If AppState.DebugMode = False Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Counts the children of dataObjIn that have this element's name and compares the count with
    ''' MaxOccurs. Example: MaxOccurs 3 with 2 present gives True, with 3 present gives False. With
    ''' MinOccurs 1 and no maxOccurs, MaxOccurs is -1, so 0 &gt;= -1 and the result is False.
    ''' </summary>
    Public Shared Function CanAddOccurrence(ByVal dataObjIn As IModelObject, ByVal xschemaIn As SchemaElement) As Boolean
        If xschemaIn.MinMaxPresent = False Then
            Return False
        Else

            Dim childrenAlreadyPresent As Integer = DataModelUtilities.UtilDataModelExploring.GetChildrenByName(dataObjIn, xschemaIn.Name).Count
            If childrenAlreadyPresent >= xschemaIn.MaxOccurs Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Works like CanAddOccurrence but against MinOccurs. Example: MinOccurs 1 with 1 present gives
    ''' False, with 2 present gives True. Elements with neither limit always give False.
    ''' </summary>
    Public Shared Function CanRemoveOccurrence(ByVal dataObjIn As IModelObject, ByVal xschemaIn As SchemaElement) As Boolean
        If xschemaIn.MinMaxPresent = False Then
            Return False
        Else
            Dim childrenAlreadyPresent As Integer = DataModelUtilities.UtilDataModelExploring.GetChildrenByName(dataObjIn, xschemaIn.Name).Count
            If childrenAlreadyPresent <= xschemaIn.MinOccurs Then
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Picks the editor control from the internal type: most kinds use a text box, while Combo,
    ''' Hyperlink, Colour and TrueFalse have their own controls. An unmapped kind throws only in
    ''' debug mode and otherwise gives Unknown.
    ''' </summary>
    Public Function GetDataEntryKind() As DataEntryKind
        Select Case Me.GetInternalType
            Case ReportKind.Unknown
                Return DataEntryKind.Unknown
            Case ReportKind.Csv
                Return DataEntryKind.Text
            Case ReportKind.DateValue
                Return DataEntryKind.Text
            Case ReportKind.DecimalNumber
                Return DataEntryKind.Text
            Case ReportKind.Combo
                Return DataEntryKind.Combo
            Case ReportKind.Hyperlink
                Return DataEntryKind.Hyperlink
            Case ReportKind.IntegerNumber
                Return DataEntryKind.Text
            Case ReportKind.NullableInteger
                Return DataEntryKind.Text
            Case ReportKind.Text
                Return DataEntryKind.Text
            Case ReportKind.Colour
                Return DataEntryKind.Colour
            Case ReportKind.TimeRelative
                Return DataEntryKind.Text
            Case ReportKind.Time
                Return DataEntryKind.Text
            Case ReportKind.TrueFalse
                Return DataEntryKind.CheckBox

            Case Else
                If AppState.DebugMode Then
                    Throw New Exception("Unknown Data Entry Type!")
                End If
                Return DataEntryKind.Unknown
        End Select
    End Function

    ''' <summary>
    ''' Evaluated on every read: the stored label, which may carry a culture prefix, is first
    ''' formatted by the schema presentation rules and then translated.
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return Translator.Translate(PresentationRulesProvider.SchemaPresentationRules.FormatSchemaValue(Me, Me.value_DisplayName))
        End Get
    End Property

    Public ReadOnly Property VisibleInDataOutline As Boolean
        Get
            Return value_VisibleInDataOutline
        End Get
    End Property

    Public ReadOnly Property VisibleInDataEditor As Boolean
        Get
            Return value_VisibleInDataEditor
        End Get
    End Property

    Public ReadOnly Property HasData As Boolean
        Get
            Return value_HasData
        End Get
    End Property

    Public ReadOnly Property HasChildren As Boolean
        Get
            Return value_Haschildren
        End Get
    End Property

    Public ReadOnly Property SchemaNode As XmlNode
        Get
            Return Me.value_SchemaNode
        End Get
    End Property

    Public ReadOnly Property ComplexSchemaNode As XmlNode
        Get
            Return Me.value_ComplexSchemaNode
        End Get
    End Property

    Public ReadOnly Property SimpleSchemaNode As XmlNode
        Get
            Return Me.value_SimpleSchemaNode
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me.value_Name
        End Get
    End Property

    Public ReadOnly Property ElementType As String
        Get
            Return Me.value_ElementType
        End Get
    End Property

    ''' <summary>
    ''' Text and Blank are the values used when the schema node has no type attribute; otherwise the
    ''' constructor replaces them.
    ''' </summary>
    Private ReadOnly value_InternalType As ReportKind = ReportKind.Text
    Private ReadOnly value_UnitKind As ColumnKind = ColumnKind.Blank

    Public ReadOnly Property GetInternalType As ReportKind
        Get
            Return Me.value_InternalType
        End Get
    End Property

    Public ReadOnly Property MinOccurs As Integer
        Get
            Return Me.value_MinOccurs
        End Get
    End Property

    Public ReadOnly Property DefaultMinOccurs As Integer
        Get
            Return Me.value_DefaultMinOccurs
        End Get
    End Property

    Public ReadOnly Property MaxOccurs As Integer
        Get
            Return Me.value_MaxOccurs
        End Get
    End Property

    Public ReadOnly Property MinMaxPresent As Boolean
        Get
            ' True when either limit was given, so an element with only minOccurs still counts as
            ' having limits.
            Return (Me.MinOccurs <> -1 Or Me.MaxOccurs <> -1)
        End Get
    End Property

    Public ReadOnly Property UniqueId As Boolean
        Get
            Return Me.value_UniqueId
        End Get
    End Property

    Public ReadOnly Property HideID As Boolean
        Get
            Return Me.value_hide_ID
        End Get
    End Property

    Public ReadOnly Property CompositeId As Boolean
        Get
            Return Me.value_compositeid
        End Get
    End Property

    Public ReadOnly Property ChildUniqueId As SchemaElement
        Get
            Return Me.value_ChildUniqueId
        End Get
    End Property

    ''' <summary>
    ''' Tooltip and Units are translated on every read; the stored values are the untranslated
    ''' schema text.
    ''' </summary>
    Public ReadOnly Property Tooltip As String
        Get
            Return Translator.Translate(Me.value_Tooltip)
        End Get
    End Property

    Public ReadOnly Property Units As String
        Get
            Return Translator.Translate(Me.value_Units)
        End Get
    End Property

    ''' <summary>
    ''' Default indexer that chooses the unit converter from the data file's UnitManager according
    ''' to the unit kind fixed at construction. Example: type "dt:speed" gives ColumnKind.Speed and
    ''' therefore UnitManager.Speed. The pcu and vehicle average delays share DelayAverage, and a
    ''' kind with no case here throws.
    ''' </summary>
    Default Public ReadOnly Property GetConvertor(ByVal dataFile As Framework.DataFileNS.DataFile) As UnitsBase
        Get
            Select Case Me.value_UnitKind
                Case ColumnKind.Blank
                    Return dataFile.UnitManager.BlankUnits

                Case ColumnKind.Distance
                    Return dataFile.UnitManager.Distance

                Case ColumnKind.Speed
                    Return dataFile.UnitManager.Speed

                Case ColumnKind.FlowResults
                    Return dataFile.UnitManager.FlowResults

                Case ColumnKind.FlowInput
                    Return dataFile.UnitManager.FlowInput

                Case ColumnKind.FlowPcu
                    Return dataFile.UnitManager.FlowPcu

                Case ColumnKind.FlowVeh
                    Return dataFile.UnitManager.FlowVeh

                Case ColumnKind.FlowPed
                    Return dataFile.UnitManager.FlowPed

                Case ColumnKind.TrafficResults
                    Return dataFile.UnitManager.TrafficResults

                Case ColumnKind.TrafficPcu
                    Return dataFile.UnitManager.TrafficPcu

                Case ColumnKind.DelayAveragePcu
                    Return dataFile.UnitManager.DelayAverage

                Case ColumnKind.DelayAverageVeh
                    Return dataFile.UnitManager.DelayAverage

                Case ColumnKind.DelayTotalPcu
                    Return dataFile.UnitManager.BlankUnits

                Case ColumnKind.DelayTotalVeh
                    Return dataFile.UnitManager.BlankUnits

                Case ColumnKind.DelayTotalResults
                    Return dataFile.UnitManager.DelayTotalResults

                Case ColumnKind.DelayRatePcu
                    Return dataFile.UnitManager.BlankUnits

                Case ColumnKind.DelayRateVeh
                    Return dataFile.UnitManager.BlankUnits

                Case ColumnKind.DelayRateResults
                    Return dataFile.UnitManager.DelayRateOfResults

                Case ColumnKind.VolumeDistance
                    Return dataFile.UnitManager.VolumeDistance

                Case ColumnKind.VolumeTime
                    Return dataFile.UnitManager.VolumeTime

                Case ColumnKind.Mass
                    Return dataFile.UnitManager.Mass

                Case Else
                    Throw New Exception("Unknown Unit Type!")

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Shared because it depends only on the type string. Enumerations and every type not listed
    ''' give Blank, so only the unit-bearing "dt:" types get a converter other than BlankUnits.
    ''' </summary>
    Private Shared Function GetUnitKind(ByVal typeName As String) As ColumnKind
        If (typeName.StartsWith("b:Enumeration")) Then
            Return ColumnKind.Blank
        Else
            Select Case (typeName)
                Case "xs:time_relative" : Return ColumnKind.Blank
                Case "dt:nullable_integer" : Return ColumnKind.Blank
                Case "dt:hyperlink" : Return ColumnKind.Blank
                Case "dt:csv" : Return ColumnKind.Blank

                Case "xs:integer" : Return ColumnKind.Blank
                Case "xs:decimal" : Return ColumnKind.Blank
                Case "dt:distance_volume" : Return ColumnKind.VolumeDistance
                Case "xs:time" : Return ColumnKind.Blank
                Case "xs:date" : Return ColumnKind.Blank

                Case "dt:totaldelay_veh" : Return ColumnKind.DelayTotalVeh
                Case "dt:totaldelay_pcu" : Return ColumnKind.DelayTotalPcu
                Case "dt:totaldelay_res" : Return ColumnKind.DelayTotalResults

                Case "dt:averagedelay_veh" : Return ColumnKind.DelayAverageVeh
                Case "dt:averagedelay_pcu" : Return ColumnKind.DelayAveragePcu

                Case "dt:rateofdelay_veh" : Return ColumnKind.DelayRateVeh
                Case "dt:rateofdelay_pcu" : Return ColumnKind.DelayRatePcu
                Case "dt:rateofdelay_res" : Return ColumnKind.DelayRateResults

                Case "dt:volume_time" : Return ColumnKind.VolumeTime
                Case "dt:distance" : Return ColumnKind.Distance
                Case "dt:mass" : Return ColumnKind.Mass
                Case "dt:speed" : Return ColumnKind.Speed
                Case "dt:flow_pcu" : Return ColumnKind.FlowPcu
                Case "dt:flow_veh" : Return ColumnKind.FlowVeh
                Case "dt:flow_ped" : Return ColumnKind.FlowPed
                Case "dt:flow_res" : Return ColumnKind.FlowResults
                Case "dt:flow_inp" : Return ColumnKind.FlowInput

                Case "dt:trafficunit_pcu" : Return ColumnKind.TrafficPcu
                Case "dt:trafficunit_res" : Return ColumnKind.TrafficResults

                Case "xs:boolean" : Return ColumnKind.Blank
                Case "xs:string" : Return ColumnKind.Blank

                Case Else
                    Return ColumnKind.Blank
            End Select
        End If
    End Function

    ''' <summary>
    ''' Maps the schema type to the internal report kind. Enumerations become Combo, which makes the
    ''' constructor build an EnumerationList. Most "dt:" measurement types become DecimalNumber, and
    ''' unlisted types become Unknown, which GetDataEntryKind turns into DataEntryKind.Unknown.
    ''' </summary>
    Private Function GetReportKind(ByVal typeName As String) As ReportKind
        If (typeName.StartsWith("b:Enumeration")) Then
            Return ReportKind.Combo
        Else
            Select Case (typeName)
                Case "dt:time_relative" : Return ReportKind.TimeRelative
                Case "dt:nullable_integer" : Return ReportKind.NullableInteger
                Case "dt:hyperlink" : Return ReportKind.Hyperlink
                Case "dt:csv" : Return ReportKind.Csv

                Case "xs:integer" : Return ReportKind.IntegerNumber
                Case "xs:decimal" : Return ReportKind.DecimalNumber
                Case "dt:distance_volume" : Return ReportKind.DecimalNumber
                Case "xs:time" : Return ReportKind.Time
                Case "xs:date" : Return ReportKind.DateValue

                Case "dt:totaldelay_veh" : Return ReportKind.DecimalNumber
                Case "dt:totaldelay_pcu" : Return ReportKind.DecimalNumber
                Case "dt:totaldelay_res" : Return ReportKind.DecimalNumber

                Case "dt:averagedelay_veh" : Return ReportKind.DecimalNumber
                Case "dt:averagedelay_pcu" : Return ReportKind.DecimalNumber

                Case "dt:rateofdelay_veh" : Return ReportKind.DecimalNumber
                Case "dt:rateofdelay_pcu" : Return ReportKind.DecimalNumber
                Case "dt:rateofdelay_res" : Return ReportKind.DecimalNumber

                Case "dt:volume_time" : Return ReportKind.DecimalNumber
                Case "dt:distance" : Return ReportKind.DecimalNumber
                Case "dt:mass" : Return ReportKind.DecimalNumber
                Case "dt:speed" : Return ReportKind.DecimalNumber
                Case "dt:flow_pcu" : Return ReportKind.DecimalNumber
                Case "dt:flow_veh" : Return ReportKind.DecimalNumber
                Case "dt:flow_ped" : Return ReportKind.DecimalNumber
                Case "dt:flow_res" : Return ReportKind.DecimalNumber
                Case "dt:flow_inp" : Return ReportKind.DecimalNumber
                Case "dt:trafficunit_veh" : Return ReportKind.DecimalNumber
                Case "dt:trafficunit_pcu" : Return ReportKind.DecimalNumber
                Case "dt:trafficunit_res" : Return ReportKind.DecimalNumber

                Case "xs:boolean" : Return ReportKind.TrueFalse
                Case "xs:string" : Return ReportKind.Text

                Case "b:netcon_colour" : Return ReportKind.Colour

                Case Else
                    Return ReportKind.Unknown
            End Select
        End If
    End Function

#Region "MAS Filters"

    ''' <summary>
    ''' Walks up through the parents until one has b:MAS set to a true value. Unlike the
    ''' constructor, which only checks whether the attribute exists, this reads the attribute's
    ''' value.
    ''' </summary>
    Private Function IsMarkedForAnalysisSet(ByVal xschemaIn As SchemaElement) As Boolean

        Dim xAttMAS As XmlAttribute = xschemaIn.SchemaNode.Attributes("b:MAS")

        If xAttMAS IsNot Nothing AndAlso XmlHelpers.UtilXmlIO.ReadBoolean(xAttMAS) Then
            Return True
        End If

        If xschemaIn.Parent Is Nothing Then
            Return False
        Else
            Return IsMarkedForAnalysisSet(xschemaIn.Parent)
        End If

    End Function

    ''' <summary>
    ''' The demand-set version of IsMarkedForAnalysisSet: it walks up the parents looking for a b:DS
    ''' attribute whose value reads true.
    ''' </summary>
    Private Function IsMarkedForDemandSet(ByVal xschemaIn As SchemaElement) As Boolean

        Dim xAttDS As XmlAttribute = xschemaIn.SchemaNode.Attributes("b:DS")

        If xAttDS IsNot Nothing AndAlso XmlHelpers.UtilXmlIO.ReadBoolean(xAttDS) Then
            Return True
        End If

        If xschemaIn.Parent Is Nothing Then
            Return False
        Else
            Return IsMarkedForDemandSet(xschemaIn.Parent)
        End If

    End Function

#End Region

    Public ReadOnly Property EnumerationList As Enumeration
        Get
            Return value_EnumerationList
        End Get
    End Property

    ''' <summary>
    ''' Demand sets take priority: an element in both kinds of set shows only the demand-set icon.
    ''' </summary>
    Public ReadOnly Property ShowAnalysisSetIcon As Boolean
        Get
            If InDemandSet Then Return False
            Return InAnalysisSet
        End Get
    End Property

    Public ReadOnly Property ShowDemandSetIcon As Boolean
        Get
            Return InDemandSet
        End Get
    End Property

    Public ReadOnly Property InResultsSet As Boolean
        Get
            Return value_InResultsSet
        End Get
    End Property

    Public ReadOnly Property InAnalysisSet As Boolean
        Get
            Return value_InAnalysisSet
        End Get
    End Property

    Public ReadOnly Property InAnalysisSetLockedOn As Boolean
        Get
            Return value_InAnalysisSetLockedOn
        End Get
    End Property

    Public ReadOnly Property InAnalysisSetGroup As String
        Get
            Return value_InAnalysisSetGroup
        End Get
    End Property

    Public ReadOnly Property OnAnalysisSetElement As Boolean
        Get
            Return value_OnAnalysisSetElement
        End Get
    End Property

    Public ReadOnly Property InDemandSet As Boolean
        Get
            Return value_InDemandSet
        End Get
    End Property

    Public ReadOnly Property InDemandSetLockedOn As Boolean
        Get
            Return value_InDemandSetLockedOn
        End Get
    End Property

    Public ReadOnly Property InDemandSetGroup As String
        Get
            Return value_InDemandSetGroup
        End Get
    End Property

    Public ReadOnly Property OnDemandSetElement As Boolean
        Get
            Return value_OnDemandSetElement
        End Get
    End Property

    Public ReadOnly Property InTimesegment As Boolean
        Get
            Return value_InTimesegment
        End Get
    End Property

    Public ReadOnly Property [Readonly] As Boolean
        Get
            Return value_Readonly
        End Get
    End Property

    Public ReadOnly Property Result As Boolean
        Get
            Return value_Result
        End Get
    End Property

    Public ReadOnly Property IntermediateResult As Boolean
        Get
            Return value_IntermediateResult
        End Get
    End Property

    Public ReadOnly Property Advanced As Boolean
        Get
            Return value_Advanced
        End Get
    End Property

    Public ReadOnly Property CustomDefault As Boolean
        Get
            Return value_CustomDefault
        End Get
    End Property

    ''' <summary>
    ''' The raw text of b:default, or "" when the attribute is absent; CustomDefault is a separate
    ''' flag read from b:hascustomdefault.
    ''' </summary>
    Public ReadOnly Property [Default] As String
        Get
            Return value_Default
        End Get
    End Property

    Public ReadOnly Property NumberMin As Double
        Get
            Return Me.value_NumberMin
        End Get
    End Property

    Public ReadOnly Property NumberMinPresent As Boolean
        Get
            Return Me.value_NumberMinPresent
        End Get
    End Property

    Public ReadOnly Property NumberMax As Double
        Get
            Return Me.value_NumberMax
        End Get
    End Property

    Public ReadOnly Property NumberMaxPresent As Boolean
        Get
            Return Me.value_NumberMaxPresent
        End Get
    End Property

    Public ReadOnly Property StringMinLength As Integer
        Get
            Return Me.value_StringMinLength
        End Get
    End Property

    Public ReadOnly Property StringMinLengthPresent As Boolean
        Get
            Return Me.value_StringMinLengthPresent
        End Get
    End Property

    Public ReadOnly Property StringMaxLength As Integer
        Get
            Return Me.value_StringMaxLength
        End Get
    End Property

    Public ReadOnly Property StringMaxLengthPresent As Boolean
        Get
            Return Me.value_StringMaxLengthPresent
        End Get
    End Property

    Public ReadOnly Property StringMultiline As Boolean
        Get
            Return Me.value_StringMultiline
        End Get
    End Property

    Public ReadOnly Property NumberFormat As String
        Get
            Return Me.value_numberFormat
        End Get
    End Property

    Public ReadOnly Property NumberFormatPresent As Boolean
        Get
            Return Me.value_numberFormatPresent
        End Get
    End Property

    Public ReadOnly Property TotallingSpaceAggregateType As Totaliser.AggregateType
        Get
            Return Me.value_TotallingSpaceAggregateType
        End Get
    End Property

    Public ReadOnly Property TotallingTimeAggregateType As Totaliser.AggregateType
        Get
            Return Me.value_TotallingTimeAggregateType
        End Get
    End Property

    ''' <summary>
    ''' Nothing unless the space aggregate type is "Weighted Average", in which case the constructor
    ''' has already made sure the weighting item is named.
    ''' </summary>
    Public ReadOnly Property TotallingSpaceWeightedBy As String
        Get
            Return Me.value_TotallingSpaceWeightedBy
        End Get
    End Property

    Public ReadOnly Property TotallingTimeWeightedBy As String
        Get
            Return Me.value_TotallingTimeWeightedBy
        End Get
    End Property

    ''' <summary>
    ''' Already includes the parent's value: False on any ancestor makes this False as well.
    ''' </summary>
    Public ReadOnly Property AffectsResults As Boolean
        Get
            Return Me.value_AffectsResults
        End Get
    End Property

End Class
End Namespace
