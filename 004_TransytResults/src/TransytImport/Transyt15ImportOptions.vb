' Supplies format-specific rules through IDataFileStore to the TableImport.ImportFile call made by
' Transyt15Importer. GetProperties filters and rewrites the path-to-value map read from the file,
' and ReadNode builds the predicate that picks a node out from its siblings. CreateNode finds the
' parent of the network element, and WriteDocument reads the saved version from it. ExportFile
' adjusts bus and tram dispersal types on the loaded data, while the load, save and validation
' members do nothing.
Namespace TransytImport
    Friend Class Transyt15ImportOptions
        Implements IDataFileStore

        Public Function GetProperties(xmlDataPathsAndValuesDictionary As System.Collections.Generic.Dictionary(Of String, String)) As Dictionary(Of String, String) Implements IDataFileStore.GetProperties
            Dim modifiedValues As New Dictionary(Of String, String)

            For Each kvp In xmlDataPathsAndValuesDictionary
                Dim path As String = kvp.Key
                Dim value As String = kvp.Value

                If path.Contains("/point/") Or path.EndsWith("/point") Then Continue For
                If path.Contains("/colour/") Or path.EndsWith("/colour") Then Continue For
                If path = "*/TRANSYTDATA" Then Continue For

                'fix "Results" object to have the untested TimeSegment value, so it's applied during upgrade
                If path.Contains("/Results/Results[@TimeSegment") Then
                    path = path.Replace("/Results/Results[@TimeSegment", "/Results[@TimeSegment")
                End If
                If path.Contains("/NormalResults/NormalResults[@TimeSegment") Then
                    ' Example: "a/NormalResults/NormalResults[@TimeSegment='1']/X" becomes
                    ' "a/NormalResults[@TimeSegment='1']/X". Each rule matches only its own
                    ' element name, and Replace changes every occurrence in the path.
                    path = path.Replace("/NormalResults/NormalResults[@TimeSegment", "/NormalResults[@TimeSegment")
                End If
                If path.Contains("/BusResults/BusResults[@TimeSegment") Then
                    path = path.Replace("/BusResults/BusResults[@TimeSegment", "/BusResults[@TimeSegment")
                End If
                If path.Contains("/TramResults/TramResults[@TimeSegment") Then
                    path = path.Replace("/TramResults/TramResults[@TimeSegment", "/TramResults[@TimeSegment")
                End If
                If path.Contains("/FlowsAndResults/FlowsAndResults[@TimeSegment") Then
                    path = path.Replace("/FlowsAndResults/FlowsAndResults[@TimeSegment", "/FlowsAndResults[@TimeSegment")
                End If
                If path.Contains("/NetworkResults/NetworkResults[@TimeSegment") Then
                    path = path.Replace("/NetworkResults/NetworkResults[@TimeSegment", "/NetworkResults[@TimeSegment")
                End If

                If path.Contains("NormalDispersalType") Then
                    ' The value name "Default" is renamed to "NetworkDefault", the same name as
                    ' DispersionKind.NetworkDefault used by the importer base.
                    If value = "Default" Then
                        value = "NetworkDefault"
                    End If
                End If

                If path.Contains("FileDescription/GetPDMCellData") Or path.Contains("FileDescription/MinimiseNetworkForEvalRuns") Then Continue For
                If path.Contains("FileDescription/DoNotModelPedestrians") Then Continue For

                ' Keys are checked after rewriting. When two source paths collapse to the same
                ' key, the first one read keeps its value and later ones are dropped.
                If Not modifiedValues.ContainsKey(path) Then
                    modifiedValues.Add(path, value)
                End If
            Next

            Return modifiedValues
        End Function

        Public Function GetName() As String Implements IDataFileStore.GetName
            Return "TRANSYT 15"
        End Function

        Public Function GetItems() As List(Of XpathChange) Implements IDataFileStore.GetItems
            Return New List(Of XpathChange) From {
                New XpathChange("/ReportOutput/Collections", "/ReportCollections/Collections", "ReportSections"),
                New XpathChange("/ReportOutput/IncludeNonCollectionItems", "/ReportCollections/IncludeNonCollectionItems", "ReportSections")
            }
        End Function

        ''' <summary>
        ''' Returns an XPath predicate that picks this node out from its siblings, or "" when no key
        ''' applies. The tests run in order, so a node with both an ID child and a TimeSegment
        ''' attribute is keyed by ID. Example: an element whose ID child is "A1" gives "[ID='A1']".
        ''' </summary>
        Public Function ReadNode(node As Xml.XmlNode) As String Implements IDataFileStore.ReadNode
            If node.LocalName = "View" Then
                Return String.Format("[Name='{0}']", node.SelectSingleNode("Name").InnerText)
            ElseIf node.SelectSingleNode("ID") IsNot Nothing _
                AndAlso (node.LocalName <> "AnalysisSet" And node.LocalName <> "DemandSet") Then
                If node.LocalName = "EntryLink" Or node.LocalName = "ExitLink" Then
                    Return "" 'Because Aimsun Network has different entry and exit link elements
                Else
                    Return String.Format("[ID='{0}']", node.SelectSingleNode("ID").InnerText)
                End If
            ElseIf node.SelectSingleNode("@TimeSegment") IsNot Nothing Then
                Return String.Format("[@TimeSegment='{0}']", node.SelectSingleNode("@TimeSegment").InnerText)
            ElseIf node.SelectSingleNode("@Index") IsNot Nothing Then
                Return String.Format("[@Index='{0}']", node.SelectSingleNode("@Index").InnerText)
            ElseIf node.SelectSingleNode("FromPhase") IsNot Nothing Then
                ' Each pair key assumes the matching To element sits alongside the From element;
                ' if it is missing, reading InnerText throws NullReferenceException.
                Return String.Format("[FromPhase='{0}' and ToPhase='{1}']", node.SelectSingleNode("FromPhase").InnerText, node.SelectSingleNode("ToPhase").InnerText)
            ElseIf node.SelectSingleNode("FromStage") IsNot Nothing Then
                Return String.Format("[FromStage='{0}' and ToStage='{1}']", node.SelectSingleNode("FromStage").InnerText, node.SelectSingleNode("ToStage").InnerText)
            ElseIf node.SelectSingleNode("FromLocation") IsNot Nothing Then
                Return String.Format("[FromLocation='{0}' and ToLocation='{1}']", node.SelectSingleNode("FromLocation").InnerText, node.SelectSingleNode("ToLocation").InnerText)
            ElseIf node.SelectSingleNode("Type") IsNot Nothing AndAlso node.LocalName = "NormalFlows" Then
                ' Only NormalFlows elements are keyed by Type; a Type child on any other element
                ' falls through to "".
                Return String.Format("[Type='{0}']", node.SelectSingleNode("Type").InnerText)
            Else
                Return ""
            End If
        End Function

        Public Function CreateNode(document As Xml.XmlDocument) As Xml.XmlNode Implements IDataFileStore.CreateNode
            ' Assumes the document contains a TRANSYTNetwork element somewhere. Otherwise
            ' SelectSingleNode returns Nothing and reading ParentNode throws.
            Return document.SelectSingleNode("//TRANSYTNetwork").ParentNode
        End Function

        Public Function WriteDocument(document As Xml.XmlDocument) As Boolean Implements IDataFileStore.WriteDocument
            ' Returns True only for major 15, minor 5 with a build below 2. With System.Version,
            ' "15.5.1" gives True and "15.5.2" gives False, and "15.5" has Build -1, so it also
            ' gives True. A missing or malformed attribute throws.
            Dim ver As Version = New Version(CreateNode(document).Attributes("VersionLastSavedFrom").Value)
            If ver.Major = 15 AndAlso ver.Minor = 5 AndAlso ver.Build < 2 Then Return True

            Return False
        End Function

        ''' <summary>
        ''' This member and the other Sub members below, apart from ExportFile, do nothing for this
        ''' format. HasChanges always reports False.
        ''' </summary>
        Public Sub LoadFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.LoadFile
        End Sub

        Public Sub ReloadFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ReloadFile
        End Sub

        Public Sub ExportFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ExportFile
            ' The data file must be a DataFileTransyt, or CType throws InvalidCastException.
            Dim advOptions As TransytResults.AdvancedParameters = CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.Advanced

            ' Bus dispersal becomes Custom when either coefficient differs from 30 and 85
            ' respectively, and tram dispersal when either differs from 100. Example: bus
            ' coefficients 30 and 90 set Custom. Matching values leave the type unchanged rather
            ' than resetting it.
            If (advOptions.BusParameters.TravelTimeCoefficient1.Value <> 30 _
                Or advOptions.BusParameters.TravelTimeCoefficient2.Value <> 85) Then
                advOptions.BusParameters.DispersalType.Value = TransytResults.DispersionSetting.DispersionType.Custom
            End If
            If (advOptions.TramParameters.TravelTimeCoefficient1.Value <> 100 _
                Or advOptions.TramParameters.TravelTimeCoefficient2.Value <> 100) Then
                advOptions.TramParameters.DispersalType.Value = TransytResults.DispersionSetting.DispersionType.Custom
            End If
        End Sub

        Public Sub CloseFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.CloseFile
        End Sub

        Public Sub SaveFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.SaveFile
        End Sub

        Public Sub ValidateFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ValidateFile
        End Sub

        Public Function HasChanges() As Boolean Implements IDataFileStore.HasChanges
            Return False
        End Function


    End Class
End Namespace
