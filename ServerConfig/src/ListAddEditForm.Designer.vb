Partial Class ListAddEditForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Address As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CancelMeButton As System.Windows.Forms.Button
    Friend WithEvents SaveButton As System.Windows.Forms.Button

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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ListAddEditForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Address = New System.Windows.Forms.TextBox
        Me.SaveButton = New System.Windows.Forms.Button
        Me.CancelMeButton = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1})
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(272, 80)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Information"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 40)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "You can use the * character as a wildcard in creating addresses, for example:  *@" & _
            "mydomain.com"
        '
        'Address
        '
        Me.Address.Location = New System.Drawing.Point(8, 96)
        Me.Address.Name = "Address"
        Me.Address.Size = New System.Drawing.Size(272, 20)
        Me.Address.TabIndex = 1
        Me.Address.Text = ""
        '
        'SaveButton
        '
        ' Ends the dialog by its result too: under Mono, a dialog ended by Hide alone leaves the window behind it disabled.
        Me.SaveButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.SaveButton.Location = New System.Drawing.Point(39, 128)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.TabIndex = 2
        Me.SaveButton.Text = "Save"
        '
        'CancelMeButton
        '
        Me.CancelMeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelMeButton.Location = New System.Drawing.Point(175, 128)
        Me.CancelMeButton.Name = "CancelMeButton"
        Me.CancelMeButton.TabIndex = 2
        Me.CancelMeButton.Text = "Cancel"
        '
        'ListAddEditForm
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.CancelMeButton
        Me.ClientSize = New System.Drawing.Size(288, 157)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.SaveButton, Me.Address, Me.GroupBox1, Me.CancelMeButton})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ListAddEditForm"
        Me.Text = "Add/Edit Entry"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
