' A named store of data files: calls to load, validate, reload, save, export and close a DataFile,
' plus reading, creating and writing XML nodes and documents.
Namespace TransytImport
    Public Interface IDataFileStore
        Function GetName() As String
        Function GetItems() As List(Of XpathChange)
        Function GetProperties(ByVal values As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Sub SaveFile(ByVal dataFile As Framework.DataFileNS.DataFile)
        Sub LoadFile(ByVal dataFile As Framework.DataFileNS.DataFile)
        Sub ValidateFile(ByVal dataFile As Framework.DataFileNS.DataFile)
        Sub ReloadFile(ByVal dataFile As Framework.DataFileNS.DataFile)
        Sub CloseFile(ByVal dataFile As Framework.DataFileNS.DataFile)
        Sub ExportFile(ByVal dataFile As Framework.DataFileNS.DataFile)
        Function ReadNode(ByVal node As System.Xml.XmlNode) As String
        Function CreateNode(ByVal document As System.Xml.XmlDocument) As System.Xml.XmlNode
        ''' <summary>
        ''' WriteDocument and HasChanges each report a Boolean; GetProperties takes a string map and
        ''' returns another.
        ''' </summary>
        Function WriteDocument(ByVal document As System.Xml.XmlDocument) As Boolean
        Function HasChanges() As Boolean
    End Interface
End Namespace
