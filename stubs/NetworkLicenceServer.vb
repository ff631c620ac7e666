' Stand-in for the network licence server that hands product licences to the machines of a site.
' No licence server and no licence exist here: it refuses every request, so a product set to
' network licensing stays unregistered and the program runs in demonstration mode.
Namespace Licensing

    Friend Class NetworkLicenceServer

        ''' <summary>
        ''' Asks the server for a licence of the product and returns its reason for refusing.
        ''' </summary>
        Public Function RequestLicence(ByVal productName As String) As String
            Return String.Format("The licence server has no licence for {0}.", productName)
        End Function

        ''' <summary>
        ''' Hands back the product's licence at shutdown. The server never handed one out.
        ''' </summary>
        Public Sub ReleaseLicence(ByVal productName As String)
        End Sub

    End Class

End Namespace
