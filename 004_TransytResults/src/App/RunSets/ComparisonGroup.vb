' Groups one master ComparisonFile with the files compared against it. On construction, it checks
' that each compare file matches the master in whether it names a single analysis set and a single
' demand set. The two Running properties then report the group's mode from the master alone. That
' is enough because the constructor has already made every file agree with the master.
Namespace App.RunSets

Public Class ComparisonGroup

    Public ReadOnly MasterFile As ComparisonFile
    Public ReadOnly CompareFiles As List(Of ComparisonFile)

    ''' <summary>
    ''' Builds a new list on each read with the master first, so adding to or removing from it
    ''' leaves CompareFiles unchanged.
    ''' </summary>
    Public ReadOnly Property AllFiles As List(Of ComparisonFile)
        Get
            Dim results As New List(Of ComparisonFile)
            results.Add(MasterFile)
            results.AddRange(Me.CompareFiles)
            Return results
        End Get
    End Property

    Public ReadOnly Property RunningAllAnalysisSets As Boolean
        Get
            If Me.MasterFile.AnalysisSet Is Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property RunningAllDemandSets As Boolean
        Get
            If Me.MasterFile.DemandSet Is Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Sub New(masterFileIn As ComparisonFile, compareFilesIn As List(Of ComparisonFile))

        MasterFile = masterFileIn
        CompareFiles = compareFilesIn

        For Each compareFile In CompareFiles

            ' The non-short-circuiting And is harmless here because each side is only a Nothing
            ' test. An empty compare list passes with no checks at all.
            If MasterFile.AnalysisSet Is Nothing And compareFile.AnalysisSet IsNot Nothing Then
                Throw New Exception("ERROR, Master File is set to all Analysis sets so all compare files MUST be")
            End If

            If MasterFile.AnalysisSet IsNot Nothing And compareFile.AnalysisSet Is Nothing Then
                Throw New Exception("ERROR, Master File is set to one Analysis sets so all compare files MUST be")
            End If

            If MasterFile.DemandSet Is Nothing And compareFile.DemandSet IsNot Nothing Then
                Throw New Exception("ERROR, Master File is set to all Demand sets so all compare files MUST be")
            End If

            If MasterFile.DemandSet IsNot Nothing And compareFile.DemandSet Is Nothing Then
                Throw New Exception("ERROR, Master File is set to one Demand sets so all compare files MUST be")
            End If

        Next

    End Sub

End Class
End Namespace
