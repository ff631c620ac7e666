Namespace FileRunnerProviders
	''' <summary>
	''' Holds the runner used to run data files.
	''' </summary>
	Friend Class FileRunnerProvider

		''' <summary>
		''' Shared and settable so another runner can replace the default.
		''' </summary>
		Public Shared Property UtilDataFileRunner As ModelRunnerBase = New ModelRunnerBase()

	End Class
End Namespace
