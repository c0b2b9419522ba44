' Edits CalculatedEvent items inside a base list-and-scheme dialog; the overrides tell that base
' how to create items, filter the list, find the name box and pick the scheme list. On load it
' fills the event, type and threshold-definition combos. DoUpdateGUIElements copies the selected
' event into the controls. Each control handler then writes its value back to the object from
' GetSelectedObject and calls RefreshListView(True). The main variable and the condition variable
' (the "EC" controls) use the same cascade: choosing a type fills the variable combo, and choosing
' a variable rebuilds the component combo, so these must be set in that order.
Imports DataProviderLib

Public Class EventDialog
    ''' <summary>
    ''' When bCopy is set, the copy constructor clones the currently selected object, and the cast
    ''' assumes it is a CalculatedEvent. Otherwise a fresh event of type Custom is built.
    ''' </summary>
    Protected Overrides Function CreateNewItem(bCopy As Boolean) As BaseClassAllVariables
        Dim NewItem As BaseClassAllVariables
        If bCopy Then
            NewItem = New CalculatedEvent(CType(GetSelectedObject, CalculatedEvent))
        Else
            NewItem = New CalculatedEvent(EEventTypes.Custom)
        End If

        Return NewItem
    End Function

    Protected Overrides Function GetLabelTextBox() As TextBox
        Return EventNameTextBox
    End Function

    Protected Overrides Function GetListStateRegKey() As String
        Return "EventListViewState"
    End Function

    ''' <summary>
    ''' This is the list filter: only CalculatedEvent instances are shown, whatever the value of
    ''' IncludeAll.
    ''' </summary>
    Protected Overrides Function AddObjectToList(ByRef obj As BaseClassAllVariables, IncludeAll As Boolean) As Boolean
        Return TypeOf obj Is CalculatedEvent
    End Function

    Protected Overrides Function GetSchemeList() As GlobalUtilities.Schemes.SchemeList
        Return EventSchemeList
    End Function

    Protected Overrides Function GetSchemeType() As Globals.SchemeType
        Return Globals.SchemeType.EventScheme
    End Function

    Private Sub DialogEvent_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Initialize runs first so the base dialog has its template list and scheme list before
        ' any combo is filled.
        Me.Initialize()

        For Each p In EventClass.EventsForDropDownList
            Me.EventCombo.Items.Add(p)
        Next

        ' Both type combos get the same factory entries, so the IndexOf(GetDefaultValue()) lookups
        ' in DoUpdateGUIElements can find a variable's type in either combo.
        For Each BT In BaseTypes.TypeFactory
            TypeDropDown.Items.Add(BT)
            TypeDropDownEC.Items.Add(BT)
        Next
        TypeDropDown.DisplayMember = "Name"
        TypeDropDownEC.DisplayMember = "Name"

        ' Enum.GetNames and Enum.GetValues list members in the same order, so combo index i maps
        ' to GetValues position i; the ThresholdDefCB handler and DoUpdateGUIElements rely on
        ' this.
        Dim values As String() = [Enum].GetNames(GetType(EnumThresholdType))
        Dim i As Integer
        For i = 0 To values.Length - 1
            Dim V = values(i)
            ' If exactly one element's local name equals the enum name, that element's text is
            ' shown. With no match or several matches, the raw enum name is shown instead.
            Dim allElements = From p In XMLDefs.EnumStringsXML.Elements Where p.Name.LocalName = V
            If allElements.Count = 1 Then
                ThresholdDefCB.Items.Add(allElements.Value())
            Else
                ThresholdDefCB.Items.Add(V)
            End If
        Next

        ThresholdDefCB.DisplayMember = "Value"
    End Sub

    Public Overrides Sub Initialize()
        ' The base loader receives the template events, the event schemes and a new scheme named
        ' with the default name.
        MyBaseLoad(Globals.TemplateEventList,
                   Globals.EventSchemeList,
                   New EventScheme(GlobalUtilities.Utils.DefaultName))
    End Sub

    Protected Overrides Sub SetEnabledStatus()
        MyBase.SetEnabledStatus()

        ' The whole events panel follows the base class's editable check, so read-only selections
        ' can't be changed here.
        EventsPanel.Enabled = IsSelectionEditable()
    End Sub

    Protected Overrides Sub DoUpdateGUIElements(ByRef SelectedObject As BaseClassAllVariables)
        Dim p = DirectCast(SelectedObject, CalculatedEvent)

        ' Each combo is reset to -1 before being set, so the later assignment raises
        ' SelectedIndexChanged even when the index is unchanged and the dependent lists are
        ' rebuilt.
        EventCombo.SelectedIndex = -1
        ' If several items share the type, the last one wins; if none matches, the combo stays at
        ' -1.
        For Each k In EventCombo.Items
            If CType(k, EventClass).Type = p.Type Then
                EventCombo.SelectedItem = k
            End If
        Next

        TypeDropDown.SelectedIndex = -1
        VarDropDown.SelectedIndex = -1
        CompDropDown.SelectedIndex = -1

        ' Setting the type fires UpdateVariablesList, which fills VarDropDown; setting the
        ' variable then rebuilds CompDropDown. Each IndexOf therefore searches the list built by
        ' the step before it.
        TypeDropDown.SelectedIndex = TypeDropDown.Items.IndexOf(p.MyVariable.GetDefaultValue())
        VarDropDown.SelectedIndex = VarDropDown.Items.IndexOf(p.MyVariable)
        CompDropDown.SelectedIndex = CompDropDown.Items.IndexOf(p.MyComponent)

        'Handle the threshold definitions
        Select Case p.MyEventDefinition
            Case EnumEventDefinition.MaximumValue
                MaximumRB.Checked = True
            Case EnumEventDefinition.MinimumValue
                MinimumRB.Checked = True
            ' Direction index 1 means downward and 0 means upward; the direction and radio
            ' handlers use the same mapping.
            Case EnumEventDefinition.ThresholdDown
                CrossesThresholdRB.Checked = True
                DirectionCombo.SelectedIndex = 1
                ThresholdTB.Text = p.MyThresholdValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
            Case EnumEventDefinition.ThresholdUp
                CrossesThresholdRB.Checked = True
                DirectionCombo.SelectedIndex = 0
                ThresholdTB.Text = p.MyThresholdValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
        End Select
        ' The stored enum value is turned into its position in GetValues, which matches the combo
        ' order built at load.
        ThresholdDefCB.SelectedIndex = [Array].IndexOf([Enum].GetValues(GetType(Globals.EnumThresholdType)), p.MyThresholdType)

        ' The box is checked only when both bounding events are valid. And evaluates both calls.
        BetweenEventsCB.Checked = p.MyBetweenEventsStart.IsValid() And p.MyBetweenEventsStop.IsValid()
        StartEventCB.Items.Clear()
        EndEventCB.Items.Clear()
        ' Both bound lists hold every template event except the one being edited, so an event
        ' can't be offered as its own bound.
        For Each k In TemplateEventList
            If (k IsNot p AndAlso StartEventCB.Items.IndexOf(k.Label) < 0) Then
                StartEventCB.Items.Add(k)
                EndEventCB.Items.Add(k)
            End If
        Next

        ' The stored bound is found by label. If it isn't found, the combo shows no selection.
        Dim indexParent As Integer = StartEventCB.Items.IndexOf(p.MyBetweenEventsStart.Label)
        If indexParent >= 0 Then
            StartEventCB.SelectedIndex = indexParent
        Else
            StartEventCB.SelectedIndex = -1
        End If

        indexParent = EndEventCB.Items.IndexOf(p.MyBetweenEventsStop.Label)
        If indexParent >= 0 Then
            EndEventCB.SelectedIndex = indexParent
        Else
            EndEventCB.SelectedIndex = -1
        End If

        ' A zero minimum duration means the option is off. Unchecking MinDurationCB writes this
        ' zero back.
        MinDurationCB.Checked = (p.MyMinDuration <> 0)
        MinDurationTB.Text = p.MyMinDuration.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)

        InternalCB.Checked = p.MyIsInternal

        VariableConditionCB.Checked = p.MyApplyConditionVariable
        TypeDropDownEC.SelectedIndex = TypeDropDownEC.Items.IndexOf(p.MyConditionVariable.GetDefaultValue())
        VarDropDownEC.SelectedIndex = VarDropDownEC.Items.IndexOf(p.MyConditionVariable)
        CompDropDownEC.SelectedIndex = CompDropDownEC.Items.IndexOf(p.MyConditionComponent)
        ' The operator is stored as a combo index, so the combo's item order must match the
        ' operator numbering.
        ComparisonDropDownEC.SelectedIndex = p.MyConditionOperator
        UnitDropDownEC.SelectedItem = p.MyConditionUnit
        ValueTB.Text = p.MyConditionNumber

    End Sub

    Private Sub EventNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles EventNameTextBox.TextChanged
        ' While typing, the name is checked against TemplateEventList. It is written to the object
        ' only on Leave, after the same check.
        EnsureUniqueVariableName(Me.GetSelectedObject, TemplateEventList, EventNameTextBox)
    End Sub

    Private Sub EventNameTextBox_TextLeave(sender As Object, e As EventArgs) Handles EventNameTextBox.Leave
        ' The label is written only when the uniqueness check passes. The list is then refreshed
        ' and re-sorted, because the shown text changed.
        If EnsureUniqueVariableName(Me.GetSelectedObject, TemplateEventList, EventNameTextBox) Then
            Me.GetSelectedObject.Label = EventNameTextBox.Text
            UpdateListView()
            SortListView()
        End If
    End Sub

    Private Sub EventCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EventCombo.SelectedIndexChanged
        If EventCombo.SelectedIndex >= 0 Then
            Dim cEvent As CalculatedEvent = CType(GetSelectedObject(), CalculatedEvent)
            Dim v As EventClass = CType(EventCombo.SelectedItem, EventClass)
            ' The new type is written before the list refresh, so the list shows the updated
            ' event.
            cEvent.Type = v.Type
            RefreshListView(True)

            ' Only custom and calculated events take a free name. For the
            ' other types the name box is disabled.
            If cEvent.Type = EEventTypes.Custom OrElse cEvent.Type = EEventTypes.Calculated Then
                EventNameTextBox.Enabled = True
                EventNameTextBox.Text = cEvent.Label
            Else
                EventNameTextBox.Enabled = False
            End If
        End If
    End Sub

    Private Sub TypeDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TypeDropDown.SelectedIndexChanged
        UpdateVariablesList(TypeDropDown, VarDropDown)
    End Sub

    Private Sub TypeDropDownEC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TypeDropDownEC.SelectedIndexChanged
        UpdateVariablesList(TypeDropDownEC, VarDropDownEC)
    End Sub

    ''' <summary>
    ''' The variable combo is cleared first, so variables of the previous type don't stay behind.
    ''' Only variables whose default value equals the selected type entry are added.
    ''' </summary>
    Private Sub UpdateVariablesList(tb As ComboBox, vb As ComboBox)
        vb.Items.Clear()
        For Each k In CurrentVariablesList
            If k.GetDefaultValue.Equals(tb.SelectedItem) Then
                vb.Items.Add(k)
            End If
        Next
    End Sub

    Private Sub VarDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VarDropDown.SelectedIndexChanged
        If VarDropDown.SelectedIndex >= 0 Then
            Dim v As VariableBase = DirectCast(VarDropDown.SelectedItem, VariableBase)
            Dim ev As CalculatedEvent = CType(GetSelectedObject(), CalculatedEvent)

            ' The current component is saved before DataSource is replaced. Rebinding can raise
            ' CompDropDown's SelectedIndexChanged, whose handler writes MyComponent.
            Dim previousSelected As Object = ev.MyComponent

            Dim newArr As Array = [Enum].GetValues(v.GetDefaultValue().GetComponentEnum)
            ' DataSource is cleared before the new enum array is assigned, so the combo is rebound
            ' even if the array is alike.
            CompDropDown.DataSource = Nothing
            CompDropDown.DataSource = newArr
            ' The previous component is kept if it exists in the new enum; otherwise the index
            ' becomes -1.
            CompDropDown.SelectedIndex = CompDropDown.Items.IndexOf(previousSelected)
            ' A component enum with a single member, such as one value only, leaves nothing to
            ' choose, so the combo is disabled.
            CompDropDown.Enabled = (newArr.GetLength(0) > 1)
            ev.MyVariable = CType(VarDropDown.SelectedItem, VariableBase)
            RefreshListView(True)
        End If
    End Sub

    Private Sub VarDropDownEC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VarDropDownEC.SelectedIndexChanged
        If VarDropDownEC.SelectedIndex >= 0 Then
            Dim v As VariableBase = DirectCast(VarDropDownEC.SelectedItem, VariableBase)
            Dim ev As CalculatedEvent = CType(GetSelectedObject(), CalculatedEvent)

            ' As in the main cascade, the condition component is saved before rebinding so the
            ' handler fired by the new DataSource can't lose it.
            Dim previousSelected As Object = ev.MyConditionComponent

            Dim newArr As Array = [Enum].GetValues(v.GetDefaultValue().GetComponentEnum)
            CompDropDownEC.DataSource = Nothing
            CompDropDownEC.DataSource = newArr
            CompDropDownEC.SelectedIndex = CompDropDownEC.Items.IndexOf(previousSelected)
            CompDropDownEC.Enabled = (newArr.GetLength(0) > 1)

            ev.MyConditionVariable = CType(VarDropDownEC.SelectedItem, VariableBase)
            ' The unit list depends on the condition variable, so it is rebound after
            ' MyConditionVariable is updated.
            UnitDropDownEC.DataSource = Nothing
            UnitDropDownEC.DataSource = ev.MyConditionVariable.GetDefaultValue().GetUnit.UnitStrings

            RefreshListView(True)
        End If
    End Sub

    Private Sub CompDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CompDropDown.SelectedIndexChanged
        If CompDropDown.SelectedIndex >= 0 Then
            DirectCast(GetSelectedObject, CalculatedEvent).MyComponent = CompDropDown.SelectedItem
            RefreshListView(True)
        End If
    End Sub

    Private Sub CompDropDownEC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CompDropDownEC.SelectedIndexChanged
        If CompDropDownEC.SelectedIndex >= 0 Then
            DirectCast(GetSelectedObject, CalculatedEvent).MyConditionComponent = CompDropDownEC.SelectedItem
            RefreshListView(True)
        End If
    End Sub

    Private Sub ThresholdTB_TextChanged(sender As Object, e As EventArgs) Handles ThresholdTB.TextChanged
        ' Every keystroke is parsed and written, including text set by DoUpdateGUIElements while
        ' loading.
        DirectCast(GetSelectedObject, CalculatedEvent).MyThresholdValue = GetDoubleFromTB(ThresholdTB)
        RefreshListView(True)
    End Sub

    Private Sub CrossesThresholdRB_CheckedChanged(sender As Object, e As EventArgs) Handles CrossesThresholdRB.CheckedChanged
        ' Enabling follows the radio in both directions, but the definition is written only when
        ' it becomes checked.
        ThresholdPanel.Enabled = CrossesThresholdRB.Checked
        ThresholdTB.Enabled = CrossesThresholdRB.Checked
        DirectionCombo.Enabled = CrossesThresholdRB.Checked
        If (CrossesThresholdRB.Checked) Then
            With DirectCast(GetSelectedObject, CalculatedEvent)
                ' Direction index 1 gives ThresholdDown. Any other index, including -1 with no
                ' selection, gives ThresholdUp.
                If DirectionCombo.SelectedIndex = 1 Then
                    .MyEventDefinition = EnumEventDefinition.ThresholdDown
                Else
                    .MyEventDefinition = EnumEventDefinition.ThresholdUp
                End If
            End With
            RefreshListView(True)
        End If
    End Sub

    Private Sub DirectionCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DirectionCombo.SelectedIndexChanged
        ' A direction change is ignored unless the threshold-crossing radio is active, so Minimum
        ' and Maximum definitions are not overwritten.
        If (CrossesThresholdRB.Checked) Then
            With DirectCast(GetSelectedObject, CalculatedEvent)
                If DirectionCombo.SelectedIndex = 1 Then
                    .MyEventDefinition = EnumEventDefinition.ThresholdDown
                Else
                    .MyEventDefinition = EnumEventDefinition.ThresholdUp
                End If
            End With
            RefreshListView(True)
        End If
    End Sub

    Private Sub MinimumRB_CheckedChanged(sender As Object, e As EventArgs) Handles MinimumRB.CheckedChanged
        ' Unchecking also raises CheckedChanged when another radio is picked, so only the checked
        ' case writes a definition.
        If MinimumRB.Checked Then
            DirectCast(GetSelectedObject, CalculatedEvent).MyEventDefinition = EnumEventDefinition.MinimumValue
            RefreshListView(True)
        End If
    End Sub

    Private Sub MaximumRB_CheckedChanged(sender As Object, e As EventArgs) Handles MaximumRB.CheckedChanged
        If MaximumRB.Checked Then
            DirectCast(GetSelectedObject, CalculatedEvent).MyEventDefinition = EnumEventDefinition.MaximumValue
            RefreshListView(True)
        End If
    End Sub

    Private Sub BetweenEventsCB_CheckedChanged(sender As Object, e As EventArgs) Handles BetweenEventsCB.CheckedChanged
        StartEventCB.Enabled = BetweenEventsCB.Checked
        EndEventCB.Enabled = BetweenEventsCB.Checked
        ' The enabled state always follows the checkbox. The model is written only outside a GUI
        ' update, so loading an event doesn't overwrite its stored bounds.
        If Not MyUpdatingGUIElements Then
            If Not BetweenEventsCB.Checked Then
                ' Turning bounding off resets both bounds to UnknownEvent.Unknown, which
                ' DoUpdateGUIElements reads as invalid and shows unchecked.
                DirectCast(GetSelectedObject, CalculatedEvent).MyBetweenEventsStart = UnknownEvent.Unknown
                DirectCast(GetSelectedObject, CalculatedEvent).MyBetweenEventsStop = UnknownEvent.Unknown
            Else
                ' Turning bounding on takes the current combo selections. A combo with no
                ' selection leaves that bound as it was.
                If StartEventCB.SelectedItem IsNot Nothing Then DirectCast(GetSelectedObject, CalculatedEvent).MyBetweenEventsStart = CType(StartEventCB.SelectedItem, EventClass)
                If EndEventCB.SelectedItem IsNot Nothing Then DirectCast(GetSelectedObject, CalculatedEvent).MyBetweenEventsStop = CType(EndEventCB.SelectedItem, EventClass)
            End If
            RefreshListView(True)
        End If
    End Sub

    Private Sub MinDurationCB_CheckedChanged(sender As Object, e As EventArgs) Handles MinDurationCB.CheckedChanged
        MinDurationTB.Enabled = MinDurationCB.Checked
        If Not MinDurationCB.Checked Then
            DirectCast(GetSelectedObject, CalculatedEvent).MyMinDuration = Nothing
        End If
        RefreshListView(True)
    End Sub

    Private Sub StartEventCB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StartEventCB.SelectedIndexChanged
        If StartEventCB.SelectedIndex >= 0 Then
            ' A selected bound event is written only while bounding is enabled; otherwise the
            ' choice stays in the combo alone.
            If BetweenEventsCB.Checked Then
                DirectCast(GetSelectedObject, CalculatedEvent).MyBetweenEventsStart = CType(StartEventCB.SelectedItem, EventClass)
                RefreshListView(True)
            End If
        End If
    End Sub

    Private Sub EndEventCB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EndEventCB.SelectedIndexChanged
        If EndEventCB.SelectedIndex >= 0 Then
            If BetweenEventsCB.Checked Then
                DirectCast(GetSelectedObject, CalculatedEvent).MyBetweenEventsStop = CType(EndEventCB.SelectedItem, EventClass)
                RefreshListView(True)
            End If
        End If
    End Sub

    Private Sub MinDurationTB_TextChanged(sender As Object, e As EventArgs) Handles MinDurationTB.TextChanged
        ' This writes even while the box is disabled, for example when DoUpdateGUIElements sets
        ' the text during load.
        DirectCast(GetSelectedObject, CalculatedEvent).MyMinDuration = GetDoubleFromTB(MinDurationTB)
        RefreshListView(True)
    End Sub

    Private Sub ThresholdDefCB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ThresholdDefCB.SelectedIndexChanged
        If ThresholdDefCB.SelectedIndex >= 0 Then
            ' The combo position is mapped back to the enum value at the same position in
            ' GetValues.
            DirectCast(GetSelectedObject, CalculatedEvent).MyThresholdType = [Enum].GetValues(GetType(Globals.EnumThresholdType))(ThresholdDefCB.SelectedIndex)
            RefreshListView(True)
        End If
    End Sub

    Protected Overrides Sub ExportSchemeToExcel(ByRef row As Integer, ByRef p As BaseClassAllVariables, ByRef excelArray As Object(,))
        ' The header row is written only when row is 0. Row is then advanced, so the first item
        ' lands in row 1. Because row is ByRef, each call appends one row: starting at 0 gives
        ' header 0 and item 1, and the next call writes row 2.
        If row = 0 Then
            excelArray(0, 0) = "LABEL"
            excelArray(0, 1) = "DESCRIPTION"
        End If
        row += 1
        excelArray(row, 0) = p.Label
        excelArray(row, 1) = p.Description
    End Sub

    Private Sub InternalCB_CheckedChanged(sender As Object, e As EventArgs) Handles InternalCB.CheckedChanged
        Dim selectedObject = DirectCast(GetSelectedObject, CalculatedEvent)
        ' The null check skips the write when no object is selected.
        If selectedObject IsNot Nothing Then
            selectedObject.MyIsInternal = InternalCB.Checked
            RefreshListView(True)
        End If
    End Sub

    Private Sub VariableConditionCB_CheckedChanged(sender As Object, e As EventArgs) Handles VariableConditionCB.CheckedChanged
        ' The panel's enabled state follows the checkbox even when no event is selected.
        VariableECPanel.Enabled = VariableConditionCB.Checked
        Dim ev = DirectCast(GetSelectedObject, CalculatedEvent)
        If ev IsNot Nothing Then
            ev.MyApplyConditionVariable = VariableConditionCB.Checked
            RefreshListView(True)
        End If
    End Sub

    Private Sub ValueTB_TextChanged(sender As Object, e As EventArgs) Handles ValueTB.TextChanged
        Dim d As Double
        Dim ev = DirectCast(GetSelectedObject, CalculatedEvent)

        ' Text that doesn't parse as a number leaves the stored condition number unchanged.
        ' Parsing uses the current culture.
        If Double.TryParse(ValueTB.Text, d) AndAlso ev IsNot Nothing Then
            ev.MyConditionNumber = d
            RefreshListView(True)
        End If
    End Sub

    Private Sub UnitDropDownEC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UnitDropDownEC.SelectedIndexChanged
        Dim ev = DirectCast(GetSelectedObject, CalculatedEvent)
        If ev IsNot Nothing Then
            ' The unit is stored as the selected item itself, so DoUpdateGUIElements can restore
            ' it by assigning SelectedItem.
            ev.MyConditionUnit = UnitDropDownEC.SelectedItem
            RefreshListView(True)
        End If
    End Sub

    Private Sub UpdateConditionNumber()

    End Sub

    Private Sub ComparisonDropDownEC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComparisonDropDownEC.SelectedIndexChanged
        Dim ev = DirectCast(GetSelectedObject, CalculatedEvent)
        If ev IsNot Nothing Then
            ' The operator is stored as the raw combo index, and DoUpdateGUIElements restores it
            ' the same way.
            ev.MyConditionOperator = ComparisonDropDownEC.SelectedIndex
            RefreshListView(True)
        End If
    End Sub

End Class
