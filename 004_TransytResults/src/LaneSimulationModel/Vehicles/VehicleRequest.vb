' Provides the small supporting types of the lane simulation: a read-only record of one vehicle's
' request to enter a flow window, a shared trace log, a mutex-guarded flag and three message-only
' exception types. The log keeps its state in shared fields, so every caller writes to one buffer
' and one file. Callers set CurrentTrial, CurrentTime and CurrentState before calling WriteEntry,
' because each entry is stamped with those values when it is buffered.
Imports Cpdm.Units
Imports MeasureModel
Imports Control

Namespace LaneSimulationModel.Vehicles

    ''' <summary>
    ''' Fields are set only in the constructor. VehicleWindow creates one per vehicle added to a
    ''' path, and the matching removal event carries it back later.
    ''' </summary>
    Public Class VehicleRequest

        Public ReadOnly VehicleId As Integer
        Public ReadOnly Movement As TrafficStreamPair
        Public ReadOnly Path As OdMatrixPath
        ''' <summary>
        ''' VehicleWindow adds this value's number to the path queue when the vehicle enters and
        ''' subtracts the same number when it is removed.
        ''' </summary>
        Public ReadOnly PcuValue As Occupancy
        ''' <summary>
        ''' Set to the simulation time of the step in which the request was created.
        ''' </summary>
        Public ReadOnly EventTime As Duration

        Public Sub New(ByVal IDin As Integer, ByVal movementIn As TrafficStreamPair, ByVal pcuValueIn As Occupancy, ByVal eventTimeIn As Duration, ByVal pathIn As OdMatrixPath)
            Me.VehicleId = IDin
            Me.Movement = movementIn
            Me.PcuValue = pcuValueIn
            Me.EventTime = eventTimeIn
            Me.Path = pathIn
        End Sub

        Public Overrides Function ToString() As String
            Return "Vehicle: " & VehicleId
        End Function

    End Class

    ''' <summary>
    ''' Buffered trace log of the lane simulation.
    ''' </summary>
    Class SimulationLog
        'Tracing modality that can be switched on and off
        Private Shared _active As Boolean = False 'Used to switch the tracing dynamically
        Private Shared logFilePath As String = "c:\data\temp\lanesimlog.txt"
        Private Shared buffer As New List(Of String)(5000)
        ''' <summary>
        ''' A value of zero or less turns off the trial filter, so entries from every trial are
        ''' logged.
        ''' </summary>
        Private Shared traceTrial As Integer = 5
        Private Shared logMode As FlowDirection2 = FlowDirection2.Forward
        Private Shared _currentTrial As Integer
        Private Shared _currentTime As SimulationStep
        Private Shared _currentState As Boolean = False

        Public Sub New()

        End Sub

        Public Shared ReadOnly Property IsActive As Boolean
            Get
                Return _active
            End Get
        End Property

        Public Shared Property CurrentTrial As Integer
            Get
                Return _currentTrial
            End Get
            Set(ByVal value As Integer)
                _currentTrial = value
            End Set
        End Property

        Public Shared Property CurrentTime As SimulationStep
            Get
                Return _currentTime
            End Get
            Set(ByVal Value As SimulationStep)
                _currentTime = Value
            End Set
        End Property

        Public Shared Property CurrentState As Boolean
            Get
                Return _currentState
            End Get
            Set(ByVal value As Boolean)
                _currentState = value
            End Set
        End Property

        ''' <summary>
        ''' Does nothing while tracing is inactive. With traceTrial 5, an entry written during trial
        ''' 3 is dropped and one written during trial 5 is buffered.
        ''' </summary>
        Public Shared Sub WriteEntry(ByVal entry As String, Optional ByVal bFlush As Boolean = False)

            If _active Then
                If traceTrial > 0 Then
                    If CurrentTrial <> traceTrial Then
                        Exit Sub
                    End If
                End If

                Select Case logMode
                    Case FlowDirection2.Forward
                        ' Each line holds trial, time in seconds, the entry and the current state,
                        ' separated by semicolons.
                        buffer.Add(CurrentTrial & ";" & CurrentTime.Time.second & ";" & entry & ";" & CurrentState)
                        ' Appends the buffered lines to the log file and clears the buffer. This
                        ' happens at 5000 lines or when a flush is requested, so each line is
                        ' written once.
                        If buffer.Count >= 5000 Or bFlush Then
                            Dim sw As New System.IO.StreamWriter(logFilePath, True)
                            For Each line In buffer
                                sw.WriteLine(line)
                            Next
                            sw.Close()
                            buffer.Clear()
                        End If

                End Select

            End If

        End Sub
    End Class

    ''' <summary>
    ''' Thread-safe ready flag.
    ''' </summary>
    Class ReadyFlag
        Private readyValue As Boolean = True
        Private readyMutex As New System.Threading.Mutex(False)

        ''' <summary>
        ''' Both reading and writing take the mutex, so they cannot overlap. The flag starts as
        ''' True.
        ''' </summary>
        Public Property Ready() As Boolean
            Get
                readyMutex.WaitOne()
                Dim hold = readyValue
                readyMutex.ReleaseMutex()
                Return hold
            End Get
            Set(ByVal value As Boolean)
                readyMutex.WaitOne()
                readyValue = value
                readyMutex.ReleaseMutex()
            End Set
        End Property

    End Class

    ''' <summary>
    ''' VehicleWindow throws this when a vehicle, movement or path does not belong to the window.
    ''' </summary>
    Class WindowException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub


    End Class


    Class ModelException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Class SimulationException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class


End Namespace
