Partial Class ProgressDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents MessageLabel As System.Windows.Forms.GroupBox
    Friend WithEvents MyProgressBar As System.Windows.Forms.ProgressBar

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me.MessageLabel = New System.Windows.Forms.GroupBox
        Me.MyProgressBar = New System.Windows.Forms.ProgressBar
        Me.MessageLabel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MessageLabel
        '
        Me.MessageLabel.Controls.AddRange(New System.Windows.Forms.Control() {Me.MyProgressBar})
        Me.MessageLabel.Location = New System.Drawing.Point(8, 8)
        Me.MessageLabel.Name = "MessageLabel"
        Me.MessageLabel.Size = New System.Drawing.Size(320, 56)
        Me.MessageLabel.TabIndex = 0
        Me.MessageLabel.TabStop = False
        Me.MessageLabel.Text = "Message"
        '
        'MyProgressBar
        '
        Me.MyProgressBar.Location = New System.Drawing.Point(16, 24)
        Me.MyProgressBar.Name = "MyProgressBar"
        Me.MyProgressBar.Size = New System.Drawing.Size(288, 24)
        Me.MyProgressBar.TabIndex = 0
        '
        'ProgressDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(336, 69)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.MessageLabel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProgressDialog"
        Me.Text = "Please Wait..."
        Me.MessageLabel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
