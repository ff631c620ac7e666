' Gives each OD-matrix and assignment-matrix location without a chosen colour a colour and marks
' it chosen, so later calls keep it. Colours follow a running position: OD locations are counted
' across all OD matrices together, assignment locations are counted again from 1, and GetNewColour
' maps positions 1 to 13 to a fixed list and higher ones to a random colour.
Imports App.TransytHelpers

Namespace Transyt.CycleTiming
Class LocationColourAssigner


  Public Shared Sub AssignLocationColours(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)

    Dim matrixID = 1
    For Each odMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
      For Each location In odMatrix.Locations.Locations
        If Not location.ColourChosen.Value Then
          Dim IsEntry = False
          Dim IsExit = True

          ' Yellow needs at least one ID and every entry and exit ID passing HasSeparator; the
          ' first ID that fails ends the scan.
          For Each locationID In location.Entries.ValueCsv.Concat(location.Exits.ValueCsv)
            If PedestrianSideId.HasSeparator(locationID) Then IsEntry = True : Continue For

            IsExit = False
            Exit For
          Next

          If IsExit And IsEntry Then
            location.Colour.Value = New App.Utilities.Colour(Color.Yellow) : location.ColourChosen.Value = True
          Else
            location.Colour.Value = New App.Utilities.Colour(GetNewColour(matrixID)) : location.ColourChosen.Value = True
          End If
        End If

        ' Already-coloured locations are counted too, so the fifth location is offered the fifth
        ' colour in the list.
        matrixID += 1
      Next
    Next

    Dim assignmentID = 1
    For Each assignmentMatrix In dataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
      For Each location In assignmentMatrix.Locations.Locations

        If Not location.ColourChosen.Value Then
          location.Colour.Value = New App.Utilities.Colour(GetNewColour(assignmentID)) : location.ColourChosen.Value = True
        End If

        assignmentID += 1

      Next
    Next

  End Sub

  Private Shared Function GetNewColour(ID As Integer) As Color

    Dim availableListOfColours As New List(Of Color) _
    From {Color.Blue, Color.Red, Color.FromArgb(0, 255, 0), Color.Yellow, Color.Cyan, Color.Magenta, Color.Green, Color.Orange, Color.Brown, Color.BlueViolet, Color.YellowGreen, Color.CornflowerBlue, Color.Tan}
    If ID <= availableListOfColours.Count Then
      Return availableListOfColours(ID - 1)
    Else
      Return Color.FromArgb(255, CInt(Rnd() * 255), CInt(Rnd() * 255), CInt(Rnd() * 255))
    End If

  End Function

End Class
End Namespace
