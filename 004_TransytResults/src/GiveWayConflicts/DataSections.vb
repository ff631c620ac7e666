' Resolves a crossroad's movements into network objects of a TRANSYT data file. CrossroadStreams
' finds twelve movement streams and four exit streams, and CrossroadLinks finds twelve movement
' links. Both constructors look every item up first, then clear the entries barred by each arm's
' one-way restriction, handling arms A to D in turn so the clearing accumulates. Cleared items
' stay as Nothing slots in the lists the getters return, so callers get fixed-size lists in a
' fixed order and must skip Nothing.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace GiveWayConflicts
''' <summary>
''' Holds one stream per movement plus one exit stream per arm, and the fields can only be assigned
''' inside the constructor.
''' </summary>
Friend Class CrossroadStreams

    ''' <summary>
    ''' These Nothing initialisers are overwritten, because the constructor assigns every field and
    ''' may later set some back to Nothing.
    ''' </summary>
    Public ReadOnly AbStream As TrafficStream = Nothing
    Public ReadOnly AcStream As TrafficStream = Nothing
    Public ReadOnly AdStream As TrafficStream = Nothing
    Public ReadOnly ExitAStream As TrafficStream = Nothing
    Public ReadOnly BaStream As TrafficStream = Nothing
    Public ReadOnly BcStream As TrafficStream = Nothing
    Public ReadOnly BdStream As TrafficStream = Nothing
    Public ReadOnly ExitBStream As TrafficStream = Nothing
    Public ReadOnly CaStream As TrafficStream = Nothing
    Public ReadOnly CbStream As TrafficStream = Nothing
    Public ReadOnly CdStream As TrafficStream = Nothing
    Public ReadOnly ExitCStream As TrafficStream = Nothing
    Public ReadOnly DaStream As TrafficStream = Nothing
    Public ReadOnly DbStream As TrafficStream = Nothing
    Public ReadOnly DcStream As TrafficStream = Nothing
    Public ReadOnly ExitDStream As TrafficStream = Nothing

    Sub New(dataFile As DataFileTransyt, xCrossroad As CrossRoad)

        ' Stream lookups need an ArmTrafficStreamId built from each stored entry or exit value,
        ' whereas CrossroadLinks passes the values straight to FindLink.
        Dim idAB = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryAB.Value)
        Dim idAC = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryAC.Value)
        Dim idAD = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryAD.Value)
        Dim idBA = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryBA.Value)
        Dim idBC = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryBC.Value)
        Dim idBD = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryBD.Value)
        Dim idCA = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryCA.Value)
        Dim idCB = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryCB.Value)
        Dim idCD = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryCD.Value)
        Dim idDA = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryDA.Value)
        Dim idDB = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryDB.Value)
        Dim idDC = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.EntryDC.Value)
        Dim idExitA = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.ExitA.Value)
        Dim idExitB = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.ExitB.Value)
        Dim idExitC = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.ExitC.Value)
        Dim idExitD = New App.TransytHelpers.ArmTrafficStreamId(xCrossroad.ExitD.Value)

        ' Each field takes whatever FindTrafficStream returns, before any restriction is
        ' considered.
        Me.AbStream = dataFile.TransytData.Network.FindTrafficStream(idAB)
        Me.AcStream = dataFile.TransytData.Network.FindTrafficStream(idAC)
        Me.AdStream = dataFile.TransytData.Network.FindTrafficStream(idAD)
        Me.ExitAStream = dataFile.TransytData.Network.FindTrafficStream(idExitA)
        Me.BaStream = dataFile.TransytData.Network.FindTrafficStream(idBA)
        Me.BcStream = dataFile.TransytData.Network.FindTrafficStream(idBC)
        Me.BdStream = dataFile.TransytData.Network.FindTrafficStream(idBD)
        Me.ExitBStream = dataFile.TransytData.Network.FindTrafficStream(idExitB)
        Me.CaStream = dataFile.TransytData.Network.FindTrafficStream(idCA)
        Me.CbStream = dataFile.TransytData.Network.FindTrafficStream(idCB)
        Me.CdStream = dataFile.TransytData.Network.FindTrafficStream(idCD)
        Me.ExitCStream = dataFile.TransytData.Network.FindTrafficStream(idExitC)
        Me.DaStream = dataFile.TransytData.Network.FindTrafficStream(idDA)
        Me.DbStream = dataFile.TransytData.Network.FindTrafficStream(idDB)
        Me.DcStream = dataFile.TransytData.Network.FindTrafficStream(idDC)
        Me.ExitDStream = dataFile.TransytData.Network.FindTrafficStream(idExitD)

        ' OneWayEntry on an arm clears its exit stream and the three streams named with that arm's
        ' letter second (here Ba, Ca, Da). OneWayExit clears the three named with it first but
        ' keeps the exit stream. For example, arm A OneWayEntry with arm B OneWayExit leaves Ab
        ' set but clears Ba twice.
        Select Case xCrossroad.TrafficRestrictionsArmA.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.ExitAStream = Nothing
                Me.BaStream = Nothing
                Me.CaStream = Nothing
                Me.DaStream = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.AbStream = Nothing
                Me.AcStream = Nothing
                Me.AdStream = Nothing
            ' None, and any value not listed, leaves the streams as found.
            Case ArmADirectionSetting.ArmADirection.None
        End Select

        ' Every arm is compared against ArmADirectionSetting values, the same enum used for arm A.
        Select Case xCrossroad.TrafficRestrictionsArmB.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.ExitBStream = Nothing
                Me.AbStream = Nothing
                Me.CbStream = Nothing
                Me.DbStream = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.BaStream = Nothing
                Me.BcStream = Nothing
                Me.BdStream = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

        ' Arm C OneWayEntry clears ExitCStream plus Ac, Bc and Dc, and a stream already cleared by
        ' arm A or B stays cleared.
        Select Case xCrossroad.TrafficRestrictionsArmC.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.ExitCStream = Nothing
                Me.AcStream = Nothing
                Me.BcStream = Nothing
                Me.DcStream = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.CaStream = Nothing
                Me.CbStream = Nothing
                Me.CdStream = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

        Select Case xCrossroad.TrafficRestrictionsArmD.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.ExitDStream = Nothing
                Me.AdStream = Nothing
                Me.BdStream = Nothing
                Me.CdStream = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.DaStream = Nothing
                Me.DbStream = Nothing
                Me.DcStream = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

    End Sub

    ''' <summary>
    ''' Always returns twelve entries in the fixed order Ab to Dc, including Nothing for streams a
    ''' restriction cleared. A new list is built on each call, so callers may change it without
    ''' affecting the fields.
    ''' </summary>
    Public Function GetEntryStreams() As List(Of TrafficStream)

        Dim list As New List(Of TrafficStream) From {
            Me.AbStream,
            Me.AcStream,
            Me.AdStream,
            Me.BaStream,
            Me.BcStream,
            Me.BdStream,
            Me.CaStream,
            Me.CbStream,
            Me.CdStream,
            Me.DaStream,
            Me.DbStream,
            Me.DcStream
        }

        Return list

    End Function

    ''' <summary>
    ''' Always returns four entries, arm A to D, with Nothing where a OneWayEntry restriction
    ''' cleared the exit.
    ''' </summary>
    Public Function GetExitStreams() As List(Of TrafficStream)

        Dim list As New List(Of TrafficStream) From {
            Me.ExitAStream,
            Me.ExitBStream,
            Me.ExitCStream,
            Me.ExitDStream
        }

        Return list

    End Function

End Class
End Namespace

Namespace GiveWayConflicts
''' <summary>
''' Mirrors CrossroadStreams for links, but there are no exit links, so only the twelve movement
''' links are kept.
''' </summary>
Friend Class CrossroadLinks

    Public ReadOnly LinkAB As Link = Nothing
    Public ReadOnly LinkAC As Link = Nothing
    Public ReadOnly LinkAD As Link = Nothing
    Public ReadOnly LinkBA As Link = Nothing
    Public ReadOnly LinkBC As Link = Nothing
    Public ReadOnly LinkBD As Link = Nothing
    Public ReadOnly LinkCA As Link = Nothing
    Public ReadOnly LinkCB As Link = Nothing
    Public ReadOnly LinkCD As Link = Nothing
    Public ReadOnly LinkDA As Link = Nothing
    Public ReadOnly LinkDB As Link = Nothing
    Public ReadOnly LinkDC As Link = Nothing

    ''' <summary>
    ''' Restriction rules match CrossroadStreams apart from the exit. OneWayEntry clears the three
    ''' links named with the arm's letter second, and OneWayExit clears the three named with it
    ''' first.
    ''' </summary>
    Sub New(dataFile As DataFileTransyt, xCrossroad As CrossRoad)

        Me.LinkAB = dataFile.TransytData.Network.FindLink(xCrossroad.EntryAB.Value)
        Me.LinkAC = dataFile.TransytData.Network.FindLink(xCrossroad.EntryAC.Value)
        Me.LinkAD = dataFile.TransytData.Network.FindLink(xCrossroad.EntryAD.Value)
        Me.LinkBA = dataFile.TransytData.Network.FindLink(xCrossroad.EntryBA.Value)
        Me.LinkBC = dataFile.TransytData.Network.FindLink(xCrossroad.EntryBC.Value)
        Me.LinkBD = dataFile.TransytData.Network.FindLink(xCrossroad.EntryBD.Value)
        Me.LinkCA = dataFile.TransytData.Network.FindLink(xCrossroad.EntryCA.Value)
        Me.LinkCB = dataFile.TransytData.Network.FindLink(xCrossroad.EntryCB.Value)
        Me.LinkCD = dataFile.TransytData.Network.FindLink(xCrossroad.EntryCD.Value)
        Me.LinkDA = dataFile.TransytData.Network.FindLink(xCrossroad.EntryDA.Value)
        Me.LinkDB = dataFile.TransytData.Network.FindLink(xCrossroad.EntryDB.Value)
        Me.LinkDC = dataFile.TransytData.Network.FindLink(xCrossroad.EntryDC.Value)

        Select Case xCrossroad.TrafficRestrictionsArmA.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.LinkBA = Nothing
                Me.LinkCA = Nothing
                Me.LinkDA = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.LinkAB = Nothing
                Me.LinkAC = Nothing
                Me.LinkAD = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

        Select Case xCrossroad.TrafficRestrictionsArmB.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.LinkAB = Nothing
                Me.LinkCB = Nothing
                Me.LinkDB = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.LinkBA = Nothing
                Me.LinkBC = Nothing
                Me.LinkBD = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

        ' For example, arm C OneWayExit alone clears LinkCA, LinkCB and LinkCD and leaves the
        ' other nine links as found.
        Select Case xCrossroad.TrafficRestrictionsArmC.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.LinkAC = Nothing
                Me.LinkBC = Nothing
                Me.LinkDC = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.LinkCA = Nothing
                Me.LinkCB = Nothing
                Me.LinkCD = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

        Select Case xCrossroad.TrafficRestrictionsArmD.Value
            Case ArmADirectionSetting.ArmADirection.OneWayEntry
                Me.LinkAD = Nothing
                Me.LinkBD = Nothing
                Me.LinkCD = Nothing
            Case ArmADirectionSetting.ArmADirection.OneWayExit
                Me.LinkDA = Nothing
                Me.LinkDB = Nothing
                Me.LinkDC = Nothing
            Case ArmADirectionSetting.ArmADirection.None
        End Select

    End Sub

    ''' <summary>
    ''' Returns twelve slots in the same Ab to Dc order as GetEntryStreams, Nothing included, so
    ''' index i refers to the same movement in both lists.
    ''' </summary>
    Public Function GetLinks() As List(Of Link)
        Return New List(Of Link) From {
            Me.LinkAB,
            Me.LinkAC,
            Me.LinkAD,
            Me.LinkBA,
            Me.LinkBC,
            Me.LinkBD,
            Me.LinkCA,
            Me.LinkCB,
            Me.LinkCD,
            Me.LinkDA,
            Me.LinkDB,
            Me.LinkDC
        }
    End Function

    ''' <summary>
    ''' Returns a new empty list on each call, whatever the crossroad's data.
    ''' </summary>
    Public Function GetNoLinks() As List(Of Link)
        Return New List(Of Link)
    End Function

End Class
End Namespace
