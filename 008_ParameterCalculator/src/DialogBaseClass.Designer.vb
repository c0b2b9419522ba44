<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogBaseClass
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogBaseClass))
        Me.ButtonImages = New System.Windows.Forms.ImageList(Me.components)
        Me.RemoveBtn = New System.Windows.Forms.Button()
        Me.AddBtn = New System.Windows.Forms.Button()
        Me.SchemeLabel = New System.Windows.Forms.Label()
        Me.CopyBtn = New System.Windows.Forms.Button()
        Me.MirrorBtn = New System.Windows.Forms.Button()
        Me.ExportBtn = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BaseSchemeCombo = New System.Windows.Forms.ComboBox()
        Me.UndoBtn = New System.Windows.Forms.Button()
        Me.RedoBtn = New System.Windows.Forms.Button()
        Me.MyListView = New BrightIdeasSoftware.ObjectListView()
        Me.AnnotationsTB = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SW = New SchemeWidget.SchemeWidgetClass()
        Me.MyToolTips = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.MyListView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'RemoveBtn
        '
        Me.RemoveBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RemoveBtn.Enabled = False
        Me.RemoveBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RemoveBtn.ImageKey = "Remove.png"
        Me.RemoveBtn.ImageList = Me.ButtonImages
        Me.RemoveBtn.Location = New System.Drawing.Point(7, 503)
        Me.RemoveBtn.Name = "RemoveBtn"
        Me.RemoveBtn.Size = New System.Drawing.Size(78, 25)
        Me.RemoveBtn.TabIndex = 73
        Me.RemoveBtn.Text = "Remove"
        Me.RemoveBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.RemoveBtn, "Remove the currently selected item from the scheme")
        Me.RemoveBtn.UseVisualStyleBackColor = True
        '
        'AddBtn
        '
        Me.AddBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AddBtn.Enabled = False
        Me.AddBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddBtn.ImageKey = "Add.png"
        Me.AddBtn.ImageList = Me.ButtonImages
        Me.AddBtn.Location = New System.Drawing.Point(7, 472)
        Me.AddBtn.Name = "AddBtn"
        Me.AddBtn.Size = New System.Drawing.Size(78, 25)
        Me.AddBtn.TabIndex = 72
        Me.AddBtn.Text = "Add"
        Me.AddBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.AddBtn, "Add a new item to the scheme")
        Me.AddBtn.UseVisualStyleBackColor = True
        '
        'SchemeLabel
        '
        Me.SchemeLabel.AutoSize = True
        Me.SchemeLabel.Location = New System.Drawing.Point(4, 16)
        Me.SchemeLabel.Name = "SchemeLabel"
        Me.SchemeLabel.Size = New System.Drawing.Size(49, 13)
        Me.SchemeLabel.TabIndex = 142
        Me.SchemeLabel.Text = "Scheme:"
        '
        'CopyBtn
        '
        Me.CopyBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CopyBtn.Enabled = False
        Me.CopyBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CopyBtn.ImageKey = "Copy.png"
        Me.CopyBtn.ImageList = Me.ButtonImages
        Me.CopyBtn.Location = New System.Drawing.Point(7, 534)
        Me.CopyBtn.Name = "CopyBtn"
        Me.CopyBtn.Size = New System.Drawing.Size(78, 25)
        Me.CopyBtn.TabIndex = 143
        Me.CopyBtn.Text = "Copy"
        Me.CopyBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.CopyBtn, "Make a copy of the currently selected item")
        Me.CopyBtn.UseVisualStyleBackColor = True
        '
        'MirrorBtn
        '
        Me.MirrorBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MirrorBtn.Enabled = False
        Me.MirrorBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.MirrorBtn.ImageKey = "Refresh.png"
        Me.MirrorBtn.ImageList = Me.ButtonImages
        Me.MirrorBtn.Location = New System.Drawing.Point(7, 565)
        Me.MirrorBtn.Name = "MirrorBtn"
        Me.MirrorBtn.Size = New System.Drawing.Size(78, 25)
        Me.MirrorBtn.TabIndex = 144
        Me.MirrorBtn.Text = "Mirror"
        Me.MirrorBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.MirrorBtn, "Mirror the currently selected item - all references to ""Left"" will be exchanged wit" & _
        "h ""Right"" and vice versa")
        Me.MirrorBtn.UseVisualStyleBackColor = True
        '
        'ExportBtn
        '
        Me.ExportBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ExportBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ExportBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ExportBtn.ImageKey = "Export table.png"
        Me.ExportBtn.ImageList = Me.ButtonImages
        Me.ExportBtn.Location = New System.Drawing.Point(946, 12)
        Me.ExportBtn.Name = "ExportBtn"
        Me.ExportBtn.Size = New System.Drawing.Size(60, 23)
        Me.ExportBtn.TabIndex = 146
        Me.ExportBtn.Text = "Export"
        Me.ExportBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.ExportBtn, "Export the entire Scheme to Excel for reference purposes")
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(583, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 147
        Me.Label1.Text = "Base scheme:"
        '
        'BaseSchemeCombo
        '
        Me.BaseSchemeCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BaseSchemeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BaseSchemeCombo.FormattingEnabled = True
        Me.BaseSchemeCombo.Location = New System.Drawing.Point(663, 13)
        Me.BaseSchemeCombo.Name = "BaseSchemeCombo"
        Me.BaseSchemeCombo.Size = New System.Drawing.Size(145, 21)
        Me.BaseSchemeCombo.TabIndex = 148
        Me.MyToolTips.SetToolTip(Me.BaseSchemeCombo, "Select a Base Scheme - all items in the Base Scheme will be added to this scheme. " & _
        "You can put commonly calculated variables in the base scheme.")
        '
        'UndoBtn
        '
        Me.UndoBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UndoBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.UndoBtn.Enabled = False
        Me.UndoBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.UndoBtn.ImageKey = "Undo v2.png"
        Me.UndoBtn.ImageList = Me.ButtonImages
        Me.UndoBtn.Location = New System.Drawing.Point(814, 12)
        Me.UndoBtn.Name = "UndoBtn"
        Me.UndoBtn.Size = New System.Drawing.Size(60, 23)
        Me.UndoBtn.TabIndex = 150
        Me.UndoBtn.Text = "Undo"
        Me.UndoBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.UndoBtn, "Undo the last edit operation")
        '
        'RedoBtn
        '
        Me.RedoBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RedoBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.RedoBtn.Enabled = False
        Me.RedoBtn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.RedoBtn.ImageKey = "Redo v2.png"
        Me.RedoBtn.ImageList = Me.ButtonImages
        Me.RedoBtn.Location = New System.Drawing.Point(880, 12)
        Me.RedoBtn.Name = "RedoBtn"
        Me.RedoBtn.Size = New System.Drawing.Size(60, 23)
        Me.RedoBtn.TabIndex = 149
        Me.RedoBtn.Text = "Redo"
        Me.RedoBtn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.MyToolTips.SetToolTip(Me.RedoBtn, "Redo the last undone operation")
        '
        'MyListView
        '
        Me.MyListView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyListView.FullRowSelect = True
        Me.MyListView.HideSelection = False
        Me.MyListView.Location = New System.Drawing.Point(7, 41)
        Me.MyListView.MultiSelect = False
        Me.MyListView.Name = "MyListView"
        Me.MyListView.ShowCommandMenuOnRightClick = True
        Me.MyListView.Size = New System.Drawing.Size(999, 420)
        Me.MyListView.TabIndex = 145
        Me.MyListView.UseCompatibleStateImageBehavior = False
        Me.MyListView.View = System.Windows.Forms.View.Details
        '
        'AnnotationsTB
        '
        Me.AnnotationsTB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AnnotationsTB.Location = New System.Drawing.Point(85, 652)
        Me.AnnotationsTB.Name = "AnnotationsTB"
        Me.AnnotationsTB.Size = New System.Drawing.Size(921, 20)
        Me.AnnotationsTB.TabIndex = 151
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 655)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 152
        Me.Label2.Text = "Annotations:"
        '
        'SW
        '
        Me.SW.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SW.Location = New System.Drawing.Point(59, 13)
        Me.SW.Margin = New System.Windows.Forms.Padding(6)
        Me.SW.Name = "SW"
        Me.SW.SelectedIndex = -1
        Me.SW.SelectedItem = ""
        Me.SW.Size = New System.Drawing.Size(515, 21)
        Me.SW.TabIndex = 154
        '
        'DialogBaseClass
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.SW)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.AnnotationsTB)
        Me.Controls.Add(Me.UndoBtn)
        Me.Controls.Add(Me.RedoBtn)
        Me.Controls.Add(Me.BaseSchemeCombo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ExportBtn)
        Me.Controls.Add(Me.MyListView)
        Me.Controls.Add(Me.MirrorBtn)
        Me.Controls.Add(Me.CopyBtn)
        Me.Controls.Add(Me.SchemeLabel)
        Me.Controls.Add(Me.RemoveBtn)
        Me.Controls.Add(Me.AddBtn)
        Me.DoubleBuffered = True
        Me.Name = "DialogBaseClass"
        Me.Size = New System.Drawing.Size(1018, 672)
        CType(Me.MyListView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonImages As System.Windows.Forms.ImageList
    Friend WithEvents RemoveBtn As System.Windows.Forms.Button
    Friend WithEvents AddBtn As System.Windows.Forms.Button
    Friend WithEvents SchemeLabel As System.Windows.Forms.Label
    Friend WithEvents CopyBtn As System.Windows.Forms.Button
    Friend WithEvents MirrorBtn As System.Windows.Forms.Button
    Friend WithEvents MyListView As BrightIdeasSoftware.ObjectListView
    Friend WithEvents ExportBtn As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BaseSchemeCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UndoBtn As System.Windows.Forms.Button
    Friend WithEvents RedoBtn As System.Windows.Forms.Button
    Friend WithEvents AnnotationsTB As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SW As SchemeWidget.SchemeWidgetClass
    Friend WithEvents MyToolTips As System.Windows.Forms.ToolTip

End Class
