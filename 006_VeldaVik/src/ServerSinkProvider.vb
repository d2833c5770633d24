Option Compare Text

Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Messaging

''' <summary>
''' Server channel sink provider for the sharing channel: its sink puts the caller's address into
''' the call context as "ClientIP", as text (read by SyncAccess.Connect) before the call goes on.
''' </summary>
Public Class ServerSinkProvider
    Implements IServerChannelSinkProvider

    ''' <summary>
    ''' The provider after this one in the chain, set through Next when providers are chained;
    ''' CreateSink builds the following sink from it.
    ''' </summary>
    Private _Next As IServerChannelSinkProvider

    Public Property [Next] As IServerChannelSinkProvider Implements IServerChannelSinkProvider.Next
        Get
            Return _Next
        End Get
        Set(ByVal Value As IServerChannelSinkProvider)
            _Next = Value
        End Set
    End Property

    Public Function CreateSink(ByVal Channel As IChannelReceiver) As IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
        ' The rest of the chain is built first and then wrapped, so this sink sees each request
        ' before the later sinks do; with no next provider the wrapped sink is Nothing.
        Return New ClientIPSink(If(_Next Is Nothing, Nothing, _Next.CreateSink(Channel)))
    End Function

    Public Sub GetChannelData(ByVal ChannelData As IChannelDataStore) Implements IServerChannelSinkProvider.GetChannelData
        ' The sink adds nothing to what the channel publishes.
    End Sub

    Private Class ClientIPSink
        Implements IServerChannelSink

        Private ReadOnly _NextChannelSink As IServerChannelSink
        ''' <summary>
        ''' Stays empty, because the sink publishes no properties of its own.
        ''' </summary>
        Private ReadOnly _Properties As New Hashtable

        Public ReadOnly Property Properties As IDictionary Implements IServerChannelSink.Properties
            Get
                Return _Properties
            End Get
        End Property

        Public Sub New(ByVal NextChannelSink As IServerChannelSink)
            _NextChannelSink = NextChannelSink
        End Sub

        Public ReadOnly Property NextChannelSink As IServerChannelSink Implements IServerChannelSink.NextChannelSink
            Get
                Return _NextChannelSink
            End Get
        End Property

        Public Function ProcessMessage(ByVal SinkStack As IServerChannelSinkStack, ByVal RequestMsg As IMessage, ByVal RequestHeaders As ITransportHeaders, ByVal RequestStream As IO.Stream,
                                       ByRef ResponseMsg As IMessage, ByRef ResponseHeaders As ITransportHeaders, ByRef ResponseStream As IO.Stream) As ServerProcessing Implements IServerChannelSink.ProcessMessage
            CallContext.SetData("ClientIP", Convert.ToString(RequestHeaders(CommonTransportKeys.IPAddress)))
            ' Every argument is passed through unchanged, so the next sink fills the response
            ' message, headers and stream and decides the ServerProcessing result.
            Return _NextChannelSink.ProcessMessage(SinkStack, RequestMsg, RequestHeaders, RequestStream, ResponseMsg, ResponseHeaders, ResponseStream)
        End Function

        Public Sub AsyncProcessResponse(ByVal SinkStack As IServerResponseChannelSinkStack, ByVal State As Object, ByVal Msg As IMessage, ByVal Headers As ITransportHeaders, ByVal Stream As IO.Stream) Implements IServerChannelSink.AsyncProcessResponse
            ' Never reached: ProcessMessage puts nothing on the sink stack.
            Throw New NotSupportedException()
        End Sub

        Public Function GetResponseStream(ByVal SinkStack As IServerResponseChannelSinkStack, ByVal State As Object, ByVal Msg As IMessage, ByVal Headers As ITransportHeaders) As IO.Stream Implements IServerChannelSink.GetResponseStream
            ' Returning Nothing tells the channel that this sink supplies no response stream of
            ' its own, so one is made further along.
            Return Nothing
        End Function

    End Class

End Class
