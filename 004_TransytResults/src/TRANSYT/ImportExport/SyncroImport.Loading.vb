' Turns a Synchro export into a new TRANSYT data file in two passes that share instance state.
' ReadSyncroFile parses the file into _nodes, whose SyncroNode entries collect each row's records
' by approach and by movement, and sets _lengthScale. BuildNetwork then builds the network from
' those nodes alone, so it must run after reading. While building, each movement tied to a stream
' is logged as a StreamLink with its upstream node. Only once every node is built does
' AddStreamSources match those links to give each stream its sources, because an upstream junction
' may be built after its downstream one.
Imports TRANSYTDataModel.TRANSYTData
Imports TransytImport
Imports TRANSYT.DataFileNS
Imports Localisation
Imports App.Common
Imports Utilities

Namespace TRANSYT.ImportExport
    ''' <summary>
    ''' Reads a Synchro UTDF CSV file and builds its network. The file holds sections headed
    ''' [Network], [Nodes], [Links] and [Lanes]; in each, a title line and a header row come before
    ''' the data rows. [Nodes] rows give INTID, TYPE, X, Y, Z, DESCRIPTION, ... ; [Links] and [Lanes]
    ''' rows give a record name and a node ID, then one value per approach (NB, SB, ...) or per
    ''' movement (NBL, NBT, ...). Every junction node (type 0 signalised, 3 unsignalised, 4
    ''' roundabout; external and bend nodes are not junctions) becomes a traffic node. Each approach
    ''' with lanes becomes an arm entering the node, and each movement with lanes a traffic stream
    ''' on it; a movement without lanes of its own rides with another stream of its approach. A
    ''' stream is fed by the streams of its upstream junction whose movements leave towards it.
    ''' </summary>
    Partial Public Class SyncroImport

        ''' <summary>
        ''' Synchro nodes keyed by INTID; a later node row with the same INTID is ignored. [Links]
        ''' and [Lanes] rows whose node ID is not a key here are dropped, so node rows must be read
        ''' before the rows that refer to them.
        ''' </summary>
        Private ReadOnly _nodes As New Dictionary(Of String, SyncroNode)
        ''' <summary>
        ''' Factor that turns the file's distances and coordinates into metres. It stays 1.0 unless
        ''' [Network] has METRIC 0, which sets 0.3048, so a 100 ft distance becomes 30.48 m.
        ''' </summary>
        Private _lengthScale As Double = 1.0

        ''' <summary>
        ''' The file is read before any data file is created, so an unreadable file, or one with no
        ''' nodes, throws without leaving a half-built file. The new file is marked dirty, which
        ''' means it must be saved under its generated name.
        ''' </summary>
        Public Function LoadDataFile(filePath As String, silent As Boolean) As Framework.DataFileNS.DataFile Implements IDataFileLoader.LoadDataFile
            ReadSyncroFile(filePath)

            Dim transytFile As New DataFileTransyt(False)
            ' The source path is set first only so that the new name and folder can be taken from
            ' it. For example, net.csv gives "Import of net" plus the application's extension, in
            ' the same folder, and GetAFileName settles the final name.
            transytFile.FileName.FileName = filePath
            transytFile.Data.AttFileOrigin.Value = "Import from Synchro"
            Dim newFileName As String = String.Format(Translator.Translate("Import of {0}{1}"), transytFile.FileName.FileNameNoExtensionOrPath, AppHost.ElvitroApplication.FileExtension)
            transytFile.FileName.FileName = AppState.FileManager.GetAFileName(IO.Path.Combine(transytFile.FileName.Path, newFileName))
            transytFile.SetDirty()

            BuildNetwork(transytFile.TransytData)
            transytFile.RaiseRefresh(True, Nothing)

            DataModelUtilities.UtilDataModelValidation.CheckMinMax(transytFile, Not silent)
            Return transytFile
        End Function

#Region "Reading"
        ''' <summary>
        ''' Reads the file as a line-by-line state machine. A bracketed line switches the section
        ''' and drops the header, so each section needs its own header row, and lines before that
        ''' row (the title) are skipped. Blank lines are ignored everywhere. Rows of sections other
        ''' than NETWORK, NODES, LINKS and LANES are read but dropped.
        ''' </summary>
        Private Sub ReadSyncroFile(filePath As String)
            Dim section As String = ""
            Dim header As List(Of String) = Nothing
            For Each fileLine As String In IO.File.ReadAllLines(filePath)
                If fileLine.Trim() = "" Then Continue For
                If fileLine.Trim().StartsWith("[") Then
                    ' For example, "[Lanes]" gives LANES, so section names match whatever their
                    ' case.
                    section = fileLine.Trim().Trim("["c, "]"c).ToUpperInvariant()
                    header = Nothing
                    Continue For
                End If

                ' SplitCsvLine always returns at least one field, so fields(0) can be read without
                ' a count check.
                Dim fields As List(Of String) = SplitCsvLine(fileLine)
                If header Is Nothing Then
                    ' The title line comes before the header row, which starts INTID or RECORDNAME.
                    If fields(0).ToUpperInvariant() = "INTID" OrElse fields(0).ToUpperInvariant() = "RECORDNAME" Then
                        header = fields
                    End If
                    Continue For
                End If

                ' Every data row is read against the header row of its own section, which gives
                ' the column names.
                Select Case section
                    Case "NETWORK"
                        ' Metric 0 means distances and coordinates are in feet.
                        If fields(0).ToUpperInvariant() = "METRIC" AndAlso fields.Count > 1 AndAlso fields(1) = "0" Then
                            _lengthScale = 0.3048
                        End If
                    Case "NODES"
                        ReadNodeRow(header, fields)
                    Case "LINKS", "LANES"
                        ReadMovementRow(section, header, fields)
                End Select
            Next

            ' Only [Nodes] rows fill _nodes, so a file without that section, or whose node rows
            ' all have an empty INTID, fails here.
            If _nodes.Count = 0 Then
                Throw New Exception(Translator.Translate("The file holds no Synchro nodes ([Nodes] section)."))
            End If
        End Sub

        ''' <summary>
        ''' Columns are found by name in the header, with spaces removed from the header and case
        ''' ignored, so "Inside Radius" matches InsideRadius. A missing column, or a row too short
        ''' to reach it, gives "". A blank X, Y or Z becomes "0". A row with an empty or repeated
        ''' INTID is dropped, so the first row for an ID wins.
        ''' </summary>
        Private Sub ReadNodeRow(header As List(Of String), fields As List(Of String))
            Dim column = Function(name As String) As String
                             Dim index As Integer = header.FindIndex(Function(h) String.Equals(h.Replace(" ", ""), name, StringComparison.OrdinalIgnoreCase))
                             If index < 0 OrElse index >= fields.Count Then Return ""
                             Return fields(index)
                         End Function
            Dim coordinate = Function(name As String) As String
                                 Return If(column(name) = "", "0", column(name))
                             End Function

            Dim node As New SyncroNode(column("INTID"), column("TYPE"), coordinate("X"), coordinate("Y"), coordinate("Z"), column("DESCRIPTION"),
                                       column("CBD"), column("InsideRadius"), column("OutsideRadius"), column("RoundaboutLanes"), column("CircleSpeed"))
            If node.INTID <> "" AndAlso Not _nodes.ContainsKey(node.INTID) Then
                _nodes.Add(node.INTID, node)
            End If
        End Sub

        ''' <summary>
        ''' Cell 0 names the record (such as Lanes or Volume) and cell 1 the node. Each non-empty
        ''' cell from index 2 becomes a Record filed under its column heading. In [Links] the
        ''' heading is an approach, whose list is created on first use. In [Lanes] the heading is
        ''' parsed into a Movement, ignoring case; a heading that does not parse stays only in
        ''' allRecords. Cells beyond the shorter of the header and the row are ignored.
        ''' </summary>
        Private Sub ReadMovementRow(section As String, header As List(Of String), fields As List(Of String))
            If fields.Count < 2 OrElse Not _nodes.ContainsKey(fields(1)) Then Return
            Dim node As SyncroNode = _nodes(fields(1))

            For index As Integer = 2 To Math.Min(header.Count, fields.Count) - 1
                If fields(index) = "" Then Continue For
                Dim record As New Record(fields(0), fields(index))
                node.allRecords.Add(record)
                If section = "LINKS" Then
                    If Not node.arms.ContainsKey(header(index)) Then
                        node.arms.Add(header(index), New List(Of Record))
                    End If
                    node.arms(header(index)).Add(record)
                Else
                    Dim movement As Movement
                    If [Enum].TryParse(header(index), True, movement) Then
                        node.linkedLinks(movement).Add(record)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Splits on commas outside double quotes; quotes are dropped and fields trimmed.
        ''' </summary>
        Private Shared Function SplitCsvLine(fileLine As String) As List(Of String)
            ' Each double quote toggles the quoted state, so a doubled quote drops both
            ' characters. For example, a,"b,c", d gives a, b,c and d.
            Dim fields As New List(Of String)
            Dim field As New Text.StringBuilder
            Dim quoted As Boolean = False
            For Each character As Char In fileLine
                If character = """"c Then
                    quoted = Not quoted
                ElseIf character = ","c AndAlso Not quoted Then
                    fields.Add(field.ToString().Trim())
                    field.Clear()
                Else
                    field.Append(character)
                End If
            Next
            fields.Add(field.ToString().Trim())
            Return fields
        End Function

        ''' <summary>
        ''' Returns the first record whose name matches, ignoring case. A Nothing list or no match
        ''' gives "", which callers treat as a missing value.
        ''' </summary>
        Private Shared Function RecordValue(records As List(Of Record), name As String) As String
            If records Is Nothing Then Return ""
            For Each record In records
                If String.Equals(record.name, name, StringComparison.OrdinalIgnoreCase) Then Return record.Value
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The [Links] records of the approach a movement belongs to: "NB" for NBL, NBT, NBR, NBU.
        ''' </summary>
        Private Function ApproachRecords(node As SyncroNode, movement As Movement) As List(Of Record)
            Dim records As List(Of Record) = Nothing
            ' The approach is the first two characters of the movement's label. An approach with
            ' no [Links] records gives Nothing, which RecordValue turns into "".
            node.arms.TryGetValue(textLabel(movement).Substring(0, 2), records)
            Return records
        End Function
#End Region

#Region "Building the network"
        ''' <summary>
        ''' Links, arms, controller streams, traffic nodes and the optimisation order are cleared
        ''' first, so the network holds only the imported junctions. Arms are numbered across the
        ''' whole network, not per node. Within a node, movements are walked in orderedGenums order
        ''' twice: first to create arms and streams for movements with lanes, then to tie every
        ''' movement to a stream for links and volumes.
        ''' </summary>
        Private Sub BuildNetwork(data As TRANSYTDATA)
            data.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = New List(Of String)
            data.Network.Links.Links.Clear()
            data.Network.Arms.Arms.Clear()
            data.Network.ControllerStreams.ControllerStreams.Clear()
            data.Network.TrafficNodes.TrafficNodes.Clear()

            ' One entry per movement tied to a stream; several movements may share one stream.
            Dim streamLinks As New List(Of StreamLink)
            ' Total Volume of all movements carried by each stream.
            Dim volumes As New Dictionary(Of TrafficStream, Double)
            Dim armNumber As Integer = 0

            For Each node As SyncroNode In _nodes.Values
                ' External (1) and bend (2) nodes are not junctions.
                If node.TYPE = "1" OrElse node.TYPE = "2" Then Continue For

                Dim trafficNode As New TrafficNode(data.Network.TrafficNodes)
                trafficNode.UniqueID.Value = node.INTID
                trafficNode.Name.Value = node.DESCRIPTION
                ' Z is not used; X and Y are scaled to metres.
                trafficNode.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(node.X * _lengthScale, node.Y * _lengthScale, 0.0)
                data.Network.TrafficNodes.TrafficNodes.Add(trafficNode)

                ' One arm per approach direction of this node, so all laned movements of an
                ' approach share it.
                Dim junction As New Junction With {.intoArms = New Dictionary(Of SimpleDirection, Arm)}
                Dim nodeStreams As New Dictionary(Of Movement, TrafficStream)
                Dim movementsWithoutLanes As New List(Of Movement)

                For Each movement As Movement In orderedGenums()
                    Dim records As List(Of Record) = node.linkedLinks(movement)
                    If records.Count = 0 Then Continue For
                    ' A movement whose Lanes value is missing, zero or negative gets no stream of
                    ' its own and is left for the second pass.
                    If RecordValue(records, "Lanes") = "" OrElse normaliseNumberToInt(RecordValue(records, "Lanes")) <= 0 Then
                        movementsWithoutLanes.Add(movement)
                        Continue For
                    End If

                    Dim arm As Arm = Nothing
                    If Not junction.intoArms.TryGetValue(armDirection(movement), arm) Then
                        armNumber += 1
                        arm = New Arm(data.Network.Arms)
                        ' A new arm comes with a default stream; the file's movements replace it.
                        arm.TrafficStreams.TrafficStreams.Clear()
                        ' The counter is shared by all nodes: if the first junction has three
                        ' approaches, the second junction's first arm is 4.
                        CType(arm, Core.IUniquelyIdentified).UniqueID.Value = CStr(armNumber)
                        arm.TrafficNode.Value = node.INTID
                        arm.Name.Value = RecordValue(ApproachRecords(node, movement), "Name")
                        data.Network.Arms.Arms.Add(arm)
                        junction.intoArms.Add(armDirection(movement), arm)
                    End If

                    Dim stream As New TrafficStream(arm.TrafficStreams)
                    ' Streams are numbered 1, 2, ... within their arm in the order their movements
                    ' are met. The count is taken before Add, so the first stream gets 1.
                    CType(stream, Core.IUniquelyIdentified).UniqueID.Value = CStr(arm.TrafficStreams.TrafficStreams.Count + 1)
                    stream.Name.Value = textLabel(movement)
                    arm.TrafficStreams.TrafficStreams.Add(stream)
                    nodeStreams.Add(movement, stream)
                    SetUpStream(data, node, movement, stream)
                Next

                ' A movement without lanes of its own (a shared turn) rides with another stream
                ' of its approach.
                For Each movement As Movement In orderedGenums()
                    Dim stream As TrafficStream = Nothing
                    ' A movement without its own stream asks findOtherStream. Only a movement that
                    ' has lane records but no lanes passes its whole approach; one with no records
                    ' at all passes an empty list. A movement still without a stream adds neither
                    ' link nor volume.
                    If Not nodeStreams.TryGetValue(movement, stream) Then
                        Dim approach As List(Of Movement) = orderedGenums().Where(Function(m) armDirection(m) = armDirection(movement)).ToList()
                        stream = findOtherStream(nodeStreams, movement, If(movementsWithoutLanes.Contains(movement), approach, New List(Of Movement)))
                    End If
                    If stream Is Nothing Then Continue For

                    Dim records As List(Of Record) = node.linkedLinks(movement)
                    ' The movement's own Up Node is used first, then the approach's Up ID from
                    ' [Links]. An empty result still adds a link.
                    Dim upstreamNode As String = RecordValue(records, "Up Node")
                    If upstreamNode = "" Then upstreamNode = RecordValue(ApproachRecords(node, movement), "Up ID")
                    streamLinks.Add(New StreamLink(stream, upstreamNode, node.INTID, LinkStyle.Normal, movement))

                    ' Volumes of all movements on one stream add up. For example, if a lane-less
                    ' NBR with 50 rides on the NBT stream with 400, the stream gets 450.
                    If RecordValue(records, "Volume") <> "" Then
                        If Not volumes.ContainsKey(stream) Then volumes.Add(stream, 0.0)
                        volumes(stream) += normaliseNumber(RecordValue(records, "Volume"))
                    End If
                Next
            Next

            For Each streamVolume In volumes
                ' The summed volume goes into the first flow entry as a per-hour flow; a stream
                ' without that entry gets no flow.
                Dim flow As TransytResults.FlowSummary = streamVolume.Key.Flowss(1)
                If flow IsNot Nothing Then
                    flow.TotalFlow.Value = New Cpdm.Units.FlowValue(streamVolume.Value, Cpdm.Units.Kind.Hours)
                End If
            Next

            ' The cache is refreshed before AddStreamSources, which reads each stream's DisplayID,
            ' and again after the sources are added.
            data.RefreshCache()
            AddStreamSources(streamLinks)
            data.RefreshCache()
        End Sub

        ''' <summary>
        ''' Lengths, saturation flow and signal control of a stream from its [Lanes] and [Links]
        ''' records.
        ''' </summary>
        Private Sub SetUpStream(data As TRANSYTDATA, node As SyncroNode, movement As Movement, stream As TrafficStream)
            ' The length comes from the approach's Distance, scaled to metres, with automatic
            ' length switched off. The saturation flow comes from the movement's SatFlow, entered
            ' directly in PCU per hour. A missing, zero or negative value leaves the stream's own
            ' setting.
            Dim records As List(Of Record) = node.linkedLinks(movement)

            Dim distance As String = RecordValue(ApproachRecords(node, movement), "Distance")
            If distance <> "" AndAlso normaliseNumber(distance) > 0 Then
                stream.AutoLength.Value = False
                stream.Length.Value = New FrameworkModelUnits.UnitDistance(normaliseNumber(distance) * _lengthScale, Cpdm.Units.Phase.Metre)
            End If

            Dim saturationFlow As String = RecordValue(records, "SatFlow")
            If saturationFlow <> "" AndAlso normaliseNumber(saturationFlow) > 0 Then
                stream.HasRestrictedFlow.Value = True
                stream.SaturationFlowSource.Value = TransytResults.SaturationFlowSourceSetting.SaturationFlowSource.DirectlyEntered
                stream.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(normaliseNumber(saturationFlow), Cpdm.Units.Kind.Hours)
            End If

            ' Signalised nodes (type 0) control their streams by the movement's first protected
            ' phase, else its first permitted phase; the controller stream is named after the node.
            Dim phaseId As String = RecordValue(records, "Phase1")
            If phaseId = "" Then phaseId = RecordValue(records, "PermPhase1")
            ' Streams of other node types, and signalised ones whose movement has no phase, end up
            ' not signal controlled, though the length and flow above are still set.
            If node.TYPE <> "0" OrElse phaseId = "" Then
                stream.IsSignalControlled.Value = False
                Return
            End If

            ' Each node has one controller stream, named by its INTID and created with its default
            ' phases removed on its first signalised stream. Each distinct phase ID is added once,
            ' so two movements on the same phase share it.
            Dim controllerStream As ControllerStream = data.Network.GetControllerStream(node.INTID)
            If controllerStream Is Nothing Then
                controllerStream = New ControllerStream(data.Network.ControllerStreams)
                controllerStream.UniqueID.Value = node.INTID
                controllerStream.Phases.Phases.Clear()
                data.Network.ControllerStreams.ControllerStreams.Add(controllerStream)
            End If
            If controllerStream.Phases.Phases.FirstOrDefault(Function(p) p.UniqueID.Value = phaseId) Is Nothing Then
                Dim phase As New SignalPhase(controllerStream.Phases)
                phase.UniqueID.Value = phaseId
                controllerStream.Phases.Phases.Add(phase)
            End If

            stream.HasRestrictedFlow.Value = True
            stream.IsSignalControlled.Value = True
            stream.Signals.ControllerStream.Value = node.INTID
            stream.Signals.Phase.Value = phaseId
        End Sub

        ''' <summary>
        ''' Traffic reaching a junction from its side d left the upstream junction travelling
        ''' opposite to d, so each stream is fed by the upstream junction's streams whose movements
        ''' leave that way.
        ''' </summary>
        Private Sub AddStreamSources(streamLinks As List(Of StreamLink))
            ' Every link is compared with every other link, so the cost grows with the square of
            ' the number of movements. Only an upstream link whose toNode is the downstream link's
            ' fromNode can feed it.
            For Each downstream As StreamLink In streamLinks
                Dim leavingDirection As SimpleDirection = oppositeDirection(armDirection(downstream.direction))
                For Each upstream As StreamLink In streamLinks
                    If upstream.toNode <> downstream.fromNode OrElse exitDirection(upstream.direction) <> leavingDirection Then Continue For

                    ' Sources are keyed by the upstream stream's DisplayID. The check below stops
                    ' a second source for the same stream, which would otherwise arise when
                    ' several movements share a stream at either end.
                    Dim upstreamId As String = upstream.trafficStream.DisplayID.ToString()
                    Dim sources As TrafficStreamSources = downstream.trafficStream.Sources
                    If sources.Sources.Any(Function(s) s.SourceTrafficStream.Value = upstreamId) Then Continue For

                    Dim source As New TrafficStreamSourcesSource(sources)
                    source.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream
                    source.SourceTrafficStream.Value = upstreamId
                    sources.Sources.Add(source)
                Next
            Next
        End Sub
#End Region

    End Class
End Namespace
