' Pairs an overlay box option leaf with a cached copy of its box type: the Value getter reads only
' the cache, and the setter writes both. Changes made straight to the leaf show up only after
' PullFromNode.
Imports App.Serialization.XmlHelpers
Imports TransytResults.OverlayBoxOption

Namespace App.DataLeafBinding


    Public Class OtherDataLeafAdapter

#Region "fields"

        Private dataLeaf As TransytResults.OverlayBoxOption
        Private currentValue As TransytResults.OverlayBoxOption.OverlayBoxType

#End Region

#Region "public access methods"

        Public Property Value() As TransytResults.OverlayBoxOption.OverlayBoxType
            Get
                Return Me.currentValue
            End Get
            Set(ByVal Value As TransytResults.OverlayBoxOption.OverlayBoxType)
                Me.currentValue = Value
                Me.dataLeaf.Value = Value
            End Set
        End Property

        Public Sub PullFromNode()
            ' The leaf must also be a DataTypes.StringNodeBase or this cast throws; its SaveToXml
            ' output becomes its Value before the cache is reread.
            CType(Me.dataLeaf, DataTypes.StringNodeBase).Value = CType(Me.dataLeaf, DataTypes.StringNodeBase).SaveToXml()
            Me.currentValue = Me.dataLeaf.Value
        End Sub

#End Region

#Region "constructor"

        Public Sub New(ByVal dataLeafIn As TransytResults.OverlayBoxOption)
            Me.dataLeaf = dataLeafIn
            Me.currentValue = Me.dataLeaf.Value
        End Sub

#End Region

    End Class


End Namespace
