' Lets the user choose between hosting and joining: each button shows its form (Host or Join) and
' hides this menu form.
Imports System
Imports System.Net.Sockets


Public Class Menu

    Private Sub btnHost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHost.Click
        Host.Visible = True 'Make the host form visible
        Me.Visible = False

    End Sub

    Private Sub btnJoin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJoin.Click
        Join.Visible = True
        Me.Visible = False
    End Sub
End Class
