' Wraps one selected model object together with its XPath and schema, so the selection can find
' the same logical node again after the object is detached, disposed or moved to another time
' segment. Refresh performs that re-resolution and reports whether the held object was lost or
' replaced, while Alive tells callers whether a node is currently held.
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports App.Common
Imports SchemaModel

Namespace ActiveDataNavigation

    Public Class ActiveElement
        Protected f_DataNode As IModelObject
        Protected _schema As SchemaElement
        Protected _xPath As String
        Protected _ownerDataFile As DataFile
        ''' <summary>
        ''' When True, Refresh accepts a node found by path only if its schema name matches the one
        ''' last seen.
        ''' </summary>
        Protected _lockType As Boolean = False

        Public ReadOnly Property Alive() As Boolean
            Get
                If f_DataNode Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Throws rather than returning Nothing once the node is lost, so callers must check Alive
        ''' first.
        ''' </summary>
        Public ReadOnly Property DataNode() As IModelObject
            Get
                If Not Alive Then
                    Throw New Exception("Invalid Element")
                End If
                Return f_DataNode
            End Get
        End Property

        Public ReadOnly Property XPath() As String
            Get
                If Not Alive Then
                    Throw New Exception("Invalid Element")
                End If
                Return _xPath
            End Get
        End Property

        Public ReadOnly Property DataFile() As DataFile
            Get
                Return _ownerDataFile
            End Get
        End Property

        Public Sub New(ByVal dataFileIn As DataFile, ByVal dataItemIn As IModelObject, Optional ByVal lockTypeIn As Boolean = False)

            _ownerDataFile = dataFileIn
            f_DataNode = dataItemIn
            _schema = f_DataNode.Schema
            ' The path is taken from the node as given, before any fallback below; a Nothing
            ' dataItemIn already fails at the Schema read.
            _xPath = DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(DataNode)

            ''Locktype is useful where selections follow a structural patterns
            _lockType = lockTypeIn

            'check if obsolete node -- if so throw exception 
            If DataModelUtilities.UtilDataModel.IsDetachedFromRoot(_ownerDataFile, f_DataNode) Then
                If AppState.DebugMode Then
                    Throw New Exception("XML Node Detached !")
                Else
                    ' Outside debug mode, a detached node falls back to the file's root Data, and
                    ' Refresh then recomputes the path for the root.
                    f_DataNode = dataFileIn.Data
                End If
            End If


            Refresh()

            If f_DataNode Is Nothing Then
                If AppState.DebugMode Then
                    Throw New Exception("Data Node Missing Error")
                Else
                    f_DataNode = dataFileIn.Data
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns True whenever a path lookup or a time-segment remap took place, even if a node
        ''' was found again. Callers check Alive to tell a replacement from a loss.
        ''' </summary>
        Public Overridable Function Refresh() As Boolean

            Dim wasCleared As Boolean = False

            If AppState.DebugMode AndAlso f_DataNode Is Nothing Then
                Throw New Exception("Element is not alive!")
            End If

            If f_DataNode IsNot Nothing Then
                If DataModelUtilities.UtilDataModel.IsDetachedFromRoot(DataFile, f_DataNode) Then

                    f_DataNode = Nothing
                    wasCleared = True
                End If
            End If

            If f_DataNode IsNot Nothing Then
                If f_DataNode.IsDisposed Then
                    f_DataNode = Nothing
                    wasCleared = True
                End If
            End If

            If f_DataNode Is Nothing Then
                f_DataNode = DataModelUtilities.UtilDataModelXPathHelper.FindNode(DataFile, _xPath)
                ' With lockType set, a node found at the old path but with a different schema name
                ' is rejected, leaving the element dead.
                If (f_DataNode IsNot Nothing) AndAlso ((_lockType) AndAlso (_schema IsNot Nothing) AndAlso (f_DataNode.Schema.Name <> _schema.Name)) Then
                    f_DataNode = Nothing
                End If
                wasCleared = True
            End If

            If f_DataNode IsNot Nothing Then
                _xPath = DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(DataNode)
            End If

            'Handle time segments selections 
            Dim newXPath As String = DataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(_xPath)
            If newXPath IsNot Nothing Then
                _xPath = newXPath
                f_DataNode = (DataModelUtilities.UtilDataModelXPathHelper.SelectNode(DataFile.Data, _xPath))
                wasCleared = True
            End If

            ' The schema follows the current node, so the lockType check compares against the most
            ' recent match.
            If f_DataNode IsNot Nothing Then
                _schema = DataNode.Schema
            Else
                _schema = Nothing
            End If

            Return wasCleared

        End Function
    End Class

End Namespace
