''' <summary>
''' The reply to WRESULTS: every figure of the last run of an experiment. It is converted to and
''' from a single results XML element.
''' </summary>
Public Class TRANSYT_Aimsun_Results

    Private _results As List(Of TRANSYT_Aimsun_Result)
    Public ReadOnly Property results As IList(Of TRANSYT_Aimsun_Result)
        Get
            Return _results
        End Get
    End Property

    Public Sub New(results_in As List(Of TRANSYT_Aimsun_Result))
        _results = results_in
    End Sub

    ''' <summary>
    ''' The XML is built by string formatting with single-quoted attributes, in the form
    ''' ConvertFromXML reads back. Values are written in the invariant culture.
    ''' </summary>
    Public Shared Function ConvertToXML(results As TRANSYT_Aimsun_Results) As String
        Dim items As String = ""
        For Each result In results.results
            ' Apostrophes would end the single-quoted attribute, so they become "x".
            items += String.Format("<result name='{0}' display_name='{1}' value='{2}'/>", System.Security.SecurityElement.Escape(result.name.Replace("'", "x")), System.Security.SecurityElement.Escape(result.display_name.Replace("'", "x")), AIMSUN_eventhandler.X_str(result.value))
        Next
        Return String.Format("<results>{0}</results>", items)
    End Function

    ''' <summary>
    ''' "//" finds the first results element anywhere in the document. If there is none, node is
    ''' Nothing and the loop below throws.
    ''' </summary>
    Public Shared Function ConvertFromXML(xnode As Xml.XmlNode) As TRANSYT_Aimsun_Results
        Dim node As Xml.XmlNode = xnode.SelectSingleNode("//results")

        Dim results As New List(Of TRANSYT_Aimsun_Result)
        For Each result As Xml.XmlNode In node.SelectNodes("result")
            Dim value As Double = AIMSUN_eventhandler.X_dbl(result.Attributes("value").InnerText)
            results.Add(New TRANSYT_Aimsun_Result(result.Attributes("name").InnerText, result.Attributes("display_name").InnerText, value))
        Next

        Return New TRANSYT_Aimsun_Results(results)
    End Function
End Class
