''' <summary>
''' Splits a client's message on "|": CONNECT stores the second field as the sender's username,
''' DISCONNECT removes the sender via Host, and any other message reaches Host.getMessage as
''' "second: first".
''' </summary>
Module MessageResponder
    Public Sub Message(ByVal sender As ConnectedClient, ByVal message As String)
        'Function for responding to messages
        Dim disassembledMessage As String()
        disassembledMessage = message.Split("|")
        'Checks data
        If (disassembledMessage(0) = "CONNECT") Then
            sender.Username = disassembledMessage(1)
        ElseIf (disassembledMessage(0) = "DISCONNECT") Then
            Host.removeClient(sender)
        Else
            Host.getMessage(disassembledMessage(1) + ": " + disassembledMessage(0))
        End If
    End Sub
End Module
