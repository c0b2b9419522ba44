<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ParameterDialog
    Inherits DialogBaseClass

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
        Me.FunctionGroupCB = New System.Windows.Forms.ComboBox()
        Me.ValueCB = New System.Windows.Forms.ComboBox()
        Me.ValueTB = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.FunctionCB = New System.Windows.Forms.ComboBox()
        Me.ParamNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TypeBDropDown = New System.Windows.Forms.ComboBox()
        Me.CompBDropDown = New System.Windows.Forms.ComboBox()
        Me.VarBDropDown = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TypeADropDown = New System.Windows.Forms.ComboBox()
        Me.CompADropDown = New System.Windows.Forms.ComboBox()
        Me.VarADropDown = New System.Windows.Forms.ComboBox()
        Me.EventDCombo = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.EventCCombo = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.EventBCombo = New System.Windows.Forms.ComboBox()
        Me.EventBLabel = New System.Windows.Forms.Label()
        Me.EventACombo = New System.Windows.Forms.ComboBox()
        Me.EventALabel = New System.Windows.Forms.Label()
        Me.TimeNormalizeCB = New System.Windows.Forms.CheckBox()
        Me.EndEventCombo = New System.Windows.Forms.ComboBox()
        Me.StartEventCombo = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.UnitCombo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ParameterTimingDropDown = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ParamBCombo = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ParamACombo = New System.Windows.Forms.ComboBox()
        Me.EditGroupBtn = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.VarGroupBox = New System.Windows.Forms.Panel()
        Me.ParamGroupBox = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.EventGroupBox = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ReturnGroupBox = New System.Windows.Forms.Panel()
        Me.ParNameFuncGroupBox = New System.Windows.Forms.Panel()
        Me.ExportParameterCB = New System.Windows.Forms.CheckBox()
        Me.XMPExportCB = New System.Windows.Forms.CheckBox()
        Me.ParameterToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.VarGroupBox.SuspendLayout()
        Me.ParamGroupBox.SuspendLayout()
        Me.EventGroupBox.SuspendLayout()
        Me.ReturnGroupBox.SuspendLayout()
        Me.ParNameFuncGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'FunctionGroupCB
        '
        Me.FunctionGroupCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FunctionGroupCB.FormattingEnabled = True
        Me.FunctionGroupCB.Location = New System.Drawing.Point(287, 0)
        Me.FunctionGroupCB.Name = "FunctionGroupCB"
        Me.FunctionGroupCB.Size = New System.Drawing.Size(76, 21)
        Me.FunctionGroupCB.TabIndex = 154
        Me.ParameterToolTips.SetToolTip(Me.FunctionGroupCB, "The type of function used to calculate the parameter")
        '
        'ValueCB
        '
        Me.ValueCB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ValueCB.FormattingEnabled = True
        Me.ValueCB.Location = New System.Drawing.Point(662, 26)
        Me.ValueCB.Name = "ValueCB"
        Me.ValueCB.Size = New System.Drawing.Size(88, 21)
        Me.ValueCB.TabIndex = 153
        Me.ParameterToolTips.SetToolTip(Me.ValueCB, "The value to use when calculating the parameter, if applicable")
        '
        'ValueTB
        '
        Me.ValueTB.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueTB.Location = New System.Drawing.Point(610, 26)
        Me.ValueTB.Name = "ValueTB"
        Me.ValueTB.Size = New System.Drawing.Size(48, 20)
        Me.ValueTB.TabIndex = 141
        Me.ParameterToolTips.SetToolTip(Me.ValueTB, "The threshold value to use when calculating the parameter, if applicable")
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(517, 29)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(87, 13)
        Me.Label7.TabIndex = 140
        Me.Label7.Text = "Threshold Value:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(0, 3)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 13)
        Me.Label9.TabIndex = 138
        Me.Label9.Text = "Name:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(230, 3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 13)
        Me.Label8.TabIndex = 139
        Me.Label8.Text = "Function:"
        '
        'FunctionCB
        '
        Me.FunctionCB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FunctionCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FunctionCB.FormattingEnabled = True
        Me.FunctionCB.Location = New System.Drawing.Point(367, 0)
        Me.FunctionCB.Name = "FunctionCB"
        Me.FunctionCB.Size = New System.Drawing.Size(382, 21)
        Me.FunctionCB.TabIndex = 138
        Me.ParameterToolTips.SetToolTip(Me.FunctionCB, "The calculation function to use when calculating the parameter")
        '
        'ParamNameTextBox
        '
        Me.ParamNameTextBox.Location = New System.Drawing.Point(44, 0)
        Me.ParamNameTextBox.Name = "ParamNameTextBox"
        Me.ParamNameTextBox.Size = New System.Drawing.Size(180, 20)
        Me.ParamNameTextBox.TabIndex = 53
        Me.ParameterToolTips.SetToolTip(Me.ParamNameTextBox, "The name of the calculated parameter")
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(0, 47)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(20, 13)
        Me.Label13.TabIndex = 159
        Me.Label13.Text = "B:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TypeBDropDown
        '
        Me.TypeBDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeBDropDown.FormattingEnabled = True
        Me.TypeBDropDown.Location = New System.Drawing.Point(22, 44)
        Me.TypeBDropDown.Name = "TypeBDropDown"
        Me.TypeBDropDown.Size = New System.Drawing.Size(97, 21)
        Me.TypeBDropDown.TabIndex = 156
        Me.ParameterToolTips.SetToolTip(Me.TypeBDropDown, "The type of variable that the parameter calculation depends on")
        '
        'CompBDropDown
        '
        Me.CompBDropDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CompBDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompBDropDown.FormattingEnabled = True
        Me.CompBDropDown.Location = New System.Drawing.Point(321, 44)
        Me.CompBDropDown.Name = "CompBDropDown"
        Me.CompBDropDown.Size = New System.Drawing.Size(48, 21)
        Me.CompBDropDown.TabIndex = 155
        Me.ParameterToolTips.SetToolTip(Me.CompBDropDown, "The variable's component")
        '
        'VarBDropDown
        '
        Me.VarBDropDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VarBDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VarBDropDown.FormattingEnabled = True
        Me.VarBDropDown.Location = New System.Drawing.Point(126, 44)
        Me.VarBDropDown.Name = "VarBDropDown"
        Me.VarBDropDown.Size = New System.Drawing.Size(190, 21)
        Me.VarBDropDown.Sorted = True
        Me.VarBDropDown.TabIndex = 154
        Me.ParameterToolTips.SetToolTip(Me.VarBDropDown, "The second input variable on which the parameter calculation depends")
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(0, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(20, 13)
        Me.Label12.TabIndex = 153
        Me.Label12.Text = "A:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TypeADropDown
        '
        Me.TypeADropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeADropDown.FormattingEnabled = True
        Me.TypeADropDown.Location = New System.Drawing.Point(22, 17)
        Me.TypeADropDown.Name = "TypeADropDown"
        Me.TypeADropDown.Size = New System.Drawing.Size(97, 21)
        Me.TypeADropDown.TabIndex = 140
        Me.ParameterToolTips.SetToolTip(Me.TypeADropDown, "The type of variable that the parameter calculation depends on")
        '
        'CompADropDown
        '
        Me.CompADropDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CompADropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CompADropDown.FormattingEnabled = True
        Me.CompADropDown.Location = New System.Drawing.Point(321, 17)
        Me.CompADropDown.Name = "CompADropDown"
        Me.CompADropDown.Size = New System.Drawing.Size(48, 21)
        Me.CompADropDown.TabIndex = 139
        Me.ParameterToolTips.SetToolTip(Me.CompADropDown, "The variable's component")
        '
        'VarADropDown
        '
        Me.VarADropDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VarADropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.VarADropDown.FormattingEnabled = True
        Me.VarADropDown.Location = New System.Drawing.Point(126, 17)
        Me.VarADropDown.Name = "VarADropDown"
        Me.VarADropDown.Size = New System.Drawing.Size(190, 21)
        Me.VarADropDown.Sorted = True
        Me.VarADropDown.TabIndex = 138
        Me.ParameterToolTips.SetToolTip(Me.VarADropDown, "The first input variable on which the parameter calculation depends")
        '
        'EventDCombo
        '
        Me.EventDCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EventDCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventDCombo.FormattingEnabled = True
        Me.EventDCombo.Location = New System.Drawing.Point(22, 98)
        Me.EventDCombo.Name = "EventDCombo"
        Me.EventDCombo.Size = New System.Drawing.Size(142, 21)
        Me.EventDCombo.TabIndex = 152
        Me.ParameterToolTips.SetToolTip(Me.EventDCombo, "The fourth event on which the calculation of the parameter depends.")
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(0, 101)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(20, 13)
        Me.Label10.TabIndex = 151
        Me.Label10.Text = "D:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EventCCombo
        '
        Me.EventCCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EventCCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventCCombo.FormattingEnabled = True
        Me.EventCCombo.Location = New System.Drawing.Point(22, 71)
        Me.EventCCombo.Name = "EventCCombo"
        Me.EventCCombo.Size = New System.Drawing.Size(142, 21)
        Me.EventCCombo.TabIndex = 150
        Me.ParameterToolTips.SetToolTip(Me.EventCCombo, "The third event on which the calculation of the parameter depends.")
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(0, 74)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(20, 13)
        Me.Label11.TabIndex = 149
        Me.Label11.Text = "C:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EventBCombo
        '
        Me.EventBCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EventBCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventBCombo.FormattingEnabled = True
        Me.EventBCombo.Location = New System.Drawing.Point(22, 44)
        Me.EventBCombo.Name = "EventBCombo"
        Me.EventBCombo.Size = New System.Drawing.Size(142, 21)
        Me.EventBCombo.TabIndex = 143
        Me.ParameterToolTips.SetToolTip(Me.EventBCombo, "The second event on which the calculation of the parameter depends.")
        '
        'EventBLabel
        '
        Me.EventBLabel.Location = New System.Drawing.Point(0, 47)
        Me.EventBLabel.Name = "EventBLabel"
        Me.EventBLabel.Size = New System.Drawing.Size(20, 13)
        Me.EventBLabel.TabIndex = 142
        Me.EventBLabel.Text = "B:"
        Me.EventBLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EventACombo
        '
        Me.EventACombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.EventACombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EventACombo.FormattingEnabled = True
        Me.EventACombo.Location = New System.Drawing.Point(22, 17)
        Me.EventACombo.Name = "EventACombo"
        Me.EventACombo.Size = New System.Drawing.Size(142, 21)
        Me.EventACombo.TabIndex = 141
        Me.ParameterToolTips.SetToolTip(Me.EventACombo, "The first event on which the calculation of the parameter depends.")
        '
        'EventALabel
        '
        Me.EventALabel.Location = New System.Drawing.Point(0, 20)
        Me.EventALabel.Name = "EventALabel"
        Me.EventALabel.Size = New System.Drawing.Size(20, 13)
        Me.EventALabel.TabIndex = 140
        Me.EventALabel.Text = "A:"
        Me.EventALabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TimeNormalizeCB
        '
        Me.TimeNormalizeCB.AutoSize = True
        Me.TimeNormalizeCB.Location = New System.Drawing.Point(114, 4)
        Me.TimeNormalizeCB.Name = "TimeNormalizeCB"
        Me.TimeNormalizeCB.Size = New System.Drawing.Size(146, 17)
        Me.TimeNormalizeCB.TabIndex = 148
        Me.TimeNormalizeCB.Text = "Time Normalize Between:"
        Me.ParameterToolTips.SetToolTip(Me.TimeNormalizeCB, "Whether or not to time normalize the parameter (if applicable)")
        Me.TimeNormalizeCB.UseVisualStyleBackColor = True
        '
        'EndEventCombo
        '
        Me.EndEventCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EndEventCombo.FormattingEnabled = True
        Me.EndEventCombo.Location = New System.Drawing.Point(437, 0)
        Me.EndEventCombo.Name = "EndEventCombo"
        Me.EndEventCombo.Size = New System.Drawing.Size(140, 21)
        Me.EndEventCombo.TabIndex = 147
        Me.ParameterToolTips.SetToolTip(Me.EndEventCombo, "The second event used for time normalization")
        '
        'StartEventCombo
        '
        Me.StartEventCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StartEventCombo.FormattingEnabled = True
        Me.StartEventCombo.Location = New System.Drawing.Point(264, 0)
        Me.StartEventCombo.Name = "StartEventCombo"
        Me.StartEventCombo.Size = New System.Drawing.Size(140, 21)
        Me.StartEventCombo.TabIndex = 145
        Me.ParameterToolTips.SetToolTip(Me.StartEventCombo, "The first event used for time normalization")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(408, 5)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(25, 13)
        Me.Label6.TabIndex = 146
        Me.Label6.Text = "and"
        '
        'UnitCombo
        '
        Me.UnitCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UnitCombo.FormattingEnabled = True
        Me.UnitCombo.Location = New System.Drawing.Point(35, 0)
        Me.UnitCombo.Name = "UnitCombo"
        Me.UnitCombo.Size = New System.Drawing.Size(60, 21)
        Me.UnitCombo.TabIndex = 144
        Me.ParameterToolTips.SetToolTip(Me.UnitCombo, "The unit of the exported parameter")
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(13, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 149
        Me.Label1.Text = "Unit:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ParameterTimingDropDown
        '
        Me.ParameterTimingDropDown.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParameterTimingDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParameterTimingDropDown.FormattingEnabled = True
        Me.ParameterTimingDropDown.Location = New System.Drawing.Point(58, 71)
        Me.ParameterTimingDropDown.Name = "ParameterTimingDropDown"
        Me.ParameterTimingDropDown.Size = New System.Drawing.Size(184, 21)
        Me.ParameterTimingDropDown.TabIndex = 160
        Me.ParameterToolTips.SetToolTip(Me.ParameterTimingDropDown, "The way the parameters are combined when the calculation is done. This is relevant" & _
        " because each parameter may be calculated several times when there are multiple " & _
        "cycles.")
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(0, 74)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(55, 13)
        Me.Label16.TabIndex = 157
        Me.Label16.Text = "Combine:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ParamBCombo
        '
        Me.ParamBCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParamBCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParamBCombo.FormattingEnabled = True
        Me.ParamBCombo.Location = New System.Drawing.Point(58, 44)
        Me.ParamBCombo.Name = "ParamBCombo"
        Me.ParamBCombo.Size = New System.Drawing.Size(184, 21)
        Me.ParamBCombo.TabIndex = 156
        Me.ParameterToolTips.SetToolTip(Me.ParamBCombo, "The second parameter on which the calculation of the new parameter depends")
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 13)
        Me.Label2.TabIndex = 155
        Me.Label2.Text = "B:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(32, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(20, 13)
        Me.Label4.TabIndex = 153
        Me.Label4.Text = "A:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ParamACombo
        '
        Me.ParamACombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ParamACombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ParamACombo.FormattingEnabled = True
        Me.ParamACombo.Location = New System.Drawing.Point(58, 17)
        Me.ParamACombo.Name = "ParamACombo"
        Me.ParamACombo.Size = New System.Drawing.Size(181, 21)
        Me.ParamACombo.TabIndex = 154
        Me.ParameterToolTips.SetToolTip(Me.ParamACombo, "The first parameter on which the calculation of the new parameter depends")
        '
        'EditGroupBtn
        '
        Me.EditGroupBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EditGroupBtn.Location = New System.Drawing.Point(7, 596)
        Me.EditGroupBtn.Name = "EditGroupBtn"
        Me.EditGroupBtn.Size = New System.Drawing.Size(78, 25)
        Me.EditGroupBtn.TabIndex = 149
        Me.EditGroupBtn.Text = "Edit Groups"
        Me.EditGroupBtn.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(321, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 162
        Me.Label3.Text = "XYZ"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(126, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(190, 13)
        Me.Label5.TabIndex = 161
        Me.Label5.Text = "Input Variable"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(22, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(97, 13)
        Me.Label14.TabIndex = 160
        Me.Label14.Text = "Type"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label15.Location = New System.Drawing.Point(26, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(216, 13)
        Me.Label15.TabIndex = 163
        Me.Label15.Text = "Input Parameter"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label17.Location = New System.Drawing.Point(22, 0)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(142, 13)
        Me.Label17.TabIndex = 164
        Me.Label17.Text = "Input Events"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'VarGroupBox
        '
        Me.VarGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.VarGroupBox.Controls.Add(Me.Label3)
        Me.VarGroupBox.Controls.Add(Me.Label5)
        Me.VarGroupBox.Controls.Add(Me.Label14)
        Me.VarGroupBox.Controls.Add(Me.TypeBDropDown)
        Me.VarGroupBox.Controls.Add(Me.CompBDropDown)
        Me.VarGroupBox.Controls.Add(Me.VarBDropDown)
        Me.VarGroupBox.Controls.Add(Me.TypeADropDown)
        Me.VarGroupBox.Controls.Add(Me.CompADropDown)
        Me.VarGroupBox.Controls.Add(Me.VarADropDown)
        Me.VarGroupBox.Controls.Add(Me.Label12)
        Me.VarGroupBox.Controls.Add(Me.Label13)
        Me.VarGroupBox.Location = New System.Drawing.Point(86, 520)
        Me.VarGroupBox.Name = "VarGroupBox"
        Me.VarGroupBox.Size = New System.Drawing.Size(370, 66)
        Me.VarGroupBox.TabIndex = 165
        '
        'ParamGroupBox
        '
        Me.ParamGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ParamGroupBox.Controls.Add(Me.Label16)
        Me.ParamGroupBox.Controls.Add(Me.Label19)
        Me.ParamGroupBox.Controls.Add(Me.Label15)
        Me.ParamGroupBox.Controls.Add(Me.ParameterTimingDropDown)
        Me.ParamGroupBox.Controls.Add(Me.ParamBCombo)
        Me.ParamGroupBox.Controls.Add(Me.ParamACombo)
        Me.ParamGroupBox.Controls.Add(Me.Label4)
        Me.ParamGroupBox.Location = New System.Drawing.Point(424, 520)
        Me.ParamGroupBox.Name = "ParamGroupBox"
        Me.ParamGroupBox.Size = New System.Drawing.Size(243, 93)
        Me.ParamGroupBox.TabIndex = 166
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(32, 47)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(20, 13)
        Me.Label19.TabIndex = 165
        Me.Label19.Text = "B:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EventGroupBox
        '
        Me.EventGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EventGroupBox.Controls.Add(Me.Label17)
        Me.EventGroupBox.Controls.Add(Me.EventDCombo)
        Me.EventGroupBox.Controls.Add(Me.Label10)
        Me.EventGroupBox.Controls.Add(Me.EventCCombo)
        Me.EventGroupBox.Controls.Add(Me.Label11)
        Me.EventGroupBox.Controls.Add(Me.EventBCombo)
        Me.EventGroupBox.Controls.Add(Me.EventBLabel)
        Me.EventGroupBox.Controls.Add(Me.EventACombo)
        Me.EventGroupBox.Controls.Add(Me.EventALabel)
        Me.EventGroupBox.Location = New System.Drawing.Point(671, 520)
        Me.EventGroupBox.Name = "EventGroupBox"
        Me.EventGroupBox.Size = New System.Drawing.Size(165, 121)
        Me.EventGroupBox.TabIndex = 167
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(0, 5)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(29, 13)
        Me.Label18.TabIndex = 164
        Me.Label18.Text = "Unit:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ReturnGroupBox
        '
        Me.ReturnGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ReturnGroupBox.Controls.Add(Me.EndEventCombo)
        Me.ReturnGroupBox.Controls.Add(Me.Label6)
        Me.ReturnGroupBox.Controls.Add(Me.StartEventCombo)
        Me.ReturnGroupBox.Controls.Add(Me.TimeNormalizeCB)
        Me.ReturnGroupBox.Controls.Add(Me.UnitCombo)
        Me.ReturnGroupBox.Controls.Add(Me.Label18)
        Me.ReturnGroupBox.Location = New System.Drawing.Point(89, 619)
        Me.ReturnGroupBox.Name = "ReturnGroupBox"
        Me.ReturnGroupBox.Size = New System.Drawing.Size(581, 21)
        Me.ReturnGroupBox.TabIndex = 168
        '
        'ParNameFuncGroupBox
        '
        Me.ParNameFuncGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ParNameFuncGroupBox.Controls.Add(Me.ExportParameterCB)
        Me.ParNameFuncGroupBox.Controls.Add(Me.XMPExportCB)
        Me.ParNameFuncGroupBox.Controls.Add(Me.FunctionGroupCB)
        Me.ParNameFuncGroupBox.Controls.Add(Me.ValueCB)
        Me.ParNameFuncGroupBox.Controls.Add(Me.ValueTB)
        Me.ParNameFuncGroupBox.Controls.Add(Me.Label7)
        Me.ParNameFuncGroupBox.Controls.Add(Me.Label9)
        Me.ParNameFuncGroupBox.Controls.Add(Me.Label8)
        Me.ParNameFuncGroupBox.Controls.Add(Me.FunctionCB)
        Me.ParNameFuncGroupBox.Controls.Add(Me.ParamNameTextBox)
        Me.ParNameFuncGroupBox.Location = New System.Drawing.Point(86, 467)
        Me.ParNameFuncGroupBox.Name = "ParNameFuncGroupBox"
        Me.ParNameFuncGroupBox.Size = New System.Drawing.Size(750, 47)
        Me.ParNameFuncGroupBox.TabIndex = 169
        '
        'ExportParameterCB
        '
        Me.ExportParameterCB.AutoSize = True
        Me.ExportParameterCB.Location = New System.Drawing.Point(157, 28)
        Me.ExportParameterCB.Name = "ExportParameterCB"
        Me.ExportParameterCB.Size = New System.Drawing.Size(107, 17)
        Me.ExportParameterCB.TabIndex = 156
        Me.ExportParameterCB.Text = "Export Parameter"
        Me.ParameterToolTips.SetToolTip(Me.ExportParameterCB, "The parameter is for export and will be exported to Microsoft Excel")
        Me.ExportParameterCB.UseVisualStyleBackColor = True
        '
        'XMPExportCB
        '
        Me.XMPExportCB.AutoSize = True
        Me.XMPExportCB.Location = New System.Drawing.Point(44, 28)
        Me.XMPExportCB.Name = "XMPExportCB"
        Me.XMPExportCB.Size = New System.Drawing.Size(106, 17)
        Me.XMPExportCB.TabIndex = 155
        Me.XMPExportCB.Text = "Model Parameter"
        Me.ParameterToolTips.SetToolTip(Me.XMPExportCB, "The parameter is a Model Parameter and will be saved locally to be used as Input " & _
        "Parameters for subsequent processing. Typically calculated from a static trial.")
        Me.XMPExportCB.UseVisualStyleBackColor = True
        '
        'ParameterDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.VarGroupBox)
        Me.Controls.Add(Me.ReturnGroupBox)
        Me.Controls.Add(Me.EventGroupBox)
        Me.Controls.Add(Me.ParNameFuncGroupBox)
        Me.Controls.Add(Me.EditGroupBtn)
        Me.Controls.Add(Me.ParamGroupBox)
        Me.Name = "ParameterDialog"
        Me.Controls.SetChildIndex(Me.ParamGroupBox, 0)
        Me.Controls.SetChildIndex(Me.EditGroupBtn, 0)
        Me.Controls.SetChildIndex(Me.ParNameFuncGroupBox, 0)
        Me.Controls.SetChildIndex(Me.EventGroupBox, 0)
        Me.Controls.SetChildIndex(Me.ReturnGroupBox, 0)
        Me.Controls.SetChildIndex(Me.VarGroupBox, 0)
        Me.VarGroupBox.ResumeLayout(False)
        Me.ParamGroupBox.ResumeLayout(False)
        Me.EventGroupBox.ResumeLayout(False)
        Me.ReturnGroupBox.ResumeLayout(False)
        Me.ReturnGroupBox.PerformLayout()
        Me.ParNameFuncGroupBox.ResumeLayout(False)
        Me.ParNameFuncGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents FunctionCB As System.Windows.Forms.ComboBox
    Friend WithEvents ParamNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EventALabel As System.Windows.Forms.Label
    Friend WithEvents EventBCombo As System.Windows.Forms.ComboBox
    Friend WithEvents EventBLabel As System.Windows.Forms.Label
    Friend WithEvents EventACombo As System.Windows.Forms.ComboBox
    Friend WithEvents TypeADropDown As System.Windows.Forms.ComboBox
    Friend WithEvents CompADropDown As System.Windows.Forms.ComboBox
    Friend WithEvents VarADropDown As System.Windows.Forms.ComboBox
    Friend WithEvents EndEventCombo As System.Windows.Forms.ComboBox
    Friend WithEvents StartEventCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TimeNormalizeCB As System.Windows.Forms.CheckBox
    Friend WithEvents UnitCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EventDCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents EventCCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ParamBCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ParamACombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ValueTB As System.Windows.Forms.TextBox
    Friend WithEvents ValueCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TypeBDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents CompBDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents VarBDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents ParameterTimingDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents FunctionGroupCB As System.Windows.Forms.ComboBox
    Friend WithEvents EditGroupBtn As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents VarGroupBox As System.Windows.Forms.Panel
    Friend WithEvents ParamGroupBox As System.Windows.Forms.Panel
    Friend WithEvents EventGroupBox As System.Windows.Forms.Panel
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents ReturnGroupBox As System.Windows.Forms.Panel
    Friend WithEvents ParNameFuncGroupBox As System.Windows.Forms.Panel
    Friend WithEvents ExportParameterCB As System.Windows.Forms.CheckBox
    Friend WithEvents XMPExportCB As System.Windows.Forms.CheckBox
    Friend WithEvents ParameterToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents Label19 As System.Windows.Forms.Label
End Class
