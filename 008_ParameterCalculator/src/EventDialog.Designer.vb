<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventDialog
    Inherits ParameterCalculator.DialogBaseClass

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.EventCombo = New System.Windows.Forms.ComboBox()
        Me.EventNameTextBox = New System.Windows.Forms.TextBox()
        Me.TypeDropDown = New System.Windows.Forms.ComboBox()
        Me.VarDropDown = New System.Windows.Forms.ComboBox()
        Me.CompDropDown = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ThresholdPanel = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ThresholdDefCB = New System.Windows.Forms.ComboBox()
        Me.DirectionCombo = New System.Windows.Forms.ComboBox()
        Me.ThresholdTB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MaximumRB = New System.Windows.Forms.RadioButton()
        Me.MinimumRB = New System.Windows.Forms.RadioButton()
        Me.CrossesThresholdRB = New System.Windows.Forms.RadioButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.MinDurationTB = New System.Windows.Forms.TextBox()
        Me.MinDurationCB = New System.Windows.Forms.CheckBox()
        Me.EndEventCB = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.StartEventCB = New System.Windows.Forms.ComboBox()
        Me.BetweenEventsCB = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.EventsPanel = New System.Windows.Forms.Panel()
        Me.VariableConditionCB = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.VariableECPanel = New System.Windows.Forms.Panel()
        Me.TypeDropDownEC = New System.Windows.Forms.ComboBox()
        Me.UnitDropDownEC = New System.Windows.Forms.ComboBox()
        Me.ValueTB = New System.Windows.Forms.TextBox()
        Me.VarDropDownEC = New System.Windows.Forms.ComboBox()
        Me.ComparisonDropDownEC = New System.Windows.Forms.ComboBox()
        Me.CompDropDownEC = New System.Windows.Forms.ComboBox()
        Me.EventToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.InternalCB = New System.Windows.Forms.CheckBox()
        Me.ThresholdPanel.SuspendLayout()
        Me.EventsPanel.SuspendLayout()
        Me.VariableECPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(0, 3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(105, 13)
        Me.Label8.TabIndex = 139
        Me.Label8.Text = "Event Type + Name:"
        '
        'EventCombo
        '
        Me.EventCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventCombo.FormattingEnabled = True
        Me.EventCombo.Location = New System.Drawing.Point(111, 0)
        Me.EventCombo.Name = "EventCombo"
        Me.EventCombo.Size = New System.Drawing.Size(100, 21)
        Me.EventCombo.TabIndex = 138
        Me.EventToolTips.SetToolTip(Me.EventCombo, "Select the type of event - either standard Valnebex events or Custom")
        '
        'EventNameTextBox
        '
        Me.EventNameTextBox.Location = New System.Drawing.Point(213, 1)
        Me.EventNameTextBox.Name = "EventNameTextBox"
        Me.EventNameTextBox.Size = New System.Drawing.Size(240, 20)
        Me.EventNameTextBox.TabIndex = 53
        Me.EventToolTips.SetToolTip(Me.EventNameTextBox, "Name the event")
        '
        'TypeDropDown
        '
        Me.TypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeDropDown.FormattingEnabled = True
        Me.TypeDropDown.Location = New System.Drawing.Point(111, 33)
        Me.TypeDropDown.Name = "TypeDropDown"
        Me.TypeDropDown.Size = New System.Drawing.Size(100, 21)
        Me.TypeDropDown.TabIndex = 134
        Me.EventToolTips.SetToolTip(Me.TypeDropDown, "The type of variable that triggers the event")
        '
        'VarDropDown
        '
        Me.VarDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VarDropDown.FormattingEnabled = True
        Me.VarDropDown.Location = New System.Drawing.Point(213, 33)
        Me.VarDropDown.Name = "VarDropDown"
        Me.VarDropDown.Size = New System.Drawing.Size(190, 21)
        Me.VarDropDown.Sorted = True
        Me.VarDropDown.TabIndex = 131
        Me.EventToolTips.SetToolTip(Me.VarDropDown, "The actual variable that triggers the event")
        '
        'CompDropDown
        '
        Me.CompDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompDropDown.FormattingEnabled = True
        Me.CompDropDown.Location = New System.Drawing.Point(405, 33)
        Me.CompDropDown.Name = "CompDropDown"
        Me.CompDropDown.Size = New System.Drawing.Size(48, 21)
        Me.CompDropDown.TabIndex = 133
        Me.EventToolTips.SetToolTip(Me.CompDropDown, "The component of the variable that triggers the event, if applicable")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(57, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 135
        Me.Label1.Text = "Type:"
        '
        'ThresholdPanel
        '
        Me.ThresholdPanel.Controls.Add(Me.Label3)
        Me.ThresholdPanel.Controls.Add(Me.ThresholdDefCB)
        Me.ThresholdPanel.Controls.Add(Me.DirectionCombo)
        Me.ThresholdPanel.Controls.Add(Me.ThresholdTB)
        Me.ThresholdPanel.Location = New System.Drawing.Point(237, 65)
        Me.ThresholdPanel.Name = "ThresholdPanel"
        Me.ThresholdPanel.Size = New System.Drawing.Size(307, 21)
        Me.ThresholdPanel.TabIndex = 146
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(202, 3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 166
        Me.Label3.Text = "Direction:"
        '
        'ThresholdDefCB
        '
        Me.ThresholdDefCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ThresholdDefCB.FormattingEnabled = True
        Me.ThresholdDefCB.Location = New System.Drawing.Point(64, 0)
        Me.ThresholdDefCB.Name = "ThresholdDefCB"
        Me.ThresholdDefCB.Size = New System.Drawing.Size(132, 21)
        Me.ThresholdDefCB.TabIndex = 139
        Me.EventToolTips.SetToolTip(Me.ThresholdDefCB, "The basis for how the threshold is calculated - absolute or relative to the varia" &
        "ble's values")
        '
        'DirectionCombo
        '
        Me.DirectionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DirectionCombo.FormattingEnabled = True
        Me.DirectionCombo.Items.AddRange(New Object() {"Up", "Down"})
        Me.DirectionCombo.Location = New System.Drawing.Point(256, 0)
        Me.DirectionCombo.Name = "DirectionCombo"
        Me.DirectionCombo.Size = New System.Drawing.Size(47, 21)
        Me.DirectionCombo.TabIndex = 143
        Me.EventToolTips.SetToolTip(Me.DirectionCombo, "Whether the variable triggers the event when crossing the threshold on its way u" &
        "p or down")
        '
        'ThresholdTB
        '
        Me.ThresholdTB.Location = New System.Drawing.Point(0, 0)
        Me.ThresholdTB.Name = "ThresholdTB"
        Me.ThresholdTB.Size = New System.Drawing.Size(60, 20)
        Me.ThresholdTB.TabIndex = 139
        Me.EventToolTips.SetToolTip(Me.ThresholdTB, "The value of the threshold")
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(168, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 142
        Me.Label2.Text = "in direction"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MaximumRB
        '
        Me.MaximumRB.AutoSize = True
        Me.MaximumRB.Location = New System.Drawing.Point(110, 89)
        Me.MaximumRB.Name = "MaximumRB"
        Me.MaximumRB.Size = New System.Drawing.Size(98, 17)
        Me.MaximumRB.TabIndex = 145
        Me.MaximumRB.Text = "Maximum value"
        Me.EventToolTips.SetToolTip(Me.MaximumRB, "The event is generated when the variable attains its maximum value")
        Me.MaximumRB.UseVisualStyleBackColor = True
        '
        'MinimumRB
        '
        Me.MinimumRB.AutoSize = True
        Me.MinimumRB.Location = New System.Drawing.Point(237, 89)
        Me.MinimumRB.Name = "MinimumRB"
        Me.MinimumRB.Size = New System.Drawing.Size(95, 17)
        Me.MinimumRB.TabIndex = 144
        Me.MinimumRB.Text = "Minimum value"
        Me.EventToolTips.SetToolTip(Me.MinimumRB, "The event is generated when the variable attains its minimum value")
        Me.MinimumRB.UseVisualStyleBackColor = True
        '
        'CrossesThresholdRB
        '
        Me.CrossesThresholdRB.AutoSize = True
        Me.CrossesThresholdRB.Checked = True
        Me.CrossesThresholdRB.Location = New System.Drawing.Point(111, 66)
        Me.CrossesThresholdRB.Name = "CrossesThresholdRB"
        Me.CrossesThresholdRB.Size = New System.Drawing.Size(117, 17)
        Me.CrossesThresholdRB.TabIndex = 139
        Me.CrossesThresholdRB.TabStop = True
        Me.CrossesThresholdRB.Text = "Threshold crossing:"
        Me.EventToolTips.SetToolTip(Me.CrossesThresholdRB, "The event is generated based on the variable crossing a threshold")
        Me.CrossesThresholdRB.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(679, 67)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(20, 13)
        Me.Label7.TabIndex = 144
        Me.Label7.Text = "ms"
        '
        'MinDurationTB
        '
        Me.MinDurationTB.Enabled = False
        Me.MinDurationTB.Location = New System.Drawing.Point(626, 64)
        Me.MinDurationTB.Name = "MinDurationTB"
        Me.MinDurationTB.Size = New System.Drawing.Size(47, 20)
        Me.MinDurationTB.TabIndex = 143
        Me.EventToolTips.SetToolTip(Me.MinDurationTB, "The number of milliseconds the variable has to be over/under the threshold in ord" &
        "er to generate the event.")
        '
        'MinDurationCB
        '
        Me.MinDurationCB.AutoSize = True
        Me.MinDurationCB.Location = New System.Drawing.Point(552, 66)
        Me.MinDurationCB.Name = "MinDurationCB"
        Me.MinDurationCB.Size = New System.Drawing.Size(70, 17)
        Me.MinDurationCB.TabIndex = 142
        Me.MinDurationCB.Text = "Minimum:"
        Me.EventToolTips.SetToolTip(Me.MinDurationCB, "Whether to require a minimum amount of time for the variable to be under/over the" &
        " threshold. This can prevent multiple events if the variable has noise at the th" &
        "reshold level.")
        Me.MinDurationCB.UseVisualStyleBackColor = True
        '
        'EndEventCB
        '
        Me.EndEventCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EndEventCB.Enabled = False
        Me.EndEventCB.FormattingEnabled = True
        Me.EndEventCB.Location = New System.Drawing.Point(411, 153)
        Me.EndEventCB.Name = "EndEventCB"
        Me.EndEventCB.Size = New System.Drawing.Size(130, 21)
        Me.EndEventCB.TabIndex = 141
        Me.EventToolTips.SetToolTip(Me.EndEventCB, "The event that has to come after the event we are trying to generate")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(382, 157)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(25, 13)
        Me.Label6.TabIndex = 140
        Me.Label6.Text = "and"
        '
        'StartEventCB
        '
        Me.StartEventCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartEventCB.Enabled = False
        Me.StartEventCB.FormattingEnabled = True
        Me.StartEventCB.Location = New System.Drawing.Point(248, 153)
        Me.StartEventCB.Name = "StartEventCB"
        Me.StartEventCB.Size = New System.Drawing.Size(130, 21)
        Me.StartEventCB.TabIndex = 139
        Me.EventToolTips.SetToolTip(Me.StartEventCB, "The event that has to come before the event we are trying to generate")
        '
        'BetweenEventsCB
        '
        Me.BetweenEventsCB.AutoSize = True
        Me.BetweenEventsCB.Location = New System.Drawing.Point(110, 155)
        Me.BetweenEventsCB.Name = "BetweenEventsCB"
        Me.BetweenEventsCB.Size = New System.Drawing.Size(130, 17)
        Me.BetweenEventsCB.TabIndex = 0
        Me.BetweenEventsCB.Text = "Only between Events:"
        Me.EventToolTips.SetToolTip(Me.BetweenEventsCB, "The event will only be generated between other events")
        Me.BetweenEventsCB.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(64, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(41, 13)
        Me.Label4.TabIndex = 164
        Me.Label4.Text = "Add at:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 36)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(96, 13)
        Me.Label10.TabIndex = 165
        Me.Label10.Text = "Event triggered by:"
        '
        'EventsPanel
        '
        Me.EventsPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EventsPanel.Controls.Add(Me.InternalCB)
        Me.EventsPanel.Controls.Add(Me.VariableConditionCB)
        Me.EventsPanel.Controls.Add(Me.Label5)
        Me.EventsPanel.Controls.Add(Me.Label10)
        Me.EventsPanel.Controls.Add(Me.Label4)
        Me.EventsPanel.Controls.Add(Me.Label7)
        Me.EventsPanel.Controls.Add(Me.MaximumRB)
        Me.EventsPanel.Controls.Add(Me.EndEventCB)
        Me.EventsPanel.Controls.Add(Me.MinDurationTB)
        Me.EventsPanel.Controls.Add(Me.Label6)
        Me.EventsPanel.Controls.Add(Me.MinimumRB)
        Me.EventsPanel.Controls.Add(Me.MinDurationCB)
        Me.EventsPanel.Controls.Add(Me.StartEventCB)
        Me.EventsPanel.Controls.Add(Me.BetweenEventsCB)
        Me.EventsPanel.Controls.Add(Me.ThresholdPanel)
        Me.EventsPanel.Controls.Add(Me.CompDropDown)
        Me.EventsPanel.Controls.Add(Me.VarDropDown)
        Me.EventsPanel.Controls.Add(Me.CrossesThresholdRB)
        Me.EventsPanel.Controls.Add(Me.Label8)
        Me.EventsPanel.Controls.Add(Me.EventCombo)
        Me.EventsPanel.Controls.Add(Me.EventNameTextBox)
        Me.EventsPanel.Controls.Add(Me.TypeDropDown)
        Me.EventsPanel.Controls.Add(Me.VariableECPanel)
        Me.EventsPanel.Location = New System.Drawing.Point(86, 467)
        Me.EventsPanel.Name = "EventsPanel"
        Me.EventsPanel.Size = New System.Drawing.Size(726, 177)
        Me.EventsPanel.TabIndex = 166
        '
        'VariableConditionCB
        '
        Me.VariableConditionCB.AutoSize = True
        Me.VariableConditionCB.Location = New System.Drawing.Point(110, 128)
        Me.VariableConditionCB.Name = "VariableConditionCB"
        Me.VariableConditionCB.Size = New System.Drawing.Size(120, 17)
        Me.VariableConditionCB.TabIndex = 167
        Me.VariableConditionCB.Text = "Only when Variable:"
        Me.EventToolTips.SetToolTip(Me.VariableConditionCB, "The generation of the event is also conditional of a separate variable")
        Me.VariableConditionCB.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 129)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(86, 13)
        Me.Label5.TabIndex = 166
        Me.Label5.Text = "Extra Conditions:"
        '
        'VariableECPanel
        '
        Me.VariableECPanel.Controls.Add(Me.TypeDropDownEC)
        Me.VariableECPanel.Controls.Add(Me.UnitDropDownEC)
        Me.VariableECPanel.Controls.Add(Me.ValueTB)
        Me.VariableECPanel.Controls.Add(Me.VarDropDownEC)
        Me.VariableECPanel.Controls.Add(Me.ComparisonDropDownEC)
        Me.VariableECPanel.Controls.Add(Me.CompDropDownEC)
        Me.VariableECPanel.Enabled = False
        Me.VariableECPanel.Location = New System.Drawing.Point(246, 125)
        Me.VariableECPanel.Name = "VariableECPanel"
        Me.VariableECPanel.Size = New System.Drawing.Size(479, 23)
        Me.VariableECPanel.TabIndex = 174
        '
        'TypeDropDownEC
        '
        Me.TypeDropDownEC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeDropDownEC.FormattingEnabled = True
        Me.TypeDropDownEC.Location = New System.Drawing.Point(2, 1)
        Me.TypeDropDownEC.Name = "TypeDropDownEC"
        Me.TypeDropDownEC.Size = New System.Drawing.Size(100, 21)
        Me.TypeDropDownEC.TabIndex = 170
        Me.EventToolTips.SetToolTip(Me.TypeDropDownEC, "The type of the separate variable")
        '
        'UnitDropDownEC
        '
        Me.UnitDropDownEC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UnitDropDownEC.FormattingEnabled = True
        Me.UnitDropDownEC.Location = New System.Drawing.Point(439, 1)
        Me.UnitDropDownEC.Name = "UnitDropDownEC"
        Me.UnitDropDownEC.Size = New System.Drawing.Size(40, 21)
        Me.UnitDropDownEC.TabIndex = 173
        Me.EventToolTips.SetToolTip(Me.UnitDropDownEC, "The unit for the value")
        '
        'ValueTB
        '
        Me.ValueTB.Location = New System.Drawing.Point(389, 1)
        Me.ValueTB.Name = "ValueTB"
        Me.ValueTB.Size = New System.Drawing.Size(47, 20)
        Me.ValueTB.TabIndex = 172
        Me.EventToolTips.SetToolTip(Me.ValueTB, "The value used for the comparison when evaluating the variable")
        '
        'VarDropDownEC
        '
        Me.VarDropDownEC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VarDropDownEC.FormattingEnabled = True
        Me.VarDropDownEC.Location = New System.Drawing.Point(104, 1)
        Me.VarDropDownEC.Name = "VarDropDownEC"
        Me.VarDropDownEC.Size = New System.Drawing.Size(190, 21)
        Me.VarDropDownEC.Sorted = True
        Me.VarDropDownEC.TabIndex = 168
        Me.EventToolTips.SetToolTip(Me.VarDropDownEC, "The name of the variable")
        '
        'ComparisonDropDownEC
        '
        Me.ComparisonDropDownEC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComparisonDropDownEC.FormattingEnabled = True
        Me.ComparisonDropDownEC.Items.AddRange(New Object() {">", "<", ">=", "<=", "=", "<>"})
        Me.ComparisonDropDownEC.Location = New System.Drawing.Point(346, 1)
        Me.ComparisonDropDownEC.Name = "ComparisonDropDownEC"
        Me.ComparisonDropDownEC.Size = New System.Drawing.Size(40, 21)
        Me.ComparisonDropDownEC.TabIndex = 171
        Me.EventToolTips.SetToolTip(Me.ComparisonDropDownEC, "The comparison used to evaluate the variable")
        '
        'CompDropDownEC
        '
        Me.CompDropDownEC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompDropDownEC.FormattingEnabled = True
        Me.CompDropDownEC.Location = New System.Drawing.Point(296, 1)
        Me.CompDropDownEC.Name = "CompDropDownEC"
        Me.CompDropDownEC.Size = New System.Drawing.Size(48, 21)
        Me.CompDropDownEC.TabIndex = 169
        Me.EventToolTips.SetToolTip(Me.CompDropDownEC, "The component of the variable")
        '
        'EventToolTips
        '
        '
        'InternalCB
        '
        Me.InternalCB.AutoSize = True
        Me.InternalCB.Location = New System.Drawing.Point(459, 3)
        Me.InternalCB.Name = "InternalCB"
        Me.InternalCB.Size = New System.Drawing.Size(186, 17)
        Me.InternalCB.TabIndex = 175
        Me.InternalCB.Text = "Internal use only (not to be saved)"
        Me.EventToolTips.SetToolTip(Me.InternalCB, "Whether to require a minimum amount of time for the variable to be under/over the" &
        " threshold. This can prevent multiple events if the variable has noise at the th" &
        "reshold level.")
        Me.InternalCB.UseVisualStyleBackColor = True
        '
        'EventDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.EventsPanel)
        Me.Name = "EventDialog"
        Me.Controls.SetChildIndex(Me.EventsPanel, 0)
        Me.ThresholdPanel.ResumeLayout(False)
        Me.ThresholdPanel.PerformLayout()
        Me.EventsPanel.ResumeLayout(False)
        Me.EventsPanel.PerformLayout()
        Me.VariableECPanel.ResumeLayout(False)
        Me.VariableECPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EventNameTextBox As TextBox
    Friend WithEvents VarDropDown As ComboBox
    Friend WithEvents CompDropDown As ComboBox
    Friend WithEvents TypeDropDown As ComboBox
    Friend WithEvents EventCombo As ComboBox
    Friend WithEvents MaximumRB As RadioButton
    Friend WithEvents MinimumRB As RadioButton
    Friend WithEvents DirectionCombo As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ThresholdTB As TextBox
    Friend WithEvents CrossesThresholdRB As RadioButton
    Friend WithEvents MinDurationCB As CheckBox
    Friend WithEvents EndEventCB As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents StartEventCB As ComboBox
    Friend WithEvents BetweenEventsCB As CheckBox
    Friend WithEvents ThresholdPanel As Panel
    Friend WithEvents Label7 As Label
    Friend WithEvents MinDurationTB As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents ThresholdDefCB As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents EventsPanel As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents VariableConditionCB As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents EventToolTips As ToolTip
    Friend WithEvents ValueTB As TextBox
    Friend WithEvents ComparisonDropDownEC As ComboBox
    Friend WithEvents CompDropDownEC As ComboBox
    Friend WithEvents VarDropDownEC As ComboBox
    Friend WithEvents TypeDropDownEC As ComboBox
    Friend WithEvents UnitDropDownEC As ComboBox
    Friend WithEvents VariableECPanel As Panel
    Friend WithEvents InternalCB As CheckBox
End Class
