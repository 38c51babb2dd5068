' Data contract for the CloudSetting record returned by the It6wapp service, carrying two optional
' string members, AccessKey and Storage. The contract name and namespace must match the service's
' schema, or the serializer will not map the reply onto this type. Members the contract does not
' declare are kept in ExtensionData, so a record that is received and sent back keeps them. Each
' property setter raises PropertyChanged only when the stored reference changes, so bound views
' refresh just once per real assignment.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace Ref

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Runtime.Serialization.DataContractAttribute(Name:="It6wapp.CloudSetting", [Namespace]:="http://schemas.datacontract.org/2004/07/Cyvinex"), _
     System.SerializableAttribute()> _
    Public Class It6wappCloudSetting
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Excluded from binary serialization. It still takes part in data contract serialization
        ''' through the IExtensibleDataObject interface.
        ''' </summary>
        <System.NonSerializedAttribute()> _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' Optional fields: a reply that omits the member leaves the field Nothing rather than
        ''' failing deserialization.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private AccessKeyField As String

        <System.Runtime.Serialization.OptionalFieldAttribute()> _
        Private StorageField As String

        ''' <summary>
        ''' Filled by the data contract serializer with members it does not recognize. It is hidden
        ''' from property grids because it is not user data.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(False)> _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(ByVal value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property AccessKey() As String
            Get
                Return Me.AccessKeyField
            End Get
            Set(ByVal value As String)
                ' This compares references, not text. Assigning Nothing over Nothing raises no
                ' event, but an equal string held in a different instance does raise one.
                If (Object.ReferenceEquals(Me.AccessKeyField, value) <> True) Then
                    Me.AccessKeyField = value
                    Me.RaisePropertyChanged("AccessKey")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMemberAttribute()> _
        Public Property Storage() As String
            Get
                Return Me.StorageField
            End Get
            Set(ByVal value As String)
                ' Uses the same reference test as AccessKey. Storage is raised as its own property
                ' name.
                If (Object.ReferenceEquals(Me.StorageField, value) <> True) Then
                    Me.StorageField = value
                    Me.RaisePropertyChanged("Storage")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raises the event on the caller's thread with the name of the changed property. The call
        ''' does nothing when no handler is attached.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace
