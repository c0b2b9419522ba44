''' <summary>
''' Drives six controls that edit one argument slot (MyIndex) of a Calculated variable. The
''' constructor attaches one supplied handler to the change events of all six controls.
''' UpdateCurrentVariable, given the sender, cascades the edit: choosing a type refills the variable
''' and component lists; choosing a variable first runs a circular-reference test and then writes
''' the argument. The remaining controls write the component, factor, time option or event, and the
''' enabled states are then recomputed. SetTypeDropDown fills the type list, and SyncGUIWithVariable
''' pushes the variable's stored settings back into the controls.
''' </summary>
Friend Class VariableDropDownHelper
    Private MyDropDown As ComboBox
    Private MyComponentDropDown As ComboBox
    Private MyTypeDropDown As ComboBox
    Private MyFactorTextBox As TextBox
    Private MyTimeOptionDropDown As ComboBox
    Private MyEventDropDown As ComboBox
    ''' <summary>
    ''' Argument slot passed to every getter and setter on the Calculated variable.
    ''' </summary>
    Private MyIndex As Integer

    Sub SetTypeDropDown(ByRef typelist As List(Of BaseType), ByVal bAutoSelect As Boolean)
        ' The prior type is restored after the refill when it is still in the list; otherwise the
        ' first type is chosen, but only when bAutoSelect is set.
        Dim oldSelection = MyTypeDropDown.SelectedItem
        MyTypeDropDown.Items.Clear()
        For Each t In typelist
            MyTypeDropDown.Items.Add(t)
        Next
        ' An empty type list clears the dependent lists, resets the factor to "1" and disables
        ' every control.
        If MyTypeDropDown.Items.Count = 0 Then
            MyTypeDropDown.Enabled = False
            MyDropDown.Items.Clear()
            MyComponentDropDown.Items.Clear()
            MyFactorTextBox.Text = "1"
            MyEventDropDown.SelectedIndex = -1
            MyTypeDropDown.Enabled = False
            MyDropDown.Enabled = False
            MyComponentDropDown.Enabled = False
            MyFactorTextBox.Enabled = False
            MyTimeOptionDropDown.Enabled = False
            MyEventDropDown.Enabled = False
        Else
            MyTypeDropDown.Enabled = True
            If bAutoSelect Then
                If oldSelection IsNot Nothing AndAlso MyTypeDropDown.Items.IndexOf(oldSelection) >= 0 Then
                    MyTypeDropDown.SelectedIndex = MyTypeDropDown.Items.IndexOf(oldSelection)
                Else
                    MyTypeDropDown.SelectedIndex = 0
                End If
            End If
        End If
    End Sub

    Function UpdateCurrentVariable(ByRef sender As Object, ByRef currentVar As Calculated, ByVal bAutoSelect As Boolean) As Boolean
        If sender Is MyTypeDropDown Then
            Dim oldSelection = MyDropDown.SelectedItem
            MyDropDown.Items.Clear()
            Dim CurrentType As BaseType = UnknownType.Unknown
            If MyTypeDropDown.SelectedItem IsNot Nothing Then
                CurrentType = MyTypeDropDown.SelectedItem
                If CurrentType.IsValid Then
                    For Each v As BaseClassAllVariables In CurrentVariablesList
                        ' Candidates are variables whose default value equals the selected type,
                        ' excluding the variable being edited so that it cannot pick itself
                        ' directly.
                        If v.GetDefaultValue.Equals(CurrentType) AndAlso v IsNot currentVar Then
                            MyDropDown.Items.Add(v)
                        End If
                    Next

                    Dim oldComponentSelection = MyComponentDropDown.SelectedItem
                    MyComponentDropDown.Items.Clear()
                    ' The component list holds the values of the selected type's projection enum.
                    For Each co In [Enum].GetValues(CurrentType.GetProjectionEnum)
                        MyComponentDropDown.Items.Add(co)
                    Next
                    If bAutoSelect Then
                        ' A previously chosen variable is restored only if it is still listed,
                        ' with no fallback; the component list instead falls back to its first
                        ' entry.
                        If oldSelection IsNot Nothing AndAlso MyDropDown.Items.IndexOf(oldSelection) >= 0 Then
                            MyDropDown.SelectedIndex = MyDropDown.Items.IndexOf(oldSelection)
                        End If
                        If oldComponentSelection IsNot Nothing AndAlso MyComponentDropDown.Items.IndexOf(oldComponentSelection) >= 0 Then
                            MyComponentDropDown.SelectedIndex = MyComponentDropDown.Items.IndexOf(oldComponentSelection)
                        Else
                            MyComponentDropDown.SelectedIndex = 0
                        End If
                    End If
                End If
            End If
        ElseIf sender Is MyDropDown Then
            If MyDropDown.SelectedItem IsNot Nothing Then
                Dim argVar = DirectCast(MyDropDown.SelectedItem, VariableBase)
                If CheckForCircularReference(currentVar, argVar) Then
                    ' On a circular choice the combo is put back to the argument already stored in
                    ' the slot, leaving the variable unchanged.
                    MyDropDown.SelectedIndex = MyDropDown.Items.IndexOf(currentVar.GetArgumentVariable(MyIndex))
                Else
                    currentVar.SetArgumentVariable(argVar, MyIndex)
                End If
                MyTimeOptionDropDown.Enabled = argVar.IsTimeBased
                MyEventDropDown.Enabled = argVar.IsTimeBased
            End If
        ElseIf sender Is MyComponentDropDown Then
            If MyComponentDropDown.SelectedItem IsNot Nothing Then
                currentVar.SetComponent(MyComponentDropDown.SelectedItem, MyIndex)
            End If
        ElseIf sender Is MyFactorTextBox Then
            currentVar.SetFactor(GetDoubleFromTB(MyFactorTextBox), MyIndex)
        ElseIf sender Is MyTimeOptionDropDown Then
            If MyTimeOptionDropDown.SelectedItem IsNot Nothing Then
                currentVar.SetTimeOption(CType(MyTimeOptionDropDown.SelectedItem, ETimeOptions), MyIndex)
                ' This compares the list position with the Previous option, relying on the list
                ' holding the enum values in the order the constructor bound them.
                MyEventDropDown.Enabled = MyTimeOptionDropDown.SelectedIndex >= ETimeOptions.Previous
            End If
        ElseIf sender Is MyEventDropDown Then
            If MyEventDropDown.SelectedItem IsNot Nothing Then
                currentVar.SetEvent(DirectCast(MyEventDropDown.SelectedItem, EventClass), MyIndex)
            End If
        Else
            ' An unrelated sender returns False and leaves the enabled states untouched.
            Return False
        End If

        Dim hasVar = MyDropDown.Items.Count > 0
        MyDropDown.Enabled = hasVar
        ' The component combo is enabled only when there is a real choice, that is, more than one
        ' component.
        MyComponentDropDown.Enabled = hasVar AndAlso MyComponentDropDown.Items.Count > 1
        ' A factor is allowed only when multiplying the selected type by 1 yields a valid value.
        MyFactorTextBox.Enabled = hasVar AndAlso MyTypeDropDown.SelectedItem IsNot Nothing AndAlso DirectCast(MyTypeDropDown.SelectedItem, BaseType).Mult(1).isValid
        MyTimeOptionDropDown.Enabled = hasVar AndAlso MyDropDown.SelectedItem IsNot Nothing AndAlso DirectCast(MyDropDown.SelectedItem, VariableBase).IsTimeBased
        MyEventDropDown.Enabled = MyTimeOptionDropDown.Enabled AndAlso MyTimeOptionDropDown.SelectedIndex >= ETimeOptions.Previous
        Return True
    End Function

    Sub New(ByRef combo As ComboBox, _
            ByRef typeCombo As ComboBox, _
            ByRef componentCombo As ComboBox, _
            ByRef factorTB As TextBox, _
            ByRef timeOption As ComboBox, _
            ByRef eventCombo As ComboBox, _
            ByVal index As Integer, _
            ByRef eventHandler As EventHandler)
        MyIndex = index
        MyDropDown = combo
        MyTypeDropDown = typeCombo
        MyComponentDropDown = componentCombo
        MyFactorTextBox = factorTB
        MyTimeOptionDropDown = timeOption
        MyEventDropDown = eventCombo

        ' Clearing DataSource lets SetTypeDropDown fill Items directly, because WinForms does not
        ' allow Items to be changed while a data source is bound.
        MyTypeDropDown.DataSource = Nothing

        MyTimeOptionDropDown.DataSource = [Enum].GetValues(GetType(ETimeOptions))

        MyEventDropDown.Items.Clear()
        ' Event choices come from TemplateEventList once, when the helper is built.
        For Each v As EventClass In TemplateEventList
            MyEventDropDown.Items.Add(v)
        Next

        'Remove previous event handler (don't know how else to get rid of duplicate event)!
        RemoveHandler MyDropDown.SelectedIndexChanged, eventHandler
        RemoveHandler MyTypeDropDown.SelectedIndexChanged, eventHandler
        RemoveHandler MyComponentDropDown.SelectedIndexChanged, eventHandler
        ' The factor is committed when focus leaves the box, not on every keystroke.
        RemoveHandler MyFactorTextBox.Leave, eventHandler
        RemoveHandler MyTimeOptionDropDown.SelectedIndexChanged, eventHandler
        RemoveHandler MyEventDropDown.SelectedIndexChanged, eventHandler

        AddHandler MyDropDown.SelectedIndexChanged, eventHandler
        AddHandler MyTypeDropDown.SelectedIndexChanged, eventHandler
        AddHandler MyComponentDropDown.SelectedIndexChanged, eventHandler
        AddHandler MyFactorTextBox.Leave, eventHandler
        AddHandler MyTimeOptionDropDown.SelectedIndexChanged, eventHandler
        AddHandler MyEventDropDown.SelectedIndexChanged, eventHandler
    End Sub

    ''' <summary>
    ''' Briefly puts the candidate into the slot, asks the variable for a reference chain, then
    ''' restores the old argument, so the check itself leaves no change. A non-Nothing chain is
    ''' shown with the labels joined by " - " and the current label at the end; for example, chain
    ''' A, B on variable C shows "A - B - C".
    ''' </summary>
    Private Function CheckForCircularReference(ByRef currentVar As Calculated, ByRef argVar As VariableBase)
        Dim oldArgVar = currentVar.GetArgumentVariable(MyIndex)
        currentVar.SetArgumentVariable(argVar, MyIndex)
        Dim badVariables(-1) As BaseClassAllVariables
        badVariables = currentVar.CheckForCircularReference(badVariables)
        currentVar.SetArgumentVariable(oldArgVar, MyIndex)
        If badVariables IsNot Nothing Then
            Dim message As String = ""
            For Each p As BaseClassAllVariables In badVariables
                If Not message = "" Then
                    message &= " - "
                End If
                message &= p.Label
            Next
            message &= " - " & currentVar.Label
            MessageBox.Show("Circular reference!" & vbCrLf & message & vbCrLf & vbCrLf & "Please choose another variable", "Circular reference", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return True
        End If
        Return False
    End Function

    Friend Sub SyncGUIWithVariable(ByRef currentVariable As Calculated)
        If MyTypeDropDown.Items.Count > 0 Then
            ' Type is selected first so its SelectedIndexChanged can rebuild the variable and
            ' component lists before those are selected. A value missing from a list gives IndexOf
            ' -1, which clears that selection.
            MyTypeDropDown.SelectedIndex = MyTypeDropDown.Items.IndexOf(currentVariable.GetArgumentVariable(MyIndex).GetDefaultValue)
            MyDropDown.SelectedIndex = MyDropDown.Items.IndexOf(currentVariable.GetArgumentVariable(MyIndex))
            MyComponentDropDown.SelectedIndex = MyComponentDropDown.Items.IndexOf(currentVariable.GetProjection(MyIndex))
            ' The invariant culture writes the factor with "." as the decimal separator whatever
            ' the user's locale.
            MyFactorTextBox.Text = currentVariable.GetFactor(MyIndex).ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
            MyTimeOptionDropDown.SelectedIndex = MyTimeOptionDropDown.Items.IndexOf(currentVariable.GetTimeOption(MyIndex))
            MyEventDropDown.SelectedIndex = MyEventDropDown.Items.IndexOf(currentVariable.GetEvent(MyIndex))
        End If
    End Sub
End Class
