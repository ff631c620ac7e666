Namespace DataEditorFields
    ''' <summary>
    ''' Custom Column section.
    ''' </summary>
    Friend MustInherit Class DataReportItem
        Inherits ReportItem

        ''' <summary>
        ''' The xpath is kept as given and has no setter.
        ''' </summary>
        Public Sub New(ByVal displayNameIn As String, ByVal xpathIn As String)
            MyBase.New(displayNameIn)
            _xpath = xpathIn
        End Sub

        ''' <summary>
        '''  The XPATH of this report section e.g. table header or the left most cell.
        ''' </summary>
        ''' <returns>Returns XPATH of current design-time report section (or node in report section).</returns>
        Public ReadOnly Property Xpath() As String
            Get
                Xpath = _xpath
            End Get
        End Property

        ''' <summary>
        ''' Both members throw unless overridden, so every concrete subclass must override
        ''' ComputeValue and Apply.
        ''' </summary>
        Public Overridable Function ComputeValue(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal levelIn As String) As String
            Throw New Exception("Error, Please override this function")
        End Function

        Public Overridable Sub Apply(ByVal dataFile As Framework.DataFileNS.DataFile)
            Throw New Exception("Error, Please override this function")
        End Sub

        Private _originalXpath As String = ""
        Private _xpath As String
    End Class
End Namespace
