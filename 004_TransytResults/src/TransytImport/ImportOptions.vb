Namespace TransytImport
    ''' <summary>
    ''' Upgrade rules for TRANSYT 14 table files (.t14). These files come before every TRANSYT 15
    ''' change, so they take the early TRANSYT 15 converter's path and value rules; unlike it they
    ''' are imported whatever version saved them.
    ''' </summary>
    Friend Class ImportOptions
        Implements IDataFileStore

        Private ReadOnly _converter As New TransytFileConverter

        Public Overridable Function GetName() As String Implements IDataFileStore.GetName
            Return "TRANSYT 14"
        End Function

        Public Function GetItems() As List(Of XpathChange) Implements IDataFileStore.GetItems
            Return _converter.GetItems()
        End Function

        Public Function GetProperties(values As Dictionary(Of String, String)) As Dictionary(Of String, String) Implements IDataFileStore.GetProperties
            Return _converter.GetProperties(values)
        End Function

        Public Function ReadNode(node As Xml.XmlNode) As String Implements IDataFileStore.ReadNode
            Return _converter.ReadNode(node)
        End Function

        Public Function CreateNode(document As Xml.XmlDocument) As Xml.XmlNode Implements IDataFileStore.CreateNode
            Return _converter.CreateNode(document)
        End Function

        Public Function WriteDocument(document As Xml.XmlDocument) As Boolean Implements IDataFileStore.WriteDocument
            Return True
        End Function

        Public Sub SaveFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.SaveFile
            _converter.SaveFile(dataFile)
        End Sub

        Public Sub LoadFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.LoadFile
            _converter.LoadFile(dataFile)
        End Sub

        Public Sub ValidateFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ValidateFile
            _converter.ValidateFile(dataFile)
        End Sub

        Public Sub ReloadFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ReloadFile
            _converter.ReloadFile(dataFile)
        End Sub

        Public Sub ExportFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.ExportFile
            _converter.ExportFile(dataFile)
        End Sub

        Public Sub CloseFile(dataFile As Framework.DataFileNS.DataFile) Implements IDataFileStore.CloseFile
            _converter.CloseFile(dataFile)
        End Sub

        ''' <summary>
        ''' Always True, so the import gets a new file name rather than the old file's.
        ''' </summary>
        Public Function HasChanges() As Boolean Implements IDataFileStore.HasChanges
            Return True
        End Function

    End Class
End Namespace
