' Holds one validation finding: its severity, area, problem text, screen and the model object it
' concerns, all exposed read-only for an issue grid. The item text is built once in the
' constructor from the data file, so later changes to the model do not alter it. The ID stays 0
' until an IssueSet numbers the issue through SetId.
Namespace Framework.FileValidation
	''' <summary>
	''' A single validation issue found in a data file.
	''' </summary>
	Public Class FileValidatorIssue

		Private _id As Integer
		Private _severity As ValidationResults.ViewMode
		Private _area As String
		Private _problem As String
		Private _screen As String
		Private _itemText As String
		Private _dataNode As Core.IModelObject

		<Annotations.LocalisedDisplayName("ID")>
		Public ReadOnly Property Id() As Integer
			Get
				Return _id
			End Get
		End Property

		<Annotations.LocalisedDisplayName("Severity")>
		Public ReadOnly Property Severity() As String
			Get
				Return ValidationResults.FileValidator.GetSeverityName(_severity)
			End Get
		End Property

		Public ReadOnly Property Item() As String
			Get
				Return _itemText
			End Get
		End Property

		Private Function CreateSwatch(ByVal colour As System.Drawing.Color) As System.Drawing.Bitmap
			Dim swatch As New System.Drawing.Bitmap(16, 16)
			Using graphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(swatch)
				Using brush As New System.Drawing.SolidBrush(colour)
					graphics.FillRectangle(brush, 0, 0, 16, 16)
				End Using
				' The border is drawn at 15 by 15 because DrawRectangle spans width plus one
				' pixel, so it covers pixels 0 to 15 of the 16-pixel swatch.
				graphics.DrawRectangle(System.Drawing.Pens.Black, 0, 0, 15, 15)
			End Using
			Return swatch
		End Function

		''' <summary>
		''' A new bitmap is made on every read, coloured by the severity's style from
		''' FileValidator.GetSeverityStyle.
		''' </summary>
		Public ReadOnly Property SeverityImage() As System.Drawing.Bitmap
			Get
				Return CreateSwatch(ValidationResults.FileValidator.GetSeverityStyle(_severity).GetColor)
			End Get
		End Property

		<Annotations.LocalisedDisplayName("Area")>
		Public ReadOnly Property Area() As String
			Get
				Return _area
			End Get
		End Property

		<Annotations.LocalisedDisplayName("Problem")>
		Public ReadOnly Property Problem() As String
			Get
				Return _problem
			End Get
		End Property

		<Annotations.LocalisedDisplayName("Screen")>
		Public ReadOnly Property Screen() As String
			Get
				Return _screen
			End Get
		End Property

		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property DataNode() As Core.IModelObject
			Get
				Return _dataNode
			End Get
		End Property

		<System.ComponentModel.Browsable(False)>
		Public ReadOnly Property SeverityValue() As ValidationResults.ViewMode
			Get
				Return _severity
			End Get
		End Property

		Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal severityIn As ValidationResults.ViewMode, ByVal areaIn As String, ByVal problemIn As String, ByVal screenIn As String, ByVal dataItemIn As Core.IModelObject)
			_severity = severityIn
			_area = areaIn
			_problem = problemIn
			_screen = screenIn
			_dataNode = dataItemIn
			' This runs after _dataNode is set, because the DataNode property reads that field.
			_itemText = Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFileIn, DataNode, True, True)
		End Sub

		''' <summary>
		''' This is Shared so that IssueSet can number an issue it did not create. Calling it again
		''' overwrites the ID.
		''' </summary>
		Public Shared Sub SetId(ByVal id As Integer, ByVal issue As FileValidatorIssue)
			issue._id = id
		End Sub

	End Class
End Namespace
