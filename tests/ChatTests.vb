Imports System.Net.Sockets
Imports System.Threading
Imports TCPIP.My
Imports Xunit

<TestCaseOrderer("TCPIP.Tests.WrittenOrder", "TCPIP.Tests")>
Public Class ChatTests

    ' First, as nothing listens yet: with no host, the Client asks the program to exit, which the
    ' menu cancels here so that the run goes on. An error let out of Load would reach ThreadException.
    <Fact>
    Public Sub JoinConnectsAndTheHostKnowsItsName()
        Dim exits = 0
        Dim thrown As Exception = Nothing
        Dim stay As FormClosingEventHandler = Sub(sender, e)
                                                  e.Cancel = True
                                                  exits += 1
                                              End Sub
        Dim caught As ThreadExceptionEventHandler = Sub(sender, e) thrown = e.Exception
        Ui(Sub()
               AddHandler Forms.Menu.FormClosing, stay
               AddHandler System.Windows.Forms.Application.ThreadException, caught
           End Sub)
        ClickJoinAsBob()
        Ui(Sub()
               RemoveHandler Forms.Menu.FormClosing, stay
               RemoveHandler System.Windows.Forms.Application.ThreadException, caught
               Forms.Join.Dispose()
           End Sub)
        Assert.Null(thrown)
        Assert.Equal(1, exits)

        JoinAsBob()
        Assert.True(Ui(Function() Forms.Join.Visible AndAlso Forms.Join.Text = "TCP/IP - Client"))
        Assert.Null(Ui(Function() Forms.Host.GetClientByName("nobody")))
    End Sub

    <Fact>
    Public Sub HostListensOnPort2303AndListsEachConnection()
        StartHost()
        Assert.True(Ui(Function() Forms.Host.Visible AndAlso Not Forms.Menu.Visible AndAlso Forms.Host.Text = "TCP/IP - Server Host"))
        Using peer As New TcpClient("127.0.0.1", 2303)
            ' A connection that has sent no name matches "" (see GetClientByName).
            Assert.True(WaitFor(Function() Forms.Host.GetClientByName("") IsNot Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub ClientLineIsListedOnTheHostAsNameColonText()
        JoinAsBob()
        Assert.Equal({"bob: hi all"}, EnterEmptyThenLine(Function() Forms.Join.txtMessage, Function() Forms.Host.lstMessages, "hi all"))
    End Sub

    <Fact>
    Public Sub HostLineReachesTheClientAsServerColonText()
        JoinAsBob()
        Assert.Equal({"Server: hello"}, EnterEmptyThenLine(Function() Forms.Host.txtMessage, Function() Forms.Join.lstMessages, "hello"))
        ' The Client window lists it on its own UI thread, so not while that thread is busy.
        Dim before = Ui(Function() Forms.Join.lstMessages.Items.Count)
        Assert.Equal(before, Ui(Function()
                                    EnterLine(Forms.Host.txtMessage, "busy")
                                    Thread.Sleep(1000)
                                    Return Forms.Join.lstMessages.Items.Count
                                End Function))
        Assert.Equal({"Server: busy"}, AddedTo(Function() Forms.Join.lstMessages, before))
    End Sub

    <Fact>
    Public Sub ConnectedClientRaisesPiecesBetweenDelimitersAndSendsTextAsGiven()
        StartHost()
        Using peer As New TcpClient("127.0.0.1", 2303)
            Send(peer, "CONNECT|carol")
            Assert.True(WaitFor(Function() Forms.Host.GetClientByName("carol") IsNot Nothing))
            Dim carol = Ui(Function() Forms.Host.GetClientByName("carol"))
            Dim pieces As New Concurrent.ConcurrentQueue(Of String)
            AddHandler carol.dataReceived, Sub(sender, piece) pieces.Enqueue(piece)

            ' One delimiter raises nothing; wait until the host has listed the chunk before the next.
            Dim before = Ui(Function() Forms.Host.lstMessages.Items.Count)
            Send(peer, "a" & vbCr & "b|carol")
            Assert.Equal({"carol: a" & vbCr & "b"}, AddedTo(Function() Forms.Host.lstMessages, before))
            Send(peer, "c" & vbCr & "d" & vbCr & "e" & vbCr & "f|carol")
            Assert.True(WaitFor(Function() pieces.Count >= 2))
            Assert.Equal({"d", "e"}, pieces.ToArray())

            carol.SendMessage("x" & vbCr & "y")
            Dim received(2) As Byte
            Dim count = 0
            While count < 3
                count += peer.GetStream().Read(received, count, 3 - count)
            End While
            Assert.Equal("x" & vbCr & "y", Text.Encoding.UTF8.GetString(received))
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheClientSaysDisconnectAndExitsOnce()
        JoinAsBob()
        Dim exits = 0
        ' Host and client share this process here. In its own process, the client's Application.Exit
        ' closes the Client window again instead: so the Host stays open and passes that closing on.
        Dim otherProgram As FormClosingEventHandler = Sub(sender, e)
                                                          If e.CloseReason <> CloseReason.ApplicationExitCall Then Exit Sub
                                                          e.Cancel = True
                                                          exits += 1
                                                          If exits = 1 Then Raise(Forms.Join, "OnFormClosing", New FormClosingEventArgs(CloseReason.ApplicationExitCall, False))
                                                      End Sub
        Ui(Sub() AddHandler Forms.Host.FormClosing, otherProgram)
        Try
            Ui(Sub() Forms.Join.Close())
            Assert.True(WaitFor(Function() Forms.Host.GetClientByName("bob") Is Nothing))
            Assert.Equal(1, exits)
        Finally
            Ui(Sub() RemoveHandler Forms.Host.FormClosing, otherProgram)
        End Try
    End Sub

    ' Last: closing the Host window ends the program.
    <Fact>
    Public Sub ClosingTheHostEndsTheProgram()
        StartHost()
        Assert.True(Ui(Function()
                           Dim host = Forms.Host
                           host.Close()
                           Return host.IsDisposed
                       End Function))
        Assert.True(Ended())
    End Sub
End Class
