' Bundles the state a simulation run shares: its options, a random source seeded from them, a list
' of result events and a replaceable animation log.
Imports Animation
Imports Control
Imports Events
Imports LaneSimulationModel.Maths

Namespace LaneSimulation.Context
	Public Class SimulationContext
		Public ReadOnly Options As SimulationOptions
		Public ReadOnly RandomSource As MTRandom
		Public ReadOnly Results As New EventList()
		Private _animationLog As EventLog

		Public ReadOnly Property CurrentAnimationLog As EventLog
			Get
				Return _animationLog
			End Get
		End Property

		Public Sub New(ByVal optionsIn As SimulationOptions)
			Me.Options = optionsIn
			' Seeding from Options.Seed makes equal options yield the same sequence of random
			' draws.
			Me.RandomSource = New MTRandom(CUInt(Me.Options.Seed))
			Me._animationLog = New EventLog
		End Sub

		''' <summary>
		''' Swaps the log that CurrentAnimationLog returns, dropping the empty log made in the
		''' constructor.
		''' </summary>
		Public Sub SetAnimationLog(ByVal animationLog As EventLog)
			Me._animationLog = animationLog
		End Sub
	End Class
End Namespace
