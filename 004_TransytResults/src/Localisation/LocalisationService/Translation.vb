' Carries one translated string between the localisation web service and this client as a data
' contract. Each instance pairs an item key with its translated value, plus a creation time, a
' deletion flag and the user who last updated it. Each property setter stores a new value only
' when it differs from the current one, and then raises PropertyChanged with that property's name,
' so bound UI hears about each real change once. Members that this contract does not declare are
' kept in ExtensionData by the data contract serializer, so a read-modify-write round trip does
' not drop them.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Localisation.LocalisationService

    <System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Runtime.Serialization.DataContractAttribute(Name:="Translation", [Namespace]:="http://schemas.datacontract.org/2004/07/BribeBex.Localisation"), _
     System.SerializableAttribute()> _
    Public Class Translation
        Implements IExtensibleDataObject, INotifyPropertyChanged

        ''' <summary>
        ''' Excluded from binary serialization; only the data contract serializer fills and replays
        ''' this extension data.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets binary deserialization of a stream that lacks this field succeed,
        ''' leaving the field at its default value; the same holds for the other four fields.
        ''' </summary>
        <OptionalFieldAttribute()> _
        Private CreatedField As Date

        <OptionalFieldAttribute()> _
        Private DeletedField As Boolean

        <OptionalFieldAttribute()> _
        Private ItemKeyField As String

        <OptionalFieldAttribute()> _
        Private UpdatedByField As String

        <OptionalFieldAttribute()> _
        Private ValueField As String

        <Browsable(False)> _
        Public Property ExtensionData() As ExtensionDataObject Implements IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <DataMemberAttribute()> _
        Public Property Created() As Date
            Get
                Return Me.CreatedField
            End Get
            Set(ByVal value As Date)
                ' Dates are compared by value, so assigning the same instant again raises no
                ' event.
                If Not Me.CreatedField.Equals(value) Then
                    Me.CreatedField = value
                    Me.RaisePropertyChanged("Created")
                End If
            End Set
        End Property

        <DataMemberAttribute()> _
        Public Property Deleted() As Boolean
            Get
                Return Me.DeletedField
            End Get
            Set(ByVal value As Boolean)
                If Not Me.DeletedField.Equals(value) Then
                    Me.DeletedField = value
                    Me.RaisePropertyChanged("Deleted")
                End If
            End Set
        End Property

        <DataMemberAttribute()> _
        Public Property ItemKey() As String
            Get
                Return Me.ItemKeyField
            End Get
            Set(ByVal value As String)
                ' Strings are compared by reference, not by content: an equal string held in a
                ' different instance still counts as a change and raises PropertyChanged, while
                ' assigning Nothing over Nothing does not.
                If Not Object.ReferenceEquals(Me.ItemKeyField, value) Then
                    Me.ItemKeyField = value
                    Me.RaisePropertyChanged("ItemKey")
                End If
            End Set
        End Property

        <DataMemberAttribute()> _
        Public Property UpdatedBy() As String
            Get
                Return Me.UpdatedByField
            End Get
            Set(ByVal value As String)
                If Not Object.ReferenceEquals(Me.UpdatedByField, value) Then
                    Me.UpdatedByField = value
                    Me.RaisePropertyChanged("UpdatedBy")
                End If
            End Set
        End Property

        <DataMemberAttribute()> _
        Public Property Value() As String
            Get
                Return Me.ValueField
            End Get
            Set(ByVal value As String)
                If Not Object.ReferenceEquals(Me.ValueField, value) Then
                    Me.ValueField = value
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' The event is raised with this instance as sender; when no handler is attached,
        ''' RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
