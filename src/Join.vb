Imports System.Net.Sockets
Imports System.Text
Imports System.IO

Public Class Join
    'TCP Client
    Private client As TcpClient

    'length of bytes to read durring network reads
    Private Const BYTES_TO_READ = 255

    'holds data from the network stream
    Private readBuffer(BYTES_TO_READ) As Byte
    ''' <summary>
    ''' InputBox returns "" when cancelled, so the name can stay empty.
    ''' </summary>
    Private strUsername As String = ""

    ''' <summary>
    ''' The DISCONNECT line has to go out before Application.Exit tears everything down.
    ''' </summary>
    Private Sub Join_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.ApplicationExitCall Then Exit Sub 'Application.Exit raises this closing again
        Try
            'Welcome/Goodbye message
            SendMessage("DISCONNECT|" & strUsername)
        Catch ex As Exception
            'problem closing w/ server, dont care, user is leaving anyway
        End Try
        Application.Exit() 'Windows TaskManager still running bug resolved by shutting it all down
    End Sub
    Private Sub Join_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strUsername = InputBox("Please enter username:") ' Tool GUI promting for username

        Try
            'Connect back to localhost
            client = New TcpClient("127.0.0.1", 2303)
            'Welcome/Goodbye message
            SendMessage("CONNECT|" & strUsername) 'Join to server message
        Catch ex As Exception
            Application.Exit()
            Exit Sub
        End Try

        'access network stream and use beginread, passing in our readBuffer
        client.GetStream.BeginRead(readBuffer, 0, BYTES_TO_READ, AddressOf doRead, Nothing)
    End Sub
    ''' <summary>
    ''' Completion callback that queues the next read itself, so only one read is pending at a time.
    ''' A failed EndRead leaves bytesRead at 0 and stops reading like a closed connection.
    ''' </summary>
    Private Sub doRead(ByVal ar As IAsyncResult)
        Dim bytesRead As Integer
        Try
            bytesRead = client.GetStream.EndRead(ar)

        Catch ex As Exception

        End Try
        'something was read from the network stream into our readBuffer
        If bytesRead > 0 Then
            'decode bytes read into string
            Dim message As String = System.Text.Encoding.UTF8.GetString(readBuffer, 0, bytesRead)
            ' Each read becomes one list entry. Text over 255 bytes appears as several entries,
            ' and several messages arriving together appear as one.
            Me.Invoke(New Action(Of String)(AddressOf messageReceived), message)
        Else
            'the connection was closed, stop reading
            Exit Sub
        End If

        Try
            'requeue for another read for the next message (the way this works is that when a read finishes, doRead is called again
            client.GetStream.BeginRead(readBuffer, 0, BYTES_TO_READ, AddressOf doRead, Nothing)
        Catch ex As Exception
            'client disconnects
        End Try
    End Sub

    Private Sub messageReceived(ByVal message As String)
        lstMessages.Items.Add(message)
    End Sub
    ''' <summary>
    ''' The writer is left undisposed because disposing it would close the network stream. Errors
    ''' are shown to the user rather than thrown.
    ''' </summary>
    Private Sub SendMessage(ByVal msg As String)
        Try
            'wrap network stream in nicer stream writer
            Dim writer As New StreamWriter(client.GetStream())
            writer.write(msg)
            writer.Flush() 'must call flush or it doesn't send'
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub
    Private Sub txtMessage_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMessage.KeyUp
        'check for Enter, nonempty string
        If (e.KeyCode = Keys.Enter And txtMessage.Text <> "") Then
            ' Chat lines are sent as text then "|" then name, while CONNECT and DISCONNECT put the
            ' keyword first.
            SendMessage(txtMessage.Text & "|" & strUsername)
            txtMessage.Text = "" ' clear text field
            txtMessage.Focus() ' set focus
        End If
    End Sub
End Class
