' Carries the server's state, next rule-processing time, server name and activity log through
' data-contract serialization. Two read-only display strings are marked IgnoreDataMember, so each
' receiver recomputes them from CurrentState and NextRuleProcessingTime.
Imports System
Imports System.Runtime.Serialization
''' <summary>
''' Describes the current status of the Server
''' </summary>
<DataContract()> _
Public Class ServerStatus
    Public Enum ServerState
        Idle = 0
        ProcessingRules = 1
        Stopping = 2
        Stopped = 3
    End Enum

    Public Sub New()

    End Sub

    <DataMember()> Public Property CurrentState As ServerState

    <DataMember()> Public Property ActivityLog As New List(Of ProgressUpdateItem)

    <DataMember()> Public Property NextRuleProcessingTime As Date

    <DataMember()> Public Property Server As String

    <IgnoreDataMember()> Public ReadOnly Property CurrentStateDisplayText() As String
        Get
            Select Case CurrentState
                Case ServerState.Idle
                    Return "Idle"
                Case ServerState.ProcessingRules
                    Return "Processing Rules"
                Case ServerState.Stopped
                    Return "Stopped"
                Case ServerState.Stopping
                    Return "Stopping"
                ' Any value outside the four named states, for example an integer 7 cast to
                ' ServerState, displays as "Unknown".
                Case Else
                    Return "Unknown"
            End Select
        End Get
    End Property

    <IgnoreDataMember()> Public ReadOnly Property NextProcessingDisplayText() As String
        Get
            ' A Date equal to Nothing is the default 1/1/0001 midnight, which here means no time
            ' has been set.
            If NextRuleProcessingTime = Nothing Then
                Return "Unknown"
            Else
                Return NextRuleProcessingTime.ToShortDateString & " " & NextRuleProcessingTime.ToShortTimeString
            End If
        End Get
    End Property
End Class
