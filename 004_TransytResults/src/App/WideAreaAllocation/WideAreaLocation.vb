Imports TransytFlowAllocation
Imports TransytFlowAllocation.AllocationNetwork

Namespace App.WideAreaAllocation

    ''' <summary>
    ''' This would map on to a 'Cordon' for a wide-area network.
    ''' </summary>
    Public Class WideAreaLocation
#Region "Variables"
        Private mId As String
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a new wide-area location, identified by a given ID. This ID cannot be the empty string.
        ''' </summary>
        ''' <param name="idIn">The location identifier.</param>
        Public Sub New(ByVal idIn As String)
            ' The ID is required. Nothing throws ArgumentNullException and an empty string throws
            ' ArgumentException. It is set only here and exposed read-only.
            If idIn Is Nothing Then
                Throw New ArgumentNullException("idIn")
            ElseIf idIn.Equals(String.Empty) Then
                Throw New ArgumentException("The wide-area location ID may not be the empty string ("").")
            Else
                mId = idIn
            End If
        End Sub
#End Region


#Region "Methods"
        Public ReadOnly Property Id() As String
            Get
                Return mId
            End Get
        End Property
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' The associated local location is optional. It starts as Nothing and can be replaced at
        ''' any time.
        ''' </summary>
        Private _associatedLocalLocation As Location

        Public Property AssociatedLocalLocation() As Location
            Get
                Return _associatedLocalLocation
            End Get
            Set(value As Location)
                _associatedLocalLocation = value
            End Set
        End Property
#End Region

    End Class
End Namespace
