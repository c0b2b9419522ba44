<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ConstantDialog
    Inherits ParameterCalculator.DialogBaseClass

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConstantDialog))
        Me.UnitDropDown = New System.Windows.Forms.ComboBox()
        Me.ValueZTB = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ValueXTB = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.ParameterNameTextBox = New System.Windows.Forms.TextBox()
        Me.ValueYTB = New System.Windows.Forms.TextBox()
        Me.TypeDropDown = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DefineInputParamGroupBox = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.UseBtn = New System.Windows.Forms.Button()
        Me.SubjectMeasurementCB = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.QuantityCombo = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ValueTB = New System.Windows.Forms.TextBox()
        Me.DefineInputParamGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'UnitDropDown
        '
        Me.UnitDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UnitDropDown.FormattingEnabled = True
        Me.UnitDropDown.Location = New System.Drawing.Point(496, 28)
        Me.UnitDropDown.Name = "UnitDropDown"
        Me.UnitDropDown.Size = New System.Drawing.Size(60, 21)
        Me.UnitDropDown.TabIndex = 107
        '
        'ValueZTB
        '
        Me.ValueZTB.Enabled = False
        Me.ValueZTB.Location = New System.Drawing.Point(624, 3)
        Me.ValueZTB.Name = "ValueZTB"
        Me.ValueZTB.Size = New System.Drawing.Size(60, 20)
        Me.ValueZTB.TabIndex = 121
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(461, 31)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(29, 13)
        Me.Label8.TabIndex = 130
        Me.Label8.Text = "Unit:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ValueXTB
        '
        Me.ValueXTB.Enabled = False
        Me.ValueXTB.Location = New System.Drawing.Point(496, 3)
        Me.ValueXTB.Name = "ValueXTB"
        Me.ValueXTB.Size = New System.Drawing.Size(60, 20)
        Me.ValueXTB.TabIndex = 117
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(84, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 52
        Me.Label1.Text = "Name:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(419, 6)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 13)
        Me.Label11.TabIndex = 131
        Me.Label11.Text = "Vector X-Y-Z:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ParameterNameTextBox
        '
        Me.ParameterNameTextBox.Location = New System.Drawing.Point(128, 3)
        Me.ParameterNameTextBox.Name = "ParameterNameTextBox"
        Me.ParameterNameTextBox.Size = New System.Drawing.Size(140, 20)
        Me.ParameterNameTextBox.TabIndex = 53
        '
        'ValueYTB
        '
        Me.ValueYTB.Enabled = False
        Me.ValueYTB.Location = New System.Drawing.Point(560, 3)
        Me.ValueYTB.Name = "ValueYTB"
        Me.ValueYTB.Size = New System.Drawing.Size(60, 20)
        Me.ValueYTB.TabIndex = 119
        '
        'TypeDropDown
        '
        Me.TypeDropDown.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeDropDown.FormattingEnabled = True
        Me.TypeDropDown.Location = New System.Drawing.Point(128, 28)
        Me.TypeDropDown.Name = "TypeDropDown"
        Me.TypeDropDown.Size = New System.Drawing.Size(140, 21)
        Me.TypeDropDown.TabIndex = 132
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(88, 31)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 133
        Me.Label4.Text = "Type:"
        '
        'DefineInputParamGroupBox
        '
        Me.DefineInputParamGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label6)
        Me.DefineInputParamGroupBox.Controls.Add(Me.UseBtn)
        Me.DefineInputParamGroupBox.Controls.Add(Me.SubjectMeasurementCB)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label3)
        Me.DefineInputParamGroupBox.Controls.Add(Me.QuantityCombo)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label5)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label2)
        Me.DefineInputParamGroupBox.Controls.Add(Me.ValueTB)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label4)
        Me.DefineInputParamGroupBox.Controls.Add(Me.TypeDropDown)
        Me.DefineInputParamGroupBox.Controls.Add(Me.ValueYTB)
        Me.DefineInputParamGroupBox.Controls.Add(Me.ParameterNameTextBox)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label11)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label1)
        Me.DefineInputParamGroupBox.Controls.Add(Me.ValueXTB)
        Me.DefineInputParamGroupBox.Controls.Add(Me.Label8)
        Me.DefineInputParamGroupBox.Controls.Add(Me.ValueZTB)
        Me.DefineInputParamGroupBox.Controls.Add(Me.UnitDropDown)
        Me.DefineInputParamGroupBox.Location = New System.Drawing.Point(85, 467)
        Me.DefineInputParamGroupBox.Name = "DefineInputParamGroupBox"
        Me.DefineInputParamGroupBox.Size = New System.Drawing.Size(688, 129)
        Me.DefineInputParamGroupBox.TabIndex = 133
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.Color.Maroon
        Me.Label6.Location = New System.Drawing.Point(125, 78)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(431, 49)
        Me.Label6.TabIndex = 141
        Me.Label6.Text = resources.GetString("Label6.Text")
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UseBtn
        '
        Me.UseBtn.Enabled = False
        Me.UseBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.UseBtn.ImageKey = "Add.bmp"
        Me.UseBtn.Location = New System.Drawing.Point(270, 55)
        Me.UseBtn.Name = "UseBtn"
        Me.UseBtn.Size = New System.Drawing.Size(38, 22)
        Me.UseBtn.TabIndex = 140
        Me.UseBtn.Text = "Use"
        Me.UseBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.UseBtn.UseVisualStyleBackColor = True
        '
        'SubjectMeasurementCB
        '
        Me.SubjectMeasurementCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SubjectMeasurementCB.FormattingEnabled = True
        Me.SubjectMeasurementCB.Location = New System.Drawing.Point(128, 55)
        Me.SubjectMeasurementCB.Name = "SubjectMeasurementCB"
        Me.SubjectMeasurementCB.Size = New System.Drawing.Size(140, 21)
        Me.SubjectMeasurementCB.TabIndex = 139
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 58)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 13)
        Me.Label3.TabIndex = 138
        Me.Label3.Text = "Subject Measurements:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'QuantityCombo
        '
        Me.QuantityCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.QuantityCombo.FormattingEnabled = True
        Me.QuantityCombo.Location = New System.Drawing.Point(327, 28)
        Me.QuantityCombo.Name = "QuantityCombo"
        Me.QuantityCombo.Size = New System.Drawing.Size(86, 21)
        Me.QuantityCombo.TabIndex = 137
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(274, 31)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 13)
        Me.Label5.TabIndex = 136
        Me.Label5.Text = "Quantity:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(286, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 135
        Me.Label2.Text = "Value:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ValueTB
        '
        Me.ValueTB.Enabled = False
        Me.ValueTB.Location = New System.Drawing.Point(327, 3)
        Me.ValueTB.Name = "ValueTB"
        Me.ValueTB.Size = New System.Drawing.Size(86, 20)
        Me.ValueTB.TabIndex = 134
        '
        'ConstantDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.DefineInputParamGroupBox)
        Me.Name = "ConstantDialog"
        Me.Controls.SetChildIndex(Me.DefineInputParamGroupBox, 0)
        Me.DefineInputParamGroupBox.ResumeLayout(False)
        Me.DefineInputParamGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UnitDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents ValueZTB As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ValueXTB As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ParameterNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ValueYTB As System.Windows.Forms.TextBox
    Friend WithEvents TypeDropDown As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DefineInputParamGroupBox As System.Windows.Forms.Panel
    Friend WithEvents QuantityCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ValueTB As System.Windows.Forms.TextBox
    Friend WithEvents SubjectMeasurementCB As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents UseBtn As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
