' A Windows Forms dialog that edits a parameter scheme held as XML: variables and template events
' whose labels match after GetNameWithoutContext are merged into pair objects, so one row stands
' for both. Load builds the pair lists and fills the combos. The NewScheme handler loads the
' chosen scheme into MyXML and refreshes the variable check states and function list. Each check,
' rename or add made by the user is written straight into MyXML. MyFunctionXML is a separate pool
' of distinct function definitions that is offered to every variable. Handlers that dereference
' MyXML without a test, such as SelectVariable, need a scheme to be loaded first.
Imports DataProviderLib
Imports GlobalUtilities.Utils
Imports GlobalUtilities.Schemes

Friend Class GroupParameterDefiner
    ''' <summary>
    ''' Read only in the Load handler, so it has to be set before the form is shown.
    ''' </summary>
    Public InitiallySelectedScheme As String = ""
    ''' <summary>
    ''' Holds a VariablePair for each matched couple and the bare variable for each unmatched one.
    ''' GenerateVariablePairs rebuilds it, and the filter handler copies it into VariableListBox.
    ''' </summary>
    Dim MyVariablePairList As New List(Of VariableBase)()
    ''' <summary>
    ''' Both lists hold the same objects. Each event combo gets its own list because two combos
    ''' bound to one list share a CurrencyManager, and choosing in one would then move the other.
    ''' </summary>
    Dim MyEventPairListA As New List(Of EventClass)()
    Dim MyEventPairListB As New List(Of EventClass)()
    ''' <summary>
    ''' Root of the selected scheme. It is Nothing until the NewScheme handler sets it, and edits
    ''' change it in place.
    ''' </summary>
    Dim MyXML As XElement
    ''' <summary>
    ''' Pool of function definitions shown in FunctionsListBox. UpdateSelectedVariables rebuilds it
    ''' from the variables' Functions children, and AddBtn_Click extends it.
    ''' </summary>
    Dim MyFunctionXML As New XElement("ParamFunctions")
    ''' <summary>
    ''' Wraps two variables with the same context-free name. Its label is that shared name.
    ''' </summary>
    Private Class VariablePair
        Inherits VariableBase

        Friend LeftVariable As VariableBase
        Friend RightVariable As VariableBase
        Friend LeftIdentifier As String
        Friend RightIdentifier As String

        ''' <summary>
        ''' The identifiers are the leading characters that the shared name does not cover. For
        ''' example, a 10-character label whose name without context has 6 characters gives the
        ''' label's first 4 characters. Labels whose names differ throw.
        ''' </summary>
        Public Sub New(ByRef left As VariableBase, ByRef right As VariableBase)
            MyBase.New()

            MyLabel = GetNameWithoutContext(left.Label)
            If GetNameWithoutContext(right.Label) <> MyLabel Then
                Throw New Exception("Invalid variable pair created")
            End If

            LeftVariable = left
            RightVariable = right

            LeftIdentifier = left.Label.Substring(0, left.Label.Length - MyLabel.Length)
            RightIdentifier = right.Label.Substring(0, right.Label.Length - MyLabel.Length)
        End Sub

        Public Overrides Function Count() As Integer
            Return 1
        End Function

        ''' <summary>
        ''' The pair exists only to group rows in the dialog, so values must be read from
        ''' LeftVariable or RightVariable.
        ''' </summary>
        Public Overrides Function GetValue(ByVal videoFrameNumber As Integer, Optional ByVal allowCache As Boolean = True) As BaseType
            Throw New Exception("GetValue() cannot be called on a variable pair")
        End Function

        ''' <summary>
        ''' The filter handler compares the type of this value, so a pair is filtered by its left
        ''' variable's type.
        ''' </summary>
        Public Overrides Function GetDefaultValue() As BaseType
            Return LeftVariable.GetDefaultValue
        End Function

        ''' <summary>
        ''' Gives the list text; a name "Knee" with identifiers "A" and "B" shows as "Knee(A/B)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyLabel & "(" & LeftIdentifier & "/" & RightIdentifier & ")"
        End Function
    End Class

    ''' <summary>
    ''' Same pairing for events, built with the Label event type. It keeps no identifiers.
    ''' </summary>
    Private Class EventPair
        Inherits EventClass

        Friend LeftEvent As EventClass
        Friend RightEvent As EventClass

        Public Sub New(ByRef left As EventClass, ByRef right As EventClass)
            MyBase.New(EEventTypes.Label)

            MyLabel = GetNameWithoutContext(left.Label)
            If GetNameWithoutContext(right.Label) <> MyLabel Then
                Throw New Exception("Invalid event pair created")
            End If

            LeftEvent = left
            RightEvent = right
        End Sub
    End Class

    ''' <summary>
    ''' Edits already live in the scheme XML, so closing with OK only reports the result.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each variable is skipped if it is already inside a pair. Otherwise only later indices are
    ''' searched, and the variable is paired with the first one that matches. For example, with
    ''' labels at 0, 2 and 3 sharing a name, 0 pairs with 2, 2 is then skipped, and 3 finds no later
    ''' match, so it is added alone.
    ''' </summary>
    Private Sub GenerateVariablePairs()
        Dim i As Integer
        Dim j As Integer
        Dim addVariable As Boolean
        Dim variableAdded As Boolean

        ' Cleared first, so that calling this again does not duplicate rows.
        MyVariablePairList.Clear()

        For i = 0 To CurrentVariablesList.Count - 1
            ' Only add one of the pair
            addVariable = True

            For Each var As VariableBase In MyVariablePairList
                If TypeOf var Is VariablePair Then
                    ' Compared by reference, so two distinct objects with equal labels still count
                    ' as different.
                    If CType(var, VariablePair).LeftVariable Is CurrentVariablesList.Item(i) OrElse _
                        CType(var, VariablePair).RightVariable Is CurrentVariablesList.Item(i) Then
                        addVariable = False
                        Exit For
                    End If
                End If
            Next

            If addVariable Then
                variableAdded = False

                ' Add this variable and its pair if it exists and isn't already added
                For j = i + 1 To CurrentVariablesList.Count - 1
                    If GetNameWithoutContext(CurrentVariablesList.Item(i).Label) = GetNameWithoutContext(CurrentVariablesList.Item(j).Label) Then
                        MyVariablePairList.Add(New VariablePair(CurrentVariablesList.Item(i), CurrentVariablesList.Item(j)))
                        variableAdded = True
                        Exit For
                    End If
                Next

                If Not variableAdded Then
                    MyVariablePairList.Add(CType(CurrentVariablesList.Item(i), VariableBase))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same matching as GenerateVariablePairs, except that each resulting entry goes into both
    ''' combo lists.
    ''' </summary>
    Private Sub GenerateEventPairs()
        Dim i As Integer
        Dim j As Integer
        Dim addEvent As Boolean
        Dim eventAdded As Boolean

        MyEventPairListA.Clear()
        MyEventPairListB.Clear()

        For i = 0 To TemplateEventList.Count - 1
            ' Only add one of the pair
            addEvent = True

            For Each ev As EventClass In MyEventPairListA
                If TypeOf ev Is EventPair Then
                    If CType(ev, EventPair).LeftEvent Is TemplateEventList.Item(i) OrElse _
                        CType(ev, EventPair).RightEvent Is TemplateEventList.Item(i) Then
                        addEvent = False
                        Exit For
                    End If
                End If
            Next

            If addEvent Then
                eventAdded = False

                ' Add this event and its pair if it exists and isn't already added
                For j = i + 1 To TemplateEventList.Count - 1
                    If GetNameWithoutContext(TemplateEventList.Item(i).Label) = GetNameWithoutContext(TemplateEventList.Item(j).Label) Then
                        ' One pair object is shared by both lists, so either combo can offer it.
                        Dim evP As New EventPair(TemplateEventList.Item(i), TemplateEventList.Item(j))
                        MyEventPairListA.Add(evP)
                        MyEventPairListB.Add(evP)
                        eventAdded = True
                        Exit For
                    End If
                Next

                If Not eventAdded Then
                    MyEventPairListA.Add(CType(TemplateEventList.Item(i), EventClass))
                    MyEventPairListB.Add(CType(TemplateEventList.Item(i), EventClass))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets each listed variable's check from its Selected attribute, with True as the fallback; a
    ''' variable with no entry in the scheme is left unchecked. It also rebuilds MyFunctionXML as
    ''' the union of all variables' function definitions.
    ''' </summary>
    Private Sub UpdateSelectedVariables()
        Dim i As Integer
        Dim cVar As VariableBase
        Dim xRoot As XElement

        If MyXML Is Nothing Then
            Exit Sub
        End If

        ' A fresh root, so that functions from a previously loaded scheme drop out.
        MyFunctionXML = New XElement("ParamFunctions")

        For i = 0 To VariableListBox.Items.Count - 1
            cVar = CType(VariableListBox.Items(i), VariableBase)
            xRoot = GetVariableXE(cVar)
            VariableListBox.SetItemChecked(i, If(xRoot Is Nothing, False, GetBoolean(xRoot.@Selected, True)))
            If xRoot IsNot Nothing Then
                For Each x As XElement In xRoot.Elements("Functions").Elements()
                    Dim isInList As Boolean = False
                    For Each y As XElement In MyFunctionXML.Elements()
                        ' Duplicates are judged by element name and text only, so definitions that
                        ' differ only in their attributes count as one.
                        If x.Name = y.Name AndAlso x.Value = y.Value Then
                            isInList = True
                            Exit For
                        End If
                    Next
                    If Not isInList Then
                        ' An element that already has a parent is copied by Add. The pool
                        ' therefore holds copies, and the variable's own Functions children stay
                        ' in place.
                        MyFunctionXML.Add(x)
                    End If
                Next
            End If
            UpdateFunctionListBox()
        Next
    End Sub

    ''' <summary>
    ''' The list items are the XElements themselves, and DisplayMember "Value" shows their text,
    ''' which AddBtn_Click sets to the description.
    ''' </summary>
    Private Sub UpdateFunctionListBox()
        Dim x As XElement

        FunctionsListBox.Items.Clear()
        If MyXML Is Nothing Then
            Exit Sub
        End If

        For Each x In MyFunctionXML.Elements
            FunctionsListBox.Items.Add(x)
        Next
        FunctionsListBox.DisplayMember = "Value"
    End Sub

    ''' <summary>
    ''' The pairs are built first because the event combos bind to their lists. Setting
    ''' VariableFilterCombo.SelectedIndex also runs the filter handler, which reads
    ''' MyVariablePairList.
    ''' </summary>
    Private Sub VariableDefiner_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GenerateVariablePairs()
        GenerateEventPairs()

        With QuantityCombo
            .DataSource = BaseUnit.UnitFactory
            .DisplayMember = "Description"
        End With

        For Each item As BaseType In BaseTypes.TypeFactory
            If TypeOf item Is Base3D Then
                VariableFilterCombo.Items.Add(item)
            End If
        Next
        VariableFilterCombo.DisplayMember = "Name"
        ' Throws if TypeFactory yields no Base3D types. Because MyXML is still Nothing here,
        ' UpdateSelectedVariables returns at once.
        VariableFilterCombo.SelectedIndex = 0

        EventACombo.DataSource = MyEventPairListA
        EventBCombo.DataSource = MyEventPairListB

        EventAThisOrOppCombo.DataSource = [Enum].GetValues(GetType(Globals.EnumThisOrOpposite))
        EventBThisOrOppCombo.DataSource = [Enum].GetValues(GetType(Globals.EnumThisOrOpposite))

        For Each item As BaseParamFunction In BaseParamFunction.GetFunctionsList()
            ' Only functions that use at least one variable and at most two events are listed,
            ' since the dialog has just two event combos. Setting SelectedIndex to 0 throws if
            ' none qualify.
            If item.VariableCount > 0 AndAlso item.EventCount <= 2 Then
                FunctionCombo.Items.Add(item)
            End If
        Next

        FunctionCombo.SelectedIndex = 0

        SW.Initialize(ParamSchemeList, New ParamScheme(DefaultName), "")
        ' InitiallySelectedScheme takes effect only here.
        SW.SelectedItem = InitiallySelectedScheme
    End Sub

    Private Sub SW_UpdateGUI(sender As Object, e As EventArgs) Handles SW.UpdateGUI
        SetEnabledStatus()
    End Sub

    Private Sub SW_NewScheme(sender As Object, e As SchemeWidget.NewSchemeEventArgs) Handles SW.NewScheme
        ' The scheme is loaded before its root is read, so MyXML holds the loaded content.
        ' UpdateSelectedVariables then rebuilds the pool and the list box from it.
        ParamSchemeList.GetScheme(SW.SelectedItem).Load()
        MyXML = ParamSchemeList.GetScheme(SW.SelectedItem).GetXMLRoot()
        SetEnabledStatus()

        UpdateFunctionListBox()
        UpdateSelectedVariables()
    End Sub

    ''' <summary>
    ''' All four edit groups follow one flag, so nothing can be edited outside editing mode.
    ''' </summary>
    Private Sub SetEnabledStatus()
        Dim val As Boolean = SW.IsEditing
        VarGroupBox.Enabled = val
        FuncGroupBox.Enabled = val
        NewFuncGroupBox.Enabled = val
        CompGroupBox.Enabled = val
    End Sub

    Private Sub FunctionCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FunctionCombo.SelectedIndexChanged
        Dim paramFunc As BaseParamFunction

        If FunctionCombo.SelectedIndex >= 0 Then
            paramFunc = CType(FunctionCombo.SelectedItem, BaseParamFunction)

            ' An EventCount of 0 disables both event combos, 1 enables A only, and 2 enables both.
            ' The side combos copy this, although the event combo handlers may set them again by
            ' pair type.
            EventACombo.Enabled = paramFunc.EventCount >= 1
            EventAThisOrOppCombo.Enabled = EventACombo.Enabled

            EventBCombo.Enabled = paramFunc.EventCount >= 2
            EventBThisOrOppCombo.Enabled = EventBCombo.Enabled
        End If
    End Sub

    Private Sub VariableFilterCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VariableFilterCombo.SelectedIndexChanged
        If VariableFilterCombo.SelectedIndex >= 0 Then
            VariableListBox.Items.Clear()
            For Each v As VariableBase In MyVariablePairList
                ' The exact runtime type must match, so a subclass of the filter type is not
                ' listed.
                If v.GetDefaultValue.GetType Is VariableFilterCombo.SelectedItem.GetType Then
                    VariableListBox.Items.Add(v)
                End If
            Next
            UpdateSelectedVariables()
        End If
    End Sub

    Private Sub VariableListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VariableListBox.SelectedIndexChanged
        If VariableListBox.SelectedItem IsNot Nothing Then
            SelectVariable(CType(VariableListBox.SelectedItem, VariableBase))
        End If
    End Sub

    Private Function GetVariableXE(ByVal var As VariableBase) As XElement
        ' Returns Nothing when the variable has no entry in the scheme yet. Found by local name,
        ' since a label such as "Lab Origin" is no XML name and cannot be asked for.
        Return MyXML.Elements().FirstOrDefault(Function(x) x.Name.LocalName = var.Label)
    End Function

    ''' <summary>
    ''' ItemCheck fires before the state changes, hence e.NewValue. Checking a variable that has no
    ''' entry writes nothing; SelectVariable later creates its entry without a Selected attribute,
    ''' which reads as True.
    ''' </summary>
    Private Sub VariableListBox_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles VariableListBox.ItemCheck
        ' The row being checked, which need not be the selected one: UpdateSelectedVariables sets every row.
        Dim xCur As XElement = GetVariableXE(CType(VariableListBox.Items(e.Index), VariableBase))
        If xCur IsNot Nothing Then
            xCur.@Selected = CStr(e.NewValue = CheckState.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Clears the component list and unchecks every function and output. If the selected row is
    ''' checked, it then finds or creates the variable's entry and mirrors that entry into the three
    ''' lists. Element and New XElement need var.Label to be a valid XML name.
    ''' </summary>
    Private Sub SelectVariable(ByRef var As VariableBase)
        Dim xRoot As XElement

        ComponentsListBox.Items.Clear()
        ' Clearing the selections first makes FunctionsListBox_ItemCheck and
        ' OutputListBox_ItemCheck skip, since both need a selected item. The check changes made
        ' below therefore only update the display and do not edit the XML.
        FunctionsListBox.SelectedItem = Nothing
        OutputListBox.SelectedItem = Nothing

        For i = 0 To FunctionsListBox.Items.Count - 1
            FunctionsListBox.SetItemChecked(i, False)
        Next
        For i = 0 To OutputListBox.Items.Count - 1
            OutputListBox.SetItemChecked(i, False)
        Next
        ' Clearing the lists before this test means that an unchecked variable shows empty lists.
        If VariableListBox.CheckedItems.IndexOf(VariableListBox.SelectedItem) < 0 Then
            ' Variable not checked
            Exit Sub
        End If
        xRoot = MyXML.Element(var.Label)
        If xRoot Is Nothing Then
            xRoot = New XElement(var.Label)
            If TypeOf var Is VariablePair Then
                With CType(var, VariablePair)
                    xRoot.@LeftIdentifier = .LeftIdentifier
                    xRoot.@RightIdentifier = .RightIdentifier
                End With
            End If
            ' A new entry gets three components, for example "HipX", "HipY" and "HipZ" for label
            ' "Hip", all selected, plus empty Functions and Output.
            xRoot.Add(New XElement("Components", New XElement(var.Label & "X", New XAttribute("Selected", "True")), _
                                   New XElement(var.Label & "Y", New XAttribute("Selected", "True")), _
                                   New XElement(var.Label & "Z", New XAttribute("Selected", "True"))))
            xRoot.Add(New XElement("Functions", ""))
            xRoot.Add(New XElement("Output", ""))
            MyXML.Add(xRoot)
        End If
        For Each x As XElement In xRoot.Elements("Components").Elements()
            ' The items are the component elements themselves, so renaming and checking act
            ' directly on the scheme XML. DisplayMember "Name" shows the element name.
            ComponentsListBox.Items.Add(x, GetBoolean(x.@Selected, True))
        Next
        For i = 0 To FunctionsListBox.Items.Count - 1
            Dim f As XElement = CType(FunctionsListBox.Items(i), XElement)
            For Each x As XElement In xRoot.Elements("Functions").Elements()
                ' Functions are matched by text value only, the same key that
                ' FunctionsListBox_ItemCheck uses to remove them.
                If x.Value = f.Value Then
                    FunctionsListBox.SetItemChecked(i, True)
                    Exit For
                End If
            Next
        Next
        For Each x As XElement In xRoot.Elements("Output").Elements()
            For i = 0 To OutputListBox.Items.Count - 1
                ' Output entries are matched to list items by element local name.
                If x.Name.LocalName = OutputListBox.Items(i) Then
                    OutputListBox.SetItemChecked(i, True)
                End If
            Next
        Next
        ComponentsListBox.DisplayMember = "Name"
    End Sub


    ''' <summary>
    ''' The rename box is active only while a component is selected, and it starts with that
    ''' component's element name.
    ''' </summary>
    Private Sub ComponentsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComponentsListBox.SelectedIndexChanged
        If ComponentsListBox.SelectedItem Is Nothing Then
            ComponentNameTB.Text = ""
            ComponentNameTB.Enabled = False
        Else
            Dim x As XElement

            x = CType(ComponentsListBox.SelectedItem, XElement)
            ComponentNameTB.Text = x.Name.LocalName
            ComponentNameTB.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes to the selected component rather than to the row at e.Index. The value is stored as
    ''' "True" or "False", which GetBoolean reads back in SelectVariable.
    ''' </summary>
    Private Sub ComponentsListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles ComponentsListBox.ItemCheck
        Dim x As XElement

        If ComponentsListBox.SelectedItem IsNot Nothing Then
            x = CType(ComponentsListBox.SelectedItem, XElement)
            If e.NewValue = CheckState.Checked Then
                x.@Selected = CStr(True)
            Else
                x.@Selected = CStr(False)
            End If
        End If
    End Sub

    Private Sub ComponentNameTB_TextChanged(sender As Object, e As EventArgs) Handles ComponentNameTB.TextChanged
        If ComponentsListBox.SelectedItem IsNot Nothing AndAlso Xml.XmlReader.IsName(ComponentNameTB.Text) AndAlso Not ComponentNameTB.Text.Contains(":") Then
            ' Renaming the element renames the component in the scheme XML. An empty or otherwise
            ' invalid XML name, or one with a colon, as while a name is retyped, leaves the last
            ' valid name.
            CType(ComponentsListBox.SelectedItem, XElement).Name = ComponentNameTB.Text
        End If
    End Sub


    ''' <summary>
    ''' The side combo is enabled only when the chosen entry is an EventPair; a single event
    ''' disables it.
    ''' </summary>
    Private Sub EventACombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EventACombo.SelectedIndexChanged
        If EventACombo.SelectedItem IsNot Nothing Then
            EventAThisOrOppCombo.Enabled = TypeOf EventACombo.SelectedItem Is EventPair
        End If
    End Sub

    Private Sub EventBCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EventBCombo.SelectedIndexChanged
        If EventBCombo.SelectedItem IsNot Nothing Then
            EventBThisOrOppCombo.Enabled = TypeOf EventBCombo.SelectedItem Is EventPair
        End If
    End Sub

    ''' <summary>
    ''' Every combo must have a selected item, even a disabled one, because ToString is called on
    ''' each. The element stores the selections as attributes, and its text becomes a description.
    ''' For example, token "T1" and unit "s" give "T1 (s): " followed by the function description,
    ''' in which each EventAString or EventBString placeholder is replaced by the side text followed
    ''' by the event name.
    ''' </summary>
    Private Sub AddBtn_Click(sender As Object, e As EventArgs) Handles AddBtn.Click
        Dim paramFunc As BaseParamFunction
        Dim func As String
        Dim eAside As String
        Dim eA As String
        Dim eBside As String
        Dim eB As String
        Dim x As XElement
        Dim xNew As XElement
        Dim desc As String

        paramFunc = CType(FunctionCombo.SelectedItem, BaseParamFunction)
        func = paramFunc.ToString
        eAside = EventAThisOrOppCombo.SelectedItem.ToString
        eA = EventACombo.SelectedItem.ToString
        eBside = EventBThisOrOppCombo.SelectedItem.ToString
        eB = EventBCombo.SelectedItem.ToString

        x = <Function Name=<%= func %> EventASide=<%= eAside %> EventA=<%= eA %> EventBSide=<%= eBside %> EventB=<%= eB %> Token=<%= TokenTB.Text %> Unit=<%= UnitCombo.SelectedItem.ToString %>/>

        xNew = New XElement(x)
        desc = TokenTB.Text & " (" & UnitCombo.SelectedItem.ToString & "): " & paramFunc.Description
        desc = desc.Replace(XMLDefs.ParamFunctionDefinitionXML.@EventAString, eAside & eA)
        desc = desc.Replace(XMLDefs.ParamFunctionDefinitionXML.@EventBString, eBside & eB)
        ' Setting Value replaces the element's content and keeps its attributes.
        xNew.Value = desc
        ' The new function joins the pool and the list, but no variable uses it until its row is
        ' checked while that variable is selected.
        MyFunctionXML.Add(xNew)
        FunctionsListBox.Items.Add(xNew)
    End Sub

    ''' <summary>
    ''' A token is required before a function can be added.
    ''' </summary>
    Private Sub TokenTB_TextChanged(sender As Object, e As EventArgs) Handles TokenTB.TextChanged
        AddBtn.Enabled = Not String.IsNullOrEmpty(TokenTB.Text)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row is selected or when the selected variable has no entry yet.
    ''' </summary>
    Private Function GetSelectedVariableXML() As XElement
        If VariableListBox.SelectedItem Is Nothing Then
            Return Nothing
        Else
            With CType(VariableListBox.SelectedItem, VariableBase)
                Return MyXML.Element(.Label)
            End With
        End If
    End Function

    Private Sub FunctionsListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles FunctionsListBox.ItemCheck
        Dim xCur As XElement = GetSelectedVariableXML()

        If xCur IsNot Nothing AndAlso FunctionsListBox.SelectedItem IsNot Nothing Then
            Dim xFunc As XElement = CType(FunctionsListBox.SelectedItem, XElement)

            If e.NewValue = CheckState.Checked Then
                ' The pool element already has a parent, so Add stores a copy under the variable.
                xCur.Element("Functions").Add(xFunc)
            Else
                ' Unchecking removes every entry with the same text. The matches are copied with
                ' ToList before removal, because removing nodes while a lazy LINQ to XML query
                ' runs would cut the iteration short.
                Dim funcX = xCur.Elements("Functions").Elements().Where(Function(p) p.Value = xFunc.Value).Select(Function(p) p)
                If funcX.Count > 0 Then
                    For Each x As XElement In funcX.ToList()
                        x.Remove()
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub OutputListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles OutputListBox.ItemCheck
        Dim xCur As XElement = GetSelectedVariableXML()

        If xCur IsNot Nothing AndAlso OutputListBox.SelectedItem IsNot Nothing Then
            If e.NewValue = CheckState.Checked Then
                ' Each output is one child element named after the list item, added only if
                ' absent. The name must be a valid XML name.
                If xCur.Element("Output").Element(OutputListBox.SelectedItem.ToString) Is Nothing Then
                    xCur.Element("Output").Add(New XElement(OutputListBox.SelectedItem.ToString))
                End If
            Else
                If xCur.Element("Output").Element(OutputListBox.SelectedItem.ToString) IsNot Nothing Then
                    xCur.Element("Output").Element(OutputListBox.SelectedItem.ToString).Remove()
                End If
            End If

        End If
    End Sub

    Private Sub QuantityCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles QuantityCombo.SelectedIndexChanged
        If QuantityCombo.SelectedIndex >= 0 Then
            UnitCombo.DataSource = Nothing
            ' The unit choices follow the selected quantity. AddBtn_Click reads the chosen unit
            ' for the Unit attribute and the description.
            UnitCombo.DataSource = CType(QuantityCombo.SelectedItem, BaseUnit).UnitStrings
        End If
    End Sub

    Private Sub UnitCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles UnitCombo.SelectedIndexChanged
        Dim xCur As XElement = GetSelectedVariableXML()
    End Sub

    Private Sub FunctionsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FunctionsListBox.SelectedIndexChanged
        ' Remove is available only while a function row is selected.
        Me.RemoveBtn.Enabled = Me.FunctionsListBox.SelectedItem IsNot Nothing
    End Sub

    Private Sub RemoveBtn_Click(sender As Object, e As EventArgs) Handles RemoveBtn.Click
        ' Only the list row goes. MyFunctionXML and the variables' entries are left as they are,
        ' so UpdateFunctionListBox shows the function again whenever it is still in the pool.
        FunctionsListBox.Items.Remove(Me.FunctionsListBox.SelectedItem)
    End Sub

End Class
