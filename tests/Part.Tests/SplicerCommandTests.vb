Imports System.IO
Imports System.Threading

''' <summary>
''' The command methods against the simulated splicer (stubs/Fsm12), plugged in through a plug file
''' of this class's own.
''' </summary>
Public Class SplicerCommandTests
    Implements IDisposable

    ''' <summary>
    ''' Path.GetTempFileName creates the file empty, so the splicer counts as plugged from the start
    ''' and its data file comes from FSM12_SPLICER or the default name.
    ''' </summary>
    Private ReadOnly plug As String = Path.GetTempFileName()
    Private ReadOnly server As UsbFsm12ServerClass

    Public Sub New()
        Dim before As String = Environment.GetEnvironmentVariable("FSM12_PLUGGED")
        ' The plug path is in the environment only while the server is built, and then the earlier
        ' value is put back for other tests.
        Environment.SetEnvironmentVariable("FSM12_PLUGGED", plug)
        server = New UsbFsm12ServerClass()
        Environment.SetEnvironmentVariable("FSM12_PLUGGED", before)
        Dim until As Date = Date.Now.AddSeconds(5)
        ' Command gives True on failure, so $ENT is retried until the splicer is attached and ACKs
        ' it, for at most 5 seconds.
        While server.Command("$ENT", 100) AndAlso Date.Now < until
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The driver checks the plug file every 100 ms, so the wait lets the detach be seen before
        ' the driver is stopped.
        File.Delete(plug)
        Thread.Sleep(300)
        server.UninitDriver()
    End Sub

    <Fact>
    Public Sub AnsweredWithAck()
        Assert.False(server.Command("$ENT"))
        ' The reply repeats the request head and gives the keys in the order asked.
        Assert.Equal("=INF|MODELNAME=12S|SERNUM=S1200123", server.CommandAndReceiveText("=INF|MODELNAME|SERNUM"))
        Dim block(1023) As Byte
        block(5) = 77
        ' The block must be 1024 bytes, the size of CONFIGFLUID, and reading it back gives the
        ' bytes just written.
        Assert.False(server.CommandAndSendBinary("?SETCONFIGFLUID", block, 1024))
        Assert.Equal(block, server.CommandAndReceiveBinary("?GETCONFIGFLUID"))
    End Sub

    <Fact>
    Public Sub AnsweredWithNak()
        Assert.True(server.Command("$NOKEY"))
        Assert.Equal("Received NAK after Sending the Command", server.GetErrorHint)
        Assert.Equal(server.NAK, server.CommandAndReceiveText("=SIMGINF-3"))
        Dim tooShort(9) As Byte
        ' The ?SET itself is ACKed; only the 10 bytes of data, shorter than the 1024-byte block,
        ' draw the NAK.
        Assert.True(server.CommandAndSendBinary("?SETCONFIGFLUID", tooShort, 10))
        Assert.Equal("Received NAK after Sending the Data", server.GetErrorHint)
        ' With no image 3 stored, the single NAK byte comes back as the binary result.
        Assert.Equal(New Byte() {21}, server.CommandAndReceiveBinary("=SIMG-3-X"))
    End Sub

    <Fact>
    Public Sub NotAnswered()
        ' In upgrade mode the splicer takes 8-byte frames only and leaves text unanswered.
        Assert.False(server.Command("?PCUG"))
        ' After ?PCUG a text packet gets no reply, so the call runs out its 200 ms.
        Assert.True(server.Command("$ENT", 200))
        Assert.Equal("Received Unknown Response after Sending the Command", server.GetErrorHint)
        Assert.Equal("", server.CommandAndReceiveText("=INF|MODELNAME", 200))
        Assert.Equal("Communication Error at Receiving Data", server.GetErrorHint)
        Assert.True(server.CommandAndSendBinary("?SETCONFIGFLUID", New Byte(1023) {}, 1024, 200))
        Assert.Equal("Received Unknown Response after Sending the Command", server.GetErrorHint)
        Assert.Empty(server.CommandAndReceiveBinary("?GETCONFIGFLUID", 200))
        ' While another call waits for its answer, a send that can't have the device in time fails.
        Dim waiting As New Thread(Sub() server.ReceiveText(1000))
        waiting.Start()
        ' The pause lets the other thread start its 1000 ms wait before the send is tried.
        Thread.Sleep(200)
        ' The send can't get the device within its 100 ms and is expected to give a nonzero code.
        Assert.NotEqual(0, server.SendText("$ENT", 100))
        waiting.Join()
    End Sub
End Class
