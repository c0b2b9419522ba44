<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogWindow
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
        Me.Log = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'Log
        '
        Me.Log.Location = New System.Drawing.Point(12, 12)
        Me.Log.Name = "Log"
        Me.Log.Size = New System.Drawing.Size(573, 474)
        Me.Log.TabIndex = 0
        Me.Log.Text = ""
        '
        'LogWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(597, 498)
        Me.Controls.Add(Me.Log)
        Me.Name = "LogWindow"
        Me.Text = "Log Window"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Log As System.Windows.Forms.RichTextBox
End Class
