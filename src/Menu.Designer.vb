<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Menu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnHost = New System.Windows.Forms.Button()
        Me.btnJoin = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnHost
        '
        Me.btnHost.Location = New System.Drawing.Point(12, 12)
        Me.btnHost.Name = "btnHost"
        Me.btnHost.Size = New System.Drawing.Size(138, 43)
        Me.btnHost.TabIndex = 0
        Me.btnHost.Text = "Host"
        Me.btnHost.UseVisualStyleBackColor = True
        '
        'btnJoin
        '
        Me.btnJoin.Location = New System.Drawing.Point(12, 61)
        Me.btnJoin.Name = "btnJoin"
        Me.btnJoin.Size = New System.Drawing.Size(138, 43)
        Me.btnJoin.TabIndex = 2
        Me.btnJoin.Text = "Join"
        Me.btnJoin.UseVisualStyleBackColor = True
        '
        'Menu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(165, 114)
        Me.Controls.Add(Me.btnJoin)
        Me.Controls.Add(Me.btnHost)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Menu"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TCP/IP Menu"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnHost As System.Windows.Forms.Button
    Friend WithEvents btnJoin As System.Windows.Forms.Button
End Class
