' Edits input parameters (constants, points, vectors, Euler angles, static and subject parameters)
' inside a shared dialog base, which supplies the list, the selection and the scheme handling
' through overridden hooks. Selecting an item fills the editors through DoUpdateGUIElements, and
' edits flow back through the event handlers into the selected InputParameter before the list is
' refreshed. The type dropdown decides whether the value is one number or three components, and it
' locks the quantity for geometric types. The quantity combo in turn supplies the unit list, so a
' quantity must exist before a unit can be chosen.
Imports System.ComponentModel
Imports GlobalUtilities

Public Class ConstantDialog
   Inherits DialogBaseClass


   ''' <summary>
   ''' When bCopy is set, the copy constructor receives the current selection, so a selected
   ''' InputParameter is expected; otherwise an empty parameter is created.
   ''' </summary>
   Protected Overrides Function CreateNewItem(bCopy As Boolean) As BaseClassAllVariables
      Dim p As BaseClassAllVariables

      If bCopy Then
         p = New InputParameter(CType(GetSelectedObject(), InputParameter))
      Else
         p = New InputParameter
      End If

      Return p
   End Function

   Protected Overrides Function GetLabelTextBox() As TextBox
      Return ParameterNameTextBox
   End Function

   Protected Overrides Function GetListStateRegKey() As String
      Return "InputParamListViewState"
   End Function


   Protected Overrides Function AddObjectToList(ByRef obj As BaseClassAllVariables, ByVal IncludeAll As Boolean) As Boolean
      ' DefaultParameter objects pass the first TypeOf test but are still filtered out; anything
      ' that is not an InputParameter returns False.
      If TypeOf obj Is InputParameter AndAlso Not TypeOf obj Is DefaultParameter Then
         Return True
      End If

      Return False
   End Function

   Protected Overrides Function GetSchemeList() As Schemes.SchemeList
      Return InputSchemeList
   End Function

   Protected Overrides Sub DoUpdateGUIElements(ByRef SelectedObject As BaseClassAllVariables)
      Try

         ' The cast throws for a non-InputParameter selection, and the empty Catch swallows that
         ' and any other failure, which can leave some controls updated and others not.
         Dim par As InputParameter = CType(SelectedObject, InputParameter)
         Dim bt As BaseType

         'Update labels
         ParameterNameTextBox.Text = par.Label

         ' Update type dropdown
         TypeDropDown.SelectedIndex = TypeDropDown.Items.IndexOf(GetXMLDefFromVariable(par))

         ' get current value in standard units
         bt = par.Value

         'update quantity and unit combos

         QuantityCombo.SelectedIndex = QuantityCombo.Items.IndexOf(bt.GetUnit())
         ' QuantityCombo is set first because its change handler reloads UnitDropDown with that
         ' quantity's unit strings; only after that reload can OutputUnit be found in the list.
         UnitDropDown.SelectedIndex = UnitDropDown.Items.IndexOf(par.OutputUnit)

         If (TypeOf bt Is Base1D) Then
            ' Text uses invariant formatting, so a period is the decimal separator on any locale.
            ValueTB.Text = CType(bt, Base1D).GetValue(par.OutputUnit).ToString(Globalization.NumberFormatInfo.InvariantInfo)
         ElseIf (TypeOf bt Is Base3D) Then
            ' Each component is converted on its own from the value's unit to OutputUnit.
            ValueXTB.Text = bt.GetUnit().ConvertTo(CType(bt, Base3D).X, par.OutputUnit).ToString(Globalization.NumberFormatInfo.InvariantInfo)
            ValueYTB.Text = bt.GetUnit().ConvertTo(CType(bt, Base3D).Y, par.OutputUnit).ToString(Globalization.NumberFormatInfo.InvariantInfo)
            ValueZTB.Text = bt.GetUnit().ConvertTo(CType(bt, Base3D).Z, par.OutputUnit).ToString(Globalization.NumberFormatInfo.InvariantInfo)
         End If

      Catch ex As Exception

      End Try
   End Sub

   Private Sub DialogConstant_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      Initialize()

      'populate input parameter type drop down
      For Each xml As XElement In XMLDefs.InputParamTypeXML.Elements()
         TypeDropDown.Items.Add(xml)
      Next
      ' Items are XElements: the element text is shown, while the element name serves as the type
      ' key.
      TypeDropDown.DisplayMember = "Value"
      TypeDropDown.SelectedIndex = 0

      'populate quantity drop down
      QuantityCombo.DisplayMember = "Description"
      ' Binding a non-empty source selects its first quantity and fires
      ' QuantityCombo_SelectedIndexChanged, which fills the unit list.
      QuantityCombo.DataSource = BaseUnit.UnitFactory
   End Sub

   Public Overrides Sub Initialize()

      ' Hands the current variable list and the input scheme list to the base, with a fresh scheme
      ' named DefaultName.
      MyBaseLoad(CurrentVariablesList, InputSchemeList, New InputParamScheme(DefaultName))

      ' Without a trial, the measurement combo stays unbound, so UseBtn has nothing to apply.
      If CurrentTrial IsNot Nothing Then
         SubjectMeasurementCB.DataSource = CurrentTrial.SubjectMeasurements
      End If
   End Sub


   ''' <summary>
   ''' Matches the enum name against the element's local name, so ParameterType ConstantPoint finds
   ''' the ConstantPoint element; when nothing matches, the first element is returned instead of
   ''' Nothing.
   ''' </summary>
   Private Function GetXMLDefFromVariable(ByRef par As InputParameter) As XElement
      For Each xml As XElement In XMLDefs.InputParamTypeXML.Elements()
         If par.ParameterType.ToString() = xml.Name.LocalName Then
            Return xml
         End If
      Next
      Return XMLDefs.InputParamTypeXML.Elements()(0)
   End Function

   Protected Overrides Sub SetEnabledStatus()
      MyBase.SetEnabledStatus()
      ' The parameter editors follow the base's editability check for the current selection.
      DefineInputParamGroupBox.Enabled = IsSelectionEditable()
   End Sub

   Private Sub ParameterNameTextBox_TextChanged(sender As Object, e As EventArgs) Handles ParameterNameTextBox.TextChanged
      ' This only runs the uniqueness check while typing; the label itself is committed on Leave.
      EnsureUniqueVariableName(GetSelectedObject(), CurrentVariablesList, ParameterNameTextBox)
   End Sub

   Private Sub ParameterNameTextBox_TextLeave(sender As Object, e As EventArgs) Handles ParameterNameTextBox.Leave
      SetCurrentVariableNameFromTextbox()
   End Sub

   Private Sub SetCurrentVariableNameFromTextbox()
      ' The label changes only when the name is unique; the list is then redrawn and re-sorted
      ' because the label is its display and sort text.
      If (EnsureUniqueVariableName(GetSelectedObject(), CurrentVariablesList, ParameterNameTextBox)) Then
         GetSelectedObject().Label = ParameterNameTextBox.Text
         UpdateListView()
         SortListView()
      End If
   End Sub

   Private Sub TypeDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TypeDropDown.SelectedIndexChanged
      If TypeDropDown.SelectedIndex >= 0 Then
         Dim variableXML As System.Xml.Linq.XElement = CType(TypeDropDown.SelectedItem, System.Xml.Linq.XElement)
         ' The element name must equal an EParameterType member name, or Enum.Parse throws.
         Dim ptype As Globals.EParameterType = CType([Enum].Parse(GetType(Globals.EParameterType), GetString(variableXML.Name.LocalName, "")), Globals.EParameterType)
         Dim p As InputParameter = CType(GetSelectedObject(), InputParameter)
         Dim bEnableValueTB As Boolean = True
         ' A type not handled below keeps UnknownType.Unknown as the new value.
         Dim bs As BaseType = UnknownType.Unknown

         ' Geometric types lock the quantity and switch to the X/Y/Z boxes; the scalar types
         ' unlock the quantity and use the single box.
         Select Case ptype
            Case Globals.EParameterType.ConstantEulerAngle
               QuantityCombo.SelectedItem = BaseUnit.Angle
               QuantityCombo.Enabled = False
               bs = New EulerAngle
               bEnableValueTB = False
            Case Globals.EParameterType.ConstantPoint
               QuantityCombo.SelectedItem = BaseUnit.Length
               QuantityCombo.Enabled = False
               bs = New Point
               bEnableValueTB = False
            Case Globals.EParameterType.ConstantVector
               QuantityCombo.SelectedItem = BaseUnit.Length
               QuantityCombo.Enabled = False
               bs = New Vector
               bEnableValueTB = False
            Case Globals.EParameterType.ConstantParameter, Globals.EParameterType.StaticParameter, Globals.EParameterType.SubjectParameter
               bEnableValueTB = True
               QuantityCombo.Enabled = True
               bs = New Number
         End Select

         ' The old value is carried over by writing it to a string and parsing that string into
         ' the new value type.
         bs.ExtractValueFromString(p.Value.GetValueString(True))
         p.Value = bs

         ValueTB.Enabled = bEnableValueTB
         ValueXTB.Enabled = Not bEnableValueTB
         ValueYTB.Enabled = Not bEnableValueTB
         ValueZTB.Enabled = Not bEnableValueTB

         CType(GetSelectedObject(), InputParameter).ParameterType = ptype
         RefreshListView(False)
      End If
   End Sub

   Private Sub ValueTB_TextChanged(sender As Object, e As EventArgs) Handles ValueTB.TextChanged
      SetVariableValue()
   End Sub

   Private Sub ValueXTB_TextChanged(sender As Object, e As EventArgs) Handles ValueXTB.TextChanged
      SetVariableValue()
   End Sub

   Private Sub ValueYTB_TextChanged(sender As Object, e As EventArgs) Handles ValueYTB.TextChanged
      SetVariableValue()
   End Sub

   Private Sub ValueZTB_TextChanged(sender As Object, e As EventArgs) Handles ValueZTB.TextChanged
      SetVariableValue()
   End Sub

   Protected Overrides Function GetSchemeType() As Globals.SchemeType
      Return SchemeType.InputVariableScheme
   End Function

   Private Sub SetVariableValue()

      'check the combo and don't update if not initialized
      If UnitDropDown.SelectedItem IsNot Nothing AndAlso MyUpdatingGUIElements = False Then
         Dim par As InputParameter = CType(GetSelectedObject(), InputParameter)
         ' The numbers are read as being in the newly chosen unit, not converted. With 10 shown in
         ' mm, switching to cm stores 10 cm.
         par.OutputUnit = CStr(UnitDropDown.SelectedItem)
         If TypeOf par.Value Is Base1D Then
            Dim val(0) As Double
            val(0) = GetDoubleFromTB(ValueTB)
            par.Value.SetValue(val, par.OutputUnit)
         ElseIf TypeOf par.Value Is Base3D Then
            Dim val(2) As Double
            val(0) = GetDoubleFromTB(ValueXTB)
            val(1) = GetDoubleFromTB(ValueYTB)
            val(2) = GetDoubleFromTB(ValueZTB)
            par.Value.SetValue(val, par.OutputUnit)
         End If

         RefreshListView(False)
      End If
   End Sub

   Private Sub UnitDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UnitDropDown.SelectedIndexChanged
      ' SetVariableValue casts the selection, so it runs only when something is selected.
      If HasSelection() Then
         SetVariableValue()
      End If
   End Sub

   Private Sub QuantityCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles QuantityCombo.SelectedIndexChanged
      ' Clearing the source first leaves no unit selected when no quantity is chosen, which makes
      ' SetVariableValue do nothing.
      UnitDropDown.DataSource = Nothing

      If (QuantityCombo.SelectedIndex >= 0) Then
         Dim q As BaseUnit = CType(QuantityCombo.SelectedItem, BaseUnit)
         UnitDropDown.DataSource = q.UnitStrings
      End If
   End Sub


   Protected Overrides Sub ExportSchemeToExcel(ByRef row As Integer, ByRef p As BaseClassAllVariables, ByRef excelArray(,) As Object)
      ' The header goes in row 0 only on the first call. Row is ByRef and advanced before each
      ' write, so the first item lands in row 1 and the caller's counter moves along.
      If row = 0 Then
         excelArray(0, 0) = "LABEL"
         excelArray(0, 1) = "TYPE"
         excelArray(0, 2) = "VALUE"
         excelArray(0, 3) = "UNIT"
      End If

      row += 1
      excelArray(row, 0) = p.Label
      excelArray(row, 1) = p.TypeString
      excelArray(row, 2) = CType(p, InputParameter).OutputValue
      excelArray(row, 3) = p.OutputUnit

   End Sub

   ''' <summary>
   ''' Pairs a lowercase name token with the quantity to choose when a measurement name contains it.
   ''' </summary>
   Private Structure AutoAssoc
      Dim Token As String
      Dim Quantity As BaseUnit
   End Structure

   Private Sub UseBtn_Click(sender As Object, e As EventArgs) Handles UseBtn.Click
      Dim assocs() As AutoAssoc = New AutoAssoc() _
            {
               New AutoAssoc() With {.Token = "length", .Quantity = BaseUnit.Length},
               New AutoAssoc() With {.Token = "width", .Quantity = BaseUnit.Length},
               New AutoAssoc() With {.Token = "diameter", .Quantity = BaseUnit.Length},
               New AutoAssoc() With {.Token = "height", .Quantity = BaseUnit.Length},
               New AutoAssoc() With {.Token = "distance", .Quantity = BaseUnit.Length},
               New AutoAssoc() With {.Token = "weight", .Quantity = BaseUnit.Weight},
               New AutoAssoc() With {.Token = "mass", .Quantity = BaseUnit.Weight},
               New AutoAssoc() With {.Token = "rotation", .Quantity = BaseUnit.Angle},
               New AutoAssoc() With {.Token = "flexion", .Quantity = BaseUnit.Angle},
               New AutoAssoc() With {.Token = "extension", .Quantity = BaseUnit.Angle},
               New AutoAssoc() With {.Token = "abduction", .Quantity = BaseUnit.Angle},
               New AutoAssoc() With {.Token = "adduction", .Quantity = BaseUnit.Angle},
               New AutoAssoc() With {.Token = "torsion", .Quantity = BaseUnit.Angle}
            }

      Try
         ' The order matters: the value is set before the type change, which re-parses the value
         ' into the new type, and the quantity is guessed last from the name.
         ParameterNameTextBox.Text = CStr(SubjectMeasurementCB.SelectedItem)

         ' A missing measurement key or a missing trial throws, and the empty Catch ends the whole
         ' fill quietly.
         ValueTB.Text = CurrentTrial.SubjectMeasurementValues(CStr(SubjectMeasurementCB.SelectedItem)).ToString(Globalization.NumberFormatInfo.InvariantInfo)

         TypeDropDown.SelectedItem = XMLDefs.InputParamTypeXML.Element("SubjectParameter")

         ' Every token is tested with no early exit, so the last match wins: "Knee flexion length"
         ' contains both "length" and "flexion" and ends up as Angle.
         For Each assoc As AutoAssoc In assocs
            If ParameterNameTextBox.Text.ToLower().Contains(assoc.Token) Then
               QuantityCombo.SelectedItem = assoc.Quantity
            End If
         Next

         ' The name is committed here because focus never leaves the textbox, so its Leave handler
         ' does not run.
         SetCurrentVariableNameFromTextbox()
      Catch ex As Exception

      End Try

   End Sub

   Private Sub SubjectMeasurementCB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SubjectMeasurementCB.SelectedIndexChanged
      ' This handler only enables the button and never disables it.
      If SubjectMeasurementCB.SelectedItem IsNot Nothing Then
         UseBtn.Enabled = True
      End If

   End Sub

End Class
