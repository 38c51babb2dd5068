' Declares the WCF service contract the client uses to call a remote service. Its operations
' return the next version and related data for a given version number, a message ID, and cloud
' settings for an account and password.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel
Imports System.CodeDom.Compiler

Namespace Ref
    ''' <summary>
    ''' ConfigurationName links this contract to the endpoint configured under Ref.It6wapp in the
    ''' application configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Ref.It6wapp")>  _
    Public Interface It6wapp
        
        ''' <summary>
        ''' Each operation is bound to a fixed SOAP action and a matching reply action, which the
        ''' service must use as well.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetNextVersion", ReplyAction:="http://tempuri.org/It6wapp/GetNextVersionResponse")>  _
        Function GetNextVersion(ByVal V As Single) As Single
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetData", ReplyAction:="http://tempuri.org/It6wapp/GetDataResponse")>  _
        Function GetData(ByVal V As Single) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetMessageID", ReplyAction:="http://tempuri.org/It6wapp/GetMessageIDResponse")>  _
        Function GetMessageID() As Integer
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/It6wapp/GetPassword", ReplyAction:="http://tempuri.org/It6wapp/GetPasswordResponse")>  _
        Function GetPassword(ByVal Account As String, ByVal Password As String) As It6wappCloudSetting
        
    End Interface
    
End Namespace
