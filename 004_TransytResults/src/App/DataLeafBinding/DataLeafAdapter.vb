' Pairs a link display option leaf with a cached copy of its mode: Value reads only the cache,
' while setting Value writes both. Edits made to the leaf elsewhere stay unseen until PullFromNode
' refreshes the cache.
Imports App.Serialization.XmlHelpers
Imports TransytResults.LinkDisplayOption

Namespace App.DataLeafBinding


    Public Class DataLeafAdapter

#Region "fields"

        Private dataLeaf As TransytResults.LinkDisplayOption
        Private currentValue As TransytResults.LinkDisplayOption.LinkDisplayMode

#End Region

#Region "public access methods"

        Public Property Value() As TransytResults.LinkDisplayOption.LinkDisplayMode
            Get
                Return Me.currentValue
            End Get
            Set(ByVal Value As TransytResults.LinkDisplayOption.LinkDisplayMode)
                Me.currentValue = Value
                Me.dataLeaf.Value = Value
            End Set
        End Property

        Public Sub PullFromNode()
            ' The leaf must also be a DataTypes.StringNodeBase or this cast throws; its SaveToXml
            ' output is written back as its Value before the mode is reread.
            CType(Me.dataLeaf, DataTypes.StringNodeBase).Value = CType(Me.dataLeaf, DataTypes.StringNodeBase).SaveToXml()
            Me.currentValue = Me.dataLeaf.Value
        End Sub

#End Region

#Region "constructor"

        Public Sub New(ByVal dataLeafIn As TransytResults.LinkDisplayOption)
            Me.dataLeaf = dataLeafIn
            Me.currentValue = Me.dataLeaf.Value
        End Sub

#End Region

    End Class


End Namespace
