' Edits calculated variables. The base dialog handles the list view, schemes and undo, and the
' overrides here limit the list to Calculated items and supply this dialog's editor controls.
' Initialize builds one VariableDropDownHelper per function argument slot and fills the
' calculation group combo from the XML function definitions. Picking a group fills the function
' combo from the function factory. Each editor change goes through GUIEventHandler into
' UpdateVariable, while DoUpdateGUIElements pushes the selected variable back into the controls.
Imports GlobalUtilities
Imports GlobalUtilities.Schemes

Public Class VariableDialog
    Inherits DialogBaseClass

    ''' <summary>
    ''' With bCopy the new item is built by the copy constructor from the current selection, so the
    ''' selection must be a Calculated or the CType cast throws.
    ''' </summary>
    Protected Overrides Function CreateNewItem(ByVal bCopy As Boolean) As BaseClassAllVariables
        Dim obj As BaseClassAllVariables
        If bCopy Then
            obj = New Calculated(CType(GetSelectedObject(), Calculated))
        Else
            obj = New Calculated
        End If
        Return obj
    End Function
    Protected Overrides Function GetLabelTextBox() As TextBox
        Return ParameterNameTextBox
    End Function

    Protected Overrides Function GetListStateRegKey() As String
        Return "VariableListViewState"
    End Function

    ''' <summary>
    ''' IncludeAll is ignored; only Calculated objects pass this filter into the list.
    ''' </summary>
    Protected Overrides Function AddObjectToList(ByRef obj As BaseClassAllVariables, ByVal IncludeAll As Boolean) As Boolean
        Return TypeOf obj Is Calculated
    End Function

    Protected Overrides Function GetSchemeList() As GlobalUtilities.Schemes.SchemeList
        Return Globals.VariableSchemeList
    End Function

    Protected Overrides Function GetSchemeType() As Globals.SchemeType
        Return Globals.SchemeType.VariableScheme
    End Function

    Private Sub VariableDefiner_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Initialize()
    End Sub
    Private MyDropDownHelpers As New List(Of VariableDropDownHelper)

    ''' <summary>
    ''' Puts a label into the first non-active, emptym variable component list
    ''' </summary>
    ''' <param name="labelText"></param>
    ''' <remarks></remarks>
    Public Overrides Sub LabelClicked(ByVal labelText As String)
        ' Static locals persist between calls on this dialog, so the last box filled is remembered
        ' and the next click can continue after it.
        Static MyLastDropDownClicked As ComboBox = Nothing
        Static MyComponentList() As ComboBox = {V1DropDown, V2DropDown, V3DropDown, V4DropDown}
        Dim nStart As Integer

        MyBase.LabelClicked(labelText)
        ' First pass: prefer an enabled box with no selection whose items contain the label.
        For Each box As ComboBox In MyComponentList
            If box.Enabled AndAlso box.SelectedIndex < 0 AndAlso box.Items.IndexOf(labelText) >= 0 Then
                MyLastDropDownClicked = box
                box.SelectedIndex = box.Items.IndexOf(labelText)
                Exit Sub
            End If
        Next
        'See if a previously clicked drop down box already has been used. if so, cycle through the other ones
        nStart = 0
        ' Start just after the last box filled. Wrap to 0 when that box is the last one or the
        ' next one is disabled. Example: last was V2 (index 1) and V3 is enabled, so nStart=2 and
        ' the loop checks 2, 3, 0, 1.
        If MyLastDropDownClicked IsNot Nothing Then
            nStart = Array.IndexOf(MyComponentList, MyLastDropDownClicked)
            If nStart >= MyComponentList.Length - 1 OrElse Not MyComponentList(nStart + 1).Enabled Then
                nStart = 0
            Else
                nStart += 1
            End If
        End If

        'Now cycle through all input drop downs and find one that is enabled and has the label in its list of items
        For i As Integer = nStart To nStart + MyComponentList.Length - 1
            ' i Mod 4 wraps the index over the four boxes, so each box is checked once, including
            ' boxes that already have a selection.
            If MyComponentList(i Mod 4).Enabled AndAlso MyComponentList(i Mod 4).Items.IndexOf(labelText) >= 0 Then
                MyLastDropDownClicked = MyComponentList(i Mod 4)
                MyComponentList(i Mod 4).SelectedIndex = MyComponentList(i Mod 4).Items.IndexOf(labelText)
                Exit Sub
            End If
        Next
    End Sub

    Public Overrides Sub Initialize()
        MyBaseLoad(Globals.CurrentVariablesList, Globals.VariableSchemeList, New VariableScheme(Utils.DefaultName))

        ' Clearing first keeps a repeated Initialize from stacking duplicate helpers. Each helper
        ' gets its argument index 0 to 3 and GUIEventHandler as its change callback.
        MyDropDownHelpers.Clear()
        MyDropDownHelpers.Add(New VariableDropDownHelper(V1DropDown, V1TypeDropDown, V1CompDropDown, V1FactorTB, V1TimeOptionDropDown, V1EventDropDown, 0, AddressOf GUIEventHandler))
        MyDropDownHelpers.Add(New VariableDropDownHelper(V2DropDown, V2TypeDropDown, V2CompDropDown, V2FactorTB, V2TimeOptionDropDown, V2EventDropDown, 1, AddressOf GUIEventHandler))
        MyDropDownHelpers.Add(New VariableDropDownHelper(V3DropDown, V3TypeDropDown, V3CompDropDown, V3FactorTB, V3TimeOptionDropDown, V3EventDropDown, 2, AddressOf GUIEventHandler))
        MyDropDownHelpers.Add(New VariableDropDownHelper(V4DropDown, V4TypeDropDown, V4CompDropDown, V4FactorTB, V4TimeOptionDropDown, V4EventDropDown, 3, AddressOf GUIEventHandler))

        'Add drop down types to list of calculating groups
        CalcGroupDropDown.Items.Clear()
        For Each el As XElement In XMLDefs.FunctionDefinitionXML.Elements
            CalcGroupDropDown.Items.Add(el)
        Next
        CalcGroupDropDown.DisplayMember = "Name"
        ' Setting the index raises CalcGroupDropDown_SelectedIndexChanged, which fills
        ' FunctionDropDown. The XML must hold at least one group element for index 0 to exist.
        CalcGroupDropDown.SelectedIndex = 0

    End Sub
    Protected Overrides Sub SetEnabledStatus()
        MyBase.SetEnabledStatus()
        DefineVariableGroupBox.Enabled = IsSelectionEditable()
        ' The export checkbox follows the editor group box, so it can only be toggled when the
        ' selection is editable.
        ExportC3DCB.Enabled = DefineVariableGroupBox.Enabled
    End Sub
    Private Sub UpdateParamGUI(ByVal var As Calculated)
        ' All parameter controls are hidden first. Only those matching ParamType are shown again,
        ' so any other type leaves none visible.
        ParamTB.Visible = False
        ParamLabel.Visible = False
        ParamUnitLabel.Visible = False
        VariableParamTypeDropDown.Visible = False
        Select Case var.VariableFunction.ParamType
            Case Globals.VariableParamType.Number
                ParamTB.Visible = True
                ParamLabel.Visible = True
                ParamUnitLabel.Visible = True
                ParamLabel.Text = var.VariableFunction.ParamLabel
                ParamUnitLabel.Text = var.VariableFunction.ParamUnit
            Case Globals.VariableParamType.Segment
                VariableParamTypeDropDown.Visible = True
                ParamLabel.Visible = True
                ParamLabel.Text = var.VariableFunction.ParamLabel
                ' The segment choices are rebuilt on each call from the variables whose default
                ' value is a Segment.
                VariableParamTypeDropDown.Items.Clear()
                For Each item As BaseClassAllVariables In Globals.CurrentVariablesList
                    If TypeOf item.GetDefaultValue Is Segment Then VariableParamTypeDropDown.Items.Add(item)
                Next
        End Select
    End Sub
    Protected Overrides Sub DoUpdateGUIElements(ByRef SelectedObject As BaseClassAllVariables)
        ' The SelectedObject argument is not used; the selection is read again through
        ' GetSelectedObject.
        Dim var As Calculated = CType(GetSelectedObject(), Calculated)
        Dim GroupBoxes As IEnumerable(Of XElement)

        ParameterNameTextBox.Text = var.Label
        GroupBoxes = (From el As XElement In XMLDefs.FunctionDefinitionXML.Elements Where el.Name = var.VariableFunction.GroupKey Select el)
        ' The group is selected before the function so the function combo holds that group's
        ' functions. If the function is not in the list, IndexOf gives -1 and the selection is
        ' cleared.
        If GroupBoxes.Count > 0 Then CalcGroupDropDown.SelectedItem = GroupBoxes(0)
        FunctionDropDown.SelectedIndex = FunctionDropDown.Items.IndexOf(var.VariableFunction)
        UpdateParamGUI(var)
        UpdateNegateCombo(var)
        ExportC3DCB.Checked = var.WriteToC3D
        If ParamTB.Visible Then ParamTB.Text = var.ParamValue.ToString
        If VariableParamTypeDropDown.Visible Then
            ' The stored reference is matched against variable labels. When nothing matches, the
            ' combo shows no selection.
            Dim varitem As BaseClassAllVariables = Globals.CurrentVariablesList.Find(Function(item) item.Label = var.ReferenceVariable)
            If varitem IsNot Nothing Then
                VariableParamTypeDropDown.SelectedItem = varitem
            Else
                VariableParamTypeDropDown.SelectedIndex = -1
            End If
        End If

        'Now set all the components of the variables
        For i As Integer = 0 To MyDropDownHelpers.Count - 1
            MyDropDownHelpers(i).SyncGUIWithVariable(var)
        Next
    End Sub
    Private Sub UpdateNegateCombo(var As Calculated)
        NegateCombo.Enabled = var.GetDefaultValue.Negatable
        ' The combo index is the integer value of the ENegateValues token. It is cleared when the
        ' default value is not negatable.
        If var.GetDefaultValue.Negatable Then NegateCombo.SelectedIndex = CInt(var.NegateToken) Else NegateCombo.SelectedIndex = -1
    End Sub

    Friend Sub GUIEventHandler(sender As Object, e As EventArgs)
        Try
            If MyListView.SelectedObject Is Nothing Then Exit Sub 'Nothing to do. This should not happen - at least one variable should be selected all times!
            Dim var As Calculated = CType(MyListView.SelectedObject, Calculated)
            ' The snapshot is taken before the change so the undo step pairs the old and new XML.
            Dim old As XElement = var.SaveXML(True, True)
            Dim bUpdated As Boolean
            bUpdated = UpdateVariable(sender)
            ' No undo step is recorded for changes made while the GUI is being filled
            ' programmatically, for unrecognized senders, or when the result is not valid.
            If bUpdated AndAlso Not MyUpdatingGUIElements AndAlso var.GetDefaultValue.IsValid Then
                UpdateUndo(old, var.SaveXML(True, True))
            End If
            ' Runs after every change, because a new function can change whether the value is
            ' negatable.
            UpdateNegateCombo(var)
        Catch ex As Exception
            ' Any exception during the update is shown to the user instead of propagating out of
            ' the control event.
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Function UpdateVariable(ByVal sender As Object) As Boolean
        Dim var As Calculated = CType(GetSelectedObject(), Calculated)

        ' Helpers are asked first. The first helper that claims the sender ends the search and
        ' reports a change. The third argument is False during programmatic GUI refreshes.
        For i As Integer = 0 To MyDropDownHelpers.Count - 1
            If MyDropDownHelpers.Item(i).UpdateCurrentVariable(sender, var, Not MyUpdatingGUIElements) Then
                RefreshListView(True)
                Return True
            End If
        Next

        If sender Is ParameterNameTextBox Then
            var.Label = ParameterNameTextBox.Text
            MyListView.RefreshSelectedObjects()
        ElseIf sender Is NegateCombo Then
            If NegateCombo.SelectedIndex >= 0 Then
                var.NegateToken = CType(NegateCombo.SelectedIndex, Globals.ENegateValues)
            End If
            RefreshListView(True)
        ElseIf sender Is FunctionDropDown Then
            Dim tmpFunc As BaseFunction
            ' Returns True without changing anything, so the caller still treats the event as
            ' handled.
            If FunctionDropDown.SelectedItem Is Nothing Then Return True 'Don't register an error - but this should not happen
            tmpFunc = CType(FunctionDropDown.SelectedItem, BaseFunction)
            var.VariableFunction = tmpFunc
            'Update GUI
            UpdateParamGUI(var)
            ' Each helper slot i gets the argument type the new function expects at position i.
            For i As Integer = 0 To MyDropDownHelpers.Count - 1
                With MyDropDownHelpers(i)
                    .SetTypeDropDown(tmpFunc.GetFunctionArgumentTypes(i), Not MyUpdatingGUIElements)
                End With
            Next
            RefreshListView(True)
        ElseIf sender Is ParamTB Then
            var.ParamValue = Globals.GetDoubleFromTB(ParamTB)
            MyListView.RefreshSelectedObjects()
        ElseIf sender Is VariableParamTypeDropDown Then
            var.ReferenceVariable = VariableParamTypeDropDown.SelectedItem.ToString
        Else
            ' False tells GUIEventHandler that no variable field was touched, so no undo entry is
            ' made.
            Return False
        End If
        Return True
    End Function
    
    Private Sub ParameterNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles ParameterNameTextBox.TextChanged
        ' While typing, only name uniqueness is enforced; the label is written to the variable on
        ' Leave.
        Globals.EnsureUniqueVariableName(GetSelectedObject(), Globals.CurrentVariablesList, ParameterNameTextBox)
    End Sub

    Private Sub ParameterNameTextBox_Leave(sender As Object, e As EventArgs) Handles ParameterNameTextBox.Leave
        ' The name is committed, and the list refreshed and resorted, only when
        ' EnsureUniqueVariableName returns True.
        If Globals.EnsureUniqueVariableName(GetSelectedObject(), Globals.CurrentVariablesList, ParameterNameTextBox) Then
            GUIEventHandler(sender, e)
            UpdateListView()
            SortListView()
        End If

    End Sub


    Private Sub FunctionDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FunctionDropDown.SelectedIndexChanged
        GUIEventHandler(sender, e)
    End Sub

    Private Sub CalcGroupDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CalcGroupDropDown.SelectedIndexChanged
        ' Returns early when the selection is cleared, so FunctionDropDown keeps its items.
        If CalcGroupDropDown.SelectedIndex < 0 Then Exit Sub
        Dim el As XElement = CType(CalcGroupDropDown.SelectedItem, XElement)

        FunctionDropDown.Items.Clear()
        FunctionDropDown.DisplayMember = "Description"
        ' Keeps only the factory functions whose GroupKey equals the group element's local name.
        ' No function is selected here.
        For Each func As BaseFunction In Functions.FunctionFactory
            If func.GroupKey = el.Name.LocalName Then FunctionDropDown.Items.Add(func)
        Next

    End Sub

    Private Sub NegateCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles NegateCombo.SelectedIndexChanged
        GUIEventHandler(sender, e)
    End Sub

    Private Sub ExportC3DCB_CheckedChanged(sender As Object, e As EventArgs) Handles ExportC3DCB.CheckedChanged
        Dim var As Calculated = CType(GetSelectedObject(), Calculated)
        ' Written straight to the variable, outside GUIEventHandler, so this change makes no undo
        ' step.
        var.WriteToC3D = ExportC3DCB.Checked
    End Sub

    Protected Overrides Sub ExportSchemeToExcel(ByRef row As Integer, ByRef p As BaseClassAllVariables, ByRef excelArray As Object(,))
        ' row is shared across calls by reference. The header goes into row 0 on the first call,
        ' then each call advances row and writes one item. Example: first call puts the header at
        ' 0 and the item at 1; the next call writes at 2.
        If row = 0 Then
            excelArray(0, 0) = "LABEL"
            excelArray(0, 1) = "TYPE"
            excelArray(0, 2) = "DEFINITION"
        End If
        row += 1
        excelArray(row, 0) = p.Label
        excelArray(row, 1) = p.TypeString
        excelArray(row, 2) = p.Description

    End Sub

    Private Sub ParamTB_TextChanged(sender As Object, e As EventArgs) Handles ParamTB.TextChanged
        GUIEventHandler(sender, e)
    End Sub

    Private Sub VariableParamTypeDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VariableParamTypeDropDown.SelectedIndexChanged
        GUIEventHandler(sender, e)
    End Sub

    Private Sub AddSegmentBtn_Click(sender As Object, e As EventArgs)
        Dim var As Calculated = CType(Me.GetSelectedObject, Calculated)
        Dim segmentdef As New DialogSegments
        segmentdef.SegmentNameTB.Text = var.Label
        Dim trajs As New List(Of Trajectory)
        ' The selected variable is skipped. Trajectories become marker choices, and other
        ' calculated variables whose function is a segment become parent choices.
        For Each item As BaseClassAllVariables In Globals.CurrentVariablesList
            If item Is var Then Continue For
            If TypeOf (item) Is Trajectory Then
                Dim traj As Trajectory = CType(item, Trajectory)

                trajs.Add(traj)
            ElseIf TypeOf (item) Is Calculated AndAlso CType(item, Calculated).VariableFunction.IsSegment Then
                segmentdef.SegmentCB.Items.Add(item.Label)
            End If
        Next
        For Each traj In trajs
            segmentdef.MarkerListBox.Items.Add(traj.Label)
        Next
        ' The dialog starts as a child only when the stored parent is among the offered segments;
        ' otherwise it starts as a root.
        If Not String.IsNullOrEmpty(var.ParentVariable) AndAlso segmentdef.SegmentCB.Items.IndexOf(var.ParentVariable) >= 0 Then
            segmentdef.ChildRB.Checked = True
            segmentdef.SegmentCB.SelectedItem = var.ParentVariable
        Else
            segmentdef.RootRB.Checked = True
        End If
        If var.AttachedMarkers.Length >= 0 Then
            For i As Integer = 0 To segmentdef.MarkerListBox.Items.Count - 1
                ' Markers are checked when their label is in AttachedMarkers.
                If Array.IndexOf(var.AttachedMarkers, segmentdef.MarkerListBox.Items(i)) >= 0 Then segmentdef.MarkerListBox.SetItemChecked(i, True) Else segmentdef.MarkerListBox.SetItemChecked(i, False)
            Next
        End If
        If segmentdef.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If segmentdef.ChildRB.Checked Then
                var.ParentVariable = CType(segmentdef.SegmentCB.SelectedItem, String)
            Else
                var.ParentVariable = ""
            End If
            ' AttachedMarkers is replaced by the checked labels in list order. With none checked,
            ' ReDim to -1 leaves an empty array.
            ReDim var.AttachedMarkers(segmentdef.MarkerListBox.CheckedIndices.Count - 1)
            For i As Integer = 0 To segmentdef.MarkerListBox.CheckedIndices.Count - 1
                var.AttachedMarkers(i) = CType(segmentdef.MarkerListBox.Items.Item(segmentdef.MarkerListBox.CheckedIndices.Item(i)), String)
            Next
        End If
    End Sub

End Class
