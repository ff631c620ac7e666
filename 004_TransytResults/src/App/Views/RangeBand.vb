Imports App.Utilities

Namespace App.Views
    Public Class RangeBand
        Implements IStyledLabel

#Region "Properties"
        ''' <summary>
        ''' Minimum value defining this range. Inclusive or exclusive endpoints depend on settings.
        ''' </summary>
        Public Property Min As Nullable(Of Double)

        ''' <summary>
        ''' Maximum value defining this range. Inclusive or exclusive endpoints depend on settings.
        ''' </summary>
        Public Property Max As Nullable(Of Double)

        ''' <summary>
        ''' Colour to use for this range.
        ''' </summary>
        Public Property Colour As Colour Implements IStyledLabel.Colour

        ''' <summary>
        ''' Alpha value (opacity) to use when displaying this range's colour. 0 to 1, 0 = completely transparent, 1 = solid.
        ''' </summary>
        Public Property Alpha As Double Implements IStyledLabel.Alpha

        ''' <summary>
        ''' Text that can be used as a description of this range.
        ''' </summary>
        Public Property Text As String Implements IStyledLabel.Text

        ''' <summary>
        ''' If true, the maximum value for this range will be included in the range
        ''' </summary>
        Public Property InclusiveAtUpperEnd As Boolean

        ''' <summary>
        ''' If true, the minimum value for this range will be included in the range
        ''' </summary>
        Public Property InclusiveAtLowerEnd As Boolean
#End Region

#Region "Constructor"
        ''' <summary>
        ''' The upper-end flag comes before the lower-end flag, so callers must keep that order. Min
        ''' is not checked against Max; if Min exceeds Max, Contains returns False for every value.
        ''' </summary>
        Public Sub New(min As Double?, max As Double?, colour As Colour, alpha As Double, text As String, inclusiveAtUpperEnd As Boolean, inclusiveAtLowerEnd As Boolean)
            Me.Min = min
            Me.Max = max
            Me.Colour = colour
            Me.Alpha = alpha
            Me.Text = text
            Me.InclusiveAtUpperEnd = inclusiveAtUpperEnd
            Me.InclusiveAtLowerEnd = inclusiveAtLowerEnd
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' A missing Min or Max leaves that side unbounded, so a band with both unset contains
        ''' every value. Example: Min 10 exclusive, Max 20 inclusive gives 10 false, 15 true, 20
        ''' true, 20.5 false.
        ''' </summary>
        Public Function Contains(value As Double) As Boolean
            ' An inclusive upper end only rejects values strictly above Max, so a value equal to
            ' Max stays in.
            If Me.Max IsNot Nothing AndAlso Me.InclusiveAtUpperEnd AndAlso value > Me.Max Then
                Return False
            End If
            ' An exclusive upper end also rejects a value equal to Max, so adjacent bands sharing
            ' a limit do not both claim it.
            If Me.Max IsNot Nothing AndAlso Not Me.InclusiveAtUpperEnd AndAlso value >= Me.Max Then
                Return False
            End If
            If Me.Min IsNot Nothing AndAlso Me.InclusiveAtLowerEnd AndAlso value < Me.Min Then
                Return False
            End If
            If Me.Min IsNot Nothing AndAlso Not Me.InclusiveAtLowerEnd AndAlso value <= Me.Min Then
                Return False
            End If
            Return True
        End Function
#End Region

    End Class
    ''' <summary>
    ''' This band matches by category name rather than by a numeric range.
    ''' </summary>
    Friend Class CategoryBand
        Implements IStyledLabel

#Region "Properties"
        ''' <summary>
        ''' Alpha value (opacity) to use when displaying this category's colour. 0 to 1, 0 = completely transparent, 1 = solid.
        ''' </summary>
        Public Property Alpha As Double Implements IStyledLabel.Alpha

        ''' <summary>
        ''' Colour to use for this category.
        ''' </summary>
        Public Property Colour As Colour Implements IStyledLabel.Colour

        ''' <summary>
        ''' Text that can be used as a description of this category.
        ''' </summary>
        Public Property Text As String Implements IStyledLabel.Text

        ''' <summary>
        ''' Name of a category.
        ''' </summary>
        Public Property Category As String
#End Region

#Region "Constructor"
        Public Sub New(colour As Colour, alpha As Double, text As String, category As String)
            Me.Alpha = alpha
            Me.Colour = colour
            Me.Text = text
            Me.Category = category
        End Sub
#End Region

    End Class

End Namespace
