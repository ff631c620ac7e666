' Turns the loaded data file into XML through an XSLT stylesheet and checks the result against a
' schema. ValidateWithSchema drives the sequence: it shows a status, calls the OnBeforeValidate
' hook, serialises and transforms the data file in TransformToDocument, calls the OnTransformed
' hook, validates through the derived class's OnValidationError and then resets the status.
' Stylesheets get this instance as an extension object, and their xsl:message output collects in
' Messages.
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Xml.Xsl


Namespace TransytImport
Friend MustInherit Class XsltTransformBase
#Region "Fields"
    Protected DataFile As TRANSYT.DataFileNS.DataFileTransyt
    ''' <summary>
    ''' Filled by OnXsltMessage; schema problems go instead to OnValidationError, which derived
    ''' classes implement.
    ''' </summary>
    Protected ReadOnly Messages As New App.Utilities.SortableBindingList(Of ValidationIssue)
#End Region
#Region "Methods"
#Region "Methods - Abstract"
    Protected MustOverride Sub OnValidationError(sender As Object, e As ValidationEventArgs)
#End Region
#Region "Methods - Shared"
    Protected Function TransformToDocument(transform As XslCompiledTransform, arguments As XsltArgumentList) As XmlDocument
        Dim xmlDocument As New XmlDocument

        Using memoryStream As New MemoryStream
            Using xmlWriter As XmlWriter = XmlWriter.Create(memoryStream, transform.OutputSettings)
                ' Called before SerialiseToXml so that whatever the managers store is already in
                ' place when the data file is serialised.
                DataFile.AnalysisSetManager.StoreCurrentValues()
                DataFile.DemandSetManager.StoreCurrentValues()

                transform.Transform(
                    CType(DataFile.SerialiseToXml(), IXPathNavigable),
                    arguments,
                    xmlWriter
                )
            End Using


            ' The writer's Using block has closed by this point, so all output is in the stream;
            ' the stream is rewound so the load reads it from the start.
            memoryStream.Seek(0, SeekOrigin.Begin)

            Using xmlReader As XmlReader = XmlReader.Create(memoryStream)
                xmlDocument.Load(xmlReader)
            End Using
        End Using

        Return xmlDocument
    End Function


    Protected Sub CopyResourceToFile(resourceName As String, fileName As String)
        ' Reads an embedded resource, decompresses it and writes the decompressed bytes to
        ' fileName; both streams are disposed even if the write fails.
        Using stream As Stream = App.FileLoading.FileIo.GetResourceStream(resourceName)
            Using innerStream As Stream = App.FileLoading.FileIo.UncompressStream(stream)
                App.FileLoading.FileIo.StreamToFile(innerStream, fileName)
            End Using
        End Using
    End Sub
#End Region
#Region "Methods - Protected"
    Protected Function ValidateWithSchema(
     statusText As String,
     schema As XmlSchema,
     transform As XslCompiledTransform,
     arguments As XsltArgumentList
    ) As XmlDocument
        BeginStatus(statusText)
        OnBeforeValidate()

        Dim xmlDocument As XmlDocument = TransformToDocument(transform, arguments)
        OnTransformed(xmlDocument)

        xmlDocument.Schemas.Add(schema)
        ' Validation problems are passed to OnValidationError instead of being thrown, so a
        ' document that has issues is still returned.
        xmlDocument.Validate(AddressOf Me.OnValidationError)

        EndStatus()

        Return xmlDocument
    End Function


    Protected Sub BeginStatus(statusText As String)
        App.Common.AppState.StatusManager.ShowStatus(statusText, True)
    End Sub

    Protected Sub EndStatus()
        App.Common.AppState.StatusManager.ResetStatus()
    End Sub

    Protected Overridable Sub OnBeforeValidate()
    End Sub

    Protected Overridable Sub OnTransformed(xmlDocument As XmlDocument)
    End Sub
#End Region
#Region "Methods - Public"
    Public Sub New(dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
        DataFile = dataFileIn
    End Sub
#End Region
#Region "Methods - Xslt Compilation"
    Protected Function CreateTransformArguments() As XsltArgumentList
        Dim xsltArgumentList As New XsltArgumentList
        ' The stylesheet can call this instance's public methods through the urn:transyt
        ' namespace.
        xsltArgumentList.AddExtensionObject("urn:transyt", Me)
        ' Each xsl:message emitted during the transform becomes a ValidationIssue in Messages.
        AddHandler xsltArgumentList.XsltMessageEncountered, AddressOf Me.OnXsltMessage
        Return xsltArgumentList
    End Function


    Protected Function TransformXDocument(
     stylesheet As System.Xml.Linq.XDocument,
     source As System.Xml.Linq.XElement
    ) As System.Xml.Linq.XDocument
        Dim result As New System.Xml.Linq.XDocument

        Using reader As XmlWriter = result.CreateWriter
            Dim compiledTransformation As New System.Xml.Xsl.XslCompiledTransform
            ' The stylesheet is compiled again on every call, and the result document is complete
            ' once the writer is disposed.
            compiledTransformation.Load(stylesheet.CreateReader)
            compiledTransformation.Transform(source.CreateReader, reader)
        End Using

        Return result
    End Function


    Protected Function EncodeInnerXml(text As String) As String
        ' Example: "a<b>" becomes "<InnerXML>a&lt;b&gt;</InnerXML>", which DecodeInnerXml turns
        ' back into "a<b>".
        text = text.Replace(">", "&gt;")
        '?'s required to get round xsl bug whereby even CDATA needs to be escaped.
        Return "<InnerXML>" + text.Replace("<", "&lt;") + "</InnerXML>"
    End Function

    Protected Function DecodeInnerXml(text As String) As String
        text = text.Replace("&lt;", "<")
        text = text.Replace("&gt;", ">")
        ' Entities are unescaped first, and then the wrapper tags are removed.
        text = text.Replace("<InnerXML>", "")
        text = text.Replace("</InnerXML>", "")
        Return text
    End Function
#End Region
#Region "Methods - Eventhandlers"
    Private Sub OnXsltMessage(sender As Object, e As XsltMessageEncounteredEventArgs)
        Messages.Add(New ValidationIssue(e.Message.Trim, 0))
    End Sub
#End Region
#End Region
End Class
End Namespace
