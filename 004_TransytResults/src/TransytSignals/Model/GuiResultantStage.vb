Imports System.Collections.Generic
Imports System.Linq
Imports SignalModel
Imports App.SignalDefaults
Imports Localisation
Imports App.Utilities
Imports BendContracts

Namespace TransytSignals.Model

    ''' <summary>
    ''' Represents a stage in a completed traffic signal timing plan. Contains a reference
    ''' to one of the project's library stages, plus extra information, such as the start 
    ''' and end time of the stage in the traffic signal timing plan
    ''' </summary>
    ''' <remarks></remarks>
    Public Class GuiResultantStage

        ''' <summary>
        ''' A reference to the parent SignalsIn object
        ''' </summary>
        ''' <remarks>Required so that we can work out the stage length</remarks>
        Private signalsIn As SignalControllerModel = Nothing

        ''' <summary>
        ''' The time stage starts on the signal timing diagram (in seconds)
        ''' </summary>
        ''' <remarks></remarks>
        Private startTimeInternal As Integer = -1


        ''' <summary>
        ''' The time stage ends on the signal timing diagram (in seconds)
        ''' </summary>
        ''' <remarks></remarks>
        Private endTimeInternal As Integer = -1

        ''' <summary>
        ''' An integer measured in seconds, representing the minimum 
        ''' length this stage should be
        ''' </summary>
        ''' <remarks></remarks>
        Private stageMinimumInt As Integer = -1

        ''' <summary>
        ''' A List of the phases this stage uses
        ''' </summary>
        ''' <remarks></remarks>
        Private phaseIds As List(Of String)

        Private phases As List(Of PlanPhase)

        ''' <summary>
        ''' Whether or not this is a base stage
        ''' </summary>
        ''' <remarks></remarks>
        Private isBaseStageField As Boolean = False

        ''' <summary>
        ''' The internal XResultantStage object
        ''' </summary>
        ''' <remarks></remarks>
        Private resultantStageField As TRANSYTDataModel.TRANSYTData.ResultantStage

        ''' <summary>
        ''' Holds library stage that this resultant stage is based
        ''' on. Note: if resultantStageField exists in the TRANSYTDataModel
        ''' then this corresponds to the referenced library stage
        ''' in the Dataset. Otherwise it corresponds to the first library stage
        ''' found which matches the phases
        ''' </summary>
        ''' <remarks></remarks>
        Private libraryStageField As PlanLibraryStage

        ''' <summary>
        ''' Creates the new GuiResultantStage from an existing XResultant stage.
        ''' The start time is set to 0 and the end time to stageEndIn
        ''' </summary>
        ''' <param name="signalsIn"></param>
        ''' <param name="xstageIn"></param>
        ''' <param name="libraryStageIn"></param>
        ''' <param name="stageEndIn"></param>
        ''' <param name="isBaseStageIn"></param>
        ''' <remarks></remarks>
        Sub New(ByVal signalsIn As SignalControllerModel, ByVal xstageIn As IStage,
                ByVal libraryStageIn As PlanLibraryStage, ByVal stageEndIn As Integer, ByVal isBaseStageIn As Boolean)
            Me.signalsIn = signalsIn
            Me.resultantStageField = xstageIn
            Me.libraryStageField = libraryStageIn
            ' The start defaults to 0 here. Use the constructor that takes a start time when the
            ' stage does not begin at cycle time zero.
            Me.startTimeInternal = 0
            Me.endTimeInternal = stageEndIn
            Me.isBaseStageField = isBaseStageIn
        End Sub

        ''' <summary>
        ''' Creates a new GuiResultantStage with a null XResultantStage,
        ''' i.e. does not exist in the Dataset, but will in the future
        ''' </summary>
        ''' <param name="signalsIn"></param>
        ''' <param name="libraryStageIn"></param>
        ''' <remarks></remarks>
        Sub New(ByVal signalsIn As SignalControllerModel,
                ByVal libraryStageIn As PlanLibraryStage, ByVal stageEndIn As Integer, ByVal isBaseStageIn As Boolean)
            Me.signalsIn = signalsIn
            ' With no file stage, Index and the neighbour lookups use this object's position in
            ' signalsIn.ResultantStages until SetResultantStage is called.
            Me.resultantStageField = Nothing
            Me.libraryStageField = libraryStageIn
            Me.startTimeInternal = 0
            Me.endTimeInternal = stageEndIn
            Me.isBaseStageField = isBaseStageIn
        End Sub

        ''' <summary>
        ''' Use this! Creates a new GuiResultantStage with a null XResultantStage,
        ''' i.e. does not exist in the Dataset, but will in the future
        ''' </summary>
        ''' <param name="signalsIn"></param>
        ''' <param name="libraryStageIn"></param>
        ''' <remarks></remarks>
        Sub New(ByVal signalsIn As SignalControllerModel,
                ByVal libraryStageIn As PlanLibraryStage, ByVal stageStartIn As Integer,
                ByVal stageEndIn As Integer, ByVal isBaseStageIn As Boolean)
            Me.signalsIn = signalsIn
            Me.resultantStageField = Nothing
            Me.libraryStageField = libraryStageIn
            Me.startTimeInternal = stageStartIn
            Me.endTimeInternal = stageEndIn
            Me.isBaseStageField = isBaseStageIn
        End Sub

        ''' <summary>
        ''' Sets this resultant's matching XResultant stage 
        ''' </summary>
        ''' <param name="resultantStage"></param>
        ''' <remarks></remarks>
        Public Sub SetResultantStage(ByVal resultantStage As TRANSYTDataModel.TRANSYTData.ResultantStage)
            ' Once this is set, Index, FindNextStage and FindPreviousStage use the stored 1-based
            ' index instead of the list position.
            Me.resultantStageField = resultantStage
        End Sub

        Public Sub SetLibraryStage(ByVal libraryStage As PlanLibraryStage)
            Me.libraryStageField = libraryStage
        End Sub

        ''' <summary>
        ''' Updates the matching XResultantStage with the values from this GUI 
        ''' Resultant stage
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SaveToResultantStage()
            ' This needs a file stage. After either null-stage constructor, call SetResultantStage
            ' first. A library stage must also be set.
            resultantStageField.LibraryStageID.Value = LibraryStageID
            resultantStageField.StageStart.Value = startTimeInternal
            resultantStageField.StageEnd.Value = endTimeInternal
            ' Length and LengthAsPercentage come from the current start and end times, so set
            ' those before saving.
            resultantStageField.StageDuration.Value = Length
            resultantStageField.PhasesInThisStage.Value =
                New CommaSeparatedList(New List(Of String)(LibraryStage.PhaseIds), False).ToString()
            ' This writes -1 if SetStageMinimum was never called.
            resultantStageField.StageMinimum.Value = stageMinimumInt
            resultantStageField.UserStageMinimum.Value = Me.LibraryStage.UserStageMinimum
            resultantStageField.IsBaseStage.Value = isBaseStageField
            ' This includes the interstage time to the next stage, so signalsIn.ResultantStages
            ' must contain a next stage when this is saved.
            resultantStageField.SCATSSplitTime.Value = LengthAsPercentage
        End Sub

        Public ReadOnly Property LibraryStageID As String
            Get
                Return Me.libraryStageField.Id
            End Get
        End Property

        ''' <summary>
        ''' Returns this resultant stage's index within the
        ''' signalsIn.GetResultantStages list
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Index As Integer
            Get
                ' Index is 1-based on both branches: either the stored file value, or the list
                ' position plus one. A stage that is not in the list gets 0.
                If resultantStageField IsNot Nothing Then
                    Return resultantStageField.Index.Value
                Else
                    Return signalsIn.ResultantStages.IndexOf(Me) + 1
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns/sets the start time of this stage
        ''' </summary>
        ''' <remarks></remarks>
        Public Property StartTime As Integer
            Set(ByVal value As Integer)
                startTimeInternal = value
            End Set
            Get
                Return startTimeInternal
            End Get
        End Property


        ''' <summary>
        ''' Returns/sets the end time of this stage
        ''' </summary>
        ''' <remarks></remarks>
        Public Property EndTime As Integer
            Set(ByVal value As Integer)
                endTimeInternal = value
            End Set
            Get
                Return endTimeInternal
            End Get
        End Property

        ''' <summary>
        ''' Returns the length of this stage as a percentage of the total cycletime / splittime
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LengthAsPercentage As Integer
            Get
                ' The sum is converted to Double before dividing so the fraction is kept, and CInt
                ' then rounds the result. For example, a length of 20 with an interstage of 7 in a
                ' cycle of 90 gives 27 / 90 * 100 = 30. Cycletime must not be zero.
                Return CInt(CType(Me.Length +
                            DelayCalculator.CalculateInterstageTime(Me.signalsIn, Me.LibraryStage,
                            Me.FindNextStage(signalsIn.ResultantStages).LibraryStage), Double) / signalsIn.Cycletime * 100)
            End Get
        End Property

        ''' <summary>
        ''' Gets the stage length, in seconds (via the cycletime)
        ''' NOTE: This does not accound for the inter-stage
        ''' intergreen time (A stage's length does 
        ''' not include it's waiting time).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Length As Integer
            Get
                ' When start and end are equal, the stage fills the whole cycle rather than
                ' lasting zero seconds.
                If Me.startTimeInternal = Me.endTimeInternal Then
                    Return signalsIn.Cycletime
                Else
                    ' The difference is negative when the stage runs past the end of the cycle,
                    ' which is why it is wrapped.
                    Return signalsIn.WrapToCycle(Me.endTimeInternal - Me.startTimeInternal)
                End If
            End Get
        End Property
        Public ReadOnly Property GetDuration() As TextRange
            Get
                Return New TextRange(StartTime, EndTime)
            End Get
        End Property

        Public Sub SetStageMinimum(ByVal stageMinimumIn As Integer)
            Me.stageMinimumInt = stageMinimumIn
        End Sub

        ''' <summary>
        ''' Returns the stage's minimum length, in seconds
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property StageMinimum As Integer
            Get
                Return Me.stageMinimumInt
            End Get
        End Property


        ''' <summary>
        ''' Returns whether or not this is a base stage
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsBaseStage As Boolean
            Get
                Return isBaseStageField
            End Get
        End Property

        ''' <summary>
        ''' Returns the XResultantStage related to this GUI
        ''' resultant stage
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property XResultantStage As TRANSYTDataModel.TRANSYTData.ResultantStage
            Get
                Return Me.resultantStageField
            End Get
        End Property


        ''' <summary>
        ''' Returns the FrameworkResultantStage related to this GUI
        ''' resultant stage
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FrameworkResultantStage As IStage
            Get
                Return Me.resultantStageField
            End Get
        End Property


        ''' <summary>
        ''' Returns the GuiResultantStage in the same list immediately after this 
        ''' resultantStage. If the list is empty, returns nothing. If this
        ''' resultantStage is the last stage in the list, returns the first stage
        ''' in the list
        ''' </summary>
        ''' <param name="stages"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FindNextStage(ByVal stages As IList(Of GuiResultantStage)) As GuiResultantStage
            If stages.Count = 0 Then
                Return Nothing
            End If
            ' There are two ways to look up the neighbour. A stage with no file stage goes by its
            ' list position. Otherwise the stored 1-based Index is used, so the list order need
            ' not match the stored indices.
            If Me.resultantStageField Is Nothing Then
                ' Mod wraps the last stage round to the first. A stage that is not in the list
                ' gets position -1, which becomes 0, the first stage.
                Dim index As Integer = (stages.IndexOf(Me) + 1) Mod stages.Count
                Return stages(index)
            Else
                Dim indexAfter As Integer = Me.Index + 1
                ' Stored indices run from 1 to Count, so the step after the last index goes back
                ' to 1.
                If indexAfter > stages.Count Then
                    indexAfter = 1
                End If
                ' This returns Nothing when no stage in the list carries the wanted Index.
                Return stages.Where(Function(stage)
                                        Return stage.Index = indexAfter
                                    End Function).FirstOrDefault()
            End If
        End Function

        Public Function FindPreviousStage(ByVal stages As IList(Of GuiResultantStage)) As GuiResultantStage
            If stages.Count = 0 Then
                Return Nothing
            End If
            If Me.resultantStageField Is Nothing Then
                ' Adding Count keeps the left operand non-negative, because VB Mod takes the sign
                ' of the dividend. For example, position 0 of 4 gives (-1 + 4) Mod 4 = 3, the last
                ' stage.
                Dim index As Integer = ((stages.IndexOf(Me) - 1) + stages.Count) Mod stages.Count
                Return stages(index)
            Else
                Dim indexAfter As Integer = Me.Index - 1
                ' The step back from index 1 wraps to Count, the last stored index.
                If indexAfter < 1 Then
                    indexAfter = stages.Count
                End If
                Return stages.Where(Function(stage)
                                        Return stage.Index = indexAfter
                                    End Function).FirstOrDefault()
            End If
        End Function

        Public Overrides Function ToString() As String
            If Me.IsBaseStage Then
                ' The duration here uses WrapToCycle directly rather than Length, so equal start
                ' and end times are not shown as a full cycle.
                Return String.Format(Translator.Translate("Stage {0} (Start: {1}s, End: {2}s, Duration: {3}s)"), Me.LibraryStageID, Me.StartTime, Me.EndTime,
                                     Me.signalsIn.WrapToCycle(Me.EndTime - Me.StartTime))
            Else
                Return String.Format(Translator.Translate("Stage {0} (Start: {1}s, End: {2}s, Duration: {3}s - Non Base)"), Me.LibraryStageID, Me.StartTime, Me.EndTime,
                                     Me.signalsIn.WrapToCycle(Me.EndTime - Me.StartTime))
            End If
        End Function

        Public Function GetStageLabel() As String
            Return String.Format(Translator.Translate("Stage {0}"), Me.LibraryStageID)
        End Function

        Public ReadOnly Property LibraryStage As PlanLibraryStage
            Get
                Return Me.libraryStageField
            End Get
        End Property

        ''' <summary>
        ''' Determines whether the matching XResultantStage, if it exists, 
        ''' holds a reference to an existing library stage. Returns true if 
        ''' the stage exists in the file otherwise returns false, i.e. if the
        ''' stage only exists to colorise a centreline for highlighting stage
        ''' sequence phases
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LibraryStageExistsInFile As Boolean
            Get
                ' This throws if no library stage has been set.
                Return Me.libraryStageField.XLibraryStage IsNot Nothing
            End Get
        End Property

    End Class

End Namespace
