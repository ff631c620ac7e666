' Totals a list of same-schema model values into one result, choosing the handler by the schema's
' internal type (text, decimal or integer, true/false) and the aggregate type the schema sets for
' the chosen mode, space or time. GetDisplayResult filters the nodes, drops Nothing entries and
' returns display text only. TotalChildren finds every result element under a parent's schema,
' gathers the value at the same relative path from each child, and writes the total back into the
' parent at that path. Weight lookups and Special aggregates go through the shared instance in
' TotaliserHolder, whose overridable hooks supply them.
Imports Framework.DataFileNS
Imports Framework.DataModel
Imports Framework.DataModel.Types

Imports Core
Imports SchemaModel
Imports App.Serialization
Imports App.Common
Imports DataTypes
Imports DefaultBehaviour
Imports Utilities

Namespace Totalling

    Friend Class TotaliserHolder

        ''' <summary>
        ''' The shared instance the static Total methods call for FindNode and the Special totals;
        ''' assigning a subclass here changes how those are computed everywhere.
        ''' </summary>
        Public Shared Property DataTotaliser As Totaliser = New Totaliser

    End Class


    Public Class Totaliser

        ''' <summary>
        ''' DecimalResult handles WeightedAverage, Average, Maximum, Minimum, Sum, NotApplicable and
        ''' Special; BooleanResult handles AnyTrue, AllTrue, NotApplicable and Special;
        ''' MetaStringResult handles only Special and NotApplicable, and each throws on any other
        ''' value.
        ''' </summary>
        Public Enum AggregateType
            WeightedAverage = 0
            Average = 1
            Maximum = 2
            Minimum = 3
            AnyTrue = 4
            AllTrue = 5
            Sum = 6
            NotApplicable = 7
            Special = 8
        End Enum

        Public Enum TotallingMode
            Space = 0
            Time = 1
        End Enum

        ''' <summary>
        ''' Hook for subclasses to narrow the nodes for a mode; the default hands back the same list
        ''' object.
        ''' </summary>
        Protected Overridable Function FilterNodes(dataFile As DataFile, mode As TotallingMode, nodes As IList(Of IXmlTextSerializable)) As IList(Of IXmlTextSerializable)
            Return nodes
        End Function

        Public Function GetDisplayResult(dataFile As DataFile, mode As TotallingMode, nodes As IList(Of IXmlTextSerializable)) As String
            Dim filteredNodes As IList(Of IXmlTextSerializable) = Me.FilterNodes(dataFile, mode, nodes)

            ' Removes Nothing in place, so when FilterNodes returns the caller's own list, the
            ' caller's list loses its Nothing entries too.
            While filteredNodes.Contains(Nothing)
                filteredNodes.Remove(Nothing)
            End While
            If filteredNodes.Count = 0 Then
                Return ""
            End If

            ' All nodes are totalled under the first node's schema; ComputeResult only checks that
            ' they match in debug mode.
            Dim firstSchema As SchemaElement = filteredNodes.Item(0).Schema

            Dim totalResult As IResult = Me.ComputeResult(dataFile, firstSchema, mode, filteredNodes)
            Return totalResult.DisplayResult
        End Function

        ''' <summary>
        ''' Integer schemas go through DecimalResult too, so integer totals are computed as Double;
        ''' an unmatched internal type gives a text result whose display is Nothing.
        ''' </summary>
        Public Function ComputeResult(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As IList(Of IXmlTextSerializable)) As IResult
            Dim totalResult As IResult

            If AppState.DebugMode Then
                For Each node As IXmlTextSerializable In nodes
                    If Not schema.SchemaNode.Equals(node.Schema.SchemaNode) Then
                        Throw New Exception("ERROR - XML NODES ARE NOT OF THE SAME TYPE")
                    End If
                Next
            End If

            Select Case schema.GetInternalType
                Case ReportKind.Text
                    totalResult = Totaliser.MetaStringResult.Total(dataFile, schema, mode, nodes)
                Case ReportKind.DecimalNumber
                    totalResult = Totaliser.DecimalResult.Total(dataFile, schema, mode, nodes)
                Case ReportKind.IntegerNumber
                    totalResult = Totaliser.DecimalResult.Total(dataFile, schema, mode, nodes)
                Case ReportKind.TrueFalse
                    totalResult = Totaliser.BooleanResult.Total(dataFile, schema, mode, nodes)
                Case Else
                    totalResult = New Totaliser.MetaStringResult(Nothing)
            End Select

            Return totalResult
        End Function

        Public Class DecimalResult
            Implements IResult

            Private _internalResult As Double
            Private _displayResult As String

            Public ReadOnly Property InternalResult As Double

                Get
                    Return _internalResult
                End Get
            End Property

            Public ReadOnly Property DisplayResult As String Implements IResult.DisplayResult

                Get
                    Return _displayResult
                End Get
            End Property

            ''' <summary>
            ''' Keeps the raw total and formats the display value with the application's
            ''' decimal-places format.
            ''' </summary>
            Public Sub New(resultIn As Double, resultDisplayIn As Double)
                Me._internalResult = resultIn
                Me._displayResult = resultDisplayIn.[ToString](AppHost.ElvitroApplication.DecimalPlacesDisplayFormat)
            End Sub

            ''' <summary>
            ''' Used when the display text is fixed, such as "" or "N/A".
            ''' </summary>
            Public Sub New(resultIn As Double, resultDisplayIn As String)
                Me._internalResult = resultIn
                Me._displayResult = resultDisplayIn
            End Sub

            Public Sub SetTargetValue(target As IXmlTextSerializable) Implements IResult.SetTargetValue
                If TypeOf target Is IntNode Then
                    Dim intTarget As IntNode = DirectCast(target, IntNode)
                    ' CInt rounds to the nearest integer, with halves going to the even one: 2.5
                    ' becomes 2 and 3.5 becomes 4.
                    intTarget.Value = CInt(Me.InternalResult)
                ElseIf TypeOf target Is DoubleField Then
                    Dim doubleTarget As DoubleField = DirectCast(target, DoubleField)
                    doubleTarget.Value = Me.InternalResult
                Else
                    ' Reached also when target is Nothing, e.g. when TotalChildren finds no node
                    ' at the path in the parent.
                    Throw New Exception("Unsupported Set Type")
                End If
            End Sub

            ''' <summary>
            ''' A schema that is not a result gives 0 with an empty display, unless it gives an aggregate
            ''' type for the mode (an OD matrix's entry flows are summed).
            ''' </summary>
            Public Shared Function Total(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As ICollection(Of IXmlTextSerializable)) As Totaliser.DecimalResult
                ' A non-result schema returns 0 with "" only when its aggregate for the mode is
                ' NotApplicable; a result schema with NotApplicable instead reaches the case below
                ' and shows "N/A".
                If Not schema.Result AndAlso If(mode = Totaliser.TotallingMode.Time, schema.TotallingTimeAggregateType, schema.TotallingSpaceAggregateType) = Totaliser.AggregateType.NotApplicable Then
                    Return New Totaliser.DecimalResult(0.0, "")
                End If

                Dim totallingAggregateType As Totaliser.AggregateType = Totaliser.AggregateType.NotApplicable
                Select Case mode
                    Case Totaliser.TotallingMode.Time
                        totallingAggregateType = schema.TotallingTimeAggregateType
                        Exit Select
                    Case Totaliser.TotallingMode.Space
                        totallingAggregateType = schema.TotallingSpaceAggregateType
                        Exit Select
                End Select
                ' The weight path is looked up only for WeightedAverage; "?" is left in place for
                ' every other aggregate and is not used.
                Dim weightedBy As String = "?"
                If totallingAggregateType = Totaliser.AggregateType.WeightedAverage Then
                    Select Case mode
                        Case Totaliser.TotallingMode.Time
                            weightedBy = schema.TotallingTimeWeightedBy
                            Exit Select
                        Case Totaliser.TotallingMode.Space
                            weightedBy = schema.TotallingSpaceWeightedBy
                            Exit Select
                    End Select
                End If
                ' Units turn an internal value into its display value; every branch below keeps
                ' the internal total and a display total side by side.
                Dim units As UnitsBase = schema(dataFile)
                Select Case totallingAggregateType
                    Case Totaliser.AggregateType.WeightedAverage
                        'weighted average
                        Dim numerator As Double = 0.0
                        Dim denominator As Double = 0.0

                        For Each node As IXmlTextSerializable In nodes
                            ' The weight is read from the path relative to the node's parent; a
                            ' missing weight node reads as 0, so that node adds nothing to either
                            ' sum.
                            Dim denomVal As Double = Totaliser.DecimalResult.GetNumericValue(TotaliserHolder.DataTotaliser.FindNode(node.Parent, weightedBy))

                            denominator = denominator + denomVal
                            Dim numeratorVal As Double = Totaliser.DecimalResult.GetNumericValue(node)

                            numerator = numerator + numeratorVal * denomVal
                        Next

                        ' Values 10 and 20 with weights 1 and 3 give (10 + 60) / 4 = 17.5; when
                        ' the weights sum to 0, the weighted sum is kept undivided.
                        If denominator <> 0 Then
                            numerator = numerator / denominator
                        End If

                        Dim denominatorValueFromFirst As Double = 0.0

                        If nodes.Count > 0 Then
                            ' The display value is converted once from the final average, using
                            ' the first node for the conversion context.
                            denominatorValueFromFirst = units.ToDisplayValue(nodes.First(), dataFile, numerator)
                        End If

                        Return New Totaliser.DecimalResult(numerator, denominatorValueFromFirst)

                    Case Totaliser.AggregateType.Average
                        'average
                        Dim numeratorResult As Double = 0.0
                        Dim denominatorResult As Double = 0.0
                        For Each node As IXmlTextSerializable In nodes
                            Dim numeratorValue As Double = Totaliser.DecimalResult.GetNumericValue(node)
                            ' Each node is converted to display units on its own, so the display
                            ' average is the mean of converted values rather than the converted
                            ' mean.
                            Dim denominatorValue As Double = units.ToDisplayValue(node, dataFile, numeratorValue)
                            numeratorResult += numeratorValue
                            denominatorResult += denominatorValue
                        Next

                        ' An empty list skips the division and gives 0 for both values.
                        If nodes.Count > 0 Then
                            numeratorResult /= nodes.Count
                            denominatorResult /= nodes.Count
                        End If
                        Return New Totaliser.DecimalResult(numeratorResult, denominatorResult)

                    Case Totaliser.AggregateType.Maximum
                        'max
                        Dim numeratorMax As Double = Double.MinValue
                        Dim denominatorMax As Double = Double.MinValue
                        If nodes.Count = 0 Then
                            numeratorMax = 0.0
                            denominatorMax = 0.0
                        Else
                            For Each node As IXmlTextSerializable In nodes
                                Dim numeratorValue As Double = Totaliser.DecimalResult.GetNumericValue(node)
                                Dim denominatorValue As Double = units.ToDisplayValue(node, dataFile, numeratorValue)
                                numeratorMax = Math.Max(numeratorMax, numeratorValue)
                                denominatorMax = Math.Max(denominatorMax, denominatorValue)
                            Next
                        End If

                        Return New DecimalResult(numeratorMax, denominatorMax)

                    Case Totaliser.AggregateType.Minimum
                        'min
                        Dim numeratorMin As Double = Double.MaxValue
                        Dim denominatorMin As Double = Double.MaxValue
                        If nodes.Count = 0 Then
                            numeratorMin = 0.0
                            denominatorMin = 0.0
                        Else
                            For Each node As IXmlTextSerializable In nodes
                                Dim numeratorVal As Double = Totaliser.DecimalResult.GetNumericValue(node)
                                Dim denominatorVal As Double = units.ToDisplayValue(node, dataFile, numeratorVal)
                                numeratorMin = Math.Min(numeratorMin, numeratorVal)
                                denominatorMin = Math.Min(denominatorMin, denominatorVal)
                            Next
                        End If
                        Return New Totaliser.DecimalResult(numeratorMin, denominatorMin)

                    Case Totaliser.AggregateType.Sum
                        'sum
                        Dim numeratorSum As Double = 0.0
                        Dim denominatorSum As Double = 0.0
                        ' An empty list gives 0 for both sums.
                        For Each node As IXmlTextSerializable In nodes
                            Dim numeratorValue As Double = Totaliser.DecimalResult.GetNumericValue(node)
                            Dim denominatorValue As Double = units.ToDisplayValue(node, dataFile, numeratorValue)
                            numeratorSum += numeratorValue
                            denominatorSum += denominatorValue
                        Next
                        Return New Totaliser.DecimalResult(numeratorSum, denominatorSum)

                    Case Totaliser.AggregateType.NotApplicable
                        'not applicable
                        Return New Totaliser.DecimalResult(0.0, "N/A")

                    Case Totaliser.AggregateType.Special
                        ' Delegated to the shared instance, which by default returns an error text
                        ' instead of a total.
                        Return TotaliserHolder.DataTotaliser.SpecialDecimalTotal(dataFile, schema, mode, nodes)

                    Case Else
                        Throw New Exception("Unknown Totalling Type for Type Decimal")

                End Select


            End Function

            ''' <summary>
            ''' Nothing counts as 0, so missing values do not stop a total; any node type other than
            ''' DoubleField or IntNode throws.
            ''' </summary>
            Private Shared Function GetNumericValue(node As IXmlTextSerializable) As Double
                Dim result As Double
                If node Is Nothing Then
                    result = 0.0
                ElseIf TypeOf node Is DoubleField Then
                    result = (TryCast(node, DoubleField)).Value
                ElseIf TypeOf node Is IntNode Then
                    result = CDbl((TryCast(node, IntNode)).Value)
                Else
                    Throw New Exception("Type Unsupported For Totalling!")
                End If
                Return result
            End Function

        End Class

        Public Class BooleanResult
            Implements IResult

            Private _internalResult As Boolean
            Private _displayResult As String

            Public ReadOnly Property InternalResult As Boolean

                Get
                    Return _internalResult
                End Get
            End Property

            Public ReadOnly Property DisplayResult As String Implements IResult.DisplayResult

                Get
                    Return _displayResult
                End Get
            End Property

            Public Sub New(resultIn As Boolean)
                Me._internalResult = resultIn
                ' The display text is the boolean written in the XML helper's format.
                Me._displayResult = XmlHelpers.UtilXmlIO.WriteBoolean(Me._internalResult)
            End Sub

            Public Sub New(resultIn As Boolean, resultDisplayIn As String)
                Me._internalResult = resultIn
                Me._displayResult = resultDisplayIn
            End Sub

            Public Sub SetTargetValue(target As IXmlTextSerializable) Implements IResult.SetTargetValue
                If TypeOf target Is BoolDataItem Then
                    Dim boolTarget As BoolDataItem = DirectCast(target, BoolDataItem)
                    boolTarget.Value = Me.InternalResult
                Else
                    Throw New Exception("Unsupported Set Type")
                End If
            End Sub

            Public Shared Function Total(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As ICollection(Of IXmlTextSerializable)) As Totaliser.BooleanResult
                ' Unlike the decimal case, a non-result schema returns False with empty display
                ' whatever its aggregate type.
                If Not schema.Result Then
                    Return New Totaliser.BooleanResult(False, "")
                End If

                Dim totallingAggregateType As Totaliser.AggregateType = Totaliser.AggregateType.NotApplicable
                Dim selectedMode As TotallingMode = mode
                If selectedMode = Totaliser.TotallingMode.Time Then
                    totallingAggregateType = schema.TotallingTimeAggregateType
                ElseIf selectedMode = Totaliser.TotallingMode.Space Then
                    totallingAggregateType = schema.TotallingSpaceAggregateType
                End If
                Select Case totallingAggregateType
                    Case Totaliser.AggregateType.AnyTrue
                        ' Stops at the first True; an empty list gives False. A node that is not a
                        ' BoolDataItem fails the CType conversion.
                        For Each node As IXmlTextSerializable In nodes
                            If CType(node, BoolDataItem).Value Then
                                Return New Totaliser.BooleanResult(True)
                            End If
                        Next
                        Return New Totaliser.BooleanResult(False)
                    Case Totaliser.AggregateType.AllTrue
                        ' Stops at the first False; an empty list gives True.
                        For Each node As IXmlTextSerializable In nodes
                            If Not CType(node, BoolDataItem).Value Then
                                Return New Totaliser.BooleanResult(False)
                            End If
                        Next
                        Return New Totaliser.BooleanResult(True)
                    Case Totaliser.AggregateType.NotApplicable
                        Return New Totaliser.BooleanResult(False, "N/A")
                    Case Totaliser.AggregateType.Special
                        Return TotaliserHolder.DataTotaliser.SpecialBooleanTotal(dataFile, schema, mode, nodes)
                    Case Else
                        Throw New Exception("Unknown Totalling Type for Type Boolean")
                End Select
            End Function

        End Class

        Public Class MetaStringResult
            Implements IResult

            ''' <summary>
            ''' One string serves as both the internal and the display result.
            ''' </summary>
            Private _result As String

            Public ReadOnly Property InternalResult As String

                Get
                    Return _result
                End Get
            End Property

            Public ReadOnly Property DisplayResult As String Implements IResult.DisplayResult

                Get
                    Return _result
                End Get
            End Property

            Public Sub New(resultIn As String)
                Me._result = resultIn
            End Sub

            Public Sub SetTargetValue(target As IXmlTextSerializable) Implements IResult.SetTargetValue
                If TypeOf target Is MetaString Then
                    Dim stringTarget As MetaString = DirectCast(target, MetaString)
                    stringTarget.Value = Me.InternalResult
                Else
                    Throw New Exception("Unsupported Set Type")
                End If
            End Sub

            Public Shared Function Total(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As ICollection(Of IXmlTextSerializable)) As Totaliser.MetaStringResult

                ' A non-result schema yields an empty string before the aggregate type is read.
                If Not schema.Result Then
                    Return New Totaliser.MetaStringResult("")
                End If

                Dim totallingAggregateType As Totaliser.AggregateType = Totaliser.AggregateType.NotApplicable
                Dim selectedMode As TotallingMode = mode
                If selectedMode = Totaliser.TotallingMode.Time Then
                    totallingAggregateType = schema.TotallingTimeAggregateType
                ElseIf selectedMode = Totaliser.TotallingMode.Space Then
                    totallingAggregateType = schema.TotallingSpaceAggregateType
                End If

                Select Case totallingAggregateType
                    Case Totaliser.AggregateType.Special
                        Return TotaliserHolder.DataTotaliser.SpecialMetaStringTotal(dataFile, schema, mode, nodes)
                    Case Totaliser.AggregateType.NotApplicable
                        Return New Totaliser.MetaStringResult("N/A")
                    Case Else
                        Throw New Exception("Unknown Totalling Type for Type Boolean")
                End Select
            End Function

        End Class

        ''' <summary>
        ''' Display text for the UI, plus a way to write the internal total into a node of the
        ''' matching type.
        ''' </summary>
        Public Interface IResult

            ReadOnly Property DisplayResult As String

            Sub SetTargetValue(target As IXmlTextSerializable)

        End Interface

        ''' <summary>
        ''' Overridable hooks for Special aggregates; the defaults return a placeholder result whose
        ''' display text reports the missing totalling.
        ''' </summary>
        Public Overridable Function SpecialDecimalTotal(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As ICollection(Of IXmlTextSerializable)) As DecimalResult
            Return New DecimalResult(0.0, "Error Missing Special Totalling")
        End Function

        Public Overridable Function SpecialBooleanTotal(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As ICollection(Of IXmlTextSerializable)) As BooleanResult
            Return New BooleanResult(False, "Error Missing Special Totalling")
        End Function

        Public Overridable Function SpecialMetaStringTotal(dataFile As DataFile, schema As SchemaElement, mode As TotallingMode, nodes As ICollection(Of IXmlTextSerializable)) As MetaStringResult
            Return New MetaStringResult("Error Missing Special Totalling")
        End Function

        ''' <summary>
        ''' Resolves a path relative to a model object; the weighted average uses it to find each
        ''' node's weight.
        ''' </summary>
        Protected Overridable Function FindNode(parentNode As IModelObject, path As String) As IXmlTextSerializable
            Return DataModelUtilities.UtilDataModelXPathHelper.SelectValue(parentNode, path)
        End Function

        ''' <summary>
        ''' For each result path, values absent in a child are skipped, so the total covers only the
        ''' children that have one; the parent must hold a node of a type SetTargetValue accepts at
        ''' the same path, or the write throws.
        ''' </summary>
        Public Overridable Sub TotalChildren(dataFile As DataFile, children As List(Of IModelObject), parentNode As IModelObject, mode As TotallingMode)
            Dim resultSchemas As Dictionary(Of String, SchemaElement) = Me.GetResultSchemas(parentNode.Schema)
            For Each pair As KeyValuePair(Of String, SchemaElement) In resultSchemas
                Dim values As New List(Of IXmlTextSerializable)
                For Each child As IModelObject In children
                    Dim value As IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectValue(child, pair.Key)
                    If value IsNot Nothing Then
                        values.Add(value)
                    End If
                Next
                Me.ComputeResult(dataFile, pair.Value, mode, values).SetTargetValue(DataModelUtilities.UtilDataModelXPathHelper.SelectValue(parentNode, pair.Key))
            Next
        End Sub

        ''' <summary>
        ''' Paths start at the schema's children, so they are relative and exclude the parent's own
        ''' name.
        ''' </summary>
        Private Function GetResultSchemas(schema As SchemaElement) As Dictionary(Of String, SchemaElement)
            Dim resultSchemas As New Dictionary(Of String, SchemaElement)
            For Each child As SchemaElement In schema.Children.Values
                Me.CollectResultSchemas(child, "", resultSchemas)
            Next
            Return resultSchemas
        End Function

        ''' <summary>
        ''' Builds slash-joined paths, e.g. child Stats holding a result Delay gives "Stats/Delay".
        ''' Children of result elements are searched too, and a repeated path makes Dictionary.Add
        ''' throw.
        ''' </summary>
        Private Sub CollectResultSchemas(schema As SchemaElement, path As String, resultSchemas As Dictionary(Of String, SchemaElement))
            If path <> "" Then
                path &= "/"
            End If
            path &= schema.Name
            If schema.Result Then
                resultSchemas.Add(path, schema)
            End If
            For Each child As SchemaElement In schema.Children.Values
                Me.CollectResultSchemas(child, path, resultSchemas)
            Next
        End Sub

    End Class

End Namespace
