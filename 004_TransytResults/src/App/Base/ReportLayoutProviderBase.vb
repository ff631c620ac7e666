Namespace App.Base
''' <summary>
''' Base defaults: no layouts, no results XPaths, and every column keeps the width it is given.
''' Derived providers override each one.
''' </summary>
Friend Class ReportLayoutProviderBase

    Protected Friend Sub New()
    End Sub

    ''' <summary>
    '''     Provide default new object(s) to write into user settings
    ''' </summary>
    Public Overridable Function GetLayouts() As List(Of String)
        ' A new empty list is returned on every call, so a caller can add to it without affecting
        ' later calls.
        Return New List(Of String)
    End Function

    ''' <summary>
    '''     If this XPath matches one that addresses a list of results then the XPath ahould be a relative one
    '''     This overrideable method allows the program specific file type to chose which XPath trees contain results.
    ''' </summary>
    Public Overridable Function IsResultsXPath(ByVal xPath As String) As Boolean
        Return False
    End Function

    ''' <summary>
    '''     If the program needs to set a cell width based on a speciic data grid configuration then the program should 
    '''     override this method and have its own rules here for setting the size based on the XPath or the name of each column.
    ''' </summary>
    Public Overridable Function GetColumnWidth(ByVal name As String, ByVal xPathDataItem As String, Optional ByVal dDefault As Integer = 0) As Integer
        ' Returns the caller's default unchanged, which is 0 when none is passed.
        Return dDefault
    End Function

End Class
End Namespace
