' Resolves XML external references from resources embedded in the running assembly, ignoring where
' the URI actually points. GetEntity keeps only the file name from the requested URI, picks a
' manifest resource whose name contains it and returns that resource's stream. It falls back to
' the base URL resolver only when a name matched but no stream opened.
Imports System.IO
Imports System.Reflection
Imports System.Xml

Namespace TransytImport
Friend Class EmbeddedResourceResolver
    Inherits XmlUrlResolver

#Region "Constructor & variable declarations"

    Public Sub New()
        'ignore uri in resolver and load from resources
    End Sub

#End Region

#Region "XmlUrlResolver members"

    Public Overrides Function GetEntity(absoluteUri As Uri, role As String, ofObjectToReturn As Type) As Object
        Dim streamNamespace As Object = Nothing
        Dim resourceName As String = ""

        ' Locate the manifest resource whose name contains the requested file name
        For Each streamName As String In [Assembly].GetExecutingAssembly().GetManifestResourceNames()
            ' This is a substring match on the bare file name, so a.xsd also matches
            ' Some.Prefix.a.xsd, and the first matching name in enumeration order wins.
            If streamName.Contains(Path.GetFileName(absoluteUri.AbsolutePath)) Then
                resourceName = streamName
                Exit For
            End If
        Next

        If resourceName = "" Then Throw New ArgumentException(String.Format("Uri '{0}' does not resolve to a recognised resource name", absoluteUri.AbsolutePath))

        streamNamespace = [Assembly].GetExecutingAssembly().
            GetManifestResourceStream(resourceName)
        If streamNamespace IsNot Nothing Then
            Return streamNamespace
        End If


        Return MyBase.GetEntity(absoluteUri, role, ofObjectToReturn)
    End Function

#End Region
End Class
End Namespace
