Namespace Validation
''' <summary>
''' Single warning error or permission.
''' </summary>
''' <remarks></remarks>
Public Class ValidationIssue


    ''' <summary>
    ''' The human readable statement about what is the problem
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Message As String

    Private errorTypeValue As Severity

    Public ReadOnly Property ErrorType As Severity
        Get
            Return errorTypeValue
        End Get
    End Property

    ''' <summary>
    ''' The values are not in order of seriousness: Violation is 3, after Notice.
    ''' </summary>
    Public Enum Severity As Integer
        [Error] = 0
        Warning = 1
        Notice = 2
        Violation = 3
    End Enum


    ''' <summary>
    ''' The severity can only be set here. Only Message can be changed later.
    ''' </summary>
    Public Sub New(ByVal messageIn As String, ByVal errorTypeIn As Severity)
        Message = messageIn
        errorTypeValue = errorTypeIn
    End Sub

End Class
End Namespace
