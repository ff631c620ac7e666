Imports App.Utilities
Imports BendContracts
Imports System.Math
Imports Localisation

Namespace SignalModel
    ''' <summary>
    ''' A stage in the transyt library: its id, the phases it runs and the user stage minimum. The
    ''' dummy flag lives only in this object.
    ''' </summary>
    Public Class PlanLibraryStage
        ''' <summary>
        ''' The signal settings object
        ''' </summary>
        ''' <remarks></remarks>
        Private _signals As SignalControllerModel

        ''' <summary>
        ''' The id for the stage.
        ''' </summary>
        ''' <remarks></remarks>
        Private _id As String = ""

        ''' <summary>
        ''' The object which represents this library stage (in the transyt library)
        ''' </summary>
        ''' <remarks></remarks>
        Private _xLibraryStage As TRANSYTDataModel.TRANSYTData.LibraryStage

        ''' <summary>
        ''' The list of phases included in this stage.
        ''' </summary>
        ''' <remarks></remarks>
        Private _phaseIds As List(Of String)

        ''' <summary>
        ''' The user stage minimum for this stage.
        ''' </summary>
        ''' <remarks></remarks>
        Private _userStageMinimum As Integer = -1

        ''' <summary>
        ''' True if this is a dummy stage (stage minimum time).
        ''' </summary>
        ''' <remarks></remarks>
        Private _dummy As Boolean = False

#Region "get/set objects"
        ''' <summary>
        ''' The id for this stage.
        ''' </summary>
        Public ReadOnly Property Id() As String
            Get
                Return _id
            End Get
        End Property
        ''' <summary>
        ''' The object which represents this library stage (in the transyt library)
        ''' </summary>
        Public ReadOnly Property XLibraryStage() As TRANSYTDataModel.TRANSYTData.LibraryStage
            Get
                Return _xLibraryStage
            End Get
        End Property
        ''' <summary>
        ''' The library stage in the transyt library.
        ''' </summary>
        Public ReadOnly Property FrameworkLibraryStage() As ILibraryStage
            Get
                ' The same object as XLibraryStage, exposed through the ILibraryStage interface.
                Return _xLibraryStage
            End Get
        End Property
        ''' <summary>
        ''' The list of phases included in this stage.
        ''' </summary>
        Public ReadOnly Property PhaseIds() As IList(Of String)
            Get
                ' Returns the internal list itself, so callers' edits change this stage's phases
                ' and are written out by SaveToLibraryStage.
                Return _phaseIds
            End Get
        End Property
        ''' <summary>
        ''' The user stage minimum for this stage.
        ''' </summary>
        Public ReadOnly Property UserStageMinimum() As Integer
            Get
                Return _userStageMinimum
            End Get
        End Property
        ''' <summary>
        ''' True if this is a dummy stage (stage minimum time).
        ''' </summary>
        Public ReadOnly Property Dummy As Boolean
            Get
                Return _dummy
            End Get
        End Property
#End Region


        ''' <summary>
        ''' Constructor used when getting data.
        ''' </summary>
        ''' <param name="signalsIn">The signal settings object.</param>
        ''' <param name="xLibraryStageIn">The transyt stage for this library stage.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal signalsIn As SignalControllerModel, ByVal xLibraryStageIn As TRANSYTDataModel.TRANSYTData.LibraryStage)
            ' Data read this way never counts as a dummy. The stored minimum is taken as-is,
            ' without the clamp the other constructor applies.
            _signals = signalsIn
            _xLibraryStage = xLibraryStageIn
            _id = XLibraryStage.UniqueID.Value
            _userStageMinimum = XLibraryStage.UserStageMinimum.Value
            _phaseIds = XLibraryStage.PhasesInStage.ValueCsv
            _dummy = False
        End Sub
        ''' <summary>
        ''' Constuctor used when setting the user data.
        ''' </summary>
        ''' <param name="signalsIn">The signal settings object.</param>
        ''' <param name="idIn">The unique id for this stage.</param>
        ''' <param name="userStageMinimumIn">The required stage minimum</param>
        ''' <param name="phaseIdsIn">list of ids of the phases that this stage controls.</param>
        ''' <param name="dummyIn">True if this is a dummy stage for stage minimum time.</param>
        Public Sub New(ByVal signalsIn As SignalControllerModel, ByVal idIn As String, ByVal userStageMinimumIn As Integer, ByVal phaseIdsIn As List(Of String), ByVal dummyIn As Boolean)
            _signals = signalsIn
            _id = idIn
            ' The minimum is at least 1; for example, 0 or -1 becomes 1.
            _userStageMinimum = Max(1, userStageMinimumIn)
            ' The list is kept by reference, so later changes made by the caller show up in this
            ' stage.
            _phaseIds = phaseIdsIn
            _dummy = dummyIn
        End Sub

        ''' <summary>
        ''' Sets an x-library stage as the library stage.
        ''' </summary>
        ''' <param name="libraryStageIn">the x-library stage to set at this library stage.</param>
        ''' <remarks></remarks>
        Public Sub AttachLibraryStage(ByVal libraryStageIn As TRANSYTDataModel.TRANSYTData.LibraryStage)
            ' Only the target changes. Id, phases and minimum keep their values and overwrite the
            ' attached stage on save.
            _xLibraryStage = libraryStageIn
        End Sub

        ''' <summary>
        ''' Sets this library stage to the x-library stage.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveToLibraryStage()
            ' Needs an attached library stage, which the setting constructor leaves as Nothing.
            ' The dummy flag is not written.
            _xLibraryStage.UniqueID.Value = Id
            _xLibraryStage.PhasesInStage.ValueCsv = _phaseIds
            _xLibraryStage.UserStageMinimum.Value = _userStageMinimum
        End Sub

        Public Overrides Function ToString() As String
            Dim theList As CommaSeparatedList = New CommaSeparatedList(_phaseIds, False)
            Return String.Format(Translator.Translate("Library Stage {0} ({1})"), Id, theList.ToString)
        End Function
    End Class
End Namespace
