' Upgrades a saved TRANSYT XML document in place, choosing steps by its VersionLastSavedFrom
' attribute. Some steps run only for older versions and others on every load. The same document
' passes through all of them in this order.
Imports System.Xml
Imports App.Serialization

Namespace Transyt.Defaults
Friend Class TransytXmlUpgrader
    Inherits XmlUpgrader

    Protected Overrides Sub UpgradeXml(node As XmlNode)
        Dim version As String
        version = node.SelectSingleNode("//@VersionLastSavedFrom").InnerText
        If version.StartsWith("14.0.0") Then
            For Each streamNode As XmlNode In node.SelectNodes("//Arms/Arm/TrafficStreams/TrafficStream")
                ' An existing Normal element is left as it is. Otherwise the current weightings
                ' are copied into a new one before the lines below reset them.
                If streamNode.SelectSingleNode("Normal") Is Nothing Then
                    Dim stopW As Integer = XmlHelpers.UtilXmlIO.ReadInteger(streamNode.SelectSingleNode("Modelling/StopWeighting"))
                    Dim delayW As Integer = XmlHelpers.UtilXmlIO.ReadInteger(streamNode.SelectSingleNode("Modelling/DelayWeighting"))
                    streamNode.InnerXml &= String.Format("<Normal><StopWeighting>{0}</StopWeighting><DelayWeighting>{1}</DelayWeighting></Normal>", XmlHelpers.UtilXmlIO.WriteInteger(stopW), XmlHelpers.UtilXmlIO.WriteInteger(delayW))
                End If
                ' Runs for every stream of a 14.0.0 file, so the Modelling weightings always end
                ' up at 100 there.
                streamNode.SelectSingleNode("Modelling/StopWeighting").InnerText = XmlHelpers.UtilXmlIO.WriteInteger(100)
                streamNode.SelectSingleNode("Modelling/DelayWeighting").InnerText = XmlHelpers.UtilXmlIO.WriteInteger(100)
            Next
        End If

        ' Runs for any version, and only the exact text Phase is renamed.
        For Each textModeNode As XmlNode In node.SelectNodes("//LaneStoplineTextMode")
            If textModeNode.InnerText = "Phase" Then
                textModeNode.InnerText = "SignalPhase"
            End If
        Next

        If version <> "" Then
            ' Reads the first three dot-separated parts, and throws on fewer than three parts or on
            ' non-numeric parts. Example: "13.2.0" and "14.0.2" pass, while "14.0.3" and "14.1.0" do
            ' not.
            Dim splitVersion = version.Split(New Char() {"."c})
            Dim versionMajor As Integer = splitVersion(1)
            Dim versionMinor As Integer = splitVersion(2)

            If CInt(splitVersion(0)) < 14 Or (CInt(splitVersion(0)) = 14 And versionMajor = 0 And versionMinor < 3) Then
                ' Each lane's NetCon movements are overwritten with the values from its own arm's
                ' NetCon, so lanes take on the arm settings.
                For Each armNode As XmlNode In node.SelectNodes("//TRANSYTNetwork/Arms/Arm")
                    Dim netconNode As XmlNode = armNode.SelectSingleNode("NetCon")

                    For Each laneNetconNode As XmlNode In armNode.SelectNodes("TrafficStreams/TrafficStream/Lanes/Lane/NetCon")
                        laneNetconNode.SelectSingleNode("LeftUserMovement").InnerText = netconNode.SelectSingleNode("LeftUserMovement").InnerText
                        laneNetconNode.SelectSingleNode("AheadUserMovement").InnerText = netconNode.SelectSingleNode("AheadUserMovement").InnerText
                        laneNetconNode.SelectSingleNode("RightUserMovement").InnerText = netconNode.SelectSingleNode("RightUserMovement").InnerText
                    Next
                Next
            End If
        End If

        For Each phaseNode As XmlNode In node.SelectNodes("//ControllerStreams/ControllerStream/Phases/Phase")
            ' An amber time of exactly 0 becomes 3, whatever the file version.
            If phaseNode.SelectSingleNode("AmberTime").InnerText = "0" Then
                phaseNode.SelectSingleNode("AmberTime").InnerText = "3"
            End If
        Next

        If version.StartsWith("14.0.") Then
            Dim armWidthNode As XmlNode = node.SelectSingleNode("*/Netcon/Settings/Arms/Arm_Width")
            ' When no such node exists the width is left untouched, and otherwise it is set to 6
            ' for any 14.0.x file.
            If armWidthNode IsNot Nothing Then
                armWidthNode.InnerText = XmlHelpers.UtilXmlIO.WriteInteger(6)
            End If
        End If
    End Sub
End Class
End Namespace
