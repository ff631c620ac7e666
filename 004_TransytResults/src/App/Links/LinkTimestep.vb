' Holds one timestep's link results: in-flow and occupancy here, with entry flow, out-flow and the
' justPi flag passed to the base class. An array of stopline cell timesteps can be attached
' afterwards through SetCells. Unless justPi is set, the constructor rejects in-flow and occupancy
' values that are NaN, infinite or negative. Dispose disposes each attached cell and then clears
' every reference.
Imports App.Stopline.Timesteps
Imports FrameworkModelUnits.Flow
Imports MeasureModel

Namespace App.Links
    Friend Class LinkTimestep
        Inherits LinkTimestepBase

        Private m_resultInFlow As UnitFlowPCU
        Public ReadOnly Property ResultInFlow() As UnitFlowPCU
            Get
                Return m_resultInFlow
            End Get
        End Property

        Private m_resultOccupancy As Occupancy
        Public ReadOnly Property ResultOccupancy() As Occupancy
            Get
                Return m_resultOccupancy
            End Get
        End Property

        Private m_cells() As SourceStoplineTimestep
        ''' <summary>
        ''' Stores the caller's array itself, so this object's Dispose later disposes those same
        ''' cell objects.
        ''' </summary>
        Public Sub SetCells(ByVal cells() As SourceStoplineTimestep)
            m_cells = cells
        End Sub

        ''' <summary>
        ''' Nothing until SetCells is called. The array is returned covariantly, so storing any
        ''' other CellTimestepBase type into it throws ArrayTypeMismatchException.
        ''' </summary>
        Public Overrides ReadOnly Property Cells() As CellTimestepBase()
            Get
                Return m_cells
            End Get
        End Property

        Public Sub New(ByVal resultEntryFlowIn As UnitFlowPCU, ByVal resultInFlowIn As UnitFlowPCU, ByVal resultOutFlowIn As UnitFlowPCU, ByVal resultOccupancyIn As Occupancy, ByVal justPiIn As Boolean)
            MyBase.New(resultEntryFlowIn, resultOutFlowIn, justPiIn)
            m_resultInFlow = resultInFlowIn
            m_resultOccupancy = resultOccupancyIn
            ' When justPiIn is True, none of the checks below run, so NaN, infinite or negative
            ' values are accepted.
            If Not justPiIn Then
                ' Only the hour value of the flow is checked. For example, hour = -5 passes this
                ' finiteness test and is rejected by the sign check below.
                If Double.IsNaN(m_resultInFlow.hour) = True Or Double.IsInfinity(m_resultInFlow.hour) = True Then
                    Throw New ArgumentException("ERROR: In Flow is Odd!")
                End If
                If Double.IsNaN(m_resultOccupancy.value) = True Or Double.IsInfinity(m_resultOccupancy.value) = True Then
                    Throw New ArgumentException("ERROR: Occupancy Flow is Odd!")
                End If
                If m_resultInFlow.hour < 0 Then
                    Throw New ArgumentException("ERROR: Link Timestep In Flow is less than 0!!")
                End If
                If m_resultOccupancy.value < 0 Then
                    Throw New ArgumentException("ERROR: Link Timestep Occupancy is less than 0!!")
                End If
            End If
        End Sub

        Public Overrides Sub Dispose()
            ' Cells may never have been attached, in which case only the fields are cleared.
            If m_cells IsNot Nothing Then
                For Each cell As SourceStoplineTimestep In m_cells
                    cell.Dispose()
                Next
            End If
            m_resultInFlow = Nothing
            m_resultOccupancy = Nothing
            m_cells = Nothing
        End Sub
    End Class
End Namespace
