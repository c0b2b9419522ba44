''' <summary>
''' Defines a segment for the subject file: its parent segment (child) or none (root), and the
''' markers attached to it. VariableDialog fills and reads the controls.
''' </summary>
Friend Class DialogSegments
    Inherits Form
    ''' <summary>
    ''' Read-only, so the user sees the segment's name but cannot change it here; VariableDialog
    ''' fills and reads it.
    ''' </summary>
    Friend SegmentNameTB As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Top}
    Friend RootRB As New RadioButton With {.Text = "Root segment", .Dock = DockStyle.Top}
    Friend ChildRB As New RadioButton With {.Text = "Child of segment:", .Dock = DockStyle.Top}
    Friend SegmentCB As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Dock = DockStyle.Top}
    Friend MarkerListBox As New CheckedListBox With {.CheckOnClick = True, .Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Segment definition"
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Dim cancelBtn As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Dim okBtn As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        buttons.Controls.AddRange(New Control() {cancelBtn, okBtn})
        ' Docked controls are laid out from the end of the collection backwards, so the buttons
        ' take the bottom first, the name box the top, the radio buttons, combo box and label
        ' stack below it, and the list box, added first, fills what remains.
        Controls.AddRange(New Control() {MarkerListBox, New Label With {.Text = "Attached markers:", .Dock = DockStyle.Top},
                                         SegmentCB, ChildRB, RootRB, SegmentNameTB, buttons})
        ' With the buttons' DialogResult set, Enter and Esc close the form with OK or Cancel when
        ' it is shown with ShowDialog.
        AcceptButton = okBtn
        CancelButton = cancelBtn
        ' This runs only on a change of ChildRB, and checking RootRB unchecks ChildRB because both
        ' sit in the same container, so the combo box is disabled whenever the root option is
        ' chosen.
        AddHandler ChildRB.CheckedChanged, Sub() SegmentCB.Enabled = ChildRB.Checked
    End Sub
End Class
