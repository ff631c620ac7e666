''' <summary>
''' The reply to HANDSHAKE: the experiments and the fixed time control plans of the simulation file.
''' It is converted to and from a single handshake XML element.
''' </summary>
Public Class TRANSYT_Aimsun_Handshake

    Private _experiments As List(Of TRANSYT_Aimsun_Experiment)
    Private _controlplans As List(Of TRANSYT_Aimsun_ControlPlan)
    Public ReadOnly Property experiments As IList(Of TRANSYT_Aimsun_Experiment)
        Get
            Return _experiments
        End Get
    End Property
    Public ReadOnly Property controlplans As IList(Of TRANSYT_Aimsun_ControlPlan)
        Get
            Return _controlplans
        End Get
    End Property

    Public Sub New(experiments_in As List(Of TRANSYT_Aimsun_Experiment), controlplans_in As List(Of TRANSYT_Aimsun_ControlPlan))
        _experiments = experiments_in
        _controlplans = controlplans_in
    End Sub

    ''' <summary>
    ''' The XML is built by string formatting with single-quoted attributes, in the form
    ''' ConvertFromXML reads back.
    ''' </summary>
    Public Shared Function ConvertToXML(handshake As TRANSYT_Aimsun_Handshake) As String
        Dim experiments As String = ""
        For Each experiment In handshake.experiments
            ' Apostrophes would end the single-quoted attribute, so they become "x".
            experiments += String.Format("<experiment id='{0}' name='{1}'/>", AIMSUN_eventhandler.X_str(experiment.id), System.Security.SecurityElement.Escape(experiment.name.Replace("'", "x")))
        Next
        Dim controlplans As String = ""
        For Each controlplan In handshake.controlplans
            Dim cycletimes As String = ""
            For Each cycletime In controlplan.cycletimes
                cycletimes += String.Format("<cycletime value='{0}'/>", AIMSUN_eventhandler.X_str(cycletime))
            Next
            controlplans += String.Format("<controlplan id='{0}' name='{1}'>{2}</controlplan>", AIMSUN_eventhandler.X_str(controlplan.id), System.Security.SecurityElement.Escape(controlplan.name.Replace("'", "x")), cycletimes)
        Next
        Return String.Format("<handshake>{0}{1}</handshake>", experiments, controlplans)
    End Function

    ''' <summary>
    ''' "//" finds the first handshake element anywhere in the document. If there is none, node is
    ''' Nothing and the loops below throw.
    ''' </summary>
    Public Shared Function ConvertFromXML(xnode As Xml.XmlNode) As TRANSYT_Aimsun_Handshake
        Dim node As Xml.XmlNode = xnode.SelectSingleNode("//handshake")

        Dim experiments As New List(Of TRANSYT_Aimsun_Experiment)
        For Each experiment As Xml.XmlNode In node.SelectNodes("experiment")
            experiments.Add(New TRANSYT_Aimsun_Experiment(AIMSUN_eventhandler.X_int(experiment.Attributes("id").InnerText), experiment.Attributes("name").InnerText))
        Next

        Dim controlplans As New List(Of TRANSYT_Aimsun_ControlPlan)
        For Each controlplan As Xml.XmlNode In node.SelectNodes("controlplan")
            Dim cycletimes As New List(Of Integer)
            For Each cycletime As Xml.XmlNode In controlplan.SelectNodes("cycletime")
                cycletimes.Add(AIMSUN_eventhandler.X_int(cycletime.Attributes("value").InnerText))
            Next
            controlplans.Add(New TRANSYT_Aimsun_ControlPlan(AIMSUN_eventhandler.X_int(controlplan.Attributes("id").InnerText), controlplan.Attributes("name").InnerText, cycletimes))
        Next

        Return New TRANSYT_Aimsun_Handshake(experiments, controlplans)
    End Function
End Class
