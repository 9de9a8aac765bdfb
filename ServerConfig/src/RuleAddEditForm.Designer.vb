Option Strict Off
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RuleAddEditForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SaveButton As System.Windows.Forms.Button
    Friend WithEvents RuleName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RuleDescription As System.Windows.Forms.TextBox
    Friend WithEvents RuleScore As System.Windows.Forms.NumericUpDown
    Friend WithEvents RuleDefinition As System.Windows.Forms.TextBox
    Friend WithEvents RuleClass As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CancelMeButton As System.Windows.Forms.Button
#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RuleAddEditForm))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RuleName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.RuleDescription = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.RuleDefinition = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.RuleClass = New System.Windows.Forms.ComboBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.RuleScore = New System.Windows.Forms.NumericUpDown
        Me.SaveButton = New System.Windows.Forms.Button
        Me.CancelMeButton = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.RuleScore, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.AddRange(New System.Windows.Forms.Control() {Me.RuleName, Me.Label1, Me.Label2, Me.RuleDescription})
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(304, 136)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Description"
        '
        'RuleName
        '
        Me.RuleName.Location = New System.Drawing.Point(120, 22)
        Me.RuleName.MaxLength = 50
        Me.RuleName.Name = "RuleName"
        Me.RuleName.Size = New System.Drawing.Size(176, 20)
        Me.RuleName.TabIndex = 1
        Me.RuleName.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Rule Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Long Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'RuleDescription
        '
        Me.RuleDescription.Location = New System.Drawing.Point(120, 48)
        Me.RuleDescription.Multiline = True
        Me.RuleDescription.Name = "RuleDescription"
        Me.RuleDescription.Size = New System.Drawing.Size(176, 80)
        Me.RuleDescription.TabIndex = 1
        Me.RuleDescription.Text = ""
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.AddRange(New System.Windows.Forms.Control() {Me.RuleDefinition, Me.Label4, Me.Label3, Me.RuleClass})
        Me.GroupBox2.Location = New System.Drawing.Point(8, 152)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(304, 152)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Rule Definition"
        '
        'RuleDefinition
        '
        Me.RuleDefinition.Location = New System.Drawing.Point(120, 56)
        Me.RuleDefinition.Multiline = True
        Me.RuleDefinition.Name = "RuleDefinition"
        Me.RuleDefinition.Size = New System.Drawing.Size(176, 88)
        Me.RuleDefinition.TabIndex = 5
        Me.RuleDefinition.Text = ""
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Rule:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Apply Rule to:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RuleClass
        '
        Me.RuleClass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RuleClass.Items.AddRange(New Object() {"Header", "Body", "URI", "Fullbody", "Rawbody"})
        Me.RuleClass.Location = New System.Drawing.Point(120, 24)
        Me.RuleClass.Name = "RuleClass"
        Me.RuleClass.Size = New System.Drawing.Size(176, 21)
        Me.RuleClass.TabIndex = 0
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label5, Me.RuleScore})
        Me.GroupBox3.Location = New System.Drawing.Point(8, 312)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(304, 56)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Score"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 16)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Rule Score:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RuleScore
        '
        Me.RuleScore.DecimalPlaces = 3
        Me.RuleScore.Location = New System.Drawing.Point(120, 22)
        Me.RuleScore.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.RuleScore.Name = "RuleScore"
        Me.RuleScore.TabIndex = 0
        Me.RuleScore.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(48, 376)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.TabIndex = 3
        Me.SaveButton.Text = "Save"
        '
        'CancelMeButton
        '
        Me.CancelMeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelMeButton.Location = New System.Drawing.Point(208, 376)
        Me.CancelMeButton.Name = "CancelMeButton"
        Me.CancelMeButton.TabIndex = 4
        Me.CancelMeButton.Text = "Cancel"
        '
        'RuleAddEditForm
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.CancelMeButton
        Me.ClientSize = New System.Drawing.Size(320, 410)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.CancelMeButton, Me.SaveButton, Me.GroupBox3, Me.GroupBox2, Me.GroupBox1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "RuleAddEditForm"
        Me.Text = "Add Rule"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.RuleScore, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
