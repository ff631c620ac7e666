' Two exception types carry failures from MTRandom.SaveState and LoadState. Each prefixes the
' inner exception's message with a fixed save or load text and a line break, and reports the stack
' trace string it was given instead of its own. Message and StackTrace are both overridden, so the
' base Exception message is never set.
Namespace LaneSimulation.Support
	''' <summary>
	''' Exception for MTRandom.SaveState().
	''' </summary>
	Friend Class SaveStateException
		Inherits Exception

		Private myMsg As String
		Private myStackTrace As String

		Public Sub New(ByVal MyBaseMessage As String, stackTrace As String)
			myMsg = "Failed to save generator state in MTRandom.saveState:" & vbCrLf & MyBaseMessage
			myStackTrace = stackTrace
		End Sub

		Public Overrides ReadOnly Property StackTrace As String
			Get
				Return myStackTrace
			End Get
		End Property

		Public Overrides ReadOnly Property Message As String
			Get
				Return myMsg
			End Get
		End Property
	End Class


	''' <summary>
	''' Exception for MTRandom.LoadState().
	''' </summary>
	Friend Class LoadStateException
		Inherits Exception

		Private myMsg As String
		Private myStackTrace As String

		Public Sub New(ByVal MyBaseMessage As String, stackTrace As String)
			myMsg = "Failed to load generator state in MTRandom.loadState:" & vbCrLf & MyBaseMessage
			myStackTrace = stackTrace
		End Sub

		Public Overrides ReadOnly Property StackTrace As String
			Get
				Return myStackTrace
			End Get
		End Property

		Public Overrides ReadOnly Property Message As String
			Get
				Return myMsg
			End Get
		End Property
	End Class
End Namespace
