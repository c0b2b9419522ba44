''' <summary>
''' Edits calculated parameters in a dialog built on a shared base dialog. The overrides give the
''' base dialog this dialog's model type, label box, list filter, scheme list and Excel rows. Every
''' control handler writes its change straight into the selected CalculatedParam and then usually
''' refreshes the list view. Initialize fills the function groups, timing choices and event combos,
''' and DoUpdateGUIElements pushes one parameter's state back into the controls. Choices cascade: a
''' group fills the functions, a function sets the allowed types and enabled controls, a type fills
''' the variables, and a variable fills the components and units. Parameter A's choice limits the
''' candidates for parameter B.
''' </summary>
Public Class ParameterDialog
    Inherits DialogBaseClass

    '' The data model for this type of dialog box
    Protected Overrides Function CreateNewItem(ByVal bCopy As Boolean) As BaseClassAllVariables
        ' When copying, the new parameter is built by the copy constructor from the currently
        ' selected parameter. Otherwise a fresh default CalculatedParam is returned.
        If bCopy Then
            Dim obj As CalculatedParam = CType(GetSelectedObject(), CalculatedParam)
            Return New CalculatedParam(obj)
        End If

        Return New CalculatedParam
    End Function


    '' Label for the new object/make it unique
    Protected Overrides Function GetLabelTextBox() As TextBox
        Return ParamNameTextBox
    End Function

    Protected Overrides Function GetListStateRegKey() As String
        Return "ParamListViewState"
    End Function

    Protected Overrides Function AddObjectToList(ByRef obj As BaseClassAllVariables, ByVal IncludeAll As Boolean) As Boolean
        ' Only CalculatedParam objects are listed, and unless IncludeAll is set they must also
        ' report IsSimpleCalculatedParameter. Or evaluates both sides, but the cast only runs
        ' after AndAlso has confirmed the type.
        Return TypeOf obj Is CalculatedParam AndAlso (IncludeAll Or CType(obj, CalculatedParam).IsSimpleCalculatedParameter)
    End Function

    Protected Overrides Function GetSchemeList() As GlobalUtilities.Schemes.SchemeList
        Return Globals.ParamSchemeList
    End Function

    Protected Overrides Function GetSchemeType() As Globals.SchemeType
        Return Globals.SchemeType.ParameterScheme
    End Function

    '' Dialog box loading
    Private Sub DialogParameter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Initialize()
    End Sub

    Public Overrides Sub Initialize()

        ' The base loading runs before the combos below are filled. It receives the global
        ' parameter list, the scheme list and a fresh scheme carrying the default name.
        MyBaseLoad(Globals.ParamList, Globals.ParamSchemeList, New ParamScheme(GlobalUtilities.Utils.DefaultName))

        '' Populate the function types
        Dim ParamFunctionTypes As List(Of BaseParamFunction) = BaseParamFunction.GetFunctionsList()
        ' Groups repeat across functions, so IndexOf keeps each group once. The groups appear in
        ' the order they first occur in the function list.
        For Each Func As BaseParamFunction In ParamFunctionTypes
            If FunctionGroupCB.Items.IndexOf(Func.Group) < 0 Then
                FunctionGroupCB.Items.Add(Func.Group)
            End If
        Next
        ' Selecting index 0 fires FunctionGroupCB_SelectedIndexChanged, which fills FunctionCB
        ' with that group's functions. This needs the function list to yield at least one group.
        FunctionGroupCB.SelectedIndex = 0
        ' Function entries show their Description property in the drop-down.
        FunctionCB.DisplayMember = "Description"

        '' Populate the parameter timing combo box
        ParameterTimingDropDown.DataSource = Nothing
        ' Clearing the DataSource first forces a rebind. The position in this list is cast
        ' directly to EParameterCombination (see the timing handler and DoUpdateGUIElements), so
        ' the order of CombineStrings must match that enum.
        ParameterTimingDropDown.DataSource = Globals.CombineStrings

        '' Populate the events
        EventACombo.Items.Clear()
        EventBCombo.Items.Clear()
        EventCCombo.Items.Clear()
        EventDCombo.Items.Clear()
        StartEventCombo.Items.Clear()
        EndEventCombo.Items.Clear()
        For Each evnt As BaseClassAllVariables In Globals.TemplateEventList
            If EventACombo.Items.IndexOf(evnt.Label) < 0 Then
                ' Every event goes into all six combos in the same order, so a given position
                ' means the same event in each combo.
                EventACombo.Items.Add(evnt)
                EventBCombo.Items.Add(evnt)
                EventCCombo.Items.Add(evnt)
                EventDCombo.Items.Add(evnt)
                StartEventCombo.Items.Add(evnt)
                EndEventCombo.Items.Add(evnt)
            End If
        Next

        ' Builds the parameter A candidates and reselects the stored first dependency when a
        ' parameter is selected.
        UpdateParamADropDown()
    End Sub

    '' Handle enabling/disabling of the GUI
    Protected Overrides Sub SetEnabledStatus()
        MyBase.SetEnabledStatus()

        ' All five editing group boxes follow one IsSelectionEditable result.
        ' FunctionCB_SelectedIndexChanged later narrows several of them according to the chosen
        ' function.
        ParNameFuncGroupBox.Enabled = IsSelectionEditable()
        VarGroupBox.Enabled = IsSelectionEditable()
        ParamGroupBox.Enabled = IsSelectionEditable()
        EventGroupBox.Enabled = IsSelectionEditable()
        ReturnGroupBox.Enabled = IsSelectionEditable()

    End Sub

    '' Export this element to Excel
    Protected Overrides Sub ExportSchemeToExcel(ByRef row As Integer, ByRef p As BaseClassAllVariables, ByRef excelArray(,) As Object)
        ' The header is written only when row is still 0. Row is then incremented before writing,
        ' so data starts at row 1 and the ByRef row is left on the last written row. For example,
        ' the first call writes the header at 0 and data at 1 and returns 1; the next call writes
        ' at 2.
        If row = 0 Then
            excelArray(0, 0) = "LABEL"
            excelArray(0, 1) = "UNIT"
            excelArray(0, 2) = "DEFINITION"
            excelArray(0, 3) = "NORMALIZATION EVENTS"
        End If
        row += 1

        excelArray(row, 0) = p.Label
        excelArray(row, 1) = p.OutputUnit
        excelArray(row, 2) = p.Description
        ' DirectCast requires every exported item to be a CalculatedParam; any other type raises
        ' InvalidCastException.
        excelArray(row, 3) = DirectCast(p, CalculatedParam).NormalizationString
    End Sub


    '' Update the dialog with the correct values
    Protected Overrides Sub DoUpdateGUIElements(ByRef SelectedObject As BaseClassAllVariables)
        Dim p As CalculatedParam = CType(SelectedObject, CalculatedParam)

        '' Set the Name of the Parameter
        ParamNameTextBox.Text = p.Label

        '' Export Options
        ExportParameterCB.Checked = p.MyExcelExport
        XMPExportCB.Checked = p.MyXMPExport

        '' Update the function drop down for the selected parameter
        FunctionGroupCB.SelectedItem = p.Group
        ' Resetting to -1 first guarantees that the next assignment raises SelectedIndexChanged,
        ' even when the previous parameter used the same index. That handler rebuilds the type
        ' combos, enabled states and units.
        FunctionCB.SelectedIndex = -1
        ' IndexOf gives -1 when the stored function is not in the group's list, which leaves
        ' nothing selected.
        FunctionCB.SelectedIndex = FunctionCB.Items.IndexOf(p.MyFunction)

        '' Update which parameters the parameter can depend on
        UpdateParamADropDown()
        ' The stored enum value is used directly as the index, relying on CombineStrings being in
        ' enum order.
        ParameterTimingDropDown.SelectedIndex = p.MyParamCombination

        '' Update what variables that the parameter calculation depends on
        TypeADropDown.SelectedIndex = TypeADropDown.Items.IndexOf(p.MyVariables(0).GetDefaultValue())
        TypeBDropDown.SelectedIndex = TypeBDropDown.Items.IndexOf(p.MyVariables(1).GetDefaultValue())
        ' The variable combos are refilled explicitly, because assigning an unchanged
        ' SelectedIndex above does not raise the change event.
        HandleTypeDropDown(TypeADropDown, VarADropDown)
        HandleTypeDropDown(TypeBDropDown, VarBDropDown)
        ' Selecting a variable fires HandleVarDropDown, which writes the variable back into
        ' MyVariables and refills the component and unit combos.
        VarADropDown.SelectedIndex = VarADropDown.Items.IndexOf(p.MyVariables(0).Label)
        VarBDropDown.SelectedIndex = VarBDropDown.Items.IndexOf(p.MyVariables(1).Label)
        ' Components are set after the variables because HandleVarDropDown replaces the component
        ' DataSource.
        CompADropDown.SelectedIndex = CompADropDown.Items.IndexOf(p.MyComponents(0))
        CompBDropDown.SelectedIndex = CompBDropDown.Items.IndexOf(p.MyComponents(1))

        '' Update which events that the parameter can depend on
        EventACombo.SelectedIndex = EventACombo.Items.IndexOf(p.MyEvents(0))
        EventBCombo.SelectedIndex = EventBCombo.Items.IndexOf(p.MyEvents(1))
        EventCCombo.SelectedIndex = EventCCombo.Items.IndexOf(p.MyEvents(2))
        EventDCombo.SelectedIndex = EventDCombo.Items.IndexOf(p.MyEvents(3))

        '' Update time-normalization
        StartEventCombo.SelectedIndex = StartEventCombo.Items.IndexOf(p.MyStartEvent)
        EndEventCombo.SelectedIndex = EndEventCombo.Items.IndexOf(p.MyEndEvent)
        ' Normalization shows as on only when both the start and end events were found in their
        ' combos. Unchecking the box fires TimeNormalizeCB_CheckedChanged, which resets both
        ' events on the parameter to UnknownEvent.Unknown.
        TimeNormalizeCB.Checked = (Not StartEventCombo.SelectedIndex < 0) AndAlso (Not EndEventCombo.SelectedIndex < 0)
        StartEventCombo.Enabled = TimeNormalizeCB.Checked
        EndEventCombo.Enabled = TimeNormalizeCB.Checked
    End Sub

    '' Find out which parameters we can use as a first dependency
    Private Sub UpdateParamADropDown()
        ' Candidates are every parameter except the selected one and GroupParam instances. The
        ' stored MyParam1Label is reselected by label, which fires the A handler and so rebuilds
        ' the B list.
        ParamACombo.Items.Clear()
        Dim thisParam As CalculatedParam = Nothing
        If Not MyListView.SelectedObject Is Nothing Then
            thisParam = CType(MyListView.SelectedObject, CalculatedParam)
        End If
        For Each par As BaseClassAllVariables In Globals.ParamList
            If par IsNot thisParam AndAlso TypeOf par IsNot GroupParam Then
                ParamACombo.Items.Add(par)
                If (Not thisParam Is Nothing) AndAlso par.Label = thisParam.MyParam1Label Then
                    ParamACombo.SelectedItem = par
                End If
            End If
        Next
    End Sub

    '' Find out which parameters we can use as a second dependency
    Private Sub UpdateParamBDropDown()
        ParamBCombo.Items.Clear()
        ' With no A choice the B list stays empty.
        If ParamACombo.SelectedItem Is Nothing Then Exit Sub

        Dim thisParamA As CalculatedParam = CType(ParamACombo.SelectedItem, CalculatedParam)
        Dim thisParam As CalculatedParam = Nothing
        If Not MyListView.SelectedObject Is Nothing Then
            thisParam = CType(MyListView.SelectedObject, CalculatedParam)
        End If
        For Each par As BaseClassAllVariables In Globals.ParamList
            ' B also excludes A's choice, so the two dependencies are always different parameters.
            If par IsNot thisParam AndAlso par IsNot thisParamA AndAlso TypeOf par IsNot GroupParam Then
                ParamBCombo.Items.Add(par)
                If (Not thisParam Is Nothing) AndAlso par.Label = thisParam.MyParam2Label Then
                    ParamBCombo.SelectedItem = par
                End If
            End If
        Next
    End Sub

    '' Update the units drop down combo
    Private Sub UpdateUnitDropDown()
        ' The unit list depends on the parameter's current default value. Callers therefore invoke
        ' this after changing the function, variables, dependencies or normalization.
        Dim p As CalculatedParam = CType(GetSelectedObject(), CalculatedParam)
        Dim oldUnit As String = p.OutputUnit

        '' Populate the new unit drop down
        UnitCombo.DataSource = Nothing
        UnitCombo.DataSource = p.GetDefaultValue().GetUnit().UnitStrings

        '' Try to get back to the original unit, otherwise select the first one
        Dim best_match As Integer = UnitCombo.Items.IndexOf(oldUnit)
        If best_match < 0 Then best_match = 0
        UnitCombo.SelectedIndex = best_match
    End Sub

    '' Name update
    Private Sub ParamNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParamNameTextBox.TextChanged
        ' This runs the uniqueness check on every keystroke, but the label is committed only on
        ' Leave.
        Globals.EnsureUniqueVariableName(GetSelectedObject(), Globals.ParamList, ParamNameTextBox)
    End Sub

    Private Sub ParamNameTextBox_TextLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParamNameTextBox.Leave
        ' Only a name that passes the check is written to the parameter, followed by a list
        ' refresh and re-sort.
        If Globals.EnsureUniqueVariableName(GetSelectedObject(), Globals.ParamList, ParamNameTextBox) Then
            CType(GetSelectedObject(), CalculatedParam).Label = ParamNameTextBox.Text
            UpdateListView()
            SortListView()
        End If
    End Sub

    '' Variable/component update 
    Private Sub TypeADropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeADropDown.SelectedIndexChanged
        HandleTypeDropDown(TypeADropDown, VarADropDown)
    End Sub

    Private Sub TypeBDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeBDropDown.SelectedIndexChanged
        HandleTypeDropDown(TypeBDropDown, VarBDropDown)
    End Sub
    Private Sub HandleTypeDropDown(ByRef typeDrop As ComboBox, ByVal varDrop As ComboBox)
        ' Clearing also drops the variable selection. Only current variables whose default value
        ' equals the chosen type are offered.
        varDrop.Items.Clear()
        For Each VarB As BaseClassAllVariables In Globals.CurrentVariablesList
            If VarB.GetDefaultValue().Equals(typeDrop.SelectedItem) Then
                varDrop.Items.Add(VarB)
            End If
        Next
        RefreshListView(False)
    End Sub

    Private Sub VarADropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VarADropDown.SelectedIndexChanged
        HandleVarDropDown(VarADropDown, CompADropDown)
    End Sub

    Private Sub VarBDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VarBDropDown.SelectedIndexChanged
        HandleVarDropDown(VarBDropDown, CompBDropDown)
    End Sub
    Private Sub HandleVarDropDown(ByRef varDrop As ComboBox, ByRef compDrop As ComboBox)
        ' Clearing the variable combo fires this handler with -1, so the writes below are skipped
        ' in that case.
        If varDrop.SelectedIndex >= 0 Then
            Dim v As VariableBase = CType(varDrop.SelectedItem, VariableBase)
            Dim p As CalculatedParam = CType(GetSelectedObject(), CalculatedParam)
            ' The stored component for this slot is captured before the rebind. Assigning a
            ' DataSource can select the first item and fire the component handler, which would
            ' overwrite MyComponents.
            Dim compVal As Object = p.MyComponents(0)
            If (varDrop Is VarBDropDown) Then compVal = p.MyComponents(1)
            ' The choices are the values of the component enum belonging to the variable's type.
            ' The combo is disabled when that enum has only one value.
            Dim arr As Array = System.Enum.GetValues(v.GetDefaultValue().GetComponentEnum())
            compDrop.DataSource = Nothing
            compDrop.DataSource = arr
            ' IndexOf gives -1 when the stored component is not a value of the new enum.
            compDrop.SelectedIndex = compDrop.Items.IndexOf(compVal)
            compDrop.Enabled = (arr.GetLength(0) > 1)
            ' The variable is stored only after the component combo has been rebuilt.
            If varDrop Is VarADropDown Then
                p.MyVariables(0) = CType(varDrop.SelectedItem, VariableBase)
            Else
                p.MyVariables(1) = CType(varDrop.SelectedItem, VariableBase)
            End If
        End If

        ' The value and unit combos are refreshed even when no variable is selected.
        UpdateValueEnumCombo()
        UpdateUnitDropDown()       '' Update according to the type of new variable
        RefreshListView(True)
    End Sub

    Private Sub CompADropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompADropDown.SelectedIndexChanged
        If CompADropDown.SelectedIndex >= 0 Then
            ' The component is stored as the enum value object taken from the bound array.
            CType(GetSelectedObject(), CalculatedParam).MyComponents(0) = CompADropDown.SelectedItem
            RefreshListView(True)
        End If
    End Sub

    Private Sub CompBDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompBDropDown.SelectedIndexChanged
        If CompBDropDown.SelectedIndex >= 0 Then
            CType(GetSelectedObject(), CalculatedParam).MyComponents(1) = CompBDropDown.SelectedItem
            RefreshListView(True)
        End If
    End Sub

    '' Update the enumeration
    Private Sub UpdateValueEnumCombo()
        Dim p As CalculatedParam = CType(GetSelectedObject(), CalculatedParam)
        ' The function's ValueEnum type decides whether the value controls are usable; ENotDefined
        ' disables both the text box and the combo.
        Dim enumType As Type = p.MyFunction.ValueEnum()
        ValueTB.Enabled = Not (enumType Is GetType(Globals.ENotDefined))
        ValueCB.Enabled = Not (enumType Is GetType(Globals.ENotDefined))
        If Not enumType Is Nothing Then
            ValueCB.Items.Clear()
            For Each value As Object In System.Enum.GetValues(enumType)
                ' Display strings are added in enum order, so a combo index equals an enum index.
                ' ValueCB_SelectedIndexChanged relies on that mapping.
                ValueCB.Items.Add(p.GetValueEnumDisplayString(value))
            Next
            ' The invariant culture is used so the number always uses a period as its decimal
            ' separator, whatever the locale.
            ValueTB.Text = p.MyValue.ToString(Globalization.NumberFormatInfo.InvariantInfo)
            ' Array.IndexOf returns -1 when the stored value is not in the enum, which leaves
            ' nothing selected.
            ValueCB.SelectedIndex = System.Array.IndexOf(System.Enum.GetValues(enumType), p.MyValueEnum)
        End If
    End Sub

    '' Change the type of function used to calc the parameter
    Private Sub FunctionGroupCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FunctionGroupCB.SelectedIndexChanged

        '' First clean out the drop down of functions
        FunctionCB.Items.Clear()

        '' Now update it
        Dim FunctionsList As List(Of BaseParamFunction) = BaseParamFunction.GetFunctionsList()
        ' Clearing FunctionCB fires its handler with -1, which only refreshes the list. Only
        ' functions whose Group equals the chosen group are then added.
        For Each Func As BaseParamFunction In FunctionsList
            If Func.Group = FunctionGroupCB.SelectedItem Then
                FunctionCB.Items.Add(Func)
            End If
        Next
    End Sub


    '' Update the GUI with the defined function
    Private Sub FunctionCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FunctionCB.SelectedIndexChanged
        If FunctionCB.SelectedIndex >= 0 Then

            '' First, update the function type
            Dim f As BaseParamFunction = CType(FunctionCB.SelectedItem, BaseParamFunction)
            ' The function is stored first so that UpdateValueEnumCombo and UpdateUnitDropDown
            ' read the new function.
            CType(GetSelectedObject(), CalculatedParam).MyFunction = f

            '' Update with what type of variables that we can use.
            TypeADropDown.Items.Clear()
            TypeBDropDown.Items.Clear()
            For Each t As BaseType In BaseTypes.TypeFactory
                ' The A and B type lists are filtered independently, using the function's own type
                ' rules.
                If f.CanUseTypeA(t) Then TypeADropDown.Items.Add(t)
                If f.CanUseTypeB(t) Then TypeBDropDown.Items.Add(t)
            Next
            TypeADropDown.DisplayMember = "Name"
            TypeBDropDown.DisplayMember = "Name"
            ' Selecting index 0 fires the type handlers, which refill the variable combos. This
            ' assumes the function accepts at least one type for each slot.
            TypeADropDown.SelectedIndex = 0
            TypeBDropDown.SelectedIndex = 0
            UpdateValueEnumCombo()

            '' Enable
            ParamGroupBox.Enabled = SW.IsEditing And TypeOf f Is FunctionsOfParametersBaseClass
            ' Example: a ParameterCount of 1 enables A only and disables both B and the timing
            ' combo, since timing combines two parameters. An EventCount of 3 enables events A
            ' through C.
            ParamACombo.Enabled = (f.ParameterCount > 0)
            ParamBCombo.Enabled = (f.ParameterCount > 1)
            ParameterTimingDropDown.Enabled = (f.ParameterCount > 1)
            EventGroupBox.Enabled = SW.IsEditing And (f.EventCount >= 1)
            EventACombo.Enabled = (f.EventCount >= 1)
            EventBCombo.Enabled = (f.EventCount >= 2)
            EventCCombo.Enabled = (f.EventCount >= 3)
            EventDCombo.Enabled = (f.EventCount >= 4)
            VarGroupBox.Enabled = (f.VariableCount > 0) And RemoveBtn.Enabled
            TypeADropDown.Enabled = (f.VariableCount > 0)
            VarADropDown.Enabled = (f.VariableCount > 0)
            CompADropDown.Enabled = (f.VariableCount > 0)
            TypeBDropDown.Enabled = (f.VariableCount > 1)
            VarBDropDown.Enabled = (f.VariableCount > 1)
            CompBDropDown.Enabled = (f.VariableCount > 1)
            ' The start and end combos need both function support and a checked normalization box.
            StartEventCombo.Enabled = f.CanTimeNormalize() And TimeNormalizeCB.Checked
            EndEventCombo.Enabled = f.CanTimeNormalize() And TimeNormalizeCB.Checked
            TimeNormalizeCB.Enabled = f.CanTimeNormalize()

            ' Units are updated last, once the function and type state are settled.
            UpdateUnitDropDown()       '' Update according to the type of new function
        End If
        ' The list refresh runs even when no function is selected.
        RefreshListView(True)
    End Sub

    '' Events combos
    Private Sub EventACombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventACombo.SelectedIndexChanged
        If EventACombo.SelectedIndex >= 0 Then
            ' The selected template event is cast to EventClass and stored in the first event
            ' slot.
            CType(GetSelectedObject(), CalculatedParam).MyEvents(0) = CType(EventACombo.SelectedItem, EventClass)      '' Update
        End If
        RefreshListView(True)
    End Sub

    Private Sub EventBCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventBCombo.SelectedIndexChanged
        If EventBCombo.SelectedIndex >= 0 Then
            CType(GetSelectedObject(), CalculatedParam).MyEvents(1) = CType(EventBCombo.SelectedItem, EventClass)      '' Update
        End If
        RefreshListView(True)
    End Sub

    Private Sub EventCCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventCCombo.SelectedIndexChanged
        If EventCCombo.SelectedIndex >= 0 Then
            CType(GetSelectedObject(), CalculatedParam).MyEvents(2) = CType(EventCCombo.SelectedItem, EventClass)      '' Update
        End If
        RefreshListView(True)
    End Sub

    Private Sub EventDCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EventDCombo.SelectedIndexChanged
        If EventDCombo.SelectedIndex >= 0 Then
            CType(GetSelectedObject(), CalculatedParam).MyEvents(3) = CType(EventDCombo.SelectedItem, EventClass)      '' Update
        End If
        RefreshListView(True)
    End Sub

    '' What time should we normalize by?
    Private Sub StartEventCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartEventCombo.SelectedIndexChanged
        If StartEventCombo.SelectedIndex >= 0 Then
            CType(GetSelectedObject(), CalculatedParam).MyStartEvent = CType(StartEventCombo.SelectedItem, EventClass)      '' Update
        End If
        UpdateUnitDropDown() '' Depending on whether we normalize or not, the units will be different
        RefreshListView(True)
    End Sub

    Private Sub EndEventCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndEventCombo.SelectedIndexChanged
        If EndEventCombo.SelectedIndex >= 0 Then
            CType(GetSelectedObject(), CalculatedParam).MyEndEvent = CType(EndEventCombo.SelectedItem, EventClass)      '' Update
        End If
        UpdateUnitDropDown() '' Depending on whether we normalize or not, the units will be different
        RefreshListView(True)
    End Sub

    '' Should we normalize?
    Private Sub TimeNormalizeCB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimeNormalizeCB.CheckedChanged
        ' Unchecking writes UnknownEvent.Unknown to both events, but the combos keep their
        ' selections. Checking the box again copies the events still shown back into the
        ' parameter.
        Dim p As CalculatedParam = CType(GetSelectedObject(), CalculatedParam)
        If TimeNormalizeCB.Checked Then
            StartEventCombo.Enabled = True
            EndEventCombo.Enabled = True
            If StartEventCombo.SelectedIndex >= 0 Then
                p.MyStartEvent = CType(StartEventCombo.SelectedItem, EventClass)
            End If
            If EndEventCombo.SelectedIndex >= 0 Then
                p.MyEndEvent = CType(EndEventCombo.SelectedItem, EventClass)
            End If
        Else
            StartEventCombo.Enabled = False
            EndEventCombo.Enabled = False
            p.MyStartEvent = UnknownEvent.Unknown
            p.MyEndEvent = UnknownEvent.Unknown
        End If
        UpdateUnitDropDown() '' Depending on whether we normalize or not, the units will be different
        RefreshListView(True)
    End Sub

    '' Update the unit
    Private Sub UnitCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UnitCombo.SelectedIndexChanged
        If UnitCombo.SelectedIndex >= 0 Then
            ' The chosen unit string is stored as the parameter's OutputUnit.
            CType(GetSelectedObject(), CalculatedParam).OutputUnit = CStr(UnitCombo.SelectedItem)      '' Update
            RefreshListView(True)
        End If
    End Sub

    '' Parameter A update
    Private Sub ParamACombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParamACombo.SelectedIndexChanged
        If ParamACombo.SelectedIndex >= 0 Then
            ' Only the label of the chosen parameter is stored. The units are then refreshed, and
            ' the B list is rebuilt without the new A and its stored label reselected.
            CType(GetSelectedObject(), CalculatedParam).MyParam1Label = CType(ParamACombo.SelectedItem, ParamClass).Label
            UpdateUnitDropDown()
            UpdateParamBDropDown()
        End If
    End Sub

    '' Parameter B update
    Private Sub ParamBCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParamBCombo.SelectedIndexChanged
        If ParamBCombo.SelectedIndex >= 0 Then
            ' Stores the second dependency by label and refreshes the units.
            CType(GetSelectedObject(), CalculatedParam).MyParam2Label = CType(ParamBCombo.SelectedItem, ParamClass).Label
            UpdateUnitDropDown()
        End If
    End Sub

    '' Update how the parameter should be combined
    Private Sub ParameterTimingDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ParameterTimingDropDown.SelectedIndexChanged
        ' The combo position is cast directly to the combination enum.
        CType(GetSelectedObject(), CalculatedParam).MyParamCombination = CType(ParameterTimingDropDown.SelectedIndex, Globals.EParameterCombination)
    End Sub

    '' Update which value to use
    Private Sub ValueTB_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ValueTB.TextChanged
        ' The text is parsed and stored on every change, not only when editing finishes.
        CType(GetSelectedObject(), CalculatedParam).MyValue = Globals.GetDoubleFromTB(ValueTB)
        RefreshListView(True)
    End Sub

    Private Sub ValueCB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValueCB.SelectedIndexChanged
        If ValueCB.SelectedIndex >= 0 Then
            Dim p As CalculatedParam = CType(GetSelectedObject(), CalculatedParam)
            ' The index maps back to an enum value through the same GetValues order that filled
            ' the combo.
            p.MyValueEnum = System.Enum.GetValues(p.MyFunction.ValueEnum())(ValueCB.SelectedIndex)
            RefreshListView(True)
        End If
    End Sub

    '' Edit the groups
    Private Sub EditGroupBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditGroupBtn.Click
        ' Using disposes the modal group editor after it closes. The editor starts from
        ' SW.SelectedItem.
        Using d As New GroupParameterDefiner
            d.InitiallySelectedScheme = SW.SelectedItem
            d.ShowDialog()
        End Using
    End Sub

    Private Sub XMPExportCB_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles XMPExportCB.CheckedChanged
        ' The export flag is written immediately, without a list refresh.
        CType(GetSelectedObject(), CalculatedParam).MyXMPExport = XMPExportCB.Checked
    End Sub

    Private Sub ExportParameterCB_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ExportParameterCB.CheckedChanged
        ' The Excel export flag is likewise written immediately, without a list refresh.
        CType(GetSelectedObject(), CalculatedParam).MyExcelExport = ExportParameterCB.Checked
    End Sub
End Class
