' Defines the WCF service contract a client uses to call the server, with every member exposed as
' an operation covering version checks, automated rule management, server options, on-demand rule
' processing, status and the product key.
Imports System.ServiceModel

<ServiceContract()>
Public Interface IADTidyServer

    <OperationContract()>
    Function GetRequiredClientVersion() As Version

    <OperationContract()>
    Function GetRules() As List(Of AutomatedRule)

    <OperationContract()>
    Sub SetServerOptions(ByVal Options As ServerOptions)

    <OperationContract()>
    Function GetServerOptions() As ServerOptions

    <OperationContract()>
    Sub CreateRule(ByVal Rule As AutomatedRule)

    <OperationContract()>
    Sub DeleteRule(ByVal Rule As AutomatedRule)

    <OperationContract()>
    Sub ProcessRulesNow()

    <OperationContract()>
    Function GetServerStatus() As ServerStatus

    <OperationContract()>
    Sub SetProductKey(ByVal ProductKey As String)

End Interface
