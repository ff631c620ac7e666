' Enforces that a link joins a traffic stream only as its sole neighbour on that side. For every
' link and then every traffic stream of every arm, it counts upstream and downstream links and
' traffic streams and adds an Error2 issue for each side that breaks the rule, so one object can
' receive two issues.
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace App.PedestrianValidation

Friend Class StreamConnectivityValidator

	Public Shared Sub ValidateStreamConnectivity(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt)

		For Each link As Link In dataFileTransyt.TransytData.Network.Links.Links
			Dim countUpstreamLinks As Integer = link.UpstreamLinkObj.Count
			Dim countUpstreamTrafficStreams As Integer = link.UpstreamTrafficStreamObj.Count
			Dim countDownstreamLinks As Integer = link.DownstreamLinkObjs.Count
			Dim countDownstreamTrafficStreams As Integer = link.DownstreamTrafficStreamObjs.Count

			' Upstream traffic streams are allowed only when one is the sole upstream: 1 stream
			' and 0 links passes, 1 stream plus 1 link or 2 streams fails, and 0 streams never
			' fails.
			If countUpstreamTrafficStreams > 0 AndAlso (countUpstreamLinks > 0 Or countUpstreamTrafficStreams > 1) Then
				dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link to Traffic Stream Connectivity")), String.Format(Localisation.Translator.Translate("Link {0} has more than one upstream and so cannot connect to a Traffic Stream."), link.UniqueID.Value), "", link)
			End If

			' Same rule downstream, checked independently of the upstream test.
			If countDownstreamTrafficStreams > 0 AndAlso (countDownstreamLinks > 0 Or countDownstreamTrafficStreams > 1) Then
				dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link to Traffic Stream Connectivity")), String.Format(Localisation.Translator.Translate("Link {0} has more than one downstream and so cannot connect to a Traffic Stream."), link.UniqueID.Value), "", link)
			End If
		Next

		' Traffic streams are reached only through their arms.
		For Each arm As Arm In dataFileTransyt.TransytData.Network.Arms.Arms
			For Each trafficStream As TrafficStream In arm.TrafficStreams.TrafficStreams

				Dim countUpstreamLinks As Integer = trafficStream.UpstreamLinkObj.Count
				Dim countUpstreamTrafficStreams As Integer = trafficStream.UpstreamTrafficStreamObj.Count
				Dim countDownstreamLinks As Integer = trafficStream.DownstreamLinkObjs.Count
				Dim countDownstreamTrafficStreams As Integer = trafficStream.DownstreamTrafficStreamObjs.Count

				' Mirror of the link rule: an upstream link must be the traffic stream's only
				' upstream, so 2 links, or 1 link with any upstream stream, fails.
				If countUpstreamLinks > 0 AndAlso (countUpstreamTrafficStreams > 0 Or countUpstreamLinks > 1) Then
					dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link to Traffic Stream Connectivity")), String.Format(Localisation.Translator.Translate("Traffic Stream {0} has more than one upstream and so cannot connect to a Link upstream."), trafficStream.DisplayID.ToString), "", trafficStream)
				End If

				' Downstream counterpart, evaluated whether or not the upstream issue was raised.
				If countDownstreamLinks > 0 AndAlso (countDownstreamTrafficStreams > 0 Or countDownstreamLinks > 1) Then
					dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link to Traffic Stream Connectivity")), String.Format(Localisation.Translator.Translate("Traffic Stream {0} has more than one downstream and so cannot connect to a Link downstream."), trafficStream.DisplayID.ToString), "", trafficStream)
				End If
			Next
		Next

	End Sub

End Class

End Namespace
