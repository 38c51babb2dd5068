Option Strict On
Option Explicit On


Namespace Ref
    
    ''' <summary>
    ''' Data contract whose wire name is "It6wapp.CloudSetting" in the given namespace, so the class
    ''' can be renamed freely but the Name and Namespace values must stay as the service sends them
    ''' or deserialization will not match.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="It6wapp.CloudSetting", [Namespace]:="http://schemas.datacontract.org/2004/07/Cyvinex"),  _
     System.SerializableAttribute()>  _
    Public Class It6wappCloudSetting
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds any members the service sends that this class does not declare, so they survive a
        ''' round trip back to the service; NonSerialized keeps it out of binary serialization under
        ''' the Serializable attribute.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets binary deserialization of data that lacks this field succeed, leaving
        ''' it Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AccessKeyField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StorageField As String
        
        <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Name given, the member is serialized under the property name "AccessKey", so
        ''' renaming the property changes the wire format.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AccessKey() As String
            Get
                Return Me.AccessKeyField
            End Get
            Set
                ' ReferenceEquals compares instances, not text: assigning a different string
                ' object with the same characters still stores it and raises PropertyChanged,
                ' while assigning Nothing over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.AccessKeyField, value) <> true) Then
                    Me.AccessKeyField = value
                    Me.RaisePropertyChanged("AccessKey")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Storage() As String
            Get
                Return Me.StorageField
            End Get
            Set
                ' Same change rule as AccessKey: only a different reference, including a switch to
                ' or from Nothing, updates the field and notifies.
                If (Object.ReferenceEquals(Me.StorageField, value) <> true) Then
                    Me.StorageField = value
                    Me.RaisePropertyChanged("Storage")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' The name passed must match the property name exactly for bound listeners to refresh;
        ''' with no subscribers RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' ConfigurationName "Ref.It6wapp" is the contract name that client endpoint entries in
    ''' configuration must use for the configuration-based constructors below to find them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Ref.It6wapp")>  _
    Public Interface It6wapp
        
        ''' <summary>
        ''' Each Action and ReplyAction URI identifies the operation on the wire and must equal the
        ''' service's values, or calls are not dispatched.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetNextVersion", ReplyAction:="http://tempuri.org/It6wapp/GetNextVersionResponse")>  _
        Function GetNextVersion(ByVal V As Single) As Single
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetData", ReplyAction:="http://tempuri.org/It6wapp/GetDataResponse")>  _
        Function GetData(ByVal V As Single) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetMessageID", ReplyAction:="http://tempuri.org/It6wapp/GetMessageIDResponse")>  _
        Function GetMessageID() As Integer
        
        ''' <summary>
        ''' Returns the data contract defined above, filled with AccessKey and Storage from the
        ''' service reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetPassword", ReplyAction:="http://tempuri.org/It6wapp/GetPasswordResponse")>  _
        Function GetPassword(ByVal Account As String, ByVal Password As String) As Global.Cyvinex.Ref.It6wappCloudSetting
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/SetLicense", ReplyAction:="http://tempuri.org/It6wapp/SetLicenseResponse")>  _
        Function SetLicense(ByVal PID As String, ByVal FILE As String, ByVal Key As String, ByVal IV As String, ByVal TRIAL As Boolean) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/SetLicenseFromSyanai", ReplyAction:="http://tempuri.org/It6wapp/SetLicenseFromSyanaiResponse")>  _
        Function SetLicenseFromSyanai(ByVal PID As String) As Boolean
    End Interface
    
    ''' <summary>
    ''' Thin proxy that forwards every call unchanged to the channel supplied by ClientBase, so it
    ''' has no local logic, caching or retry.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class It6wappClient
        Inherits System.ServiceModel.ClientBase(Of Global.Cyvinex.Ref.It6wapp)
        Implements Global.Cyvinex.Ref.It6wapp
        
        ''' <summary>
        ''' Takes binding and address from the single configured endpoint for this contract;
        ''' ClientBase throws if none or more than one matches.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configuration entry but replaces its address with remoteAddress.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code, so no configuration entry is needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' The first call through Channel opens the client; calls block until the reply arrives,
        ''' and a communication failure raises an exception and can leave the client faulted, after
        ''' which a new instance is needed.
        ''' </summary>
        Public Function GetNextVersion(ByVal V As Single) As Single Implements Global.Cyvinex.Ref.It6wapp.GetNextVersion
            Return MyBase.Channel.GetNextVersion(V)
        End Function
        
        Public Function GetData(ByVal V As Single) As String Implements Global.Cyvinex.Ref.It6wapp.GetData
            Return MyBase.Channel.GetData(V)
        End Function
        
        Public Function GetMessageID() As Integer Implements Global.Cyvinex.Ref.It6wapp.GetMessageID
            Return MyBase.Channel.GetMessageID()
        End Function
        
        Public Function GetPassword(ByVal Account As String, ByVal Password As String) As Global.Cyvinex.Ref.It6wappCloudSetting Implements Global.Cyvinex.Ref.It6wapp.GetPassword
            Return MyBase.Channel.GetPassword(Account, Password)
        End Function
        
        Public Function SetLicense(ByVal PID As String, ByVal FILE As String, ByVal Key As String, ByVal IV As String, ByVal TRIAL As Boolean) As String Implements Global.Cyvinex.Ref.It6wapp.SetLicense
            ' Arguments are sent in declaration order and the service's string reply is returned
            ' as is.
            Return MyBase.Channel.SetLicense(PID, FILE, Key, IV, TRIAL)
        End Function
        
        Public Function SetLicenseFromSyanai(ByVal PID As String) As Boolean Implements Global.Cyvinex.Ref.It6wapp.SetLicenseFromSyanai
            ' Returns the service's Boolean reply unchanged.
            Return MyBase.Channel.SetLicenseFromSyanai(PID)
        End Function
    End Class
End Namespace
