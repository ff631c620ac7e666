''' <summary>
''' The reply to WLINKS: the roads drawn behind the imported network. It is converted to and from a
''' single overlay XML element.
''' </summary>
Public Class TRANSYT_Aimsun_Overlay

    Private _roads As List(Of TRANSYT_Aimsun_Road)
    Public ReadOnly Property roads As IList(Of TRANSYT_Aimsun_Road)
        Get
            Return _roads
        End Get
    End Property

    Public Sub New(roads_in As List(Of TRANSYT_Aimsun_Road))
        _roads = roads_in
    End Sub

    ''' <summary>
    ''' The XML is built by string formatting with single-quoted attributes, in the form
    ''' ConvertFromXML reads back. Coordinates are written in the invariant culture.
    ''' </summary>
    Public Shared Function ConvertToXML(overlay As TRANSYT_Aimsun_Overlay) As String
        Dim roads As String = ""
        For Each road In overlay.roads
            Dim points As String = ""
            For Each point In road.points
                points += String.Format("<point x='{0}' y='{1}'/>", AIMSUN_eventhandler.X_str(point.x), AIMSUN_eventhandler.X_str(point.y))
            Next
            roads += String.Format("<road width='{0}'>{1}</road>", AIMSUN_eventhandler.X_str(road.width), points)
        Next
        Return String.Format("<overlay>{0}</overlay>", roads)
    End Function

    ''' <summary>
    ''' "//" finds the first overlay element anywhere in the document. If there is none, node is
    ''' Nothing and the loop below throws.
    ''' </summary>
    Public Shared Function ConvertFromXML(xnode As Xml.XmlNode) As TRANSYT_Aimsun_Overlay
        Dim node As Xml.XmlNode = xnode.SelectSingleNode("//overlay")

        Dim roads As New List(Of TRANSYT_Aimsun_Road)
        For Each road As Xml.XmlNode In node.SelectNodes("road")
            Dim points As New List(Of TRANSYT_Aimsun_Vector)
            For Each point As Xml.XmlNode In road.SelectNodes("point")
                points.Add(New TRANSYT_Aimsun_Vector(AIMSUN_eventhandler.X_dbl(point.Attributes("x").InnerText), AIMSUN_eventhandler.X_dbl(point.Attributes("y").InnerText)))
            Next
            roads.Add(New TRANSYT_Aimsun_Road(AIMSUN_eventhandler.X_dbl(road.Attributes("width").InnerText), points))
        Next

        Return New TRANSYT_Aimsun_Overlay(roads)
    End Function
End Class
