Imports TransytFlowAllocation.AllocationNetwork
Imports App.WideAreaAllocation
Imports TransytFlowAllocation
Imports FlowAllocation.Paths
Imports TRANSYTDataModel
Imports TRANSYTDataModel.Utilities

Namespace App.WideAreaAllocation
    ''' <summary>
    ''' Stores the flows for each link-to-link combination in a wide-area model run (i.e., a wide-area OD matrix).
    ''' </summary>
    Public Class OdFlowSet
        Implements IEnumerable(Of OdFlowEntry)

        ' Stores the flows for each origin and destination
        Private bdictFlows As Dictionary(Of WideAreaLocation, Dictionary(Of WideAreaLocation, OdFlowEntry))

        ' Stores the flows for each OD pair as a list
        Private blistFlows As List(Of OdFlowEntry)


#Region "Ienumerable Interface methods"

        'Need to implement these methods due to implementing IEnumerable
        Private Function GetEnumeratorGeneric() As IEnumerator(Of OdFlowEntry) Implements IEnumerable(Of OdFlowEntry).GetEnumerator
            ' Enumeration walks the list, so entries come back in the order AddFlow accepted them,
            ' not grouped by origin.
            Return blistFlows.GetEnumerator()
        End Function

        Private Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return blistFlows.GetEnumerator()
        End Function

#End Region

#Region "'Constructors'"

        ''' <summary>
        ''' Retained as no new items can be added outside of this code.
        ''' </summary>
        Public Sub New()
            ' Both collections start empty. The list keeps insertion order and the nested
            ' dictionary gives lookup by origin, then by destination.
            blistFlows = New List(Of OdFlowEntry)()
            bdictFlows = New Dictionary(Of WideAreaLocation, Dictionary(Of WideAreaLocation, OdFlowEntry))()
        End Sub

#End Region

#Region "Public Methods"


        ''' <summary>
        ''' Adds the corresponding OdFlowEntry to the flow set
        ''' </summary>
        ''' <param name="FlowsIn">The OdFlowEntry.</param>
        Public Overridable Sub AddFlow(ByVal FlowsIn As OdFlowEntry)
            ' Add the flows in the appropriate place
            If blistFlows.Contains(FlowsIn) Then
                ' List.Contains uses Equals, which OdFlowEntry does not override, so this only
                ' catches the same object being added twice.
                Throw New InvalidOperationException()
            End If

            ' Add the flows to the flow matrix
            If Not (bdictFlows.ContainsKey(FlowsIn.Origin)) Then
                ' The inner dictionary for an origin is created the first time that origin is
                ' seen.
                bdictFlows.Add(FlowsIn.Origin, New Dictionary(Of WideAreaLocation, OdFlowEntry))
            End If
            If bdictFlows(FlowsIn.Origin).ContainsKey(FlowsIn.Destination) Then
                ' Only one entry is allowed per origin–destination pair. A different entry object
                ' for the same pair also throws here.
                Throw New InvalidOperationException()
            Else
                bdictFlows(FlowsIn.Origin).Add(FlowsIn.Destination, FlowsIn)
                blistFlows.Add(FlowsIn)
            End If
        End Sub

#End Region

    End Class
End Namespace
