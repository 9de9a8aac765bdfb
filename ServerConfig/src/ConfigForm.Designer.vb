Partial Class ConfigForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents ApplyButton As System.Windows.Forms.Button
    Friend WithEvents ProtectGroupRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ProtectAllRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SystemTab As System.Windows.Forms.TabPage
    Friend WithEvents RulesTab As System.Windows.Forms.TabPage
    Friend WithEvents ActionTab As System.Windows.Forms.TabPage
    Friend WithEvents WhitelistTab As System.Windows.Forms.TabPage
    Friend WithEvents BlackListTab As System.Windows.Forms.TabPage
    Friend WithEvents OKButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents BlackListFromAddButton As System.Windows.Forms.Button
    Friend WithEvents BlackListFromEditButton As System.Windows.Forms.Button
    Friend WithEvents BlackListFromRemoveButton As System.Windows.Forms.Button
    Friend WithEvents BlackListFromList As System.Windows.Forms.ListBox
    Friend WithEvents BlackListToGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BlackListToList As System.Windows.Forms.ListBox
    Friend WithEvents BlackListToRemoveButton As System.Windows.Forms.Button
    Friend WithEvents BlackListToEditButton As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BlackListToAddButton As System.Windows.Forms.Button
    Friend WithEvents BlackListFromGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents WhiteListToGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents WhiteListToList As System.Windows.Forms.ListBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents WhiteListToRemoveButton As System.Windows.Forms.Button
    Friend WithEvents WhiteListToEditButton As System.Windows.Forms.Button
    Friend WithEvents WhiteListToAddButton As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents WhiteListFromGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents WhiteListFromList As System.Windows.Forms.ListBox
    Friend WithEvents WhiteListFromRemoveButton As System.Windows.Forms.Button
    Friend WithEvents ProductVersionLabel As System.Windows.Forms.Label
    Friend WithEvents WhiteListFromEditButton As System.Windows.Forms.Button
    Friend WithEvents WhiteListFromAddButton As System.Windows.Forms.Button
    Friend WithEvents SpamReportGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents RuleTflags As System.Windows.Forms.ColumnHeader
    Friend WithEvents AttachReportToSpamRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AttachReportAlwaysRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AttachReportNeverRadio As System.Windows.Forms.RadioButton
    Friend WithEvents Logo As System.Windows.Forms.PictureBox
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents RulesLabel As System.Windows.Forms.Label
    Friend WithEvents MessageRoutingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SystemJunkThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChangeSystemJunkButton As System.Windows.Forms.Button
    Friend WithEvents UserJunkLabel As System.Windows.Forms.Label
    Friend WithEvents RestoreRulesButton As System.Windows.Forms.Button
    Friend WithEvents UserJunkThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents UserJunkCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RuleExpression As System.Windows.Forms.ColumnHeader
    Friend WithEvents SystemJunkCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents SystemJunkLabel As System.Windows.Forms.Label
    Friend WithEvents ModifyMessageGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RuleClass As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SpamLevelChar As System.Windows.Forms.TextBox
    Friend WithEvents SubjectPrefix As System.Windows.Forms.TextBox
    Friend WithEvents SpamLevelStarsCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents RuleScore As System.Windows.Forms.ColumnHeader
    Friend WithEvents RewriteSubjectCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AddRuleButton As System.Windows.Forms.Button
    Friend WithEvents RuleType As System.Windows.Forms.ColumnHeader
    Friend WithEvents EditRuleButton As System.Windows.Forms.Button
    Friend WithEvents RemoveRuleButton As System.Windows.Forms.Button
    Friend WithEvents SystemGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RuleDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents LoggingPanel As System.Windows.Forms.Panel
    Friend WithEvents LoggingOffRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LoggingOnRadio As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents RuleName As System.Windows.Forms.ColumnHeader
    Friend WithEvents OnOffLabel As System.Windows.Forms.Label
    Friend WithEvents TurnOffRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TurnOnRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RuleList As System.Windows.Forms.ListView
    Friend WithEvents StatsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ResetStatsButton As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ToSystemJunkLabel As System.Windows.Forms.Label
    Friend WithEvents SubjectsChangedLabel As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents SpamFoundLabel As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ToUserJunkLabel As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents MailsProcessedLabel As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.SystemTab = New System.Windows.Forms.TabPage
        Me.ProductVersionLabel = New System.Windows.Forms.Label
        Me.SystemGroupBox = New System.Windows.Forms.GroupBox
        Me.OnOffLabel = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TurnOnRadio = New System.Windows.Forms.RadioButton
        Me.TurnOffRadio = New System.Windows.Forms.RadioButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.LoggingPanel = New System.Windows.Forms.Panel
        Me.LoggingOnRadio = New System.Windows.Forms.RadioButton
        Me.LoggingOffRadio = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ProtectAllRadio = New System.Windows.Forms.RadioButton
        Me.ProtectGroupRadio = New System.Windows.Forms.RadioButton
        Me.StatsGroupBox = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.MailsProcessedLabel = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.SpamFoundLabel = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.SubjectsChangedLabel = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.ToUserJunkLabel = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ToSystemJunkLabel = New System.Windows.Forms.Label
        Me.ResetStatsButton = New System.Windows.Forms.Button
        Me.RulesTab = New System.Windows.Forms.TabPage
        Me.RulesLabel = New System.Windows.Forms.Label
        Me.RuleList = New System.Windows.Forms.ListView
        Me.RuleName = New System.Windows.Forms.ColumnHeader
        Me.RuleDescription = New System.Windows.Forms.ColumnHeader
        Me.RuleClass = New System.Windows.Forms.ColumnHeader
        Me.RuleScore = New System.Windows.Forms.ColumnHeader
        Me.RuleType = New System.Windows.Forms.ColumnHeader
        Me.RuleExpression = New System.Windows.Forms.ColumnHeader
        Me.RuleTflags = New System.Windows.Forms.ColumnHeader
        Me.AddRuleButton = New System.Windows.Forms.Button
        Me.EditRuleButton = New System.Windows.Forms.Button
        Me.RemoveRuleButton = New System.Windows.Forms.Button
        Me.RestoreRulesButton = New System.Windows.Forms.Button
        Me.ActionTab = New System.Windows.Forms.TabPage
        Me.SpamReportGroupBox = New System.Windows.Forms.GroupBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.AttachReportNeverRadio = New System.Windows.Forms.RadioButton
        Me.AttachReportToSpamRadio = New System.Windows.Forms.RadioButton
        Me.AttachReportAlwaysRadio = New System.Windows.Forms.RadioButton
        Me.ModifyMessageGroupBox = New System.Windows.Forms.GroupBox
        Me.RewriteSubjectCheckbox = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SubjectPrefix = New System.Windows.Forms.TextBox
        Me.SpamLevelStarsCheckbox = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.SpamLevelChar = New System.Windows.Forms.TextBox
        Me.MessageRoutingGroupBox = New System.Windows.Forms.GroupBox
        Me.UserJunkCheckbox = New System.Windows.Forms.CheckBox
        Me.UserJunkLabel = New System.Windows.Forms.Label
        Me.UserJunkThreshold = New System.Windows.Forms.NumericUpDown
        Me.SystemJunkCheckbox = New System.Windows.Forms.CheckBox
        Me.SystemJunkLabel = New System.Windows.Forms.Label
        Me.SystemJunkThreshold = New System.Windows.Forms.NumericUpDown
        Me.ChangeSystemJunkButton = New System.Windows.Forms.Button
        Me.WhitelistTab = New System.Windows.Forms.TabPage
        Me.Label12 = New System.Windows.Forms.Label
        Me.WhiteListFromGroupBox = New System.Windows.Forms.GroupBox
        Me.WhiteListFromList = New System.Windows.Forms.ListBox
        Me.WhiteListFromAddButton = New System.Windows.Forms.Button
        Me.WhiteListFromEditButton = New System.Windows.Forms.Button
        Me.WhiteListFromRemoveButton = New System.Windows.Forms.Button
        Me.WhiteListToGroupBox = New System.Windows.Forms.GroupBox
        Me.WhiteListToList = New System.Windows.Forms.ListBox
        Me.WhiteListToAddButton = New System.Windows.Forms.Button
        Me.WhiteListToEditButton = New System.Windows.Forms.Button
        Me.WhiteListToRemoveButton = New System.Windows.Forms.Button
        Me.BlackListTab = New System.Windows.Forms.TabPage
        Me.Label7 = New System.Windows.Forms.Label
        Me.BlackListFromGroupBox = New System.Windows.Forms.GroupBox
        Me.BlackListFromList = New System.Windows.Forms.ListBox
        Me.BlackListFromAddButton = New System.Windows.Forms.Button
        Me.BlackListFromEditButton = New System.Windows.Forms.Button
        Me.BlackListFromRemoveButton = New System.Windows.Forms.Button
        Me.BlackListToGroupBox = New System.Windows.Forms.GroupBox
        Me.BlackListToList = New System.Windows.Forms.ListBox
        Me.BlackListToAddButton = New System.Windows.Forms.Button
        Me.BlackListToEditButton = New System.Windows.Forms.Button
        Me.BlackListToRemoveButton = New System.Windows.Forms.Button
        Me.OKButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.ApplyButton = New System.Windows.Forms.Button
        Me.TabControl.SuspendLayout()
        Me.SystemTab.SuspendLayout()
        Me.SystemGroupBox.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.LoggingPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.StatsGroupBox.SuspendLayout()
        Me.RulesTab.SuspendLayout()
        Me.ActionTab.SuspendLayout()
        Me.SpamReportGroupBox.SuspendLayout()
        Me.ModifyMessageGroupBox.SuspendLayout()
        Me.MessageRoutingGroupBox.SuspendLayout()
        CType(Me.UserJunkThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SystemJunkThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WhitelistTab.SuspendLayout()
        Me.WhiteListFromGroupBox.SuspendLayout()
        Me.WhiteListToGroupBox.SuspendLayout()
        Me.BlackListTab.SuspendLayout()
        Me.BlackListFromGroupBox.SuspendLayout()
        Me.BlackListToGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl
        '
        Me.TabControl.Controls.AddRange(New System.Windows.Forms.Control() {Me.SystemTab, Me.RulesTab, Me.ActionTab, Me.WhitelistTab, Me.BlackListTab})
        Me.TabControl.Location = New System.Drawing.Point(8, 8)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(456, 400)
        Me.TabControl.TabIndex = 0
        '
        'SystemTab
        '
        Me.SystemTab.Controls.AddRange(New System.Windows.Forms.Control() {Me.ProductVersionLabel, Me.SystemGroupBox, Me.StatsGroupBox})
        Me.SystemTab.Location = New System.Drawing.Point(4, 22)
        Me.SystemTab.Name = "SystemTab"
        Me.SystemTab.Size = New System.Drawing.Size(448, 374)
        Me.SystemTab.TabIndex = 0
        Me.SystemTab.Text = "System"
        '
        'ProductVersionLabel
        '
        Me.ProductVersionLabel.Location = New System.Drawing.Point(8, 8)
        Me.ProductVersionLabel.Name = "ProductVersionLabel"
        Me.ProductVersionLabel.Size = New System.Drawing.Size(432, 48)
        Me.ProductVersionLabel.TabIndex = 0
        Me.ProductVersionLabel.Text = "SpamKiller ESB Version:"
        '
        'SystemGroupBox
        '
        Me.SystemGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.OnOffLabel, Me.Panel2, Me.Label4, Me.LoggingPanel, Me.Label3, Me.Panel1})
        Me.SystemGroupBox.Location = New System.Drawing.Point(8, 64)
        Me.SystemGroupBox.Name = "SystemGroupBox"
        Me.SystemGroupBox.Size = New System.Drawing.Size(432, 120)
        Me.SystemGroupBox.TabIndex = 1
        Me.SystemGroupBox.TabStop = False
        Me.SystemGroupBox.Text = "System"
        '
        'OnOffLabel
        '
        Me.OnOffLabel.Location = New System.Drawing.Point(16, 24)
        Me.OnOffLabel.Name = "OnOffLabel"
        Me.OnOffLabel.Size = New System.Drawing.Size(128, 24)
        Me.OnOffLabel.TabIndex = 0
        Me.OnOffLabel.Text = "SpamKiller is:"
        Me.OnOffLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.TurnOnRadio, Me.TurnOffRadio})
        Me.Panel2.Location = New System.Drawing.Point(152, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(264, 24)
        Me.Panel2.TabIndex = 1
        '
        'TurnOnRadio
        '
        Me.TurnOnRadio.Location = New System.Drawing.Point(0, 0)
        Me.TurnOnRadio.Name = "TurnOnRadio"
        Me.TurnOnRadio.Size = New System.Drawing.Size(88, 24)
        Me.TurnOnRadio.TabIndex = 0
        Me.TurnOnRadio.Text = "On"
        '
        'TurnOffRadio
        '
        Me.TurnOffRadio.Location = New System.Drawing.Point(96, 0)
        Me.TurnOffRadio.Name = "TurnOffRadio"
        Me.TurnOffRadio.Size = New System.Drawing.Size(88, 24)
        Me.TurnOffRadio.TabIndex = 1
        Me.TurnOffRadio.Text = "Off"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(128, 24)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Logging:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LoggingPanel
        '
        Me.LoggingPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.LoggingOnRadio, Me.LoggingOffRadio})
        Me.LoggingPanel.Location = New System.Drawing.Point(152, 56)
        Me.LoggingPanel.Name = "LoggingPanel"
        Me.LoggingPanel.Size = New System.Drawing.Size(264, 24)
        Me.LoggingPanel.TabIndex = 3
        '
        'LoggingOnRadio
        '
        Me.LoggingOnRadio.Location = New System.Drawing.Point(0, 0)
        Me.LoggingOnRadio.Name = "LoggingOnRadio"
        Me.LoggingOnRadio.Size = New System.Drawing.Size(88, 24)
        Me.LoggingOnRadio.TabIndex = 0
        Me.LoggingOnRadio.Text = "On"
        '
        'LoggingOffRadio
        '
        Me.LoggingOffRadio.Location = New System.Drawing.Point(96, 0)
        Me.LoggingOffRadio.Name = "LoggingOffRadio"
        Me.LoggingOffRadio.Size = New System.Drawing.Size(88, 24)
        Me.LoggingOffRadio.TabIndex = 1
        Me.LoggingOffRadio.Text = "Off"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 24)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Protect mailboxes of:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.ProtectAllRadio, Me.ProtectGroupRadio})
        Me.Panel1.Location = New System.Drawing.Point(152, 88)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(264, 24)
        Me.Panel1.TabIndex = 5
        '
        'ProtectAllRadio
        '
        Me.ProtectAllRadio.Location = New System.Drawing.Point(0, 0)
        Me.ProtectAllRadio.Name = "ProtectAllRadio"
        Me.ProtectAllRadio.Size = New System.Drawing.Size(88, 24)
        Me.ProtectAllRadio.TabIndex = 0
        Me.ProtectAllRadio.Text = "All users"
        '
        'ProtectGroupRadio
        '
        Me.ProtectGroupRadio.Location = New System.Drawing.Point(96, 0)
        Me.ProtectGroupRadio.Name = "ProtectGroupRadio"
        Me.ProtectGroupRadio.Size = New System.Drawing.Size(160, 24)
        Me.ProtectGroupRadio.TabIndex = 1
        Me.ProtectGroupRadio.Text = "SpamKiller group only"
        '
        'StatsGroupBox
        '
        Me.StatsGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label5, Me.MailsProcessedLabel, Me.Label6, Me.SpamFoundLabel, Me.Label8, Me.SubjectsChangedLabel, Me.Label9, Me.ToUserJunkLabel, Me.Label10, Me.ToSystemJunkLabel, Me.ResetStatsButton})
        Me.StatsGroupBox.Location = New System.Drawing.Point(8, 192)
        Me.StatsGroupBox.Name = "StatsGroupBox"
        Me.StatsGroupBox.Size = New System.Drawing.Size(432, 176)
        Me.StatsGroupBox.TabIndex = 2
        Me.StatsGroupBox.TabStop = False
        Me.StatsGroupBox.Text = "Statistics"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(200, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Mails processed:"
        '
        'MailsProcessedLabel
        '
        Me.MailsProcessedLabel.Location = New System.Drawing.Point(224, 24)
        Me.MailsProcessedLabel.Name = "MailsProcessedLabel"
        Me.MailsProcessedLabel.Size = New System.Drawing.Size(96, 16)
        Me.MailsProcessedLabel.TabIndex = 1
        Me.MailsProcessedLabel.Text = "0"
        Me.MailsProcessedLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(200, 16)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Spam found:"
        '
        'SpamFoundLabel
        '
        Me.SpamFoundLabel.Location = New System.Drawing.Point(224, 48)
        Me.SpamFoundLabel.Name = "SpamFoundLabel"
        Me.SpamFoundLabel.Size = New System.Drawing.Size(96, 16)
        Me.SpamFoundLabel.TabIndex = 3
        Me.SpamFoundLabel.Text = "0"
        Me.SpamFoundLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 72)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(200, 16)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Subjects changed:"
        '
        'SubjectsChangedLabel
        '
        Me.SubjectsChangedLabel.Location = New System.Drawing.Point(224, 72)
        Me.SubjectsChangedLabel.Name = "SubjectsChangedLabel"
        Me.SubjectsChangedLabel.Size = New System.Drawing.Size(96, 16)
        Me.SubjectsChangedLabel.TabIndex = 5
        Me.SubjectsChangedLabel.Text = "0"
        Me.SubjectsChangedLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 96)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(200, 16)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Moved to user Junk Mail folders:"
        '
        'ToUserJunkLabel
        '
        Me.ToUserJunkLabel.Location = New System.Drawing.Point(224, 96)
        Me.ToUserJunkLabel.Name = "ToUserJunkLabel"
        Me.ToUserJunkLabel.Size = New System.Drawing.Size(96, 16)
        Me.ToUserJunkLabel.TabIndex = 7
        Me.ToUserJunkLabel.Text = "0"
        Me.ToUserJunkLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 120)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(200, 16)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Moved to system Junk Mail folder:"
        '
        'ToSystemJunkLabel
        '
        Me.ToSystemJunkLabel.Location = New System.Drawing.Point(224, 120)
        Me.ToSystemJunkLabel.Name = "ToSystemJunkLabel"
        Me.ToSystemJunkLabel.Size = New System.Drawing.Size(96, 16)
        Me.ToSystemJunkLabel.TabIndex = 9
        Me.ToSystemJunkLabel.Text = "0"
        Me.ToSystemJunkLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ResetStatsButton
        '
        Me.ResetStatsButton.Location = New System.Drawing.Point(336, 140)
        Me.ResetStatsButton.Name = "ResetStatsButton"
        Me.ResetStatsButton.TabIndex = 10
        Me.ResetStatsButton.Text = "Reset"
        '
        'RulesTab
        '
        Me.RulesTab.Controls.AddRange(New System.Windows.Forms.Control() {Me.RulesLabel, Me.RuleList, Me.AddRuleButton, Me.EditRuleButton, Me.RemoveRuleButton, Me.RestoreRulesButton})
        Me.RulesTab.Location = New System.Drawing.Point(4, 22)
        Me.RulesTab.Name = "RulesTab"
        Me.RulesTab.Size = New System.Drawing.Size(448, 374)
        Me.RulesTab.TabIndex = 1
        Me.RulesTab.Text = "Rules"
        '
        'RulesLabel
        '
        Me.RulesLabel.Location = New System.Drawing.Point(8, 8)
        Me.RulesLabel.Name = "RulesLabel"
        Me.RulesLabel.Size = New System.Drawing.Size(432, 16)
        Me.RulesLabel.TabIndex = 0
        Me.RulesLabel.Text = "Checked rules are active. Only custom rules can be edited or removed."
        '
        'RuleList
        '
        Me.RuleList.CheckBoxes = True
        Me.RuleList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RuleName, Me.RuleDescription, Me.RuleClass, Me.RuleScore, Me.RuleType, Me.RuleExpression, Me.RuleTflags})
        Me.RuleList.FullRowSelect = True
        Me.RuleList.Location = New System.Drawing.Point(8, 28)
        Me.RuleList.MultiSelect = False
        Me.RuleList.Name = "RuleList"
        Me.RuleList.Size = New System.Drawing.Size(432, 304)
        Me.RuleList.TabIndex = 1
        Me.RuleList.View = System.Windows.Forms.View.Details
        '
        'RuleName
        '
        Me.RuleName.Text = "Name"
        Me.RuleName.Width = 120
        '
        'RuleDescription
        '
        Me.RuleDescription.Text = "Description"
        Me.RuleDescription.Width = 200
        '
        'RuleClass
        '
        Me.RuleClass.Text = "Class"
        Me.RuleClass.Width = 80
        '
        'RuleScore
        '
        Me.RuleScore.Text = "Score"
        Me.RuleScore.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.RuleScore.Width = 50
        '
        'RuleType
        '
        Me.RuleType.Text = "Type"
        Me.RuleType.Width = 60
        '
        'RuleExpression
        '
        Me.RuleExpression.Text = "Rule"
        Me.RuleExpression.Width = 200
        '
        'RuleTflags
        '
        Me.RuleTflags.Text = "Flags"
        Me.RuleTflags.Width = 80
        '
        'AddRuleButton
        '
        Me.AddRuleButton.Location = New System.Drawing.Point(8, 340)
        Me.AddRuleButton.Name = "AddRuleButton"
        Me.AddRuleButton.TabIndex = 2
        Me.AddRuleButton.Text = "Add..."
        '
        'EditRuleButton
        '
        Me.EditRuleButton.Enabled = False
        Me.EditRuleButton.Location = New System.Drawing.Point(88, 340)
        Me.EditRuleButton.Name = "EditRuleButton"
        Me.EditRuleButton.TabIndex = 3
        Me.EditRuleButton.Text = "Edit..."
        '
        'RemoveRuleButton
        '
        Me.RemoveRuleButton.Enabled = False
        Me.RemoveRuleButton.Location = New System.Drawing.Point(168, 340)
        Me.RemoveRuleButton.Name = "RemoveRuleButton"
        Me.RemoveRuleButton.TabIndex = 4
        Me.RemoveRuleButton.Text = "Remove"
        '
        'RestoreRulesButton
        '
        Me.RestoreRulesButton.Location = New System.Drawing.Point(320, 340)
        Me.RestoreRulesButton.Name = "RestoreRulesButton"
        Me.RestoreRulesButton.Size = New System.Drawing.Size(120, 23)
        Me.RestoreRulesButton.TabIndex = 5
        Me.RestoreRulesButton.Text = "Restore Defaults"
        '
        'ActionTab
        '
        Me.ActionTab.Controls.AddRange(New System.Windows.Forms.Control() {Me.SpamReportGroupBox, Me.ModifyMessageGroupBox, Me.MessageRoutingGroupBox})
        Me.ActionTab.Location = New System.Drawing.Point(4, 22)
        Me.ActionTab.Name = "ActionTab"
        Me.ActionTab.Size = New System.Drawing.Size(448, 374)
        Me.ActionTab.TabIndex = 2
        Me.ActionTab.Text = "Actions"
        '
        'SpamReportGroupBox
        '
        Me.SpamReportGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label11, Me.AttachReportNeverRadio, Me.AttachReportToSpamRadio, Me.AttachReportAlwaysRadio})
        Me.SpamReportGroupBox.Location = New System.Drawing.Point(8, 8)
        Me.SpamReportGroupBox.Name = "SpamReportGroupBox"
        Me.SpamReportGroupBox.Size = New System.Drawing.Size(432, 80)
        Me.SpamReportGroupBox.TabIndex = 0
        Me.SpamReportGroupBox.TabStop = False
        Me.SpamReportGroupBox.Text = "Spam Report"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(16, 24)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(400, 16)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "Attach a report of the matching rules to the message:"
        '
        'AttachReportNeverRadio
        '
        Me.AttachReportNeverRadio.Location = New System.Drawing.Point(16, 44)
        Me.AttachReportNeverRadio.Name = "AttachReportNeverRadio"
        Me.AttachReportNeverRadio.Size = New System.Drawing.Size(96, 24)
        Me.AttachReportNeverRadio.TabIndex = 1
        Me.AttachReportNeverRadio.Text = "Never"
        '
        'AttachReportToSpamRadio
        '
        Me.AttachReportToSpamRadio.Location = New System.Drawing.Point(120, 44)
        Me.AttachReportToSpamRadio.Name = "AttachReportToSpamRadio"
        Me.AttachReportToSpamRadio.Size = New System.Drawing.Size(120, 24)
        Me.AttachReportToSpamRadio.TabIndex = 2
        Me.AttachReportToSpamRadio.Text = "Spam only"
        '
        'AttachReportAlwaysRadio
        '
        Me.AttachReportAlwaysRadio.Location = New System.Drawing.Point(248, 44)
        Me.AttachReportAlwaysRadio.Name = "AttachReportAlwaysRadio"
        Me.AttachReportAlwaysRadio.Size = New System.Drawing.Size(120, 24)
        Me.AttachReportAlwaysRadio.TabIndex = 3
        Me.AttachReportAlwaysRadio.Text = "All messages"
        '
        'ModifyMessageGroupBox
        '
        Me.ModifyMessageGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.RewriteSubjectCheckbox, Me.Label1, Me.SubjectPrefix, Me.SpamLevelStarsCheckbox, Me.Label2, Me.SpamLevelChar})
        Me.ModifyMessageGroupBox.Location = New System.Drawing.Point(8, 96)
        Me.ModifyMessageGroupBox.Name = "ModifyMessageGroupBox"
        Me.ModifyMessageGroupBox.Size = New System.Drawing.Size(432, 96)
        Me.ModifyMessageGroupBox.TabIndex = 1
        Me.ModifyMessageGroupBox.TabStop = False
        Me.ModifyMessageGroupBox.Text = "Modify Message"
        '
        'RewriteSubjectCheckbox
        '
        Me.RewriteSubjectCheckbox.Location = New System.Drawing.Point(16, 24)
        Me.RewriteSubjectCheckbox.Name = "RewriteSubjectCheckbox"
        Me.RewriteSubjectCheckbox.Size = New System.Drawing.Size(208, 24)
        Me.RewriteSubjectCheckbox.TabIndex = 0
        Me.RewriteSubjectCheckbox.Text = "Rewrite the subject of spam"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(224, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Subject prefix:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'SubjectPrefix
        '
        Me.SubjectPrefix.Enabled = False
        Me.SubjectPrefix.Location = New System.Drawing.Point(336, 26)
        Me.SubjectPrefix.Name = "SubjectPrefix"
        Me.SubjectPrefix.Size = New System.Drawing.Size(80, 20)
        Me.SubjectPrefix.TabIndex = 2
        Me.SubjectPrefix.Text = ""
        '
        'SpamLevelStarsCheckbox
        '
        Me.SpamLevelStarsCheckbox.Location = New System.Drawing.Point(16, 56)
        Me.SpamLevelStarsCheckbox.Name = "SpamLevelStarsCheckbox"
        Me.SpamLevelStarsCheckbox.Size = New System.Drawing.Size(208, 24)
        Me.SpamLevelStarsCheckbox.TabIndex = 3
        Me.SpamLevelStarsCheckbox.Text = "Add a spam level header"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(224, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Level character:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'SpamLevelChar
        '
        Me.SpamLevelChar.Enabled = False
        Me.SpamLevelChar.Location = New System.Drawing.Point(336, 58)
        Me.SpamLevelChar.MaxLength = 1
        Me.SpamLevelChar.Name = "SpamLevelChar"
        Me.SpamLevelChar.Size = New System.Drawing.Size(24, 20)
        Me.SpamLevelChar.TabIndex = 5
        Me.SpamLevelChar.Text = ""
        '
        'MessageRoutingGroupBox
        '
        Me.MessageRoutingGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.UserJunkCheckbox, Me.UserJunkLabel, Me.UserJunkThreshold, Me.SystemJunkCheckbox, Me.SystemJunkLabel, Me.SystemJunkThreshold, Me.ChangeSystemJunkButton})
        Me.MessageRoutingGroupBox.Location = New System.Drawing.Point(8, 200)
        Me.MessageRoutingGroupBox.Name = "MessageRoutingGroupBox"
        Me.MessageRoutingGroupBox.Size = New System.Drawing.Size(432, 120)
        Me.MessageRoutingGroupBox.TabIndex = 2
        Me.MessageRoutingGroupBox.TabStop = False
        Me.MessageRoutingGroupBox.Text = "Message Routing"
        '
        'UserJunkCheckbox
        '
        Me.UserJunkCheckbox.Location = New System.Drawing.Point(16, 24)
        Me.UserJunkCheckbox.Name = "UserJunkCheckbox"
        Me.UserJunkCheckbox.Size = New System.Drawing.Size(232, 24)
        Me.UserJunkCheckbox.TabIndex = 0
        Me.UserJunkCheckbox.Text = "Move spam to the user's Junk Mail folder"
        '
        'UserJunkLabel
        '
        Me.UserJunkLabel.Enabled = False
        Me.UserJunkLabel.Location = New System.Drawing.Point(248, 28)
        Me.UserJunkLabel.Name = "UserJunkLabel"
        Me.UserJunkLabel.Size = New System.Drawing.Size(96, 16)
        Me.UserJunkLabel.TabIndex = 1
        Me.UserJunkLabel.Text = "Score at least:"
        Me.UserJunkLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'UserJunkThreshold
        '
        Me.UserJunkThreshold.Enabled = False
        Me.UserJunkThreshold.Location = New System.Drawing.Point(352, 26)
        Me.UserJunkThreshold.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UserJunkThreshold.Name = "UserJunkThreshold"
        Me.UserJunkThreshold.Size = New System.Drawing.Size(64, 20)
        Me.UserJunkThreshold.TabIndex = 2
        Me.UserJunkThreshold.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'SystemJunkCheckbox
        '
        Me.SystemJunkCheckbox.Location = New System.Drawing.Point(16, 56)
        Me.SystemJunkCheckbox.Name = "SystemJunkCheckbox"
        Me.SystemJunkCheckbox.Size = New System.Drawing.Size(232, 24)
        Me.SystemJunkCheckbox.TabIndex = 3
        Me.SystemJunkCheckbox.Text = "Move spam to the system Junk Mail folder"
        '
        'SystemJunkLabel
        '
        Me.SystemJunkLabel.Enabled = False
        Me.SystemJunkLabel.Location = New System.Drawing.Point(248, 60)
        Me.SystemJunkLabel.Name = "SystemJunkLabel"
        Me.SystemJunkLabel.Size = New System.Drawing.Size(96, 16)
        Me.SystemJunkLabel.TabIndex = 4
        Me.SystemJunkLabel.Text = "Score at least:"
        Me.SystemJunkLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'SystemJunkThreshold
        '
        Me.SystemJunkThreshold.Enabled = False
        Me.SystemJunkThreshold.Location = New System.Drawing.Point(352, 58)
        Me.SystemJunkThreshold.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.SystemJunkThreshold.Name = "SystemJunkThreshold"
        Me.SystemJunkThreshold.Size = New System.Drawing.Size(64, 20)
        Me.SystemJunkThreshold.TabIndex = 5
        Me.SystemJunkThreshold.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'ChangeSystemJunkButton
        '
        Me.ChangeSystemJunkButton.Enabled = False
        Me.ChangeSystemJunkButton.Location = New System.Drawing.Point(32, 88)
        Me.ChangeSystemJunkButton.Name = "ChangeSystemJunkButton"
        Me.ChangeSystemJunkButton.Size = New System.Drawing.Size(144, 23)
        Me.ChangeSystemJunkButton.TabIndex = 6
        Me.ChangeSystemJunkButton.Text = "System Junk Folder..."
        '
        'WhitelistTab
        '
        Me.WhitelistTab.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label12, Me.WhiteListFromGroupBox, Me.WhiteListToGroupBox})
        Me.WhitelistTab.Location = New System.Drawing.Point(4, 22)
        Me.WhitelistTab.Name = "WhitelistTab"
        Me.WhitelistTab.Size = New System.Drawing.Size(448, 374)
        Me.WhitelistTab.TabIndex = 3
        Me.WhitelistTab.Text = "Whitelist"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(8, 8)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(432, 32)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Mail from or to these addresses is never treated as spam. Use * as a wildcard, fo" & _
            "r example *@mydomain.com"
        '
        'WhiteListFromGroupBox
        '
        Me.WhiteListFromGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.WhiteListFromList, Me.WhiteListFromAddButton, Me.WhiteListFromEditButton, Me.WhiteListFromRemoveButton})
        Me.WhiteListFromGroupBox.Location = New System.Drawing.Point(8, 44)
        Me.WhiteListFromGroupBox.Name = "WhiteListFromGroupBox"
        Me.WhiteListFromGroupBox.Size = New System.Drawing.Size(432, 160)
        Me.WhiteListFromGroupBox.TabIndex = 1
        Me.WhiteListFromGroupBox.TabStop = False
        Me.WhiteListFromGroupBox.Text = "From Addresses"
        '
        'WhiteListFromList
        '
        Me.WhiteListFromList.Location = New System.Drawing.Point(16, 24)
        Me.WhiteListFromList.Name = "WhiteListFromList"
        Me.WhiteListFromList.Size = New System.Drawing.Size(320, 121)
        Me.WhiteListFromList.TabIndex = 0
        '
        'WhiteListFromAddButton
        '
        Me.WhiteListFromAddButton.Location = New System.Drawing.Point(344, 24)
        Me.WhiteListFromAddButton.Name = "WhiteListFromAddButton"
        Me.WhiteListFromAddButton.TabIndex = 1
        Me.WhiteListFromAddButton.Text = "Add..."
        '
        'WhiteListFromEditButton
        '
        Me.WhiteListFromEditButton.Location = New System.Drawing.Point(344, 56)
        Me.WhiteListFromEditButton.Name = "WhiteListFromEditButton"
        Me.WhiteListFromEditButton.TabIndex = 2
        Me.WhiteListFromEditButton.Text = "Edit..."
        '
        'WhiteListFromRemoveButton
        '
        Me.WhiteListFromRemoveButton.Location = New System.Drawing.Point(344, 88)
        Me.WhiteListFromRemoveButton.Name = "WhiteListFromRemoveButton"
        Me.WhiteListFromRemoveButton.TabIndex = 3
        Me.WhiteListFromRemoveButton.Text = "Remove"
        '
        'WhiteListToGroupBox
        '
        Me.WhiteListToGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.WhiteListToList, Me.WhiteListToAddButton, Me.WhiteListToEditButton, Me.WhiteListToRemoveButton})
        Me.WhiteListToGroupBox.Location = New System.Drawing.Point(8, 208)
        Me.WhiteListToGroupBox.Name = "WhiteListToGroupBox"
        Me.WhiteListToGroupBox.Size = New System.Drawing.Size(432, 160)
        Me.WhiteListToGroupBox.TabIndex = 2
        Me.WhiteListToGroupBox.TabStop = False
        Me.WhiteListToGroupBox.Text = "To Addresses"
        '
        'WhiteListToList
        '
        Me.WhiteListToList.Location = New System.Drawing.Point(16, 24)
        Me.WhiteListToList.Name = "WhiteListToList"
        Me.WhiteListToList.Size = New System.Drawing.Size(320, 121)
        Me.WhiteListToList.TabIndex = 0
        '
        'WhiteListToAddButton
        '
        Me.WhiteListToAddButton.Location = New System.Drawing.Point(344, 24)
        Me.WhiteListToAddButton.Name = "WhiteListToAddButton"
        Me.WhiteListToAddButton.TabIndex = 1
        Me.WhiteListToAddButton.Text = "Add..."
        '
        'WhiteListToEditButton
        '
        Me.WhiteListToEditButton.Location = New System.Drawing.Point(344, 56)
        Me.WhiteListToEditButton.Name = "WhiteListToEditButton"
        Me.WhiteListToEditButton.TabIndex = 2
        Me.WhiteListToEditButton.Text = "Edit..."
        '
        'WhiteListToRemoveButton
        '
        Me.WhiteListToRemoveButton.Location = New System.Drawing.Point(344, 88)
        Me.WhiteListToRemoveButton.Name = "WhiteListToRemoveButton"
        Me.WhiteListToRemoveButton.TabIndex = 3
        Me.WhiteListToRemoveButton.Text = "Remove"
        '
        'BlackListTab
        '
        Me.BlackListTab.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label7, Me.BlackListFromGroupBox, Me.BlackListToGroupBox})
        Me.BlackListTab.Location = New System.Drawing.Point(4, 22)
        Me.BlackListTab.Name = "BlackListTab"
        Me.BlackListTab.Size = New System.Drawing.Size(448, 374)
        Me.BlackListTab.TabIndex = 4
        Me.BlackListTab.Text = "Blacklist"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(432, 32)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "Mail from or to these addresses is always treated as spam. Use * as a wildcard, f" & _
            "or example *@spammer.com"
        '
        'BlackListFromGroupBox
        '
        Me.BlackListFromGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.BlackListFromList, Me.BlackListFromAddButton, Me.BlackListFromEditButton, Me.BlackListFromRemoveButton})
        Me.BlackListFromGroupBox.Location = New System.Drawing.Point(8, 44)
        Me.BlackListFromGroupBox.Name = "BlackListFromGroupBox"
        Me.BlackListFromGroupBox.Size = New System.Drawing.Size(432, 160)
        Me.BlackListFromGroupBox.TabIndex = 1
        Me.BlackListFromGroupBox.TabStop = False
        Me.BlackListFromGroupBox.Text = "From Addresses"
        '
        'BlackListFromList
        '
        Me.BlackListFromList.Location = New System.Drawing.Point(16, 24)
        Me.BlackListFromList.Name = "BlackListFromList"
        Me.BlackListFromList.Size = New System.Drawing.Size(320, 121)
        Me.BlackListFromList.TabIndex = 0
        '
        'BlackListFromAddButton
        '
        Me.BlackListFromAddButton.Location = New System.Drawing.Point(344, 24)
        Me.BlackListFromAddButton.Name = "BlackListFromAddButton"
        Me.BlackListFromAddButton.TabIndex = 1
        Me.BlackListFromAddButton.Text = "Add..."
        '
        'BlackListFromEditButton
        '
        Me.BlackListFromEditButton.Location = New System.Drawing.Point(344, 56)
        Me.BlackListFromEditButton.Name = "BlackListFromEditButton"
        Me.BlackListFromEditButton.TabIndex = 2
        Me.BlackListFromEditButton.Text = "Edit..."
        '
        'BlackListFromRemoveButton
        '
        Me.BlackListFromRemoveButton.Location = New System.Drawing.Point(344, 88)
        Me.BlackListFromRemoveButton.Name = "BlackListFromRemoveButton"
        Me.BlackListFromRemoveButton.TabIndex = 3
        Me.BlackListFromRemoveButton.Text = "Remove"
        '
        'BlackListToGroupBox
        '
        Me.BlackListToGroupBox.Controls.AddRange(New System.Windows.Forms.Control() {Me.BlackListToList, Me.BlackListToAddButton, Me.BlackListToEditButton, Me.BlackListToRemoveButton})
        Me.BlackListToGroupBox.Location = New System.Drawing.Point(8, 208)
        Me.BlackListToGroupBox.Name = "BlackListToGroupBox"
        Me.BlackListToGroupBox.Size = New System.Drawing.Size(432, 160)
        Me.BlackListToGroupBox.TabIndex = 2
        Me.BlackListToGroupBox.TabStop = False
        Me.BlackListToGroupBox.Text = "To Addresses"
        '
        'BlackListToList
        '
        Me.BlackListToList.Location = New System.Drawing.Point(16, 24)
        Me.BlackListToList.Name = "BlackListToList"
        Me.BlackListToList.Size = New System.Drawing.Size(320, 121)
        Me.BlackListToList.TabIndex = 0
        '
        'BlackListToAddButton
        '
        Me.BlackListToAddButton.Location = New System.Drawing.Point(344, 24)
        Me.BlackListToAddButton.Name = "BlackListToAddButton"
        Me.BlackListToAddButton.TabIndex = 1
        Me.BlackListToAddButton.Text = "Add..."
        '
        'BlackListToEditButton
        '
        Me.BlackListToEditButton.Location = New System.Drawing.Point(344, 56)
        Me.BlackListToEditButton.Name = "BlackListToEditButton"
        Me.BlackListToEditButton.TabIndex = 2
        Me.BlackListToEditButton.Text = "Edit..."
        '
        'BlackListToRemoveButton
        '
        Me.BlackListToRemoveButton.Location = New System.Drawing.Point(344, 88)
        Me.BlackListToRemoveButton.Name = "BlackListToRemoveButton"
        Me.BlackListToRemoveButton.TabIndex = 3
        Me.BlackListToRemoveButton.Text = "Remove"
        '
        'OKButton
        '
        Me.OKButton.Location = New System.Drawing.Point(232, 416)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.TabIndex = 1
        Me.OKButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(312, 416)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Cancel"
        '
        'ApplyButton
        '
        Me.ApplyButton.Location = New System.Drawing.Point(392, 416)
        Me.ApplyButton.Name = "ApplyButton"
        Me.ApplyButton.TabIndex = 3
        Me.ApplyButton.Text = "Apply"
        '
        'ConfigForm
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(472, 448)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.TabControl, Me.OKButton, Me.CancelButton, Me.ApplyButton})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "ConfigForm"
        Me.Text = "SpamKiller ESB Settings"
        Me.TabControl.ResumeLayout(False)
        Me.SystemTab.ResumeLayout(False)
        Me.SystemGroupBox.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.LoggingPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.StatsGroupBox.ResumeLayout(False)
        Me.RulesTab.ResumeLayout(False)
        Me.ActionTab.ResumeLayout(False)
        Me.SpamReportGroupBox.ResumeLayout(False)
        Me.ModifyMessageGroupBox.ResumeLayout(False)
        Me.MessageRoutingGroupBox.ResumeLayout(False)
        CType(Me.UserJunkThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SystemJunkThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WhitelistTab.ResumeLayout(False)
        Me.WhiteListFromGroupBox.ResumeLayout(False)
        Me.WhiteListToGroupBox.ResumeLayout(False)
        Me.BlackListTab.ResumeLayout(False)
        Me.BlackListFromGroupBox.ResumeLayout(False)
        Me.BlackListToGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
