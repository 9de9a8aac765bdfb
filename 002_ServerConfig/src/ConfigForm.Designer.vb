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
    Friend WithEvents Label14 As System.Windows.Forms.Label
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

End Class
