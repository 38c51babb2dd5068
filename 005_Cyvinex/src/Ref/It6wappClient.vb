' Client proxy for the It6wapp service contract, built on the WCF ClientBase class. The
' constructors pass an endpoint configuration name, an address or an explicit binding to the base
' class, which opens the channel on first use. Each contract method forwards its arguments
' unchanged to MyBase.Channel and returns the service's reply, so errors and timeouts come from
' the channel itself.
Option Strict On
Option Explicit On


Namespace Ref
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class It6wappClient
        Inherits System.ServiceModel.ClientBase(Of Cyvinex.Ref.It6wapp)
        Implements Cyvinex.Ref.It6wapp
        
        ''' <summary>
        ''' Uses the default endpoint configured for the It6wapp contract.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The remote address given here replaces the address from the named endpoint
        ''' configuration; the binding still comes from that configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the proxy without a configuration file, from a binding and an address supplied in
        ''' code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function GetNextVersion(ByVal V As Single) As Single Implements Cyvinex.Ref.It6wapp.GetNextVersion
            Return MyBase.Channel.GetNextVersion(V)
        End Function
        
        Public Function GetData(ByVal V As Single) As String Implements Cyvinex.Ref.It6wapp.GetData
            Return MyBase.Channel.GetData(V)
        End Function
        
        Public Function GetMessageID() As Integer Implements Cyvinex.Ref.It6wapp.GetMessageID
            Return MyBase.Channel.GetMessageID
        End Function
        
        ''' <summary>
        ''' Sends the account and password to the service and returns the CloudSetting record from
        ''' the reply, holding an access key and a storage value.
        ''' </summary>
        Public Function GetPassword(ByVal Account As String, ByVal Password As String) As Cyvinex.Ref.It6wappCloudSetting Implements Cyvinex.Ref.It6wapp.GetPassword
            Return MyBase.Channel.GetPassword(Account, Password)
        End Function
    End Class
    
End Namespace
