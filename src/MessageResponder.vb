Module MessageResponder
    Public Sub Message(ByVal sender As ConnectedClient, ByVal message As String)
        'Function for responding to messages
        Dim dessasembledMessage As String()
        ' Field 0 is the type; CONNECT puts the user name in field 1.
        dessasembledMessage = message.Split("|")
        'Checks data
        If (dessasembledMessage(0) = "CONNECT") Then
            ' Fails if CONNECT arrives without a '|'.
            sender.Username = dessasembledMessage(1)
        ElseIf (dessasembledMessage(0) = "DISCONNECT") Then
            Host.removeClient(sender)
        Else
            Dim messageTemporary As String
            messageTemporary = dessasembledMessage(1) + ": " + dessasembledMessage(0)
            Host.getMessage(messageTemporary)
        End If
    End Sub
End Module
