<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VariableDialog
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VariableDialog))
		Me.CalcGroupDropDown = New System.Windows.Forms.ComboBox()
		Me.Label11 = New System.Windows.Forms.Label()
		Me.Label8 = New System.Windows.Forms.Label()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.V3TypeDropDown = New System.Windows.Forms.ComboBox()
		Me.V2TypeDropDown = New System.Windows.Forms.ComboBox()
		Me.V1TypeDropDown = New System.Windows.Forms.ComboBox()
		Me.Label10 = New System.Windows.Forms.Label()
		Me.V3FactorTB = New System.Windows.Forms.TextBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.V3CompDropDown = New System.Windows.Forms.ComboBox()
		Me.ParameterNameTextBox = New System.Windows.Forms.TextBox()
		Me.V3DropDown = New System.Windows.Forms.ComboBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.V2FactorTB = New System.Windows.Forms.TextBox()
		Me.FunctionDropDown = New System.Windows.Forms.ComboBox()
		Me.SecondLabel = New System.Windows.Forms.Label()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.V1DropDown = New System.Windows.Forms.ComboBox()
		Me.V1FactorTB = New System.Windows.Forms.TextBox()
		Me.V2CompDropDown = New System.Windows.Forms.ComboBox()
		Me.FirstLabel = New System.Windows.Forms.Label()
		Me.V2DropDown = New System.Windows.Forms.ComboBox()
		Me.V1CompDropDown = New System.Windows.Forms.ComboBox()
		Me.DefineVariableGroupBox = New System.Windows.Forms.Panel()
		Me.Label20 = New System.Windows.Forms.Label()
		Me.ParamUnitLabel = New System.Windows.Forms.Label()
		Me.ParamTB = New System.Windows.Forms.TextBox()
		Me.ParamLabel = New System.Windows.Forms.Label()
		Me.V4TimeOptionDropDown = New System.Windows.Forms.ComboBox()
		Me.V4EventDropDown = New System.Windows.Forms.ComboBox()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.V4DropDown = New System.Windows.Forms.ComboBox()
		Me.V4CompDropDown = New System.Windows.Forms.ComboBox()
		Me.V4TypeDropDown = New System.Windows.Forms.ComboBox()
		Me.Label18 = New System.Windows.Forms.Label()
		Me.V4FactorTB = New System.Windows.Forms.TextBox()
		Me.Label19 = New System.Windows.Forms.Label()
		Me.Label17 = New System.Windows.Forms.Label()
		Me.NegateCombo = New System.Windows.Forms.ComboBox()
		Me.Label16 = New System.Windows.Forms.Label()
		Me.V3TimeOptionDropDown = New System.Windows.Forms.ComboBox()
		Me.V2TimeOptionDropDown = New System.Windows.Forms.ComboBox()
		Me.V1TimeOptionDropDown = New System.Windows.Forms.ComboBox()
		Me.Label15 = New System.Windows.Forms.Label()
		Me.V3EventDropDown = New System.Windows.Forms.ComboBox()
		Me.V2EventDropDown = New System.Windows.Forms.ComboBox()
		Me.Label14 = New System.Windows.Forms.Label()
		Me.Label13 = New System.Windows.Forms.Label()
		Me.Label12 = New System.Windows.Forms.Label()
		Me.V1EventDropDown = New System.Windows.Forms.ComboBox()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.VariableParamTypeDropDown = New System.Windows.Forms.ComboBox()
		Me.ExportC3DCB = New System.Windows.Forms.CheckBox()
		Me.ComboBox5 = New System.Windows.Forms.ComboBox()
		Me.ComboBox6 = New System.Windows.Forms.ComboBox()
		Me.ComboBox3 = New System.Windows.Forms.ComboBox()
		Me.ComboBox4 = New System.Windows.Forms.ComboBox()
		Me.ComboBox1 = New System.Windows.Forms.ComboBox()
		Me.ComboBox2 = New System.Windows.Forms.ComboBox()
		Me.TextBox1 = New System.Windows.Forms.TextBox()
		Me.VariableToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.ButtonImages = New System.Windows.Forms.ImageList(Me.components)
		Me.DefineVariableGroupBox.SuspendLayout()
		Me.SuspendLayout()
		'
		'CalcGroupDropDown
		'
		Me.CalcGroupDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CalcGroupDropDown.FormattingEnabled = True
		Me.CalcGroupDropDown.Location = New System.Drawing.Point(59, 29)
		Me.CalcGroupDropDown.Name = "CalcGroupDropDown"
		Me.CalcGroupDropDown.Size = New System.Drawing.Size(100, 21)
		Me.CalcGroupDropDown.TabIndex = 132
		Me.VariableToolTip.SetToolTip(Me.CalcGroupDropDown, "The group of functions to use for the variable calculation")
		'
		'Label11
		'
		Me.Label11.Location = New System.Drawing.Point(429, 57)
		Me.Label11.Name = "Label11"
		Me.Label11.Size = New System.Drawing.Size(40, 13)
		Me.Label11.TabIndex = 131
		Me.Label11.Text = "Factor"
		Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label8
		'
		Me.Label8.Location = New System.Drawing.Point(361, 57)
		Me.Label8.Name = "Label8"
		Me.Label8.Size = New System.Drawing.Size(48, 13)
		Me.Label8.TabIndex = 130
		Me.Label8.Text = "XYZ"
		Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label7
		'
		Me.Label7.Location = New System.Drawing.Point(166, 57)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(190, 13)
		Me.Label7.TabIndex = 129
		Me.Label7.Text = "Input Variable"
		Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label6
		'
		Me.Label6.Location = New System.Drawing.Point(59, 57)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(100, 13)
		Me.Label6.TabIndex = 128
		Me.Label6.Text = "Type"
		Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V3TypeDropDown
		'
		Me.V3TypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V3TypeDropDown.FormattingEnabled = True
		Me.V3TypeDropDown.Location = New System.Drawing.Point(59, 128)
		Me.V3TypeDropDown.Name = "V3TypeDropDown"
		Me.V3TypeDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V3TypeDropDown.TabIndex = 127
		Me.VariableToolTip.SetToolTip(Me.V3TypeDropDown, "The type of the input variable")
		'
		'V2TypeDropDown
		'
		Me.V2TypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V2TypeDropDown.FormattingEnabled = True
		Me.V2TypeDropDown.Location = New System.Drawing.Point(59, 102)
		Me.V2TypeDropDown.Name = "V2TypeDropDown"
		Me.V2TypeDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V2TypeDropDown.TabIndex = 126
		Me.VariableToolTip.SetToolTip(Me.V2TypeDropDown, "The type of the input variable")
		'
		'V1TypeDropDown
		'
		Me.V1TypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V1TypeDropDown.FormattingEnabled = True
		Me.V1TypeDropDown.Location = New System.Drawing.Point(59, 76)
		Me.V1TypeDropDown.Name = "V1TypeDropDown"
		Me.V1TypeDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V1TypeDropDown.TabIndex = 125
		Me.VariableToolTip.SetToolTip(Me.V1TypeDropDown, "The type of the input variable")
		'
		'Label10
		'
		Me.Label10.Location = New System.Drawing.Point(412, 131)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(14, 13)
		Me.Label10.TabIndex = 124
		Me.Label10.Text = "X"
		Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V3FactorTB
		'
		Me.V3FactorTB.Location = New System.Drawing.Point(429, 128)
		Me.V3FactorTB.Name = "V3FactorTB"
		Me.V3FactorTB.Size = New System.Drawing.Size(40, 20)
		Me.V3FactorTB.TabIndex = 121
		Me.VariableToolTip.SetToolTip(Me.V3FactorTB, "A factor with which the input variable will be multiplied")
		'
		'Label5
		'
		Me.Label5.Location = New System.Drawing.Point(22, 131)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(31, 13)
		Me.Label5.TabIndex = 115
		Me.Label5.Text = "C:"
		Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label9
		'
		Me.Label9.Location = New System.Drawing.Point(412, 105)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(14, 13)
		Me.Label9.TabIndex = 123
		Me.Label9.Text = "X"
		Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V3CompDropDown
		'
		Me.V3CompDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V3CompDropDown.FormattingEnabled = True
		Me.V3CompDropDown.Location = New System.Drawing.Point(361, 128)
		Me.V3CompDropDown.Name = "V3CompDropDown"
		Me.V3CompDropDown.Size = New System.Drawing.Size(48, 21)
		Me.V3CompDropDown.TabIndex = 113
		Me.VariableToolTip.SetToolTip(Me.V3CompDropDown, "The component of the input variable to use in the variable calculation")
		'
		'ParameterNameTextBox
		'
		Me.ParameterNameTextBox.Location = New System.Drawing.Point(58, 3)
		Me.ParameterNameTextBox.Name = "ParameterNameTextBox"
		Me.ParameterNameTextBox.Size = New System.Drawing.Size(536, 20)
		Me.ParameterNameTextBox.TabIndex = 53
		Me.VariableToolTip.SetToolTip(Me.ParameterNameTextBox, "The name of the variable")
		'
		'V3DropDown
		'
		Me.V3DropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V3DropDown.FormattingEnabled = True
		Me.V3DropDown.Location = New System.Drawing.Point(166, 128)
		Me.V3DropDown.Name = "V3DropDown"
		Me.V3DropDown.Size = New System.Drawing.Size(190, 21)
		Me.V3DropDown.Sorted = True
		Me.V3DropDown.TabIndex = 112
		Me.VariableToolTip.SetToolTip(Me.V3DropDown, "The input variable used in the variable calculation function")
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(412, 79)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(14, 13)
		Me.Label2.TabIndex = 122
		Me.Label2.Text = "X"
		Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V2FactorTB
		'
		Me.V2FactorTB.Location = New System.Drawing.Point(429, 102)
		Me.V2FactorTB.Name = "V2FactorTB"
		Me.V2FactorTB.Size = New System.Drawing.Size(40, 20)
		Me.V2FactorTB.TabIndex = 119
		Me.VariableToolTip.SetToolTip(Me.V2FactorTB, "A factor with which the input variable will be multiplied")
		'
		'FunctionDropDown
		'
		Me.FunctionDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.FunctionDropDown.FormattingEnabled = True
		Me.FunctionDropDown.Location = New System.Drawing.Point(165, 29)
		Me.FunctionDropDown.Name = "FunctionDropDown"
		Me.FunctionDropDown.Size = New System.Drawing.Size(429, 21)
		Me.FunctionDropDown.TabIndex = 74
		Me.VariableToolTip.SetToolTip(Me.FunctionDropDown, "The actual function that defines the variable")
		'
		'SecondLabel
		'
		Me.SecondLabel.Location = New System.Drawing.Point(22, 105)
		Me.SecondLabel.Name = "SecondLabel"
		Me.SecondLabel.Size = New System.Drawing.Size(31, 13)
		Me.SecondLabel.TabIndex = 114
		Me.SecondLabel.Text = "B:"
		Me.SecondLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(14, 6)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(38, 13)
		Me.Label1.TabIndex = 52
		Me.Label1.Text = "Name:"
		'
		'V1DropDown
		'
		Me.V1DropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V1DropDown.FormattingEnabled = True
		Me.V1DropDown.Location = New System.Drawing.Point(166, 76)
		Me.V1DropDown.Name = "V1DropDown"
		Me.V1DropDown.Size = New System.Drawing.Size(190, 21)
		Me.V1DropDown.Sorted = True
		Me.V1DropDown.TabIndex = 107
		Me.VariableToolTip.SetToolTip(Me.V1DropDown, "The input variable used in the variable calculation function")
		'
		'V1FactorTB
		'
		Me.V1FactorTB.Location = New System.Drawing.Point(429, 76)
		Me.V1FactorTB.Name = "V1FactorTB"
		Me.V1FactorTB.Size = New System.Drawing.Size(40, 20)
		Me.V1FactorTB.TabIndex = 117
		Me.VariableToolTip.SetToolTip(Me.V1FactorTB, "A factor with which the input variable will be multiplied")
		'
		'V2CompDropDown
		'
		Me.V2CompDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V2CompDropDown.FormattingEnabled = True
		Me.V2CompDropDown.Location = New System.Drawing.Point(361, 102)
		Me.V2CompDropDown.Name = "V2CompDropDown"
		Me.V2CompDropDown.Size = New System.Drawing.Size(48, 21)
		Me.V2CompDropDown.TabIndex = 110
		Me.VariableToolTip.SetToolTip(Me.V2CompDropDown, "The component of the input variable to use in the variable calculation")
		'
		'FirstLabel
		'
		Me.FirstLabel.Location = New System.Drawing.Point(22, 79)
		Me.FirstLabel.Name = "FirstLabel"
		Me.FirstLabel.Size = New System.Drawing.Size(31, 13)
		Me.FirstLabel.TabIndex = 107
		Me.FirstLabel.Text = "A:"
		Me.FirstLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'V2DropDown
		'
		Me.V2DropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V2DropDown.FormattingEnabled = True
		Me.V2DropDown.Location = New System.Drawing.Point(166, 102)
		Me.V2DropDown.Name = "V2DropDown"
		Me.V2DropDown.Size = New System.Drawing.Size(190, 21)
		Me.V2DropDown.Sorted = True
		Me.V2DropDown.TabIndex = 109
		Me.VariableToolTip.SetToolTip(Me.V2DropDown, "The input variable used in the variable calculation function")
		'
		'V1CompDropDown
		'
		Me.V1CompDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V1CompDropDown.FormattingEnabled = True
		Me.V1CompDropDown.Location = New System.Drawing.Point(361, 76)
		Me.V1CompDropDown.Name = "V1CompDropDown"
		Me.V1CompDropDown.Size = New System.Drawing.Size(48, 21)
		Me.V1CompDropDown.TabIndex = 107
		Me.VariableToolTip.SetToolTip(Me.V1CompDropDown, "The component of the input variable to use in the variable calculation")
		'
		'DefineVariableGroupBox
		'
		Me.DefineVariableGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label20)
		Me.DefineVariableGroupBox.Controls.Add(Me.ParamUnitLabel)
		Me.DefineVariableGroupBox.Controls.Add(Me.ParamTB)
		Me.DefineVariableGroupBox.Controls.Add(Me.ParamLabel)
		Me.DefineVariableGroupBox.Controls.Add(Me.V4TimeOptionDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V4EventDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label3)
		Me.DefineVariableGroupBox.Controls.Add(Me.V4DropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V4CompDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V4TypeDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label18)
		Me.DefineVariableGroupBox.Controls.Add(Me.V4FactorTB)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label19)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label17)
		Me.DefineVariableGroupBox.Controls.Add(Me.NegateCombo)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label16)
		Me.DefineVariableGroupBox.Controls.Add(Me.V3TimeOptionDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V2TimeOptionDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V1TimeOptionDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label15)
		Me.DefineVariableGroupBox.Controls.Add(Me.V3EventDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V2EventDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label14)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label13)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label12)
		Me.DefineVariableGroupBox.Controls.Add(Me.V1EventDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label4)
		Me.DefineVariableGroupBox.Controls.Add(Me.CalcGroupDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V1DropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V2FactorTB)
		Me.DefineVariableGroupBox.Controls.Add(Me.FunctionDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.ParameterNameTextBox)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label11)
		Me.DefineVariableGroupBox.Controls.Add(Me.V3DropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.SecondLabel)
		Me.DefineVariableGroupBox.Controls.Add(Me.V1FactorTB)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label8)
		Me.DefineVariableGroupBox.Controls.Add(Me.V3CompDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label7)
		Me.DefineVariableGroupBox.Controls.Add(Me.V2CompDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label6)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label9)
		Me.DefineVariableGroupBox.Controls.Add(Me.V3TypeDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.FirstLabel)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label5)
		Me.DefineVariableGroupBox.Controls.Add(Me.V2TypeDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V2DropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V3FactorTB)
		Me.DefineVariableGroupBox.Controls.Add(Me.V1TypeDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.V1CompDropDown)
		Me.DefineVariableGroupBox.Controls.Add(Me.Label10)
		Me.DefineVariableGroupBox.Controls.Add(Me.VariableParamTypeDropDown)
		Me.DefineVariableGroupBox.Location = New System.Drawing.Point(85, 467)
		Me.DefineVariableGroupBox.Name = "DefineVariableGroupBox"
		Me.DefineVariableGroupBox.Size = New System.Drawing.Size(726, 177)
		Me.DefineVariableGroupBox.TabIndex = 133
		'
		'Label20
		'
		Me.Label20.Location = New System.Drawing.Point(412, 79)
		Me.Label20.Name = "Label20"
		Me.Label20.Size = New System.Drawing.Size(14, 13)
		Me.Label20.TabIndex = 161
		Me.Label20.Text = "X"
		Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'ParamUnitLabel
		'
		Me.ParamUnitLabel.AutoSize = True
		Me.ParamUnitLabel.Location = New System.Drawing.Point(696, 32)
		Me.ParamUnitLabel.Name = "ParamUnitLabel"
		Me.ParamUnitLabel.Size = New System.Drawing.Size(20, 13)
		Me.ParamUnitLabel.TabIndex = 159
		Me.ParamUnitLabel.Text = "ms"
		Me.ParamUnitLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.ParamUnitLabel.Visible = False
		'
		'ParamTB
		'
		Me.ParamTB.Location = New System.Drawing.Point(650, 29)
		Me.ParamTB.Name = "ParamTB"
		Me.ParamTB.Size = New System.Drawing.Size(40, 20)
		Me.ParamTB.TabIndex = 158
		Me.VariableToolTip.SetToolTip(Me.ParamTB, "The parameter that the variable function depends on")
		Me.ParamTB.Visible = False
		'
		'ParamLabel
		'
		Me.ParamLabel.Location = New System.Drawing.Point(597, 32)
		Me.ParamLabel.Name = "ParamLabel"
		Me.ParamLabel.Size = New System.Drawing.Size(50, 13)
		Me.ParamLabel.TabIndex = 157
		Me.ParamLabel.Text = "Param:"
		Me.ParamLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.ParamLabel.Visible = False
		'
		'V4TimeOptionDropDown
		'
		Me.V4TimeOptionDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V4TimeOptionDropDown.FormattingEnabled = True
		Me.V4TimeOptionDropDown.Location = New System.Drawing.Point(494, 154)
		Me.V4TimeOptionDropDown.Name = "V4TimeOptionDropDown"
		Me.V4TimeOptionDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V4TimeOptionDropDown.TabIndex = 156
		Me.VariableToolTip.SetToolTip(Me.V4TimeOptionDropDown, "Specifies the time at which the input variable will be evaluated. ""Continuous"" me" & _
				"ans the same frame as for the calculated variable - other options allows differe" & _
				"nt times.")
		'
		'V4EventDropDown
		'
		Me.V4EventDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V4EventDropDown.FormattingEnabled = True
		Me.V4EventDropDown.Location = New System.Drawing.Point(599, 154)
		Me.V4EventDropDown.Name = "V4EventDropDown"
		Me.V4EventDropDown.Size = New System.Drawing.Size(120, 21)
		Me.V4EventDropDown.TabIndex = 155
		Me.VariableToolTip.SetToolTip(Me.V4EventDropDown, "The event that specifies the time at which the input variable will be evaluated")
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(474, 157)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(14, 13)
		Me.Label3.TabIndex = 154
		Me.Label3.Text = "@"
		Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V4DropDown
		'
		Me.V4DropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V4DropDown.FormattingEnabled = True
		Me.V4DropDown.Location = New System.Drawing.Point(166, 154)
		Me.V4DropDown.Name = "V4DropDown"
		Me.V4DropDown.Size = New System.Drawing.Size(190, 21)
		Me.V4DropDown.Sorted = True
		Me.V4DropDown.TabIndex = 148
		Me.VariableToolTip.SetToolTip(Me.V4DropDown, "The input variable used in the variable calculation function")
		'
		'V4CompDropDown
		'
		Me.V4CompDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V4CompDropDown.FormattingEnabled = True
		Me.V4CompDropDown.Location = New System.Drawing.Point(361, 154)
		Me.V4CompDropDown.Name = "V4CompDropDown"
		Me.V4CompDropDown.Size = New System.Drawing.Size(48, 21)
		Me.V4CompDropDown.TabIndex = 149
		Me.VariableToolTip.SetToolTip(Me.V4CompDropDown, "The component of the input variable to use in the variable calculation")
		'
		'V4TypeDropDown
		'
		Me.V4TypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V4TypeDropDown.FormattingEnabled = True
		Me.V4TypeDropDown.Location = New System.Drawing.Point(59, 154)
		Me.V4TypeDropDown.Name = "V4TypeDropDown"
		Me.V4TypeDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V4TypeDropDown.TabIndex = 153
		Me.VariableToolTip.SetToolTip(Me.V4TypeDropDown, "The type of the input variable")
		'
		'Label18
		'
		Me.Label18.Location = New System.Drawing.Point(22, 157)
		Me.Label18.Name = "Label18"
		Me.Label18.Size = New System.Drawing.Size(31, 13)
		Me.Label18.TabIndex = 150
		Me.Label18.Text = "D:"
		Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'V4FactorTB
		'
		Me.V4FactorTB.Location = New System.Drawing.Point(429, 154)
		Me.V4FactorTB.Name = "V4FactorTB"
		Me.V4FactorTB.Size = New System.Drawing.Size(40, 20)
		Me.V4FactorTB.TabIndex = 151
		Me.VariableToolTip.SetToolTip(Me.V4FactorTB, "A factor with which the input variable will be multiplied")
		'
		'Label19
		'
		Me.Label19.Location = New System.Drawing.Point(412, 157)
		Me.Label19.Name = "Label19"
		Me.Label19.Size = New System.Drawing.Size(14, 13)
		Me.Label19.TabIndex = 152
		Me.Label19.Text = "X"
		Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label17
		'
		Me.Label17.Location = New System.Drawing.Point(597, 6)
		Me.Label17.Name = "Label17"
		Me.Label17.Size = New System.Drawing.Size(50, 13)
		Me.Label17.TabIndex = 146
		Me.Label17.Text = "Negate:"
		Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		'
		'NegateCombo
		'
		Me.NegateCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.NegateCombo.Enabled = False
		Me.NegateCombo.FormattingEnabled = True
		Me.NegateCombo.Items.AddRange(New Object() {"+/+/+", "+/+/-", "+/-/+", "+/-/-", "-/+/+", "-/+/-", "-/-/+", "-/-/-"})
		Me.NegateCombo.Location = New System.Drawing.Point(650, 3)
		Me.NegateCombo.Name = "NegateCombo"
		Me.NegateCombo.Size = New System.Drawing.Size(69, 21)
		Me.NegateCombo.TabIndex = 145
		Me.VariableToolTip.SetToolTip(Me.NegateCombo, "Whether to negate any of the components of the variable as the last step of the ca" & _
		"lculation")
		'
		'Label16
		'
		Me.Label16.Location = New System.Drawing.Point(494, 57)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(100, 13)
		Me.Label16.TabIndex = 144
		Me.Label16.Text = "Timing"
		Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V3TimeOptionDropDown
		'
		Me.V3TimeOptionDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V3TimeOptionDropDown.FormattingEnabled = True
		Me.V3TimeOptionDropDown.Location = New System.Drawing.Point(494, 128)
		Me.V3TimeOptionDropDown.Name = "V3TimeOptionDropDown"
		Me.V3TimeOptionDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V3TimeOptionDropDown.TabIndex = 143
		Me.VariableToolTip.SetToolTip(Me.V3TimeOptionDropDown, "Specifies the time at which the input variable will be evaluated. ""Continuous"" me" & _
				"ans the same frame as for the calculated variable - other options allows differe" & _
				"nt times.")
		'
		'V2TimeOptionDropDown
		'
		Me.V2TimeOptionDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V2TimeOptionDropDown.FormattingEnabled = True
		Me.V2TimeOptionDropDown.Location = New System.Drawing.Point(494, 102)
		Me.V2TimeOptionDropDown.Name = "V2TimeOptionDropDown"
		Me.V2TimeOptionDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V2TimeOptionDropDown.TabIndex = 142
		Me.VariableToolTip.SetToolTip(Me.V2TimeOptionDropDown, "Specifies the time at which the input variable will be evaluated. ""Continuous"" me" & _
				"ans the same frame as for the calculated variable - other options allows differe" & _
				"nt times.")
		'
		'V1TimeOptionDropDown
		'
		Me.V1TimeOptionDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V1TimeOptionDropDown.FormattingEnabled = True
		Me.V1TimeOptionDropDown.Location = New System.Drawing.Point(494, 76)
		Me.V1TimeOptionDropDown.Name = "V1TimeOptionDropDown"
		Me.V1TimeOptionDropDown.Size = New System.Drawing.Size(100, 21)
		Me.V1TimeOptionDropDown.TabIndex = 141
		Me.VariableToolTip.SetToolTip(Me.V1TimeOptionDropDown, "Specifies the time at which the input variable will be evaluated. ""Continuous"" me" & _
				"ans the same frame as for the calculated variable - other options allows differe" & _
				"nt times.")
		'
		'Label15
		'
		Me.Label15.Location = New System.Drawing.Point(599, 57)
		Me.Label15.Name = "Label15"
		Me.Label15.Size = New System.Drawing.Size(120, 13)
		Me.Label15.TabIndex = 140
		Me.Label15.Text = "Event"
		Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V3EventDropDown
		'
		Me.V3EventDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V3EventDropDown.FormattingEnabled = True
		Me.V3EventDropDown.Location = New System.Drawing.Point(599, 128)
		Me.V3EventDropDown.Name = "V3EventDropDown"
		Me.V3EventDropDown.Size = New System.Drawing.Size(120, 21)
		Me.V3EventDropDown.TabIndex = 139
		Me.VariableToolTip.SetToolTip(Me.V3EventDropDown, "The event that specifies the time at which the input variable will be evaluated")
		'
		'V2EventDropDown
		'
		Me.V2EventDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V2EventDropDown.FormattingEnabled = True
		Me.V2EventDropDown.Location = New System.Drawing.Point(599, 102)
		Me.V2EventDropDown.Name = "V2EventDropDown"
		Me.V2EventDropDown.Size = New System.Drawing.Size(120, 21)
		Me.V2EventDropDown.TabIndex = 138
		Me.VariableToolTip.SetToolTip(Me.V2EventDropDown, "The event that specifies the time at which the input variable will be evaluated")
		'
		'Label14
		'
		Me.Label14.Location = New System.Drawing.Point(474, 131)
		Me.Label14.Name = "Label14"
		Me.Label14.Size = New System.Drawing.Size(14, 13)
		Me.Label14.TabIndex = 137
		Me.Label14.Text = "@"
		Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label13
		'
		Me.Label13.Location = New System.Drawing.Point(474, 105)
		Me.Label13.Name = "Label13"
		Me.Label13.Size = New System.Drawing.Size(14, 13)
		Me.Label13.TabIndex = 136
		Me.Label13.Text = "@"
		Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'Label12
		'
		Me.Label12.Location = New System.Drawing.Point(474, 79)
		Me.Label12.Name = "Label12"
		Me.Label12.Size = New System.Drawing.Size(14, 13)
		Me.Label12.TabIndex = 135
		Me.Label12.Text = "@"
		Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'V1EventDropDown
		'
		Me.V1EventDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.V1EventDropDown.FormattingEnabled = True
		Me.V1EventDropDown.Location = New System.Drawing.Point(599, 76)
		Me.V1EventDropDown.Name = "V1EventDropDown"
		Me.V1EventDropDown.Size = New System.Drawing.Size(120, 21)
		Me.V1EventDropDown.TabIndex = 134
		Me.VariableToolTip.SetToolTip(Me.V1EventDropDown, "The event that specifies the time at which the input variable will be evaluated")
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(2, 32)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(51, 13)
		Me.Label4.TabIndex = 133
		Me.Label4.Text = "Function:"
		'
		'VariableParamTypeDropDown
		'
		Me.VariableParamTypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.VariableParamTypeDropDown.FormattingEnabled = True
		Me.VariableParamTypeDropDown.Items.AddRange(New Object() {"+/+/+", "+/+/-", "+/-/+", "+/-/-", "-/+/+", "-/+/-", "-/-/+", "-/-/-"})
		Me.VariableParamTypeDropDown.Location = New System.Drawing.Point(650, 29)
		Me.VariableParamTypeDropDown.Name = "VariableParamTypeDropDown"
		Me.VariableParamTypeDropDown.Size = New System.Drawing.Size(69, 21)
		Me.VariableParamTypeDropDown.TabIndex = 160
		Me.VariableToolTip.SetToolTip(Me.VariableParamTypeDropDown, "The type of variable calculation parameter")
		Me.VariableParamTypeDropDown.Visible = False
		'
		'ExportC3DCB
		'
		Me.ExportC3DCB.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.ExportC3DCB.AutoSize = True
		Me.ExportC3DCB.Location = New System.Drawing.Point(0, 623)
		Me.ExportC3DCB.Name = "ExportC3DCB"
		Me.ExportC3DCB.Size = New System.Drawing.Size(87, 17)
		Me.ExportC3DCB.TabIndex = 147
		Me.ExportC3DCB.Text = "Save to C3D"
		Me.VariableToolTip.SetToolTip(Me.ExportC3DCB, "Tick this if the variable should be written back to the C3D file, in which case th" & _
        "e variable has to be compatible with the C3D file format - points, angles, momen" & _
        "ts, forces and powers.")
		Me.ExportC3DCB.UseVisualStyleBackColor = True
		'
		'ComboBox5
		'
		Me.ComboBox5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox5.FormattingEnabled = True
		Me.ComboBox5.Location = New System.Drawing.Point(59, 154)
		Me.ComboBox5.Name = "ComboBox5"
		Me.ComboBox5.Size = New System.Drawing.Size(135, 21)
		Me.ComboBox5.TabIndex = 153
		'
		'ComboBox6
		'
		Me.ComboBox6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox6.FormattingEnabled = True
		Me.ComboBox6.Location = New System.Drawing.Point(59, 154)
		Me.ComboBox6.Name = "ComboBox6"
		Me.ComboBox6.Size = New System.Drawing.Size(135, 21)
		Me.ComboBox6.TabIndex = 153
		'
		'ComboBox3
		'
		Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox3.FormattingEnabled = True
		Me.ComboBox3.Location = New System.Drawing.Point(200, 154)
		Me.ComboBox3.Name = "ComboBox3"
		Me.ComboBox3.Size = New System.Drawing.Size(162, 21)
		Me.ComboBox3.Sorted = True
		Me.ComboBox3.TabIndex = 148
		'
		'ComboBox4
		'
		Me.ComboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox4.FormattingEnabled = True
		Me.ComboBox4.Location = New System.Drawing.Point(368, 154)
		Me.ComboBox4.Name = "ComboBox4"
		Me.ComboBox4.Size = New System.Drawing.Size(48, 21)
		Me.ComboBox4.TabIndex = 149
		'
		'ComboBox1
		'
		Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox1.FormattingEnabled = True
		Me.ComboBox1.Location = New System.Drawing.Point(538, 154)
		Me.ComboBox1.Name = "ComboBox1"
		Me.ComboBox1.Size = New System.Drawing.Size(119, 21)
		Me.ComboBox1.TabIndex = 156
		'
		'ComboBox2
		'
		Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox2.FormattingEnabled = True
		Me.ComboBox2.Location = New System.Drawing.Point(663, 154)
		Me.ComboBox2.Name = "ComboBox2"
		Me.ComboBox2.Size = New System.Drawing.Size(158, 21)
		Me.ComboBox2.TabIndex = 155
		'
		'TextBox1
		'
		Me.TextBox1.Location = New System.Drawing.Point(436, 154)
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Size = New System.Drawing.Size(50, 20)
		Me.TextBox1.TabIndex = 151
		'
		'ButtonImages
		'
		Me.ButtonImages.ImageStream = CType(resources.GetObject("ButtonImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.ButtonImages.TransparentColor = System.Drawing.Color.White
		Me.ButtonImages.Images.SetKeyName(0, "Add.png")
		Me.ButtonImages.Images.SetKeyName(1, "Modify.png")
		Me.ButtonImages.Images.SetKeyName(2, "Save.png")
		Me.ButtonImages.Images.SetKeyName(3, "Delete.png")
		Me.ButtonImages.Images.SetKeyName(4, "Exit.png")
		Me.ButtonImages.Images.SetKeyName(5, "Remove.png")
		Me.ButtonImages.Images.SetKeyName(6, "Copy.png")
		Me.ButtonImages.Images.SetKeyName(7, "Redo v2.png")
		Me.ButtonImages.Images.SetKeyName(8, "Refresh.png")
		Me.ButtonImages.Images.SetKeyName(9, "Undo v2.png")
		Me.ButtonImages.Images.SetKeyName(10, "Export table.png")
		'
		'VariableDialog
		'
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.Controls.Add(Me.ExportC3DCB)
		Me.Controls.Add(Me.DefineVariableGroupBox)
		Me.Name = "VariableDialog"
		Me.Controls.SetChildIndex(Me.DefineVariableGroupBox, 0)
		Me.Controls.SetChildIndex(Me.ExportC3DCB, 0)
		Me.DefineVariableGroupBox.ResumeLayout(False)
		Me.DefineVariableGroupBox.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents ParameterNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FunctionDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SecondLabel As System.Windows.Forms.Label
	Friend WithEvents V3CompDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V3DropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V2CompDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V2DropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V1CompDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V1DropDown As System.Windows.Forms.ComboBox
	Friend WithEvents FirstLabel As System.Windows.Forms.Label
	Friend WithEvents V3FactorTB As System.Windows.Forms.TextBox
	Friend WithEvents V2FactorTB As System.Windows.Forms.TextBox
	Friend WithEvents V1FactorTB As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents V3TypeDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V2TypeDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V1TypeDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents CalcGroupDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents DefineVariableGroupBox As System.Windows.Forms.Panel
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label15 As System.Windows.Forms.Label
	Friend WithEvents V3EventDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V2EventDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label14 As System.Windows.Forms.Label
	Friend WithEvents Label13 As System.Windows.Forms.Label
	Friend WithEvents V1EventDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label12 As System.Windows.Forms.Label
	Friend WithEvents V3TimeOptionDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V2TimeOptionDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V1TimeOptionDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label16 As System.Windows.Forms.Label
	Friend WithEvents NegateCombo As System.Windows.Forms.ComboBox
	Friend WithEvents Label17 As System.Windows.Forms.Label
	Friend WithEvents ExportC3DCB As System.Windows.Forms.CheckBox
	Friend WithEvents V4TimeOptionDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V4EventDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents V4DropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V4CompDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents V4TypeDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label18 As System.Windows.Forms.Label
	Friend WithEvents V4FactorTB As System.Windows.Forms.TextBox
	Friend WithEvents Label19 As System.Windows.Forms.Label
	Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox6 As System.Windows.Forms.ComboBox
	Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
	Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
	Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
	Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ParamUnitLabel As System.Windows.Forms.Label
    Friend WithEvents ParamTB As System.Windows.Forms.TextBox
    Friend WithEvents ParamLabel As System.Windows.Forms.Label
    Friend WithEvents VariableParamTypeDropDown As System.Windows.Forms.ComboBox
	Friend WithEvents Label20 As Label
	Friend WithEvents VariableToolTip As ToolTip
	Friend WithEvents ButtonImages As ImageList
End Class
