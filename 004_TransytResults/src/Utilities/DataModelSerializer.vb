' Turns a model object into text by having it write itself through a StreamWriter into an
' in-memory stream, and loads XML text into a model object by parsing it and handing the
' document's root element to the object.
Imports System.Xml
Imports Core

Namespace Utilities
    Friend Class DataModelSerializer

        Private _mode As Integer

        Protected Friend Sub New()
            _mode = 1
        End Sub

        Public Function SerializeToString(modelObject As IModelObject) As String
            Return App.FileLoading.FileIo.ReadStreamText(SerializeToStream(modelObject))
        End Function

        Public Function SerializeToStream(modelObject As IModelObject) As IO.MemoryStream
            Dim stream As New IO.MemoryStream()
            Dim writer As New IO.StreamWriter(stream)

            modelObject.WriteText(writer)
            ' Flushing pushes the writer's buffered text into the MemoryStream; without it the
            ' stream can be empty or cut short when it is read.
            writer.Flush()
            stream.Flush()

            ' Rewinding lets SerializeToString read from the start of the written text rather than
            ' from the end of the stream.
            stream.Position = 0
            Return stream
        End Function

        Public Sub LoadFromXml(xmlText As String, modelObject As IModelObject)
            Dim document As New XmlDocument()
            document.LoadXml(xmlText)
            LoadFromXmlNode(document.DocumentElement, modelObject)
        End Sub

        Public Sub LoadFromXmlNode(node As XmlNode, modelObject As IModelObject)
            modelObject.WriteXml(node)
        End Sub

    End Class
End Namespace
