Imports System.Net.Sockets
Imports System.Net 'this is where we get the IPAddress class
Imports System.Threading

''' <summary>
''' One instance per accepted connection. It starts reading on its own background thread as soon as
''' it is constructed.
''' </summary>
Public Class ConnectedClient
    Private mClient As TcpClient
    Private mUsername As String

    Private mParentForm As Host
    Private readThread As Thread

    Public Event dataReceived(ByVal sender As ConnectedClient, ByVal message As String)
    ''' <summary>
    ''' Incoming text is split on this character. Chr(13) alone is the delimiter, so a following
    ''' line feed stays at the start of the next piece.
    ''' </summary>
    Private Const MESSAGE_DELIMITER = Chr(13) 'this is a carriage return character, which we'll use to delineate our messsages
    ''' <summary>
    ''' Any exception here is swallowed, so a failed thread start leaves an object that never reads.
    ''' </summary>
    Public Sub New(ByVal client As TcpClient, ByVal parentForm As Host)
        Try
            'lots of init stuff
            Me.mParentForm = parentForm

            'the TCPClient belonging to this connected client object
            Me.mClient = client

            'assign our read thread
            Me.readThread = New Thread(AddressOf doRead)

            'make our thread background
            Me.readThread.IsBackground = True
            'start
            Me.readThread.Start()


        Catch ex As Exception

        End Try
    End Sub

    'make property so we can modify it from outside this class
    Public Property Username() As String
        Get
            Return Me.mUsername
        End Get
        Set(ByVal value As String)
            Me.mUsername = value
        End Set
    End Property
    ''' <summary>
    ''' Runs until the stream returns 0 bytes, which means the peer closed the connection, or until
    ''' any exception ends the loop. Each pass reads at most 255 bytes.
    ''' </summary>
    Private Sub doRead()
        Try
            'the number of bytes read from the network stream
            Dim bytesRead As Integer

            'create a byte array to hold it
            Dim readData(255) As Byte

            ' Holds one decoded chunk. A chunk may contain a partial message or several messages.
            Dim message As String
            Dim sMessage() As String

            Dim strBuilder As New System.Text.StringBuilder()

            'always be reading
            While True

                '
                'blocks
                'reads from network stream into byte array starting at 0 (offset), at most 255 bytes
                bytesRead = Me.mClient.GetStream().Read(readData, 0, 255)

                'something was read
                If (bytesRead > 0) Then
                    'read data from byte array into string
                    message = System.Text.Encoding.UTF8.GetString(readData, 0, bytesRead)

                    'if no message delimiter, just throw it into our buffer, nothing more can be done w/ it
                    If (message.IndexOf(MESSAGE_DELIMITER) > -1) Then

                        ' For example, "ab" & Chr(13) & "cd" & Chr(13) & "ef" gives 3 parts. "ab"
                        ' and "ef" go into the buffer and "cd" is raised as dataReceived. With
                        ' exactly one delimiter there are 2 parts, and both are appended.
                        sMessage = message.Split(MESSAGE_DELIMITER)

                        'throw first part into buffer
                        strBuilder.Append(sMessage(0))

                        'if only asplit 2 parts, then we are done
                        If (sMessage.Length = 2) Then

                            'throw last part into buffer
                            strBuilder.Append(sMessage(1))
                        Else
                            'however, if we are more than one delimiter (this is a real corner case but must be handled)
                            'first we append the string up to the first delimiter
                            'then we raise a messageReceived event for every string all the gobs up to the last delimiter
                            'those fire as data is returned.  then we append the string starting after the last delimiter (which we haven't seen yet) and are done

                            'append our datareceivedevent for each line in between delimiters.  Note that i starts at 1 because we've already received the first part, which
                            'represents scenario where there are two delimiters in 1 message (either 2 lines, ie "aaaaa\r\nbbbbb.  or 1 line and a new empty line, ie "aaaaa\r\n"

                            For i As Integer = 1 To sMessage.GetUpperBound(0) - 1 'ommit the final part for now

                                'raise the dataReceived event if there is any handler
                                'we always ingore the last part, which will be the start of the next message
                                'this is nice because it preseves the usefulness of our stringbuilder class
                                'and guarantees that every string we return ends in the delimeter (useful for protocols)
                                RaiseEvent dataReceived(Me, sMessage(i))


                            Next i

                            'now that we have raised events for all the complete strings, append the last piece

                            strBuilder.Append(sMessage(sMessage.GetUpperBound(0)))

                        End If
                    Else

                        'no delimiter, just append to our buffer
                        strBuilder.Append(message)
                    End If

                    ' Receives the whole decoded chunk, delimiters included, not the split pieces. It runs
                    ' on the parent form's UI thread, so that MessageResponder's Host is the window on screen.
                    mParentForm.Invoke(New Action(Of ConnectedClient, String)(AddressOf MessageResponder.Message), Me, message)
                Else
                    'the connection was closed: close our end, drop it from the host's list and stop reading
                    Me.mClient.Close()
                    mParentForm.Invoke(New Action(Of ConnectedClient)(AddressOf mParentForm.removeClient), Me)
                    Exit While
                End If

            End While
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Exceptions are swallowed, so a dead connection does not stop a caller looping over several
    ''' clients.
    ''' </summary>
    Public Sub SendMessage(ByVal msg As String)
        'this is safe from multiple concurrent calls even on a different thread because another thread won't get a lock
        'until the first one gets it.  Note that it doesn't lock on MSG, becasue every call has a different msg

        Try
            'lock the stream in case other threads are accessing it, locking it locks alal messages in the cue to this stream
            SyncLock Me.mClient.GetStream()
                'wrap the tcpclient network stream with a streamwriter so we can simply write
                Dim writer As New IO.StreamWriter(Me.mClient.GetStream())
                ' No delimiter is appended; the text goes out exactly as given. The writer is not
                ' disposed, because disposing a StreamWriter closes the network stream under it.
                writer.Write(msg)
                writer.Flush() 'actually make sure data is sent
            End SyncLock

        Catch ex As Exception

        End Try

    End Sub

End Class
''' <summary>
''' Accepts connections on port 2303 on every interface and broadcasts typed lines to all connected
''' clients.
''' </summary>
Public Class Host
    'the TCPListener
    Private listener As TcpListener

    'thread to listen for clients
    Private listenThread As Thread

    'list of connected clients, since all methods access it, its safe to initalize here (unlike in a "new" procedure
    Private clients As New List(Of ConnectedClient)

    ''' <summary>
    ''' The listen and read threads are background threads, so they end with the process.
    ''' </summary>
    Private Sub Host_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.ApplicationExitCall Then Exit Sub 'Application.Exit raises this closing again
        Application.Exit() 'Windows Taskmanager still running-bug fixing
    End Sub
    Private Sub Host_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'start our listner on the chat port
        listener = New TcpListener(System.Net.IPAddress.Any, 2303)
        ' Start throws if port 2303 is already bound. That happens before the listen thread
        ' exists.
        listener.Start()

        Me.listenThread = New Thread(AddressOf doListen)
        ' Background, so the blocking AcceptTcpClient call does not keep the process alive after
        ' the form closes.
        Me.listenThread.IsBackground = True
        Me.listenThread.Start()
    End Sub

    ''' <summary>
    ''' Loops until the process ends. Each accepted connection is wrapped and added to the list.
    ''' </summary>
    Private Sub doListen()
        While True
            'blocks until new client connects
            Dim client = listener.AcceptTcpClient
            'ALWAYS run newly connected client objects on theird own thread unless you are ok with single threaded servers
            Dim connectedClient As New ConnectedClient(client, Me)
            'treat it like normal
            Me.Invoke(New Action(Of ConnectedClient)(AddressOf clients.Add), connectedClient) 'on the UI thread, where the list is read and changed
        End While
    End Sub

    Public Sub removeClient(ByVal client As ConnectedClient)
        If clients.Contains(client) Then
            clients.Remove(client)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first match, or Nothing when none matches. In VB, a Username of Nothing compares
    ''' equal to "", so an empty name matches a client whose name was never set.
    ''' </summary>
    Public Function GetClientByName(ByVal name As String) As ConnectedClient
        For Each client In Me.clients
            If (client.Username) = name Then
                Return client
            End If
        Next
        'Not found
        Return Nothing
    End Function
    ''' <summary>
    ''' Each send catches its own errors, so one failed client does not stop the rest.
    ''' </summary>
    Public Sub sendMessage(ByVal strMessage As String)
        For Each client In clients
            client.SendMessage(strMessage)

        Next
    End Sub
    Private Sub txtMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMessage.KeyUp
        'check for Enter, nonempty string
        If (e.KeyCode = Keys.Enter And txtMessage.Text <> "") Then
            Call sendMessage("Server: " & txtMessage.Text)
            'clear text box
            txtMessage.Text = ""
            'set focus
            txtMessage.Focus()
        End If
    End Sub
    ''' <summary>
    ''' This touches a control, so it must be called on the UI thread.
    ''' </summary>
    Public Sub getMessage(ByVal strMessage As String)
        lstMessages.Items.Add(strMessage)
    End Sub
End Class
