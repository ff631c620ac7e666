' Holds enumerated result-display settings as model nodes, decides whether bus or tram result
' schema nodes apply to a model object, parses pedestrian/side identifiers, and computes lateral
' offsets of arms, traffic streams and lanes from the road centreline. Each of the four option
' classes keeps one enum value and converts it to and from a fixed setting string with a shared
' pair of functions. Those functions serve three paths: XML load and save, the base class's
' ReadValue/WriteValue text hooks, and the Value setter's change notification. The geometry
' helpers gather lane counts from an arm's traffic streams and pass them to ComputeLaneOffset,
' which sums widths and gaps up to the requested stream or lane.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports App.Common
Imports DataTypes
Imports Utilities
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

''' <summary>
''' Wraps a CriteriaType as a string node. Writes through Value are validated and announced through
''' DataChangedEvent; writes through LoadFromXml55 are not.
''' </summary>
Public Class CriteriaTypeOption
    Inherits StringNodeBase

    Public Event DataChangedEvent As DataChangedHandler

    ''' <summary>
    ''' Members start at 667, so the backing field's default of 0 matches none of them. Until Value
    ''' is set or LoadFromXml55 runs, ToSettingText and ReadValue throw.
    ''' </summary>
    Public Enum CriteriaType
        Queue = 667
        Delay = 668
        Throughput = 669
    End Enum

    Private _criteriaType As CriteriaType

    Public Property Value() As CriteriaType
        Get
            Return _criteriaType
        End Get
        Set(ByVal value As CriteriaType)
            ' Rejects integers cast to the enum that name no member; for example CType(5,
            ' CriteriaType) throws before any event is raised.
            If Not [Enum].IsDefined(GetType(CriteriaType), value) Then
                Throw New System.Exception("This in the wrong type!")
            End If

            ' The event fires before the field is assigned, so a handler reading Value still sees
            ' the old value. The ValueChange argument carries the old value first and the new
            ' value second. Assigning an equal value raises nothing.
            If Not _criteriaType.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of CriteriaType)(_criteriaType, value))
            End If

            _criteriaType = value
        End Set
    End Property

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
        Return
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
        Return
    End Sub

    Public Sub LoadFromXml55(ByVal xmlNode As XmlNode)
        ' Assigns the field directly, skipping the setter, so loading neither validates through
        ' IsDefined nor raises DataChangedEvent. The child element named by the schema node must
        ' exist, and its text must be one of the three setting strings, or this throws.
        _criteriaType = FromSettingText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        Return
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' Overwrites the text of an existing child element; it does not create the element when it
        ' is missing.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToSettingText(_criteriaType)
        Return
    End Sub

    ''' <summary>
    ''' ToSettingText and FromSettingText are exact inverses over the three members, so Delay
    ''' becomes "Delay" and then Delay again. Any other value or text throws.
    ''' </summary>
    Public Overloads Shared Function ToSettingText(ByVal criteria As CriteriaType) As String
        Select Case criteria
            Case CriteriaType.Queue : Return "Queue"
            Case CriteriaType.Delay : Return "Delay"
            Case CriteriaType.Throughput : Return "Throughput"
            Case Else : Throw New System.Exception("CriteriaType")
        End Select
    End Function

    Public Overloads Shared Function FromSettingText(ByVal text As String) As CriteriaType
        Select Case text
            Case "Queue" : Return CriteriaType.Queue
            Case "Delay" : Return CriteriaType.Delay
            Case "Throughput" : Return CriteriaType.Throughput
            Case Else : Throw New System.Exception("CriteriaType")
        End Select
    End Function

    ''' <summary>
    ''' The base class reads the node's text through this hook, so the text always comes from the
    ''' current enum value.
    ''' </summary>
    Protected Overrides Function ReadValue() As String
        Return ToSettingText(Value)
    End Function

    ''' <summary>
    ''' Goes through the Value setter, so a text write raises DataChangedEvent when the value
    ''' changes, unlike LoadFromXml55.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = FromSettingText(text)
        Return
    End Sub

    ''' <summary>
    ''' Each option class declares its own delegate with this signature, so handlers attach per
    ''' class.
    ''' </summary>
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
End Class

''' <summary>
''' Same pattern as CriteriaTypeOption, for a LinkDisplayMode with five members. The backing field
''' also starts at 0, which matches none of them.
''' </summary>
Public Class LinkDisplayOption
    Inherits StringNodeBase

    Public Event DataChangedEvent As DataChangedHandler

    Public Enum LinkDisplayMode
        Flow = 670
        Queues = 671
        Occupancy = 672
        Traffic = 673
        None = 674
    End Enum

    Private _displayMode As LinkDisplayMode

    Public Property Value() As LinkDisplayMode
        Get
            Return _displayMode
        End Get
        Set(ByVal value As LinkDisplayMode)
            If Not [Enum].IsDefined(GetType(LinkDisplayMode), value) Then
                Throw New System.Exception("This in the wrong type!")
            End If

            If Not _displayMode.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of LinkDisplayMode)(_displayMode, value))
            End If

            _displayMode = value
        End Set
    End Property

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
        Return
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
        Return
    End Sub

    Public Sub LoadFromXml56(ByVal xmlNode As XmlNode)
        ' Bypasses the Value setter, so no validation or change event occurs during load.
        _displayMode = FromSettingText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        Return
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToSettingText(_displayMode)
        Return
    End Sub

    ''' <summary>
    ''' Each member maps to text identical to its name; unknown values throw rather than falling
    ''' back to None.
    ''' </summary>
    Public Overloads Shared Function ToSettingText(ByVal mode As LinkDisplayMode) As String
        Select Case mode
            Case LinkDisplayMode.Flow : Return "Flow"
            Case LinkDisplayMode.Queues : Return "Queues"
            Case LinkDisplayMode.Occupancy : Return "Occupancy"
            Case LinkDisplayMode.Traffic : Return "Traffic"
            Case LinkDisplayMode.None : Return "None"
            Case Else : Throw New System.Exception("Link_CTM_CellBoxes2D")
        End Select
    End Function

    Public Overloads Shared Function FromSettingText(ByVal text As String) As LinkDisplayMode
        Select Case text
            Case "Flow" : Return LinkDisplayMode.Flow
            Case "Queues" : Return LinkDisplayMode.Queues
            Case "Occupancy" : Return LinkDisplayMode.Occupancy
            Case "Traffic" : Return LinkDisplayMode.Traffic
            Case "None" : Return LinkDisplayMode.None
            Case Else : Throw New System.Exception("Link_CTM_CellBoxes2D")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToSettingText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        ' Parsing happens before assignment, so unrecognised text throws and leaves the current
        ' mode unchanged.
        Value = FromSettingText(text)
        Return
    End Sub

    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
End Class

''' <summary>
''' Same pattern, for a LaneStoplineTextMode with three members, stored as text equal to each member
''' name.
''' </summary>
Public Class LaneStoplineTextOption
    Inherits StringNodeBase

    Public Event DataChangedEvent As DataChangedHandler

    Public Enum LaneStoplineTextMode
        Satflow = 680
        SignalPhase = 681
        Custom = 682
    End Enum

    Private _textMode As LaneStoplineTextMode

    Public Property Value() As LaneStoplineTextMode
        Get
            Return _textMode
        End Get
        Set(ByVal value As LaneStoplineTextMode)
            If Not [Enum].IsDefined(GetType(LaneStoplineTextMode), value) Then
                Throw New System.Exception("This in the wrong type!")
            End If

            If Not _textMode.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of LaneStoplineTextMode)(_textMode, value))
            End If

            _textMode = value
        End Set
    End Property

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
        Return
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
        Return
    End Sub

    Public Sub LoadFromXml57(ByVal xmlNode As XmlNode)
        ' Direct field write with no event, as in the other LoadFromXml methods.
        _textMode = FromSettingText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        Return
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToSettingText(_textMode)
        Return
    End Sub

    Public Overloads Shared Function ToSettingText(ByVal mode As LaneStoplineTextMode) As String
        Select Case mode
            Case LaneStoplineTextMode.Satflow : Return "Satflow"
            Case LaneStoplineTextMode.SignalPhase : Return "SignalPhase"
            Case LaneStoplineTextMode.Custom : Return "Custom"
            Case Else : Throw New System.Exception("LaneStoplineTextMode")
        End Select
    End Function

    Public Overloads Shared Function FromSettingText(ByVal text As String) As LaneStoplineTextMode
        Select Case text
            Case "Satflow" : Return LaneStoplineTextMode.Satflow
            Case "SignalPhase" : Return LaneStoplineTextMode.SignalPhase
            Case "Custom" : Return LaneStoplineTextMode.Custom
            Case Else : Throw New System.Exception("LaneStoplineTextMode")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToSettingText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        ' A change made through text raises DataChangedEvent via the setter.
        Value = FromSettingText(text)
        Return
    End Sub

    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
End Class

''' <summary>
''' Same pattern, for an OverlayBoxType with thirteen members, including None.
''' </summary>
Public Class OverlayBoxOption
    Inherits StringNodeBase

    Public Event DataChangedEvent As DataChangedHandler

    Public Enum OverlayBoxType
        ErrorOverlay = 683
        FlowConsistency = 684
        ValueComparison = 685
        TrafficModel = 686
        Dos = 687
        Prc = 688
        MeanDelay = 689
        MeanStops = 690
        JourneySpeed = 691
        UtilisedStorage = 692
        OptimisationLevel = 693
        LevelOfService = 694
        None = 695
    End Enum

    Private _boxType As OverlayBoxType

    Public Property Value() As OverlayBoxType
        Get
            Return _boxType
        End Get
        Set(ByVal value As OverlayBoxType)
            If Not [Enum].IsDefined(GetType(OverlayBoxType), value) Then
                Throw New System.Exception("This in the wrong type!")
            End If

            If Not _boxType.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of OverlayBoxType)(_boxType, value))
            End If

            _boxType = value
        End Set
    End Property

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
        Return
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
        Return
    End Sub

    Public Sub LoadFromXml58(ByVal xmlNode As XmlNode)
        _boxType = FromSettingText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        Return
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToSettingText(_boxType)
        Return
    End Sub

    Public Overloads Shared Function ToSettingText(ByVal boxType As OverlayBoxType) As String
        Select Case boxType
            Case OverlayBoxType.ErrorOverlay : Return "ErrorOverlay"
            Case OverlayBoxType.FlowConsistency : Return "FlowConsistency"
            Case OverlayBoxType.ValueComparison : Return "ValueComparison"
            Case OverlayBoxType.TrafficModel : Return "TrafficModel"
            ' Dos and Prc are the only members whose setting text differs from the member name,
            ' using the upper-case forms "DOS" and "PRC". FromSettingText maps those same forms
            ' back.
            Case OverlayBoxType.Dos : Return "DOS"
            Case OverlayBoxType.Prc : Return "PRC"
            Case OverlayBoxType.MeanDelay : Return "MeanDelay"
            Case OverlayBoxType.MeanStops : Return "MeanStops"
            Case OverlayBoxType.JourneySpeed : Return "JourneySpeed"
            Case OverlayBoxType.UtilisedStorage : Return "UtilisedStorage"
            Case OverlayBoxType.OptimisationLevel : Return "OptimisationLevel"
            Case OverlayBoxType.LevelOfService : Return "LevelOfService"
            Case OverlayBoxType.None : Return "None"
            Case Else : Throw New System.Exception("OverlayBox")
        End Select
    End Function

    Public Overloads Shared Function FromSettingText(ByVal text As String) As OverlayBoxType
        Select Case text
            Case "ErrorOverlay" : Return OverlayBoxType.ErrorOverlay
            Case "FlowConsistency" : Return OverlayBoxType.FlowConsistency
            Case "ValueComparison" : Return OverlayBoxType.ValueComparison
            Case "TrafficModel" : Return OverlayBoxType.TrafficModel
            Case "DOS" : Return OverlayBoxType.Dos
            Case "PRC" : Return OverlayBoxType.Prc
            Case "MeanDelay" : Return OverlayBoxType.MeanDelay
            Case "MeanStops" : Return OverlayBoxType.MeanStops
            Case "JourneySpeed" : Return OverlayBoxType.JourneySpeed
            Case "UtilisedStorage" : Return OverlayBoxType.UtilisedStorage
            Case "OptimisationLevel" : Return OverlayBoxType.OptimisationLevel
            Case "LevelOfService" : Return OverlayBoxType.LevelOfService
            Case "None" : Return OverlayBoxType.None
            Case Else : Throw New System.Exception("OverlayBox")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToSettingText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        ' Routes through the setter, so only a real change of overlay type raises
        ' DataChangedEvent.
        Value = FromSettingText(text)
        Return
    End Sub

    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
End Class

''' <summary>
''' Decides per schema node whether a results or vehicle branch applies to a model object, judged
''' from the traffic type of its nearest TrafficStream or Link ancestor.
''' </summary>
Friend Class PermittedTrafficChecker
    Public Shared Function IsSchemaPermitted(ByVal item As IModelObject, ByVal schemaNode As SchemaElement) As Boolean
        ' While AppState reports busy, any schema node whose Lookup contains TimeSegmentResult is
        ' refused before any bus or tram test.
        If AppState.IsBusy AndAlso schemaNode.Lookup.Contains("TimeSegmentResult") Then
            Return False
        End If

        ' A traffic stream ancestor takes precedence over a link ancestor. If neither is found,
        ' control falls through to the tram test and then to the default of True.
        If schemaNode.Lookup.Contains("BusResults") Or schemaNode.Lookup.Contains("Buses") Then
            Dim busStream As TrafficStream = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(item)
            Dim busLink As Link = DataModelUtilities.UtilDataModel.FindAncestorByType(Of Link)(item)
            ' A stream answers from its BusPermitted flag.
            If busStream IsNot Nothing Then
                Return busStream.TrafficType.BusPermitted
            End If
            ' A link answers by whether its traffic type is exactly Bus.
            If busLink IsNot Nothing Then
                Return busLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Bus
            End If
        End If

        ' Mirrors the bus test for trams. A node matching both bus and tram keys is decided by the
        ' bus branch whenever an ancestor exists.
        If schemaNode.Lookup.Contains("TramResults") Or schemaNode.Lookup.Contains("Trams") Then
            Dim tramStream As TrafficStream = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TrafficStream)(item)
            Dim tramLink As Link = DataModelUtilities.UtilDataModel.FindAncestorByType(Of Link)(item)
            If tramStream IsNot Nothing Then
                Return tramStream.TrafficType.TramPermitted
            End If
            If tramLink IsNot Nothing Then
                Return tramLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Tram
            End If
        End If

        ' Any schema node not caught above is permitted.
        Return True
    End Function
End Class

End Namespace

Namespace App.TransytHelpers
''' <summary>
''' Splits an identifier of the form pedestrian:side into its two parts; ToString joins them again
''' with a colon.
''' </summary>
Public Class PedestrianSideId
    Public ReadOnly PedestrianId As String = "?"
    Public ReadOnly SideId As String = ""

    Public Sub New(rawIdIn As String)
        ' Only the first two colon-separated parts are kept, so "P1:2:3" gives PedestrianId "P1"
        ' and SideId "2". Text with no colon gives SideId "?", so "P1" becomes "P1" and "?". A
        ' Nothing argument throws.
        If rawIdIn.Contains(":"c) Then
            PedestrianId = rawIdIn.Split(":"c)(0)
            SideId = rawIdIn.Split(":"c)(1)
        Else
            PedestrianId = rawIdIn
            SideId = "?"
        End If
    End Sub
    ''' <summary>
    ''' Stores the two parts as given, without checking for colons or empty text.
    ''' </summary>
    Public Sub New(pedestrianIdIn As String, sideIdIn As String)
        PedestrianId = pedestrianIdIn
        SideId = sideIdIn
    End Sub
    ''' <summary>
    ''' Uses the same colon test as the one-argument constructor, so a True result means that
    ''' constructor will split the text.
    ''' </summary>
    Public Shared Function HasSeparator(rawId As String) As Boolean
        If rawId.Contains(":") Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Overrides Function ToString() As String
        ' Does not always round-trip the input: "P1" becomes "P1:?", and "P1:2:3" becomes "P1:2".
        Return PedestrianId & ":" & SideId
    End Function

    Public ReadOnly Property OnlySideID As String
        Get
            'Cell nodes might be given as IDxN.  The side id is the N after stripping off the 'x'
            'External nodes are IDeN.  The side id is the N after stripping off the 'e'

            If SideId.ToLower.Contains("x") Then
                ' Lower-cases the text and removes every x, so "X12" gives "12". The x test runs
                ' first, so "e3x" gives "e3".
                Return SideId.ToLower.Replace("x", "")
            ElseIf SideId.ToLower.Contains("e") Then
                ' Reached only when no x is present; removes every e from the lower-cased text, so
                ' "E4" gives "4".
                Return SideId.ToLower.Replace("e", "")
            Else
                ' Returned unchanged, keeping its original case.
                Return SideId
            End If
        End Get
    End Property


End Class
End Namespace

Namespace TRANSYTDataModel.Utilities

''' <summary>
''' Converts an arm, traffic stream or lane into its signed start offset from the road centreline.
''' The result is negated when the driving side is not Left.
''' </summary>
Public Class TrafficstreamGeometry
    ''' <summary>
    ''' This provides the offset for the start of a Traffic Stream from the Road Centreline.  The arm/traffic stream/lane width inc. gaps given as lane count * lane width + (lane count - 1) * gap width.  
    ''' </summary>
    ''' <param name="modelData">The data model holding the driving side and arm settings.</param>
    ''' <param name="objectIn">The control to get the geometry for.</param>
    ''' <param name="laneWidth">Width scale factor.</param>
    ''' <returns>Start point offset from road centreline.</returns>
    Public Shared Function ComputeOffsetWidth(modelData As TRANSYTData.TRANSYTDATA, objectIn As IModelObject, ByVal laneWidth As Double) As Double

        'Left hand drive sign
        Dim LHDsign As Integer = CInt(IIf(modelData.FileDescription.DrivingSide.Value = DrivingSideSetting.DrivingSide.Left, 1, -1))

        ' The configured arm width is passed to ComputeLaneOffset as the width of every single
        ' lane.
        Dim armWidthM As Double = modelData.Netcon.Settings.Arms.ArmWidth.Value

        ' Fixed margin between the centreline and the first traffic stream.
        Dim startGapM As Double = 2.0


        Dim att As Double = 0


        ' An arm is measured to the far edge of its last stream with a width factor of 1.0. The
        ' whole result is then scaled by laneWidth, whereas in the other branches laneWidth scales
        ' only the measured item's own width. An arm with no streams passes index -1, which throws
        ' in ComputeLaneOffset.
        If TypeOf (objectIn) Is Arm Then
            Dim thisArm As Arm = CType(objectIn, Arm)
            att = ComputeLaneOffset(armWidthM, startGapM, (From traS In thisArm.TrafficStreams.TrafficStreams Select traS.Lanes.Lanes.Count).ToArray, thisArm.TrafficStreams.TrafficStreams.Count - 1, 1.0, -1) * laneWidth * LHDsign

        ElseIf TypeOf (objectIn) Is TrafficStream Then
            Dim thisTrafficStream As TrafficStream = CType(objectIn, TrafficStream)
            ' Assumes the stream's grandparent is an Arm; any other type fails the implicit
            ' conversion.
            Dim thisArm As Arm = thisTrafficStream.Parent.Parent
            att = ComputeLaneOffset(armWidthM, startGapM, (From traS In thisArm.TrafficStreams.TrafficStreams Select traS.Lanes.Lanes.Count).ToArray, Array.IndexOf(thisArm.TrafficStreams.TrafficStreams.ToArray, thisTrafficStream), laneWidth, -1) * LHDsign

        ElseIf TypeOf (objectIn) Is TrafficStreamLanesLane Then
            Dim thisLane As TrafficStreamLanesLane = CType(objectIn, TrafficStreamLanesLane)
            Dim thisTrafficStream As TrafficStream = thisLane.Parent.Parent
            Dim thisArm As Arm = CType(thisTrafficStream.Parent.Parent, Arm)

            ' The lane's index within its own stream selects the per-lane width branch of
            ' ComputeLaneOffset.
            att = ComputeLaneOffset(armWidthM, startGapM, (From traS In thisArm.TrafficStreams.TrafficStreams Select traS.Lanes.Lanes.Count).ToArray, Array.IndexOf(thisArm.TrafficStreams.TrafficStreams.ToArray, thisTrafficStream), laneWidth, Array.IndexOf(thisTrafficStream.Lanes.Lanes.ToArray, thisLane)) * LHDsign
        Else
            ' Only Arm, TrafficStream and TrafficStreamLanesLane are handled; any other object
            ' throws.
            Throw New NotImplementedException("Unsupported Object")
        End If

        Return att


    End Function

    ''' <summary>
    ''' Gets the start offset for a given traffic stream or lane
    ''' </summary>
    ''' <param name="laneWidthM">Lane width</param>
    ''' <param name="startGapM">Gap added ahead of the first traffic stream</param>
    ''' <param name="laneCounts">Integer array of lane counts (one entry per traffic stream)</param>
    ''' <param name="trafficStreamIndex">Traffic stream to evaluate the offset for</param>
    ''' <param name="widthFactor">Scale factor for the width of the evaluated traffic stream or lane</param>
    ''' <returns>Start offset from road centreline for the control</returns>
    Public Shared Function ComputeLaneOffset(ByVal laneWidthM As Double, ByVal startGapM As Double, ByVal laneCounts() As Integer, ByVal trafficStreamIndex As Integer, ByVal widthFactor As Double, Optional downstreamCtrlLaneIndex As Integer = -1) As Double
        ' Only the upper bound is checked. A negative index passes this check but fails at
        ' laneCounts(trafficStreamIndex).
        If trafficStreamIndex > laneCounts.GetUpperBound(0) Then Throw New ArgumentException("Traffic Stream index is outside the bounds of the array of lane counts")

        Dim laneGap As Double = 1.0

        Dim armGap As Double = 2.0

        ' Preceding streams contribute one full lane width per lane.
        Dim sumLanesInPrecedingTrafficStreams As Integer = laneCounts.Take(trafficStreamIndex).Sum
        Dim laneCount As Integer = laneCounts(trafficStreamIndex)
        Dim startOffsetPrecedingLaneWidthM As Double = sumLanesInPrecedingTrafficStreams * laneWidthM

        ' Each preceding stream with n lanes adds n-1 inner gaps, and never fewer than zero, so a
        ' stream of 0 lanes adds no gap.
        Dim startOffsetPrecedingLaneGapsM As Double = laneCounts.Take(trafficStreamIndex).Sum(Function(x) Math.Max(x - 1, 0) * laneGap)
        ' One arm gap separates each preceding stream from the next.
        Dim startOffsetArmGapsM As Double = (trafficStreamIndex) * armGap

        Dim startOffsetLaneG As Double

        ' For a stream, its full width including inner gaps is scaled. For a lane, the lanes
        ' before it count at full width plus one gap each, and only the lane's own width is
        ' scaled.
        If downstreamCtrlLaneIndex < 0 Then 'it's a traffic stream
            startOffsetLaneG = (laneCount * laneWidthM + (laneCount - 1) * laneGap) * widthFactor
        Else
            startOffsetLaneG = downstreamCtrlLaneIndex * laneWidthM + (downstreamCtrlLaneIndex * laneGap) + laneWidthM * widthFactor
        End If

        ' Worked example: lane width 3, start gap 2, counts {2,3}, stream 1, factor 1. Preceding
        ' lanes give 6, inner gaps 1, arm gaps 2, and the stream's own width is 3*3+2*1=11, so the
        ' total is 22. For lane 0 of that stream with factor 0.5, the own width is 1.5, giving
        ' 12.5.
        Return startGapM + startOffsetPrecedingLaneWidthM + startOffsetPrecedingLaneGapsM + startOffsetArmGapsM + startOffsetLaneG
    End Function

End Class


End Namespace
