' Converts a traffic model's text records into typed data using movement codes, each an approach
' heading (NB, SB, EB, WB, NE, NW, SE, SW) plus a turn letter (U, L, T, R). Lookup helpers map
' each movement to the arm it enters from, the direction it leaves by, and its text label.
' orderedGenums gives the fixed movement order that SyncroNode uses to pre-create a record list
' per movement. Small holder classes carry nodes, links, records, splits and junction layouts
' while reading, with numbers parsed through the shared XmlHelpers parsers.
Imports TRANSYTDataModel.TRANSYTData
Imports TransytImport
Imports App.Serialization

Namespace TRANSYT.ImportExport
    Partial Public Class SyncroImport
        Implements IDataFileLoader


        ''' <summary>
        ''' Shared so that the nested SyncroNode constructor can call it without an import instance;
        ''' parsing, including any failure on bad text, is left to UtilXmlIO.ParseDouble.
        ''' </summary>
        Private Shared Function normaliseNumber(text As String) As Double
            Return XmlHelpers.UtilXmlIO.ParseDouble(text)
        End Function

        ''' <summary>
        ''' Integer counterpart of normaliseNumber, delegating to UtilXmlIO.ParseInteger.
        ''' </summary>
        Private Function normaliseNumberToInt(text As String) As Integer
            Return XmlHelpers.UtilXmlIO.ParseInteger(text)
        End Function

        ''' <summary>
        ''' Finds a stream for another movement in the same candidate group. It returns Nothing when
        ''' the movement is not a candidate. The first remaining candidate in list order that has an
        ''' entry in streams wins. Example: candidates {NBL, NBT}, movement NBT, streams holding
        ''' only NBL gives the NBL stream.
        ''' </summary>
        Private Function findOtherStream(streams As Dictionary(Of Movement, TrafficStream), movement As Movement, candidates As List(Of Movement)) As TrafficStream
            If Not candidates.Contains(movement) Then
                Return Nothing
            End If
            ' This changes the caller's list: the movement is removed before the search. A second
            ' call with the same list and movement therefore returns Nothing at the guard above.
            candidates.Remove(movement)
            For Each candidate In candidates
                If streams.ContainsKey(candidate) Then
                    Return streams.Item(candidate)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the compass point 180 degrees away; each of the eight values maps to its
        ''' reverse, so applying it twice gives back the input.
        ''' </summary>
        Private Function oppositeDirection(direction As SimpleDirection) As SimpleDirection
            If direction = SimpleDirection.e Then
                Return SimpleDirection.w
            End If
            If direction = SimpleDirection.w Then
                Return SimpleDirection.e
            End If
            If direction = SimpleDirection.s Then
                Return SimpleDirection.n
            End If
            If direction = SimpleDirection.n Then
                Return SimpleDirection.s
            End If
            If direction = SimpleDirection.ne Then
                Return SimpleDirection.sw
            End If
            If direction = SimpleDirection.nw Then
                Return SimpleDirection.se
            End If
            If direction = SimpleDirection.se Then
                Return SimpleDirection.nw
            End If
            If direction = SimpleDirection.sw Then
                Return SimpleDirection.ne
            End If
            ' Reached only by a value outside the eight defined directions, such as an integer
            ' cast into the enum.
            Throw New NotImplementedException("Unknown Direction")
        End Function

        ''' <summary>
        ''' Gives the side of the junction a movement enters from, which is opposite to its heading.
        ''' Northbound traffic arrives on the south arm, and NE-bound traffic arrives on the sw arm.
        ''' </summary>
        Public Function armDirection(movement As Movement) As SimpleDirection

            Select Case movement

                Case Movement.NBU, Movement.NBL, Movement.NBT, Movement.NBR
                    Return SimpleDirection.s
                Case Movement.SBU, Movement.SBL, Movement.SBT, Movement.SBR
                    Return SimpleDirection.n
                Case Movement.EBU, Movement.EBL, Movement.EBT, Movement.EBR
                    Return SimpleDirection.w
                Case Movement.WBU, Movement.WBL, Movement.WBT, Movement.WBR
                    Return SimpleDirection.e

                Case Movement.NEU, Movement.NEL, Movement.NET, Movement.NER
                    Return SimpleDirection.sw
                Case Movement.NWU, Movement.NWL, Movement.NWT, Movement.NWR
                    Return SimpleDirection.se
                Case Movement.SEU, Movement.SEL, Movement.SET, Movement.SER
                    Return SimpleDirection.nw
                Case Movement.SWU, Movement.SWL, Movement.SWT, Movement.SWR
                    Return SimpleDirection.ne
                Case Else
                    Throw New NotImplementedException("Unknown Direction")
            End Select
        End Function

        ''' <summary>
        ''' Gives the side a movement leaves by, from the heading and the turn letter. T keeps the
        ''' heading, R turns clockwise, L turns anticlockwise, and U goes back out on its own arm.
        ''' Examples: NBR leaves e, SBL leaves e, EBR leaves s. For any U movement the result equals
        ''' armDirection, and for any T movement it equals oppositeDirection of armDirection.
        ''' </summary>
        Public Function exitDirection(movement As Movement) As SimpleDirection

            Select Case movement
                Case Movement.NBR, Movement.SBL, Movement.EBT, Movement.WBU
                    Return SimpleDirection.e
                Case Movement.NBU, Movement.SBT, Movement.EBR, Movement.WBL
                    Return SimpleDirection.s
                Case Movement.NBL, Movement.SBR, Movement.EBU, Movement.WBT
                    Return SimpleDirection.w
                Case Movement.NBT, Movement.SBU, Movement.EBL, Movement.WBR
                    Return SimpleDirection.n

                ' Diagonal headings follow the same rule on the rotated compass: NET leaves ne,
                ' NER turns clockwise to se, NEL turns to nw, and NEU returns sw.
                Case Movement.NET, Movement.NWR, Movement.SEL, Movement.SWU
                    Return SimpleDirection.ne
                Case Movement.NER, Movement.NWU, Movement.SET, Movement.SWL
                    Return SimpleDirection.se
                Case Movement.NEU, Movement.NWL, Movement.SER, Movement.SWT
                    Return SimpleDirection.sw
                Case Movement.NEL, Movement.NWT, Movement.SEU, Movement.SWR
                    Return SimpleDirection.nw
                Case Else
                    Throw New NotImplementedException("Unknown Direction")
            End Select
        End Function

        ''' <summary>
        ''' Returns the movement's enum name as text for all 32 values, so a label can be matched
        ''' back to its movement.
        ''' </summary>
        Public Function textLabel(movement As Movement) As String
            Select Case movement
                Case Movement.NBU
                    Return "NBU"
                Case Movement.NBL
                    Return "NBL"
                Case Movement.NBT
                    Return "NBT"
                Case Movement.NBR
                    Return "NBR"
                Case Movement.SBU
                    Return "SBU"
                Case Movement.SBL
                    Return "SBL"
                Case Movement.SBT
                    Return "SBT"
                Case Movement.SBR
                    Return "SBR"
                Case Movement.EBU
                    Return "EBU"
                Case Movement.EBL
                    Return "EBL"
                Case Movement.EBT
                    Return "EBT"
                Case Movement.EBR
                    Return "EBR"
                Case Movement.WBU
                    Return "WBU"

                Case Movement.WBL
                    Return "WBL"
                Case Movement.WBT
                    Return "WBT"
                Case Movement.WBR
                    Return "WBR"

                Case Movement.NEU
                    Return "NEU"
                Case Movement.NEL
                    Return "NEL"
                Case Movement.NET
                    Return "NET"
                Case Movement.NER
                    Return "NER"
                Case Movement.NWU
                    Return "NWU"
                Case Movement.NWL
                    Return "NWL"
                Case Movement.NWT
                    Return "NWT"
                Case Movement.NWR
                    Return "NWR"

                Case Movement.SEU
                    Return "SEU"
                Case Movement.SEL
                    Return "SEL"
                Case Movement.SET
                    Return "SET"
                Case Movement.SER
                    Return "SER"
                Case Movement.SWU
                    Return "SWU"
                Case Movement.SWL
                    Return "SWL"
                Case Movement.SWT
                    Return "SWT"
                Case Movement.SWR
                    Return "SWR"

                Case Else
                    Throw New NotImplementedException("Unknown Item")
            End Select
        End Function

        ''' <summary>
        ''' Builds a new list of all 32 movements on each call. Approaches come in the order E, W,
        ''' N, S, NE, NW, SE, SW, and each group is ordered L, T, R, U. This differs from the enum's
        ''' numeric order (N, S, E, W and U, L, T, R), so code that walks this list must not assume
        ''' it follows enum values.
        ''' </summary>
        Public Shared Function orderedGenums() As List(Of Movement)
            Dim list As New List(Of Movement)
            list.AddRange(New List(Of Movement) From {Movement.EBL, Movement.EBT, Movement.EBR, Movement.EBU})
            list.AddRange(New List(Of Movement) From {Movement.WBL, Movement.WBT, Movement.WBR, Movement.WBU})
            list.AddRange(New List(Of Movement) From {Movement.NBL, Movement.NBT, Movement.NBR, Movement.NBU})
            list.AddRange(New List(Of Movement) From {Movement.SBL, Movement.SBT, Movement.SBR, Movement.SBU})
            list.AddRange(New List(Of Movement) From {Movement.NEL, Movement.NET, Movement.NER, Movement.NEU})
            list.AddRange(New List(Of Movement) From {Movement.NWL, Movement.NWT, Movement.NWR, Movement.NWU})
            list.AddRange(New List(Of Movement) From {Movement.SEL, Movement.SET, Movement.SER, Movement.SEU})
            list.AddRange(New List(Of Movement) From {Movement.SWL, Movement.SWT, Movement.SWR, Movement.SWU})
            Return list
        End Function

        'NB = "North Bound"
        Public Enum Movement
            ''' <summary>
            ''' Values 0 to 31 run in blocks of four per approach, in the order U, L, T, R within
            ''' each block.
            ''' </summary>
            NBU = 0
            NBL = 1
            NBT = 2
            NBR = 3
            SBU = 4
            SBL = 5
            SBT = 6
            SBR = 7
            EBU = 8
            EBL = 9
            EBT = 10
            EBR = 11
            WBU = 12
            WBL = 13
            WBT = 14
            WBR = 15
            NEU = 16
            NEL = 17
            NET = 18
            NER = 19
            NWU = 20
            NWL = 21
            NWT = 22
            NWR = 23
            SEU = 24
            SEL = 25
            ''' <summary>
            ''' Bracketed because SET is a reserved word in Visual Basic; the name still reads as
            ''' SET.
            ''' </summary>
            [SET] = 26
            SER = 27
            SWU = 28
            SWL = 29
            SWT = 30
            SWR = 31
        End Enum

        ''' <summary>
        ''' Carried by StreamLink to tell straight links from diagonal ones.
        ''' </summary>
        Public Enum LinkStyle
            Normal = 0
            Diagonal = 1
        End Enum

        ''' <summary>
        ''' Eight compass points used for arm sides and exit sides; the numeric values do not follow
        ''' a clockwise order.
        ''' </summary>
        Public Enum SimpleDirection
            n = 0
            s = 1
            e = 2
            w = 3
            nw = 4
            ne = 5
            sw = 6
            se = 7
        End Enum

#Region "Reading temp classes"
        ''' <summary>
        ''' Immutable pairing of a traffic stream with the node ids at its two ends, its link style
        ''' and its movement.
        ''' </summary>
        Private Class StreamLink
            Public ReadOnly trafficStream As TrafficStream
            Public ReadOnly fromNode As String
            Public ReadOnly toNode As String
            Public ReadOnly style As LinkStyle
            Public ReadOnly direction As Movement
            Public Sub New(trafficStreamIn As TrafficStream, fromNodeIn As String, toNodeIn As String, styleIn As LinkStyle, directionIn As Movement)
                trafficStream = trafficStreamIn
                fromNode = fromNodeIn
                toNode = toNodeIn
                style = styleIn
                direction = directionIn
            End Sub
        End Class

        ''' <summary>
        ''' Mutable pairing of an arm with its end node ids; every field starts as Nothing until
        ''' assigned.
        ''' </summary>
        Private Class ArmLink
            Public arm As Arm
            Public fromNode As String
            Public toNode As String
        End Class

        ''' <summary>
        ''' Holds one node as read from text. Only X, Y and Z are parsed into numbers, and all other
        ''' attributes are kept as raw strings.
        ''' </summary>
        Public Class SyncroNode
            Public ReadOnly INTID As String
            Public ReadOnly [TYPE] As String
            Public X As Double
            Public Y As Double
            Public Z As Double
            Public ReadOnly DESCRIPTION As String
            Public ReadOnly CBD As String
            Public ReadOnly InsideRadius As String
            Public ReadOnly OutsideRadius As String
            Public ReadOnly RoundaboutLanes As String
            Public ReadOnly cirleSpeed As String
            ''' <summary>
            ''' Filled in the constructor with an empty list for each of the 32 movements, so
            ''' reading by any movement key cannot fail with a missing key.
            ''' </summary>
            Public linkedLinks As Dictionary(Of Movement, List(Of Record)) = New Dictionary(Of Movement, List(Of Record))
            Public allRecords As List(Of Record) = New List(Of Record)
            ''' <summary>
            ''' Starts empty, keyed by string, and the code shown here adds no entries.
            ''' </summary>
            Public arms As Dictionary(Of String, List(Of Record)) = New Dictionary(Of String, List(Of Record))
            Public Sub New(INTIDIn As String, TYPEIn As String, XIn As String, YIn As String, ZIn As String, DESCRIPTIONIn As String, CBDIn As String, InsideRadiusIn As String, OutsideRadiusIn As String, RoundaboutLanesIn As String, CircleSpeedIn As String)
                INTID = INTIDIn
                [TYPE] = TYPEIn
                ' All three coordinates go through normaliseNumber, so the parser's handling of
                ' empty or bad text applies to each of them.
                X = normaliseNumber(XIn)
                Y = normaliseNumber(YIn)
                Z = normaliseNumber(ZIn)
                DESCRIPTION = DESCRIPTIONIn
                CBD = CBDIn
                InsideRadius = InsideRadiusIn
                OutsideRadius = OutsideRadiusIn
                RoundaboutLanes = RoundaboutLanesIn
                cirleSpeed = CircleSpeedIn
                For Each direction In SyncroImport.orderedGenums
                    linkedLinks.Add(direction, New List(Of Record))
                Next
            End Sub
        End Class

        ''' <summary>
        ''' Holds a list of values for a pair of junctions.
        ''' </summary>
        Public Class InterjunctionSplits
            Public InterjnctionA As String
            Public InterjnctionB As String
            Public values As List(Of Double) = New List(Of Double)

            ''' <summary>
            ''' Returns the smallest strictly positive value, with 0.0 doubling as "none found yet".
            ''' Zero and negative entries are skipped. An empty list or one with no positive entry
            ''' gives 0.0. Example: {0, 12.5, 8, -3} gives 8.
            ''' </summary>
            Public Function minActual() As Double
                Dim result As Double = 0.0
                For Each value In values
                    ' Or evaluates both sides here, which does no harm because both are plain
                    ' comparisons. Once result = 0.0 the first positive value is always taken.
                    If value > 0.0 AndAlso (value < result Or result = 0.0) Then
                        result = value
                    End If
                Next
                Return result
            End Function

        End Class

        ''' <summary>
        ''' Immutable name and value pair of strings, kept unparsed.
        ''' </summary>
        Public Class Record
            Public ReadOnly name As String
            Public ReadOnly Value As String
            Public Sub New(nameIn As String, ValueIn As String)
                name = nameIn
                Value = ValueIn
            End Sub
        End Class
        ''' <summary>
        ''' Layout of one junction, keyed by movement or by compass side. No field has an
        ''' initializer, so each dictionary is Nothing until code assigns it.
        ''' </summary>
        Public Class Junction
            Public llinktype As String
            Public linkLengths As Dictionary(Of Movement, Double)
            Public LinkLanes As Dictionary(Of Movement, Double)
            Public oddArmsByArm As Dictionary(Of SimpleDirection, String)
            Public linkstrageGroups As Dictionary(Of Movement, LinkGroup)
            Public intoArms As Dictionary(Of SimpleDirection, Arm)
            Public outOfArms As Dictionary(Of SimpleDirection, Arm)
            Public yieldSigns As Dictionary(Of Movement, TrafficStream)
        End Class

        ''' <summary>
        ''' Plain field holder with no logic; numeric fields start at 0 and the type string starts
        ''' as Nothing.
        ''' </summary>
        Public Class LinkGroup
            Public v As Integer
            Public lane As Double
            Public r As Boolean
            Public [type] As String
            Public x As Double
            Public y As Double
            Public z As Double
        End Class
#End Region
    End Class

End Namespace
