Imports Core
Imports SchemaModel

Namespace Framework.DataModel.Types
    ''' <summary>MetaString subtype, it functions just like String but 
    ''' it asks the collection holding its parent to refresh its index after an entry
    ''' is accepted.</summary>
    ''' <remarks>Uses the MinMaxPresent Property to control the context</remarks>
    Public Class MetaUniqueID : Inherits MetaString
#Region "Life Cycle methods"

        ''' <summary>Overloaded condtructor</summary>
        ''' <param name="parentIn">The parent</param>
        ''' <param name="schemaNameIn">The XML name to be instantiated</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        ''' <summary>OverLoaded Constructor</summary>
        ''' <param name="parentIn">The Parent Object</param>
        ''' <param name="schemaIn">The Schema to which it has to conform to</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

#End Region

#Region "Overridden properties"

        ''' <summary> Check Value before assigning, it uses the MinMaxPresent property to choose between generic and overridden context.</summary>
        Public Overrides Property Value As String
            Get
                Return MyBase.Value
            End Get
            Set(ByVal value As String)
                ' The value is stored before the re-key, so the collection keys the parent under
                ' the new entry.
                MyBase.Value = value 'base set value sends data changed event and saves data values.
                ' Re-keying happens only when the parent's schema has MinMaxPresent set. Otherwise
                ' the parent stays under its old key.
                If Parent.Schema.MinMaxPresent = True Then
                    Call DirectCast(Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetCollectionByName(Parent.Parent, Parent.Schema.Name), IInterface3Processor).RefreshIndex(Parent)
                End If
            End Set
        End Property

#End Region

    End Class
End Namespace
