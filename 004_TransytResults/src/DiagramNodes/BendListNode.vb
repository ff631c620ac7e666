' A diagram node that stands for a list of bends: it returns its diagram context, its parent
' diagram node and its model object through the base class's overrides. XDataNodeItemBends returns
' the same object as XDataNodeItem, typed as IBendList, so callers need no cast. The dispose,
' rebuild, recalculate and pre-raise hooks are empty, so those base steps add nothing here.
Imports Core
Imports BendContracts

Namespace DiagramNodes

    Public Class BendListNode
        Inherits DiagramNode

        Private _diagramData As DiagramContext

        Private _parent As DiagramNode
        Private _xDataNodeItem As IBendList

        Public Overrides ReadOnly Property DiagramData() As DiagramContext
            Get
                Return _diagramData
            End Get
        End Property


        Public Overrides ReadOnly Property Parent() As DiagramNode
            Get
                Return _parent
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem() As IModelObject
            Get
                Return _xDataNodeItem
            End Get
        End Property

        Public ReadOnly Property XDataNodeItemBends() As IBendList
            Get
                Return _xDataNodeItem
            End Get
        End Property

        Protected Overrides Sub OnDisposing()
        End Sub

        Protected Overrides Sub OnRebuilt()
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

        Protected Overrides Sub OnPreRaise()
        End Sub


    End Class

End Namespace
