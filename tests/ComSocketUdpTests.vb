' One UDP text datagram sent or received per call.
Public Class ComSocketUdpTests
    ''' <summary>
    ''' The ports cross: the receiver listens on 10011, which is the port the sender sends to.
    ''' </summary>
    Private ReadOnly receiver As New ComSocketUdp("127.0.0.1", 10011, 10010)
    Private ReadOnly sender As New ComSocketUdp("127.0.0.1", 10010, 10011)

    ' Sends until the receiver, once bound, has the text.
    Private Function RoundTrip(ByVal text As String) As String
        ' A datagram sent before Recevoir binds its port is lost, so the text is sent again every
        ' 100 ms until the receive returns, and each send must give Nothing.
        Dim received = Task.Run(AddressOf receiver.Recevoir)
        Do
            Assert.Null(sender.Envoyer(text))
        Loop Until received.Wait(100)
        Return received.Result
    End Function

    <Fact>
    Public Sub SentTextIsReceivedAndAWaitingReceiveCanBeStopped()
        Assert.Equal("start", RoundTrip("start"))

        Dim waiting = Task.Run(AddressOf receiver.Recevoir)
        ' Stopping only after the port is bound makes sure a receive is in progress when
        ' StopperReception runs.
        Await(Function() Listening(10011))
        receiver.StopperReception()
        Assert.True(waiting.Wait(5000))
    End Sub

    <Fact>
    Public Sub NonAsciiTextComesBackAsSent()
        Assert.Equal("/tmp/Vidéos#cours", RoundTrip("/tmp/Vidéos#cours"))
    End Sub
End Class
