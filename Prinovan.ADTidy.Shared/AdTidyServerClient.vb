' Wraps a WCF net.tcp channel to the ADTidy server service behind the same IADTidyServer contract
' that the service exposes, so callers use it like a local object. The constructor builds a
' channel but does not open it. Each contract method first calls OpenProxy, which opens the
' channel if needed, and then forwards the call. When the channel raises Faulted, ChannelFaulted
' throws it away and builds a new one, so the next call starts on a usable channel. Dispose closes
' or aborts whichever channel is current.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Security.Cryptography
Imports System.ServiceModel.Description

Public Class ADTidyServerClient
    Implements IADTidyServer, IDisposable
    ''' <summary>
    ''' Set once the first Dispose call has run, so later calls do nothing.
    ''' </summary>
    Dim disposedValue As Boolean
    ''' <summary>
    ''' The generated channel, typed as the contract; it is cast to IClientChannel whenever its
    ''' state or lifetime is needed.
    ''' </summary>
    Private _ServerProxy As IADTidyServer
    Private _ServerAddress As String
    Private _PortNumber As Integer
    Public Const DEFAULT_TCP_PORT As Integer = 8676

    ''' <summary>
    ''' A faulted channel is aborted rather than closed, because Close on a faulted channel throws.
    ''' Any exception here is swallowed so that disposing never fails.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                Try
                    If _ServerProxy IsNot Nothing Then
                        If CType(_ServerProxy, IClientChannel).State = CommunicationState.Faulted Then
                            CType(_ServerProxy, IClientChannel).Abort()
                        Else
                            CType(_ServerProxy, IClientChannel).Close()
                        End If
                        CType(_ServerProxy, IClientChannel).Dispose()
                    End If
                Catch ex As Exception
                    'Do nothing
                End Try
            End If


        End If
        ' Marked as disposed even when disposing is False, so the managed teardown above runs at
        ' most once.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Called by every forwarding method, so the channel opens lazily on first use and again after
    ''' ChannelFaulted has swapped in a fresh, unopened channel.
    ''' </summary>
    Private Sub OpenProxy()
        If _ServerProxy Is Nothing Then
            GenerateProxy()
        End If

        If CType(_ServerProxy, IClientChannel).State <> CommunicationState.Opened Then
            CType(_ServerProxy, IClientChannel).Open()
        End If
    End Sub

    ''' <summary>
    ''' Tears down the current channel, if any, and replaces it. The Faulted handler is detached
    ''' first so the old channel can no longer call ChannelFaulted once it has been replaced.
    ''' </summary>
    Private Sub CreateProxy()
        Try
            If _ServerProxy IsNot Nothing Then
                RemoveHandler CType(_ServerProxy, IClientChannel).Faulted, AddressOf ChannelFaulted
                Dim Client As IClientChannel = CType(_ServerProxy, IClientChannel)
                If Client.State = CommunicationState.Faulted Then
                    Client.Abort()
                Else

                    Client.Close()
                End If
                Client.Dispose()
            End If
        Catch ex As Exception
            ' A failure while closing the old channel is only logged; the replacement channel is
            ' still generated below.
            Log.WriteDebugEntry("Error closing/disposing of server proxy: " & ex.Message)
            'Do nothing
        End Try
        GenerateProxy()
    End Sub
    Private Sub GenerateProxy()
        _ServerProxy = ChannelFactory(Of IADTidyServer).CreateChannel(New NetTcpBinding(SecurityMode.Transport) With {.ReaderQuotas = New XmlDictionaryReaderQuotas With {.MaxStringContentLength = Int32.MaxValue, .MaxArrayLength = Int32.MaxValue, .MaxDepth = Int32.MaxValue}}, New EndpointAddress(New Uri("net.tcp://" & _ServerAddress & ":" & _PortNumber & "/ADTidyServerService"), EndpointIdentity.CreateSpnIdentity(String.Empty)))
        ' Subscribes each new channel, so every generated proxy can recover from its own fault.
        AddHandler CType(_ServerProxy, IClientChannel).Faulted, AddressOf ChannelFaulted
    End Sub

    ''' <summary>
    ''' Raised by the channel itself when it faults.
    ''' </summary>
    Private Sub ChannelFaulted(sender As Object, e As EventArgs)
        'Clean up the old proxy and generate a new one
        CreateProxy()
    End Sub
    Sub New(ServerAddress As String, PortNumber As Integer)
        _ServerAddress = ServerAddress
        _PortNumber = PortNumber
        ' Address and port must be stored first, because GenerateProxy builds the endpoint URI
        ' from them.
        CreateProxy()
    End Sub
    ''' <summary>
    ''' All contract methods below follow the same pattern: make sure the channel is open, then
    ''' forward the call and its result unchanged.
    ''' </summary>
    Public Function GetRules() As System.Collections.Generic.List(Of AutomatedRule) Implements IADTidyServer.GetRules
        OpenProxy()
        Return _ServerProxy.GetRules
    End Function

    Public Sub SetServerOptions(Options As ServerOptions) Implements IADTidyServer.SetServerOptions
        OpenProxy()
        _ServerProxy.SetServerOptions(Options)
    End Sub

    Public Function GetRequiredClientVersion() As Version Implements IADTidyServer.GetRequiredClientVersion
        OpenProxy()
        Return _ServerProxy.GetRequiredClientVersion
    End Function

    Public Sub CreateRule(Rule As AutomatedRule) Implements IADTidyServer.CreateRule
        OpenProxy()
        _ServerProxy.CreateRule(Rule)
    End Sub

    Public Sub DeleteRule(Rule As AutomatedRule) Implements IADTidyServer.DeleteRule
        OpenProxy()
        _ServerProxy.DeleteRule(Rule)
    End Sub

    Public Function GetServerOptions() As ServerOptions Implements IADTidyServer.GetServerOptions
        OpenProxy()
        Return _ServerProxy.GetServerOptions
    End Function

    Public Sub ProcessRulesNow() Implements IADTidyServer.ProcessRulesNow
        OpenProxy()
        _ServerProxy.ProcessRulesNow()
    End Sub

    Public Function GetServerStatus() As ServerStatus Implements IADTidyServer.GetServerStatus
        OpenProxy()
        Return _ServerProxy.GetServerStatus
    End Function

    Public Sub SetProductKey(ProductKey As String) Implements IADTidyServer.SetProductKey
        OpenProxy()
        _ServerProxy.SetProductKey(ProductKey)
    End Sub
End Class
