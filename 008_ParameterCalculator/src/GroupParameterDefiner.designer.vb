<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GroupParameterDefiner
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GroupParameterDefiner))
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.ButtonImages = New System.Windows.Forms.ImageList(Me.components)
        Me.Label8 = New System.Windows.Forms.Label()
        Me.FunctionCombo = New System.Windows.Forms.ComboBox()
        Me.TokenTB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RemoveBtn = New System.Windows.Forms.Button()
        Me.AddBtn = New System.Windows.Forms.Button()
        Me.EventBThisOrOppCombo = New System.Windows.Forms.ComboBox()
        Me.EventAThisOrOppCombo = New System.Windows.Forms.ComboBox()
        Me.EventBCombo = New System.Windows.Forms.ComboBox()
        Me.EventBLabel = New System.Windows.Forms.Label()
        Me.EventACombo = New System.Windows.Forms.ComboBox()
        Me.EventALabel = New System.Windows.Forms.Label()
        Me.UnitCombo = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SW = New SchemeWidget.SchemeWidgetClass()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.VariableFilterCombo = New System.Windows.Forms.ComboBox()
        Me.VariableListBox = New System.Windows.Forms.CheckedListBox()
        Me.ComponentsListBox = New System.Windows.Forms.CheckedListBox()
        Me.FunctionsListBox = New System.Windows.Forms.CheckedListBox()
        Me.OutputListBox = New System.Windows.Forms.CheckedListBox()
        Me.ComponentNameTB = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.QuantityCombo = New System.Windows.Forms.ComboBox()
        Me.NewFuncGroupBox = New System.Windows.Forms.GroupBox()
        Me.CompGroupBox = New System.Windows.Forms.GroupBox()
        Me.FuncGroupBox = New System.Windows.Forms.GroupBox()
        Me.VarGroupBox = New System.Windows.Forms.GroupBox()
        Me.NewFuncGroupBox.SuspendLayout()
        Me.CompGroupBox.SuspendLayout()
        Me.FuncGroupBox.SuspendLayout()
        Me.VarGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(786, 11)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Close"
        '
        'ButtonImages
        '
        Me.ButtonImages.ImageStream = CType(resources.GetObject("ButtonImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ButtonImages.TransparentColor = System.Drawing.Color.White
        Me.ButtonImages.Images.SetKeyName(0, "Add.bmp")
        Me.ButtonImages.Images.SetKeyName(1, "Modify.bmp")
        Me.ButtonImages.Images.SetKeyName(2, "Save.bmp")
        Me.ButtonImages.Images.SetKeyName(3, "Delete.bmp")
        Me.ButtonImages.Images.SetKeyName(4, "Exit.bmp")
        Me.ButtonImages.Images.SetKeyName(5, "Remove.bmp")
        Me.ButtonImages.Images.SetKeyName(6, "Copy.bmp")
        Me.ButtonImages.Images.SetKeyName(7, "Refresh.bmp")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 53)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 13)
        Me.Label8.TabIndex = 139
        Me.Label8.Text = "Function:"
        '
        'FunctionCombo
        '
        Me.FunctionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FunctionCombo.FormattingEnabled = True
        Me.FunctionCombo.Location = New System.Drawing.Point(64, 50)
        Me.FunctionCombo.Name = "FunctionCombo"
        Me.FunctionCombo.Size = New System.Drawing.Size(200, 21)
        Me.FunctionCombo.TabIndex = 138
        '
        'TokenTB
        '
        Me.TokenTB.Location = New System.Drawing.Point(64, 22)
        Me.TokenTB.Name = "TokenTB"
        Me.TokenTB.Size = New System.Drawing.Size(200, 20)
        Me.TokenTB.TabIndex = 156
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 155
        Me.Label2.Text = "Name:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'RemoveBtn
        '
        Me.RemoveBtn.Enabled = False
        Me.RemoveBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveBtn.ImageKey = "Remove.bmp"
        Me.RemoveBtn.ImageList = Me.ButtonImages
        Me.RemoveBtn.Location = New System.Drawing.Point(422, 13)
        Me.RemoveBtn.Name = "RemoveBtn"
        Me.RemoveBtn.Size = New System.Drawing.Size(72, 25)
        Me.RemoveBtn.TabIndex = 154
        Me.RemoveBtn.Text = "Remove"
        Me.RemoveBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.RemoveBtn.UseVisualStyleBackColor = True
        '
        'AddBtn
        '
        Me.AddBtn.Enabled = False
        Me.AddBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddBtn.ImageKey = "Add.bmp"
        Me.AddBtn.ImageList = Me.ButtonImages
        Me.AddBtn.Location = New System.Drawing.Point(344, 13)
        Me.AddBtn.Name = "AddBtn"
        Me.AddBtn.Size = New System.Drawing.Size(72, 25)
        Me.AddBtn.TabIndex = 154
        Me.AddBtn.Text = "Add"
        Me.AddBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AddBtn.UseVisualStyleBackColor = True
        '
        'EventBThisOrOppCombo
        '
        Me.EventBThisOrOppCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventBThisOrOppCombo.FormattingEnabled = True
        Me.EventBThisOrOppCombo.Location = New System.Drawing.Point(329, 77)
        Me.EventBThisOrOppCombo.Name = "EventBThisOrOppCombo"
        Me.EventBThisOrOppCombo.Size = New System.Drawing.Size(57, 21)
        Me.EventBThisOrOppCombo.TabIndex = 145
        '
        'EventAThisOrOppCombo
        '
        Me.EventAThisOrOppCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventAThisOrOppCombo.FormattingEnabled = True
        Me.EventAThisOrOppCombo.Location = New System.Drawing.Point(64, 77)
        Me.EventAThisOrOppCombo.Name = "EventAThisOrOppCombo"
        Me.EventAThisOrOppCombo.Size = New System.Drawing.Size(50, 21)
        Me.EventAThisOrOppCombo.TabIndex = 144
        '
        'EventBCombo
        '
        Me.EventBCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventBCombo.FormattingEnabled = True
        Me.EventBCombo.Location = New System.Drawing.Point(392, 77)
        Me.EventBCombo.Name = "EventBCombo"
        Me.EventBCombo.Size = New System.Drawing.Size(102, 21)
        Me.EventBCombo.TabIndex = 143
        '
        'EventBLabel
        '
        Me.EventBLabel.AutoSize = True
        Me.EventBLabel.Location = New System.Drawing.Point(275, 80)
        Me.EventBLabel.Name = "EventBLabel"
        Me.EventBLabel.Size = New System.Drawing.Size(48, 13)
        Me.EventBLabel.TabIndex = 142
        Me.EventBLabel.Text = "Event B:"
        Me.EventBLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EventACombo
        '
        Me.EventACombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventACombo.FormattingEnabled = True
        Me.EventACombo.Location = New System.Drawing.Point(120, 77)
        Me.EventACombo.Name = "EventACombo"
        Me.EventACombo.Size = New System.Drawing.Size(90, 21)
        Me.EventACombo.TabIndex = 141
        '
        'EventALabel
        '
        Me.EventALabel.AutoSize = True
        Me.EventALabel.Location = New System.Drawing.Point(14, 80)
        Me.EventALabel.Name = "EventALabel"
        Me.EventALabel.Size = New System.Drawing.Size(48, 13)
        Me.EventALabel.TabIndex = 140
        Me.EventALabel.Text = "Event A:"
        Me.EventALabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'UnitCombo
        '
        Me.UnitCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UnitCombo.FormattingEnabled = True
        Me.UnitCombo.Location = New System.Drawing.Point(444, 50)
        Me.UnitCombo.Name = "UnitCombo"
        Me.UnitCombo.Size = New System.Drawing.Size(50, 21)
        Me.UnitCombo.TabIndex = 144
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(4, 16)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(49, 13)
        Me.Label7.TabIndex = 142
        Me.Label7.Text = "Scheme:"
        '
        'SW
        '
        Me.SW.Location = New System.Drawing.Point(59, 12)
        Me.SW.Name = "SW"
        Me.SW.SelectedIndex = -1
        Me.SW.SelectedItem = ""
        Me.SW.Size = New System.Drawing.Size(355, 21)
        Me.SW.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(160, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(32, 13)
        Me.Label12.TabIndex = 146
        Me.Label12.Text = "Filter:"
        '
        'VariableFilterCombo
        '
        Me.VariableFilterCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VariableFilterCombo.FormattingEnabled = True
        Me.VariableFilterCombo.Location = New System.Drawing.Point(198, 17)
        Me.VariableFilterCombo.Name = "VariableFilterCombo"
        Me.VariableFilterCombo.Size = New System.Drawing.Size(142, 21)
        Me.VariableFilterCombo.Sorted = True
        Me.VariableFilterCombo.TabIndex = 144
        '
        'VariableListBox
        '
        Me.VariableListBox.FormattingEnabled = True
        Me.VariableListBox.Location = New System.Drawing.Point(6, 44)
        Me.VariableListBox.Name = "VariableListBox"
        Me.VariableListBox.Size = New System.Drawing.Size(334, 559)
        Me.VariableListBox.TabIndex = 147
        '
        'ComponentsListBox
        '
        Me.ComponentsListBox.FormattingEnabled = True
        Me.ComponentsListBox.Location = New System.Drawing.Point(6, 289)
        Me.ComponentsListBox.Name = "ComponentsListBox"
        Me.ComponentsListBox.Size = New System.Drawing.Size(488, 49)
        Me.ComponentsListBox.TabIndex = 148
        '
        'FunctionsListBox
        '
        Me.FunctionsListBox.FormattingEnabled = True
        Me.FunctionsListBox.Location = New System.Drawing.Point(6, 24)
        Me.FunctionsListBox.Name = "FunctionsListBox"
        Me.FunctionsListBox.Size = New System.Drawing.Size(488, 259)
        Me.FunctionsListBox.TabIndex = 150
        '
        'OutputListBox
        '
        Me.OutputListBox.FormattingEnabled = True
        Me.OutputListBox.Items.AddRange(New Object() {"Left", "Right", "Ratio"})
        Me.OutputListBox.Location = New System.Drawing.Point(6, 344)
        Me.OutputListBox.Name = "OutputListBox"
        Me.OutputListBox.Size = New System.Drawing.Size(488, 49)
        Me.OutputListBox.TabIndex = 152
        '
        'ComponentNameTB
        '
        Me.ComponentNameTB.Location = New System.Drawing.Point(64, 19)
        Me.ComponentNameTB.Name = "ComponentNameTB"
        Me.ComponentNameTB.Size = New System.Drawing.Size(430, 20)
        Me.ComponentNameTB.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Name:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(294, 53)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 13)
        Me.Label10.TabIndex = 158
        Me.Label10.Text = "Unit:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'QuantityCombo
        '
        Me.QuantityCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.QuantityCombo.FormattingEnabled = True
        Me.QuantityCombo.Location = New System.Drawing.Point(329, 50)
        Me.QuantityCombo.Name = "QuantityCombo"
        Me.QuantityCombo.Size = New System.Drawing.Size(109, 21)
        Me.QuantityCombo.TabIndex = 159
        '
        'NewFuncGroupBox
        '
        Me.NewFuncGroupBox.Controls.Add(Me.RemoveBtn)
        Me.NewFuncGroupBox.Controls.Add(Me.Label8)
        Me.NewFuncGroupBox.Controls.Add(Me.FunctionCombo)
        Me.NewFuncGroupBox.Controls.Add(Me.QuantityCombo)
        Me.NewFuncGroupBox.Controls.Add(Me.EventALabel)
        Me.NewFuncGroupBox.Controls.Add(Me.Label10)
        Me.NewFuncGroupBox.Controls.Add(Me.AddBtn)
        Me.NewFuncGroupBox.Controls.Add(Me.TokenTB)
        Me.NewFuncGroupBox.Controls.Add(Me.EventACombo)
        Me.NewFuncGroupBox.Controls.Add(Me.UnitCombo)
        Me.NewFuncGroupBox.Controls.Add(Me.EventBLabel)
        Me.NewFuncGroupBox.Controls.Add(Me.Label2)
        Me.NewFuncGroupBox.Controls.Add(Me.EventAThisOrOppCombo)
        Me.NewFuncGroupBox.Controls.Add(Me.EventBCombo)
        Me.NewFuncGroupBox.Controls.Add(Me.EventBThisOrOppCombo)
        Me.NewFuncGroupBox.Location = New System.Drawing.Point(359, 551)
        Me.NewFuncGroupBox.Name = "NewFuncGroupBox"
        Me.NewFuncGroupBox.Size = New System.Drawing.Size(500, 109)
        Me.NewFuncGroupBox.TabIndex = 160
        Me.NewFuncGroupBox.TabStop = False
        Me.NewFuncGroupBox.Text = "Define New Function"
        '
        'CompGroupBox
        '
        Me.CompGroupBox.Controls.Add(Me.ComponentNameTB)
        Me.CompGroupBox.Controls.Add(Me.Label3)
        Me.CompGroupBox.Location = New System.Drawing.Point(359, 497)
        Me.CompGroupBox.Name = "CompGroupBox"
        Me.CompGroupBox.Size = New System.Drawing.Size(500, 48)
        Me.CompGroupBox.TabIndex = 162
        Me.CompGroupBox.TabStop = False
        Me.CompGroupBox.Text = "Customize Component Name"
        '
        'FuncGroupBox
        '
        Me.FuncGroupBox.Controls.Add(Me.OutputListBox)
        Me.FuncGroupBox.Controls.Add(Me.FunctionsListBox)
        Me.FuncGroupBox.Controls.Add(Me.ComponentsListBox)
        Me.FuncGroupBox.Location = New System.Drawing.Point(359, 40)
        Me.FuncGroupBox.Name = "FuncGroupBox"
        Me.FuncGroupBox.Size = New System.Drawing.Size(500, 399)
        Me.FuncGroupBox.TabIndex = 163
        Me.FuncGroupBox.TabStop = False
        Me.FuncGroupBox.Text = "Output for Selected Variable: Functions, Components and Side"
        '
        'VarGroupBox
        '
        Me.VarGroupBox.Controls.Add(Me.VariableListBox)
        Me.VarGroupBox.Controls.Add(Me.VariableFilterCombo)
        Me.VarGroupBox.Controls.Add(Me.Label12)
        Me.VarGroupBox.Location = New System.Drawing.Point(7, 40)
        Me.VarGroupBox.Name = "VarGroupBox"
        Me.VarGroupBox.Size = New System.Drawing.Size(346, 620)
        Me.VarGroupBox.TabIndex = 164
        Me.VarGroupBox.TabStop = False
        Me.VarGroupBox.Text = "Available Variables"
        '
        'GroupParameterDefiner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(870, 672)
        Me.Controls.Add(Me.VarGroupBox)
        Me.Controls.Add(Me.FuncGroupBox)
        Me.Controls.Add(Me.CompGroupBox)
        Me.Controls.Add(Me.NewFuncGroupBox)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.SW)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GroupParameterDefiner"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Define Parameter Groups"
        Me.NewFuncGroupBox.ResumeLayout(False)
        Me.NewFuncGroupBox.PerformLayout()
        Me.CompGroupBox.ResumeLayout(False)
        Me.CompGroupBox.PerformLayout()
        Me.FuncGroupBox.ResumeLayout(False)
        Me.VarGroupBox.ResumeLayout(False)
        Me.VarGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents SW As SchemeWidget.SchemeWidgetClass
    Friend WithEvents ButtonImages As System.Windows.Forms.ImageList
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents FunctionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents EventALabel As System.Windows.Forms.Label
    Friend WithEvents EventBCombo As System.Windows.Forms.ComboBox
    Friend WithEvents EventBLabel As System.Windows.Forms.Label
    Friend WithEvents EventACombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents UnitCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents VariableFilterCombo As System.Windows.Forms.ComboBox
    Friend WithEvents VariableListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents ComponentsListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents FunctionsListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents OutputListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents EventBThisOrOppCombo As System.Windows.Forms.ComboBox
    Friend WithEvents EventAThisOrOppCombo As System.Windows.Forms.ComboBox
    Friend WithEvents RemoveBtn As System.Windows.Forms.Button
    Friend WithEvents AddBtn As System.Windows.Forms.Button
    Friend WithEvents ComponentNameTB As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TokenTB As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents QuantityCombo As System.Windows.Forms.ComboBox
    Friend WithEvents NewFuncGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CompGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FuncGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents VarGroupBox As System.Windows.Forms.GroupBox

End Class
