' Builds routes and collections in a TRANSYT data file from user actions and from the network's
' link connections. A route is an ordered chain of connectable objects, and CalculateForwardsLinks
' extends one recursively along each downstream connection, collecting the finished chains.
' CreateRouteFromSelectedPath turns the selected OD matrix path into a route under the network's
' collections. AddCollection checks the add rules before it prompts for an ID and creates the
' collection.
Imports Framework.DataModel
Imports Localisation
Imports TRANSYT.DataFileNS

Namespace App.RouteCreation
''' <summary>
''' Creates routes and collections in the data file.
''' </summary>
''' <remarks></remarks>
Partial Friend Class RouteCreator
    ''' <summary>
    ''' Adds to the list every route that continues downstream from the given route
    ''' </summary>
    ''' <param name="netXMLRoutes"></param>
    ''' <param name="dataFile"></param>
    ''' <param name="currentRoute"></param>
    ''' <remarks></remarks>
    Private Shared Sub CalculateForwardsLinks(ByVal netXMLRoutes As List(Of Route), ByVal dataFile As Framework.DataFileNS.DataFile, ByVal currentRoute As Route)
        ' A chain whose last object has no downstream connections is complete, so only finished
        ' routes are collected.
        If currentRoute.LastLink.Downstreams.Count = 0 Then
            netXMLRoutes.Add(currentRoute)
        Else
            For Each link In currentRoute.LastLink.Downstreams
                ' Skipping objects already on the route stops the recursion from looping around a
                ' cycle. A branch whose downstreams are all on the route already is dropped and
                ' never added.
                If currentRoute.links.Contains(link.Downstream) = False Then
                    ' Each branch gets its own copied route, so sibling branches never share or
                    ' modify one list. For example, a route A→B where B feeds C and D yields the
                    ' separate routes A→B→C and A→B→D.
                    Dim nextRoute As New Route(currentRoute, link.Downstream)
                    CalculateForwardsLinks(netXMLRoutes, dataFile, nextRoute)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Both constructors add at least one item, so Items is never empty and LastLink always has an
    ''' element to return.
    ''' </summary>
    Private Class Route
        Public Items As List(Of IisConnectableObject)
        Public Sub New(ByVal link As IisConnectableObject)
            Items = New List(Of IisConnectableObject)
            Items.Add(link)
        End Sub
        Public Sub New(ByVal route As Route, ByVal link As IisConnectableObject)
            Items = New List(Of IisConnectableObject)
            ' The earlier route's items are copied first, keeping the upstream-to-downstream order
            ' before the new object is appended.
            Items.AddRange(route.links)
            Items.Add(link)
        End Sub
        Public ReadOnly Property links As ICollection(Of IisConnectableObject)
            Get
                Return Items
            End Get
        End Property
        Public ReadOnly Property LastLink As IisConnectableObject
            Get
                Return Items(Items.Count - 1)
            End Get
        End Property
        ''' <summary>
        ''' Builds a new list on every call, so callers may change it without affecting the route.
        ''' </summary>
        Public ReadOnly Property LinkIds As List(Of String)
            Get
                Dim _csv As New List(Of String)
                For Each link In Items
                    _csv.Add(link.ID)
                Next
                Return _csv
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Creates a route from the path selected in the data file
    ''' </summary>
    ''' <param name="dataFileTransyt"></param>
    ''' <remarks></remarks>
    Public Shared Sub CreateRouteFromSelectedPath(ByVal dataFileTransyt As DataFileTransyt)

        Dim currentTransytPaths As New List(Of String)
        Dim _obj As Core.IModelObject = dataFileTransyt.SelectedItems.FirstElementOrDefaultElement
        ' Only the first selected element is used, and it must be an OD matrix path. Any other
        ' selection, or none, shows the failure message.
        If _obj IsNot Nothing AndAlso TypeOf (_obj) Is TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath Then
            Dim netPath As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath = _obj
            Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections


            Dim modelID As String = Global.Utilities.DataModelUtilities.UtilDataModelId.PromptForNewId(collections, collections.Collections.Schema)
            ' Nothing is logged or added unless the prompt returns a non-empty ID.
            If Not modelID = "" Then
                AuditTrail.EventLogHelper.LogEvent(dataFileTransyt, Translator.Translate("Convert Selected Path To Route"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
                ' The path's items are passed as their CSV value. The refresh that follows makes
                ' the new route show in the views.
                AddRoute(dataFileTransyt, modelID, netPath.PathItems.ValueCsv, Nothing, Nothing, Nothing)
                dataFileTransyt.RaiseRefresh(True, Nothing)
                MsgBox(String.Format(Translator.Translate("Route {0} has been added to the file."), modelID), MsgBoxStyle.Information, My.Application.Info.Title)
            End If
        Else
            MsgBox(Translator.Translate("No Path selected. Please select a Path via the Data Outline screen."), MsgBoxStyle.Critical, Translator.Translate("Route Creation Failed"))
        End If


    End Sub
    ''' <summary>
    ''' Adds a new collection to the data file
    ''' </summary>
    ''' <param name="dataFileTransyt"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddCollection(ByVal dataFileTransyt As DataFileTransyt)
        Dim collections As TransytResults.NetworkCollections = dataFileTransyt.TransytData.Network.Collections
        Dim schema As SchemaModel.SchemaElement = collections.Collections.Schema
        ' The rule check comes before the prompt, so the user is never asked for an ID when no
        ' collection can be added.
        If Not DataFileRules.RuleRegistry.AddRemoveRules.CanAddToNode(dataFileTransyt, collections, schema) Then
            MsgBox(Translator.Translate("Cannot add any more collections to this file."), MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim modelID As String = Global.Utilities.DataModelUtilities.UtilDataModelId.PromptForNewId(collections, schema)
        CreateCollection(dataFileTransyt, modelID)
        MsgBox(String.Format(Translator.Translate("Collection {0} has been added to the file."), modelID), MsgBoxStyle.Information, My.Application.Info.Title)
    End Sub
End Class
End Namespace
