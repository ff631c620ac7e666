' Builds lookup tables of how links, traffic streams and pedestrian crossing links in a TRANSYT
' data set feed one another, so callers can walk the network upstream or downstream without
' rescanning the data. Each source entry stored on a link or stream acts as a connector: it is
' recorded in the upstream and downstream lists of the objects it joins, and mapped to the object
' it comes from and the object it feeds. BuildIndexes must run before any property is read; it
' registers every object first, then resolves sources by ID in later passes, and finally hands
' over to RefreshCrossingSources, which adds pedestrian crossing links into the same shared
' connector maps.
Imports Core
Imports Framework.DataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    Public Class ConnectionIndex

        ''' <summary>
        ''' Keyed by link; each list holds source entries of other links that name this link, i.e.
        ''' connections leaving it towards links.
        ''' </summary>
        Private privateLinkDownstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public ReadOnly Property LinkDownstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))
            Get
                Return privateLinkDownstreamLinks
            End Get
        End Property

        ''' <summary>
        ''' Keyed by link; each list holds source entries of traffic streams that name this link as
        ''' their source.
        ''' </summary>
        Private privateLinkDownstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public ReadOnly Property LinkDownstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))
            Get
                Return privateLinkDownstreamTrafficstreams
            End Get
        End Property

        ''' <summary>
        ''' Keyed by link; each list holds the link's own Link-type source entries whose named link
        ''' was found.
        ''' </summary>
        Private privateLinkUpstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public ReadOnly Property LinkUpstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))
            Get
                Return privateLinkUpstreamLinks
            End Get
        End Property

        ''' <summary>
        ''' Keyed by link; holds the link's own TrafficStream-type source entries, which is why its
        ''' element type is LinkSourcesSource rather than a traffic stream source.
        ''' </summary>
        Private privateLinkUpstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public ReadOnly Property LinkUpstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.Link, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))
            Get
                Return privateLinkUpstreamTrafficstreams
            End Get
        End Property

        ''' <summary>
        ''' Keyed by traffic stream; each list holds source entries of links that name this stream.
        ''' </summary>
        Private privateTrafficstreamDownstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))

        Public ReadOnly Property TrafficstreamDownstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource))
            Get
                Return privateTrafficstreamDownstreamLinks
            End Get
        End Property

        Private privateTrafficstreamDownstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public ReadOnly Property TrafficstreamDownstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))
            Get
                Return privateTrafficstreamDownstreamTrafficstreams
            End Get
        End Property

        ''' <summary>
        ''' Keyed by traffic stream; holds the stream's own Link-type source entries, including
        ''' those whose named link is not found.
        ''' </summary>
        Private privateTrafficstreamUpstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public ReadOnly Property TrafficstreamUpstreamLinks As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))
            Get
                Return privateTrafficstreamUpstreamLinks
            End Get
        End Property

        Private privateTrafficstreamUpstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))

        Public ReadOnly Property TrafficstreamUpstreamTrafficstreams As Dictionary(Of TRANSYTDataModel.TRANSYTData.TrafficStream, List(Of TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource))
            Get
                Return privateTrafficstreamUpstreamTrafficstreams
            End Get
        End Property

        ''' <summary>
        ''' Maps each connector (a source entry) to the link, stream or crossing link that owns it
        ''' and is fed by it.
        ''' </summary>
        Private privateDownstreamItem As Dictionary(Of IConnectable, IisConnectableObject)

        Public ReadOnly Property DownstreamItem As Dictionary(Of IConnectable, IisConnectableObject)
            Get
                Return privateDownstreamItem
            End Get
        End Property

        ''' <summary>
        ''' Shared across links, traffic streams and crossing links; each list holds connectors
        ''' leaving that object.
        ''' </summary>
        Private privateDownstreamConnectors As Dictionary(Of IisConnectableObject, List(Of IConnectable))

        Public ReadOnly Property DownstreamConnectors As Dictionary(Of IisConnectableObject, List(Of IConnectable))
            Get
                Return privateDownstreamConnectors
            End Get
        End Property

        ''' <summary>
        ''' Maps each connector to the object it draws from; only connectors whose reference
        ''' resolved appear here.
        ''' </summary>
        Private privateUpstreamItem As Dictionary(Of IConnectable, IisConnectableObject)

        Public ReadOnly Property UpstreamItem As Dictionary(Of IConnectable, IisConnectableObject)
            Get
                Return privateUpstreamItem
            End Get
        End Property

        Private privateUpstreamConnectors As Dictionary(Of IisConnectableObject, List(Of IConnectable))

        Public ReadOnly Property UpstreamConnectors As Dictionary(Of IisConnectableObject, List(Of IConnectable))
            Get
                Return privateUpstreamConnectors
            End Get
        End Property


        ''' <summary>
        ''' Leaves every dictionary as Nothing, so each property returns Nothing until BuildIndexes
        ''' has run.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Registers every link and traffic stream with empty lists first, so the later source
        ''' passes can index any object regardless of the order it appears in the data.
        ''' </summary>
        Public Sub BuildIndexes(ByVal data As TRANSYTDATA)

            ' Links are found by UniqueID value but traffic streams by DisplayID text, so a
            ' source's SourceTrafficStream must hold the display ID to resolve.
            Dim linkLookup As New Dictionary(Of String, Link)
            Dim trafficstreamLookup As New Dictionary(Of String, TrafficStream)

            ' Every call replaces all dictionaries with new instances, so references obtained from
            ' an earlier build keep the old contents.
            privateLinkDownstreamLinks = New Dictionary(Of Link, List(Of LinkSourcesSource))
            privateLinkDownstreamTrafficstreams = New Dictionary(Of Link, List(Of TrafficStreamSourcesSource))
            privateLinkUpstreamLinks = New Dictionary(Of Link, List(Of LinkSourcesSource))
            privateLinkUpstreamTrafficstreams = New Dictionary(Of Link, List(Of LinkSourcesSource))

            privateTrafficstreamDownstreamLinks = New Dictionary(Of TrafficStream, List(Of LinkSourcesSource))
            privateTrafficstreamDownstreamTrafficstreams = New Dictionary(Of TrafficStream, List(Of TrafficStreamSourcesSource))
            privateTrafficstreamUpstreamLinks = New Dictionary(Of TrafficStream, List(Of TrafficStreamSourcesSource))
            privateTrafficstreamUpstreamTrafficstreams = New Dictionary(Of TrafficStream, List(Of TrafficStreamSourcesSource))

            privateDownstreamItem = New Dictionary(Of IConnectable, IisConnectableObject)
            privateDownstreamConnectors = New Dictionary(Of IisConnectableObject, List(Of IConnectable))

            privateUpstreamItem = New Dictionary(Of IConnectable, IisConnectableObject)
            privateUpstreamConnectors = New Dictionary(Of IisConnectableObject, List(Of IConnectable))

            For Each currentLink In data.Network.Links.Links

                ' Dictionary.Add throws ArgumentException if two links share a UniqueID value.
                linkLookup.Add(currentLink.UniqueID.Value, currentLink)

                LinkDownstreamLinks.Add(currentLink, New List(Of LinkSourcesSource))
                LinkDownstreamTrafficstreams.Add(currentLink, New List(Of TrafficStreamSourcesSource))
                LinkUpstreamLinks.Add(currentLink, New List(Of LinkSourcesSource))
                LinkUpstreamTrafficstreams.Add(currentLink, New List(Of LinkSourcesSource))

                ' Links and streams share these two maps as IisConnectableObject keys, so the same
                ' object cannot be registered twice.
                DownstreamConnectors.Add(currentLink, New List(Of IConnectable))
                UpstreamConnectors.Add(currentLink, New List(Of IConnectable))

            Next

            For Each currentArm In data.Network.Arms.Arms

                For Each currentStream In currentArm.TrafficStreams.TrafficStreams

                    ' Two streams on different arms with the same DisplayID text make this Add
                    ' throw.
                    trafficstreamLookup.Add(currentStream.DisplayID.ToString, currentStream)

                    TrafficstreamDownstreamLinks.Add(currentStream, New List(Of LinkSourcesSource))
                    TrafficstreamDownstreamTrafficstreams.Add(currentStream, New List(Of TrafficStreamSourcesSource))
                    TrafficstreamUpstreamLinks.Add(currentStream, New List(Of TrafficStreamSourcesSource))
                    TrafficstreamUpstreamTrafficstreams.Add(currentStream, New List(Of TrafficStreamSourcesSource))

                    DownstreamConnectors.Add(currentStream, New List(Of IConnectable))
                    UpstreamConnectors.Add(currentStream, New List(Of IConnectable))

                Next

            Next

            For Each currentLink In data.Network.Links.Links

                For Each source In currentLink.Sources.Sources
                    Select Case source.SourceType.Value
                        Case SourceTypeProperty.SourceTypeKind.Link
                            ' A Link source naming an unknown link is skipped entirely and appears
                            ' in no dictionary.
                            If linkLookup.ContainsKey(source.SourceLink.Value) Then
                                Dim sourceLink As Link = linkLookup(source.SourceLink.Value)
                                ' Example: link B with a source naming link A adds that entry to
                                ' B's upstream lists and A's downstream lists, with UpstreamItem
                                ' giving A and DownstreamItem giving B.
                                LinkUpstreamLinks(currentLink).Add(source)
                                UpstreamConnectors(currentLink).Add(source)
                                ' Add throws if the same source object is met twice, as each
                                ' connector may map to only one owner.
                                DownstreamItem.Add(source, currentLink)
                                LinkDownstreamLinks(sourceLink).Add(source)
                                DownstreamConnectors(sourceLink).Add(source)
                                UpstreamItem.Add(source, sourceLink)
                            End If
                        Case SourceTypeProperty.SourceTypeKind.TrafficStream
                            If trafficstreamLookup.ContainsKey(source.SourceTrafficStream.Value) Then
                                Dim sourceTS As TrafficStream = trafficstreamLookup(source.SourceTrafficStream.Value)
                                LinkUpstreamTrafficstreams(currentLink).Add(source)
                                UpstreamConnectors(currentLink).Add(source)
                                DownstreamItem.Add(source, currentLink)
                                TrafficstreamDownstreamLinks(sourceTS).Add(source)
                                DownstreamConnectors(sourceTS).Add(source)
                                UpstreamItem.Add(source, sourceTS)
                            End If
                        ' Uniform sources have no upstream object, so nothing is recorded for
                        ' them.
                        Case SourceTypeProperty.SourceTypeKind.Uniform
                        Case Else
                            ' Any other kind aborts the build, leaving the dictionaries partly
                            ' filled.
                            Throw New Exception("Unknown Source Type")
                    End Select
                Next
            Next


            For Each currentArm In data.Network.Arms.Arms
                For Each currentStream In currentArm.TrafficStreams.TrafficStreams
                    For Each source In currentStream.Sources.Sources
                        Select Case source.SourceType.Value
                            Case SourceTypeNode.SourceKind.TrafficStream
                                ' Unlike the link pass, the upstream side is recorded before the
                                ' lookup, so an unresolved stream source still shows in the
                                ' stream's upstream lists and DownstreamItem but has no
                                ' UpstreamItem entry.
                                TrafficstreamUpstreamTrafficstreams(currentStream).Add(source)
                                UpstreamConnectors(currentStream).Add(source)
                                DownstreamItem.Add(source, currentStream)
                                If trafficstreamLookup.ContainsKey(source.SourceTrafficStream.Value) Then
                                    Dim sourceTS As TrafficStream = trafficstreamLookup(source.SourceTrafficStream.Value)
                                    TrafficstreamDownstreamTrafficstreams(sourceTS).Add(source)
                                    DownstreamConnectors(sourceTS).Add(source)
                                    UpstreamItem.Add(source, sourceTS)
                                End If
                            Case SourceTypeNode.SourceKind.Link
                                TrafficstreamUpstreamLinks(currentStream).Add(source)
                                UpstreamConnectors(currentStream).Add(source)
                                DownstreamItem.Add(source, currentStream)
                                If linkLookup.ContainsKey(source.SourceLink.Value) Then
                                    Dim sourceLink As Link = linkLookup(source.SourceLink.Value)
                                    LinkDownstreamTrafficstreams(sourceLink).Add(source)
                                    DownstreamConnectors(sourceLink).Add(source)
                                    UpstreamItem.Add(source, sourceLink)
                                End If
                            Case Else
                                ' Traffic stream sources must be TrafficStream or Link; any other
                                ' kind aborts with the dictionaries partly filled.
                                Throw New NotImplementedException("Unknown Source Type")
                        End Select
                    Next
                Next
            Next

            ' Add pedestrian crossing sources
            RefreshCrossingSources(data)

        End Sub
        ''' <summary>
        ''' Registers each crossing side's entry and exit links in the shared connector maps, then
        ''' links entry-link sources to exit links and exit-link sources to entry links. It must run
        ''' after BuildIndexes has created the shared dictionaries, which it only adds to.
        ''' </summary>
        Private Sub RefreshCrossingSources(ByVal data As TRANSYTDATA)

            Dim entryLinkLookup As New Dictionary(Of String, EntryLink)
            Dim exitLinkLookup As New Dictionary(Of String, ExitLink)
            Dim exitLinkenterLinkSource As New Dictionary(Of ExitLink, List(Of EntryLinkSourcesSource))

            Dim entryLinkSources As New Dictionary(Of EntryLink, List(Of ExitLinkSourcesSource))
            Dim entryLinkenterLinkSource As New Dictionary(Of EntryLink, List(Of EntryLinkSourcesSource))


            Dim exitLinkSources As New Dictionary(Of ExitLink, List(Of ExitLinkSourcesSource))

            For Each pedCrossing In data.Network.PedestrianCrossings.PedestrianCrossings
                For Each crossing In pedCrossing.Sides

                    ' The guard lets several sides share one entry or exit link in the lookups
                    ' without an exception.
                    If Not entryLinkLookup.ContainsKey(crossing.EntryLink.UniqueID.Value) Then
                        entryLinkLookup.Add(crossing.EntryLink.UniqueID.Value, crossing.EntryLink)
                    End If
                    If Not exitLinkLookup.ContainsKey(crossing.ExitLink.UniqueID.Value) Then
                        exitLinkLookup.Add(crossing.ExitLink.UniqueID.Value, crossing.ExitLink)
                    End If


                    ' These Adds have no guard, so an entry or exit link used by two sides, or
                    ' already registered as a network link in the connector maps, throws
                    ' ArgumentException.
                    exitLinkenterLinkSource.Add(crossing.ExitLink, New List(Of EntryLinkSourcesSource))

                    entryLinkSources.Add(crossing.EntryLink, New List(Of ExitLinkSourcesSource))
                    entryLinkenterLinkSource.Add(crossing.EntryLink, New List(Of EntryLinkSourcesSource))


                    exitLinkSources.Add(crossing.ExitLink, New List(Of ExitLinkSourcesSource))

                    DownstreamConnectors.Add(crossing.EntryLink, New List(Of IConnectable))
                    DownstreamConnectors.Add(crossing.ExitLink, New List(Of IConnectable))
                    UpstreamConnectors.Add(crossing.EntryLink, New List(Of IConnectable))
                    UpstreamConnectors.Add(crossing.ExitLink, New List(Of IConnectable))


                Next
            Next

            For Each pedCrossing In data.Network.PedestrianCrossings.PedestrianCrossings
                For Each crossing In pedCrossing.Sides

                    ' Entry link sources are resolved only against crossing exit links; a name
                    ' matching no exit link is skipped.
                    For Each source In crossing.EntryLink.Sources.Sources
                        Select Case source.SourceType.Value
                            Case SourceTypeProperty.SourceTypeKind.Link
                                If exitLinkLookup.ContainsKey(source.SourceLink.Value) Then

                                    Dim sourceLink As ExitLink = exitLinkLookup(source.SourceLink.Value)

                                    entryLinkenterLinkSource(crossing.EntryLink).Add(source)
                                    ' Only the shared UpstreamConnectors, DownstreamItem,
                                    ' DownstreamConnectors and UpstreamItem maps reach callers;
                                    ' the per-crossing dictionaries here are local to this method.
                                    UpstreamConnectors(crossing.EntryLink).Add(source)
                                    DownstreamItem.Add(source, crossing.EntryLink)

                                    exitLinkenterLinkSource(sourceLink).Add(source)
                                    DownstreamConnectors(sourceLink).Add(source)
                                    UpstreamItem.Add(source, sourceLink)

                                End If

                            Case Else
                                ' Crossing links accept only Link-type sources; any other kind
                                ' aborts after earlier crossings have already been added.
                                Throw New NotImplementedException("Invalid ped source")
                        End Select
                    Next

                    'Add Ped Crossing Link sources to dictionaries
                    For Each source In crossing.ExitLink.Sources.Sources
                        Select Case source.SourceType.Value
                            Case SourceTypeProperty.SourceTypeKind.Link
                                ' Exit link sources are resolved only against crossing entry links
                                ' gathered in the first loop, so the order of crossings in the
                                ' data does not matter.
                                If entryLinkLookup.ContainsKey(source.SourceLink.Value) Then

                                    Dim sourceLink As EntryLink = entryLinkLookup(source.SourceLink.Value)

                                    exitLinkSources(crossing.ExitLink).Add(source)
                                    UpstreamConnectors(crossing.ExitLink).Add(source)
                                    DownstreamItem.Add(source, crossing.ExitLink)

                                    entryLinkSources(sourceLink).Add(source)
                                    DownstreamConnectors(sourceLink).Add(source)
                                    ' As elsewhere, a source object met a second time makes this
                                    ' Add throw, since each connector maps to a single upstream
                                    ' object.
                                    UpstreamItem.Add(source, sourceLink)

                                End If
                            Case Else
                                Throw New NotImplementedException("Invalid ped source")
                        End Select
                    Next
                Next
            Next

        End Sub
    End Class
End Namespace
