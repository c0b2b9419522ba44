Imports System.IO
Imports DataProviderLib
Imports ParameterCalculator

' Mono's WinForms can crash when forms are used from two test threads at once, so test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens the scheme dialogs in a shown form on a trial loaded through the Calculator, and answers their modal boxes.</summary>
Friend Module DialogFixture
    ''' <summary>Runs act; the first modal form of that type name it opens is handed to work, which closes it.</summary>
    Friend Sub OnModal(kind As String, act As Action, work As Action(Of Form))
        ' Set on the first match, so work runs only once even if another tick is already queued
        ' when the timer stops.
        Dim done = False
        ' A WinForms timer ticks on the UI thread, and its ticks still arrive while act is blocked
        ' in a modal message loop. That is how work reaches the modal form.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' Forms are matched by type name and visibility; the last one
                                   ' opened wins, which is the newest modal form.
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.GetType.Name = kind AndAlso x.Visible)
                                   If f Is Nothing OrElse done Then Return
                                   done = True : t.Stop() : work(f)
                               End Sub
            ' The timer must be running before act, because act does not return until work has
            ' closed the form.
            t.Start() : act()
        End Using
    End Sub

    ''' <summary>Runs act, answers its message box with the button of that text and gives the box's caption.</summary>
    Friend Function Answer(button As String, act As Action) As String
        ' Stays Nothing if act opened no message box.
        Dim said As String = Nothing
        OnModal("MessageBoxForm", act, Sub(f)
                                           said = f.Text
                                           ' Clicking the named button closes the box and lets act
                                           ' return. First throws if no button has that text.
                                           f.Controls.OfType(Of Button).First(Function(b) b.Text = button).PerformClick()
                                       End Sub)
        Return said
    End Function

    ''' <summary>Subject S at 100 Hz, 21 frames: LKNE moves 1000 mm/s and RKNE 1500 mm/s along X, 100 mm either side of the
    ''' ankles; the subject file holds LegLength.</summary>
    Friend Function Walk() As DataProvider
        ' A fresh folder per trial keeps the S.mp and Walk.c3d files of different tests apart.
        Dim dir = Path.Combine(Folder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The subject file beside the trial supplies LegLength, which the constant dialog test
        ' reads back as 912.5.
        File.WriteAllText(Path.Combine(dir, "S.mp"), "$LegLength = 912.5" & vbLf)
        ' Pairs a marker label with its position in mm, given as a function of time in seconds.
        Dim M = Function(name As String, p As Func(Of Double, Double())) Tuple.Create(name, p)
        ' 21 frames at 100 Hz run from 0 to 0.2 s. At 0.16 s LKNE is at X 160, 160 mm from LANK;
        ' at 0.11 s RKNE is at X 165.
        Return WriteTrial(Path.Combine(dir, "Walk.c3d"), 21, M("LKNE", Function(t) {1000 * t, 100, 0}), M("LANK", Function(t) {0, 100, 0}),
                          M("RKNE", Function(t) {1500 * t, -100, 0}), M("RANK", Function(t) {0, -100, 0}))
    End Function

    ''' <summary>Saves a scheme file where the scheme class of that kind reads it; the next Calculator loads it.</summary>
    Friend Sub SaveScheme(kind As String, name As String, xml As String)
        Dim dir = Path.Combine(Folder, kind & "Schemes")
        Directory.CreateDirectory(dir)
        ' Folders are named kind plus Schemes. The extension is kind plus Scheme, except that
        ' Variable uses VarScheme: Variable gives VariableSchemes/name.VarScheme and Param gives
        ' ParamSchemes/name.ParamScheme.
        File.WriteAllText(Path.Combine(dir, name & "." & If(kind = "Variable", "Var", kind) & "Scheme"), xml)
    End Sub

    ''' <summary>The Calculator the last dialog was opened with.</summary>
    Friend Host As Calculator

    ''' <summary>As a host does: the Calculator takes the trial and sets the dialog up on the named schemes; the dialog is shown.
    ''' A message box nobody answers is closed after two seconds, and disposing the dialog then fails the test.</summary>
    Friend Function Open(Of T As DialogBaseClass)(dlg As T, scheme As String, Optional others As String = Nothing) As T
        ' The form is sized so the docked dialog has room for its controls.
        Dim calc = NewCalculator(), f As New Form With {.Width = 1100, .Height = 750}
        Host = calc
        ' The watchdog closes a message box it finds on two ticks in a row and keeps its caption
        ' in stray. A box that has changed between ticks is only remembered.
        Dim dog As New Timer With {.Interval = 2000}, seen As Form = Nothing, stray As New List(Of String)
        AddHandler dog.Tick, Sub()
                                 Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType.Name = "MessageBoxForm")
                                 If box IsNot Nothing AndAlso box Is seen Then stray.Add(box.Text) : box.Close()
                                 seen = box
                             End Sub
        dog.Start()
        ' The trial reaches the Calculator before InitDialog, so the dialog is set up with the
        ' trial's labels.
        calc.ExportTrial(Walk())
        ' All four scheme slots take others when it is given, else scheme, and then the dialog's
        ' own slot takes scheme. Open(ParameterDialog, Name & "g", Name) gives Name, Name, Name,
        ' Name & "g", in InitDialog's order: constant, variable, event, parameter.
        Dim s = Enumerable.Repeat(If(others, scheme), 4).ToArray()
        s(Array.IndexOf({"ConstantDialog", "VariableDialog", "EventDialog", "ParameterDialog"}, dlg.GetType.Name)) = scheme
        calc.InitDialog(dlg, s(0), s(1), s(2), s(3))
        dlg.Dock = DockStyle.Fill
        f.Controls.Add(dlg)
        ' Disposing the dialog, as each test's Using does, stops the watchdog and closes the form.
        ' It then fails the test if any box was closed unanswered.
        AddHandler dlg.Disposed, Sub()
                                     dog.Dispose() : f.Dispose()
                                     Assert.Empty(stray)
                                 End Sub
        ' Showing the form and pumping messages lets the dialog finish loading before the test
        ' touches it.
        f.Show()
        Application.DoEvents()
        Return dlg
    End Function

    Friend Function Make(kind As String) As DialogBaseClass
        ' Builds a dialog from its class name in the ParameterCalculator namespace, for theories
        ' that receive the kind as text.
        Return CType(Activator.CreateInstance(GetType(DialogBaseClass).Assembly.GetType("ParameterCalculator." & kind)), DialogBaseClass)
    End Function

    Friend Function Btn(sw As Control, name As String) As Button
        ' Searches all nested controls; indexing 0 throws if no control has that name.
        Return CType(sw.Controls.Find(name, True)(0), Button)
    End Function

    Friend Sub Choose(c As ComboBox, text As String)
        ' FindStringExact gives -1 when no item matches, and the assertion then reports the
        ' missing text.
        Dim i = c.FindStringExact(text)
        Assert.True(i >= 0, text & " is not offered")
        c.SelectedIndex = i
    End Sub

    ''' <summary>Types into the box and leaves it, as the user does before going on.</summary>
    Friend Sub Type(tb As TextBox, text As String)
        ' Focusing first and then moving on fires the box's leave and validation handlers, where
        ' the dialog takes the typed value. DoEvents lets those focus changes run.
        tb.Focus() : tb.Text = text
        tb.FindForm().SelectNextControl(tb, True, True, True, True)
        Application.DoEvents()
    End Sub

    Friend Function Texts(c As ComboBox) As String()
        ' GetItemText gives each item's text as the combo shows it.
        Return c.Items.Cast(Of Object).Select(Function(i) c.GetItemText(i)).ToArray()
    End Function

    ''' <summary>The shown cells of the row labelled so, or Nothing.</summary>
    Friend Function Row(d As DialogBaseClass, label As String) As String()
        ' The first subitem is the item's own text, so a row starts with its label, as in
        ' RightHalf, Point, and so on.
        Return d.MyListView.Items.Cast(Of ListViewItem).Where(Function(i) i.Text = label).Select(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray()).FirstOrDefault()
    End Function

    Friend Function Pick(d As DialogBaseClass, label As String) As BaseClassAllVariables
        ' Each row's Tag holds its item. Selecting it and pumping messages fills the dialog's
        ' editors from it, and First throws if no item has the label.
        Dim v = d.MyListView.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Tag, BaseClassAllVariables)).First(Function(x) x.Label = label)
        d.MyListView.SelectedObject = v
        Application.DoEvents()
        Return v
    End Function
End Module

''' <summary>
''' Classes in the same collection never run at the same time.
''' </summary>
<Collection("Calculator")>
Public Class DialogTests
    Implements IDisposable
    ''' <summary>
    ''' Unique per test, since xUnit makes a new instance for each test. Every scheme a test saves
    ''' starts with it, so Dispose can find them all.
    ''' </summary>
    Private ReadOnly Name As String = "D" & Guid.NewGuid().ToString("N")

    ' LeftSpan (1000 mm/s) first exceeds 155 mm at 0.16 s, RightSpan (1500 mm/s) at 0.11 s.
    Public Sub New()
        ' Each of the four kinds gets a scheme called Name; LeftLen is a constant of 10 mm.
        SaveScheme("InputParam", Name, "<InputScheme><InputParameter Label=""LeftLen"" Type=""ConstantParameter"" Value=""10 mm"" Unit=""mm""/></InputScheme>")
        ' LeftReach takes LeftHalf as a calculated argument, which is why LeftHalf cannot be
        ' removed later.
        SaveScheme("Variable", Name, "<VariableScheme>" & Calc("LeftSpan", "DistBetween", Arg("LKNE"), Arg("LANK")) & Calc("RightSpan", "DistBetween", Arg("RKNE"), Arg("RANK")) &
            Calc("LeftHalf", "DefinePointHalf", Arg("LKNE"), Arg("LANK")) & Calc("LeftReach", "DistBetween", Arg("LeftHalf", "Calculated"), Arg("LKNE")) & "</VariableScheme>")
        ' Each event fires where its span first rises above 155 mm: LeftFar at 0.16 s and RightFar
        ' at 0.11 s.
        SaveScheme("Event", Name, "<EventScheme>" &
            "<CalculatedEvent Label=""LeftFar"" Type=""Custom"" Variable=""LeftSpan"" Definition=""ThresholdUp"" Threshold=""155""/>" &
            "<CalculatedEvent Label=""RightFar"" Type=""Custom"" Variable=""RightSpan"" Definition=""ThresholdUp"" Threshold=""155""/></EventScheme>")
        ' LeftMax is LeftSpan's maximum up to LeftFar, 160 mm on the Walk trial.
        SaveScheme("Param", Name, "<ParamScheme>" & Param("LeftMax", "MaximumValue", "Variable=""LeftSpan"" EventB=""LeftFar"" Unit=""mm""") & "</ParamScheme>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes every file whose name begins with Name, including the b, g, h and n schemes the
        ' tests save.
        For Each f In Directory.GetFiles(Folder, Name & "*", SearchOption.AllDirectories)
            File.Delete(f)
        Next
    End Sub

    <Theory, InlineData("ConstantDialog", "LeftLen"), InlineData("VariableDialog", "LeftSpan"), InlineData("EventDialog", "LeftFar"), InlineData("ParameterDialog", "LeftMax")>
    Public Sub OpensOnTheCalculatorsTrialWithItsColumnsAndImages(kind As String, item As String)
        Using d = Open(Make(kind), Name)
            Assert.Equal(Name, d.CurrentScheme)
            Assert.Equal(11, d.ButtonImages.Images.Count)
            ' The columns and their order come from the dialog's entry in the configuration XML.
            Assert.Equal(XMLDefs.ConfigDialogDefinitionXML.Element(kind).<Columns>.Elements.Select(Function(c) c.@Text), d.MyListView.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text))
            ' The scheme's item shows up as a row.
            Assert.NotNull(Row(d, item))
        End Using
    End Sub

    <Fact>
    Public Sub SchemeWidgetNamesSavesCancelsSelectsAndDeletesSchemes()
        Using d = Open(New ConstantDialog, Name)
            ' Snapshot of the scheme names before any change, to compare against later.
            Dim sw = d.SW, box = CType(sw.Controls.Find("DropDown", True)(0), ComboBox), schemes = Texts(box)
            Dim mine = Name & "n", file = Path.Combine(Folder, "InputParamSchemes", mine & ".InputParamScheme")
            ' Cancel (which takes the focus) while naming leaves no scheme.
            Btn(sw, "NewBtn").PerformClick()
            Btn(sw, "EditBtn").Focus() : Application.DoEvents()
            Btn(sw, "EditBtn").PerformClick()
            Assert.Equal(schemes, Texts(box))
            Btn(sw, "NewBtn").PerformClick()
            ' Name already exists and a/b holds a path separator, so each is refused with an Error
            ' box when Enter confirms it.
            For Each refused In {Name, "a/b"}
                box.Text = refused
                Assert.Equal("Error", Answer("OK", Sub() sw.HandleKeyDownPress(New KeyEventArgs(Keys.Enter))))
            Next
            Assert.Equal(schemes, Texts(box))
            box.Text = mine
            ' A new name confirmed with Enter creates the scheme and leaves it in edit mode.
            sw.HandleKeyDownPress(New KeyEventArgs(Keys.Enter))
            Assert.True(sw.IsEditing)
            d.AddBtn.PerformClick()
            Type(d.ParameterNameTextBox, "Speed")
            Btn(sw, "SaveBtn").PerformClick()
            ' Saving writes the scheme file, whose InputParameter holds the typed label.
            Assert.Equal("Speed", XDocument.Load(file).Root.<InputParameter>.@Label)
            ' An edit cancelled without saving is gone when the scheme is selected again.
            Btn(sw, "EditBtn").PerformClick()
            d.AddBtn.PerformClick()
            ' Leaving edit mode with an unsaved change asks Save?, and No throws the change away.
            Assert.Equal("Save?", Answer("No", Sub() Btn(sw, "EditBtn").PerformClick()))
            sw.SelectedItem = Name
            ' Switching schemes reloads each one from its file, so the added item is gone.
            Assert.Equal({"LeftLen"}, d.MyListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            sw.SelectedItem = mine
            Assert.Equal({"Speed"}, d.MyListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            ' Deleting after confirmation removes both the file and the name in the list.
            Assert.Equal("Confirm delete", Answer("OK", Sub() Btn(sw, "DeleteBtn").PerformClick()))
            Assert.False(IO.File.Exists(file))
            Assert.Equal(schemes, Texts(box))
        End Using
    End Sub

    <Fact>
    Public Sub ADialogGivenNoSchemeOpensOnTheDefaultSchemeWhereverItIsListed()
        Dim def = GlobalUtilities.Utils.DefaultName
        Using d = Open(New ConstantDialog, Name)
            ' The default scheme, deleted and made anew, comes last in the list.
            Dim sw = d.SW, box = CType(sw.Controls.Find("DropDown", True)(0), ComboBox)
            sw.SelectedItem = def
            Answer("OK", Sub() Btn(sw, "DeleteBtn").PerformClick())
            Btn(sw, "NewBtn").PerformClick()
            box.Text = def
            sw.HandleKeyDownPress(New KeyEventArgs(Keys.Enter))
            ' Made anew, the default comes after the scheme names already listed.
            Assert.Equal(def, Texts(box).Last)
            Using f As New Form, other As New ConstantDialog
                f.Controls.Add(other) : f.Show() : Application.DoEvents()
                ' A dialog that no Calculator has set up opens on the default scheme, even though
                ' it now sits at the end of the list.
                Assert.Equal(def, other.CurrentScheme)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AddsCopiesMirrorsRemovesAndUndoesItems()
        Using d = Open(New VariableDialog, Name)
            ' Items can only be added, copied or removed in edit mode.
            d.SW.EnterEditMode()
            Dim count = d.MyListView.Items.Count
            d.AddBtn.PerformClick()
            ' A new item starts with the placeholder label and is selected.
            Assert.Equal("<ENTER NAME>", CType(d.MyListView.SelectedObject, BaseClassAllVariables).Label)
            d.UndoBtn.PerformClick()
            Assert.Equal(count, d.MyListView.Items.Count)
            Pick(d, "LeftHalf")
            ' LeftReach uses LeftHalf, so removing LeftHalf is refused with a box.
            Assert.Equal("Cannot remove", Answer("OK", Sub() d.RemoveBtn.PerformClick()))
            d.CopyBtn.PerformClick()
            d.MirrorBtn.PerformClick()
            ' Mirroring the copy swaps Left for Right in its name and the knee and ankle markers
            ' in its definition.
            Assert.Equal({"RightHalf", "Point", "Halfway between RKNE and RANK"}, Row(d, "RightHalf"))
            d.UndoBtn.PerformClick()
            Assert.Null(Row(d, "RightHalf"))
            d.RedoBtn.PerformClick()
            ' After redo, two items are labelled LeftHalf: the original and its copy.
            Assert.Equal(2, d.MyListView.Items.Cast(Of ListViewItem).Count(Function(i) i.Text = "LeftHalf"))
            Pick(d, "LeftReach")
            d.RemoveBtn.PerformClick()
            Assert.Null(Row(d, "LeftReach"))
            d.UndoBtn.PerformClick()
            ' Undoing the removal brings LeftReach back with the same definition.
            Assert.Equal({"LeftReach", "Length", "Distance: LeftHalf to LKNE"}, Row(d, "LeftReach"))
        End Using
    End Sub

    <Fact>
    Public Sub RowsShowBaseItemsGreyAndReadOnlyMissingOnesRedAnnotationsAsTipsAndGroups()
        ' LXXX is not a marker of the trial.
        SaveScheme("Variable", Name & "b", "<VariableScheme>" & Calc("LeftGap", "DistBetween", Arg("LKNE"), Arg("LXXX")) & "</VariableScheme>")
        Using d = Open(New VariableDialog, Name & "b")
            d.SW.EnterEditMode()
            ' A scheme is not offered as its own base.
            Assert.DoesNotContain(Name & "b", Texts(d.BaseSchemeCombo))
            d.BaseSchemeCombo.SelectedItem = Name
            Dim colour = Function(label As String) d.MyListView.Items.Cast(Of ListViewItem).First(Function(i) i.Text = label).ForeColor
            ' Items from the base scheme are grey; LeftGap is red because one of its markers is
            ' missing from the trial.
            Assert.Equal({Drawing.Color.DarkGray, Drawing.Color.Red}, {colour("LeftSpan"), colour("LeftGap")})
            Pick(d, "LeftSpan")
            ' A base item can be neither removed nor redefined.
            Assert.False(d.RemoveBtn.Enabled Or d.DefineVariableGroupBox.Enabled)
            Pick(d, "LeftGap")
            d.AnnotationsTB.Text = "to be found"
            Dim tip = ""
            AddHandler d.MyListView.CellToolTipShowing, Sub(s, e) tip = e.Title & ": " & e.Text
            ' A point just inside the LeftGap row.
            Dim at = d.MyListView.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "LeftGap").Bounds.Location + New Drawing.Size(5, 3)
            ' OnMouseMove is protected, so it is called through reflection to make the list raise
            ' its cell tooltip without a real mouse.
            GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(d.MyListView, {New MouseEventArgs(MouseButtons.None, 0, at.X, at.Y, 0)})
            ' The tooltip shows the label as its title and the annotations as its text.
            Assert.Equal("LeftGap: to be found", tip)
            d.MyListView.Sort()
            ' Sorting groups the rows under four headers.
            Assert.Equal({"G", "H", "R", "S"}, d.MyListView.Groups.Cast(Of ListViewGroup).Select(Function(g) g.Header))
            Btn(d.SW, "SaveBtn").PerformClick()
            Dim saved = XDocument.Load(Path.Combine(Folder, "VariableSchemes", Name & "b.VarScheme")).Root
            ' Only the scheme's own item is saved, with its annotation; the merged base items are
            ' not.
            Assert.Equal({"LeftGap", "to be found"}, {saved.<Calculated>.Single.@Label, saved.<Calculated>.@Annotations})
        End Using
    End Sub

    <Fact>
    Public Sub ConstantDialogTakesAMeasurementAndSetsTypeQuantityUnitAndValue()
        Using d = Open(New ConstantDialog, Name)
            d.SW.EnterEditMode()
            d.AddBtn.PerformClick()
            d.SubjectMeasurementCB.SelectedItem = "LegLength"
            d.UseBtn.PerformClick()
            ' The measurement takes its value, 912.5, from S.mp, with type Subject Parameter and
            ' unit mm.
            Assert.Equal({"LegLength", "Subject Parameter", "mm", "912.5"}, Row(d, "LegLength"))
            d.AddBtn.PerformClick()
            Type(d.ParameterNameTextBox, "Offset")
            Choose(d.TypeDropDown, "Constant Point")
            ' A point has three value boxes, so the quantity and the single value box are turned
            ' off.
            Assert.False(d.QuantityCombo.Enabled Or d.ValueTB.Enabled)
            d.UnitDropDown.SelectedItem = "cm"
            d.ValueXTB.Text = "1.5" : d.ValueYTB.Text = "2" : d.ValueZTB.Text = "-3"
            Dim x = Pick(d, "Offset").SaveXML(False, False)
            ' Values entered in cm are stored in mm with two decimals, so 1.5 cm becomes 15.00,
            ' while the chosen unit is kept.
            Assert.Equal({"ConstantPoint", "15.00 20.00 -30.00 mm", "cm"}, {x.@Type, x.@Value, x.@Unit})
            d.AddBtn.PerformClick()
            Type(d.ParameterNameTextBox, "Load")
            Choose(d.TypeDropDown, "Constant Parameter")
            d.QuantityCombo.SelectedItem = BaseUnit.Weight
            d.UnitDropDown.SelectedItem = "g"
            d.ValueTB.Text = "250"
            ' The row shows the value in the chosen gram unit.
            Assert.Equal({"Load", "Constant Parameter", "g", "250"}, Row(d, "Load"))
        End Using
    End Sub

    <Fact>
    Public Sub VariableDialogDefinesAVariableAndTakesClickedLabels()
        Using d = Open(New VariableDialog, Name)
            d.SW.EnterEditMode()
            d.AddBtn.PerformClick()
            Type(d.ParameterNameTextBox, "LeftLine")
            Choose(d.CalcGroupDropDown, "Arithmetic")
            Choose(d.FunctionDropDown, Texts(d.FunctionDropDown).First(Function(f) f.StartsWith("Subtract")))
            Choose(d.V1TypeDropDown, "Point")
            Choose(d.V2TypeDropDown, "Point")
            ' Clicked labels fill the two point arguments in turn, LKNE first and then LANK.
            Host.LabelClicked("LKNE")
            Host.LabelClicked("LANK")
            Choose(d.V1CompDropDown, "X")
            Type(d.V1FactorTB, "2")
            d.V2TimeOptionDropDown.SelectedItem = ETimeOptions.Previous
            Choose(d.V2EventDropDown, "First Valid Frame")
            ' Index 3 gives the sign pattern +/-/-, saved as PNN.
            d.NegateCombo.SelectedIndex = 3
            d.ExportC3DCB.Checked = True
            Assert.Equal({"LeftLine", "Vector(+/-/-)", "Subtract: LKNE(X)*2 - LANK @ Previous First Valid Frame"}, Row(d, "LeftLine").Select(Function(c) c.Trim))
            Dim x = Pick(d, "LeftLine").SaveXML(False, False)
            Assert.Equal({"PNN", "True", "2", "X", "Previous"}, {x.@Negate, x.@WriteToC3D, x.<Variable>(0).@Factor, x.<Variable>(0).@Projection, x.<Variable>(1).@TimeOption})
        End Using
    End Sub

    <Fact>
    Public Sub EventDialogDefinesAnEventUnderAFreeName()
        Using d = Open(New EventDialog, Name)
            d.SW.EnterEditMode()
            d.AddBtn.PerformClick()
            Dim ev = CType(d.MyListView.SelectedObject, CalculatedEvent)
            Type(d.EventNameTextBox, "LeftFar")
            ' LeftFar already exists in the scheme, so typing it leaves the label at its default.
            Assert.Equal("Custom Event", ev.Label)
            Type(d.EventNameTextBox, "LeftPeak")
            Choose(d.TypeDropDown, "Point")
            Choose(d.VarDropDown, "LeftHalf")
            Choose(d.CompDropDown, "X")
            d.CrossesThresholdRB.Checked = True
            d.DirectionCombo.SelectedIndex = 1
            d.ThresholdTB.Text = "25"
            d.ThresholdDefCB.SelectedIndex = 1
            d.BetweenEventsCB.Checked = True
            Choose(d.StartEventCB, "First Valid Frame")
            Choose(d.EndEventCB, "LeftFar")
            d.MinDurationCB.Checked = True
            d.MinDurationTB.Text = "50"
            d.InternalCB.Checked = True
            d.VariableConditionCB.Checked = True
            Choose(d.TypeDropDownEC, "Length")
            Choose(d.VarDropDownEC, "LeftSpan")
            d.ComparisonDropDownEC.SelectedIndex = 2
            d.UnitDropDownEC.SelectedItem = "cm"
            d.ValueTB.Text = "12"
            ' The row spells out the whole definition: threshold, condition, range and minimum
            ' duration.
            Assert.Equal("LeftHalf(X) crosses 25 % cycle range going down when LeftSpan >= 12cm Added beween each First Valid Frame and LeftFar. Minimum duration: 50ms.", Row(d, "LeftPeak")(1).Trim)
            Assert.True(ev.MyIsInternal)
            d.MaximumRB.Checked = True
            ' Switching to maximum rewrites the description.
            Assert.StartsWith("LeftHalf(X) attains maximum value", Row(d, "LeftPeak")(1))
            Choose(d.EventCombo, "Max Speed")
            ' A predefined event sets the label and locks the name box.
            Assert.Equal({"Max Speed", "False"}, {ev.Label, d.EventNameTextBox.Enabled.ToString})
        End Using
    End Sub

    <Fact>
    Public Sub ParameterDialogDefinesParametersOfVariablesEventsAndOtherParameters()
        Using d = Open(New ParameterDialog, Name)
            d.SW.EnterEditMode()
            Pick(d, "LeftMax")
            ' A parameter is not offered as its own argument.
            Assert.DoesNotContain("LeftMax", Texts(d.ParamACombo))
            d.AddBtn.PerformClick()
            Type(d.ParamNameTextBox, "LeftAt")
            Choose(d.FunctionGroupCB, "Value")
            Choose(d.FunctionCB, "Variable A [Event A]")
            Choose(d.TypeADropDown, "Point")
            Choose(d.VarADropDown, "LeftHalf")
            Choose(d.CompADropDown, "X")
            Choose(d.EventACombo, "LeftFar")
            d.TimeNormalizeCB.Checked = True
            Choose(d.StartEventCombo, "First Valid Frame")
            Choose(d.EndEventCombo, "Last Valid Frame")
            d.UnitCombo.SelectedItem = "cm"
            d.ExportParameterCB.Checked = False
            d.XMPExportCB.Checked = True
            Assert.Equal({"LeftAt", "Value: LeftHalf(X) [LeftFar]", "cm", "First Valid Frame-Last Valid Frame"}, Row(d, "LeftAt"))
            Dim x = Pick(d, "LeftAt").SaveXML(False, False)
            ' The export flags are saved in lowercase.
            Assert.Equal({"false", "true"}, {x.@ExportExcel, x.@ExportXMP})
            d.AddBtn.PerformClick()
            Type(d.ParamNameTextBox, "LeftOver")
            Choose(d.FunctionGroupCB, "Total time")
            d.FunctionCB.SelectedIndex = 0
            d.ValueTB.Text = "150"
            ' Index 1 of the value options is a relative cycle range.
            d.ValueCB.SelectedIndex = 1
            x = Pick(d, "LeftOver").SaveXML(False, False)
            Assert.Equal({"150", "RelativeCycleRange"}, {x.@Value, x.@ValueEnum})
            d.AddBtn.PerformClick()
            Type(d.ParamNameTextBox, "LeftSum")
            Choose(d.FunctionGroupCB, "Parameter")
            Choose(d.FunctionCB, "Parameter A + Parameter B")
            Choose(d.ParamACombo, "LeftMax")
            ' ParamB leaves out LeftMax, already chosen as A, and LeftSum itself.
            Assert.Equal({"LeftAt", "LeftOver"}, Texts(d.ParamBCombo))
            Choose(d.ParamBCombo, "LeftAt")
            ' Index 1 averages A over each B.
            d.ParameterTimingDropDown.SelectedIndex = 1
            x = Pick(d, "LeftSum").SaveXML(False, False)
            Assert.Equal({"LeftMax", "LeftAt", "AverageA_EachB"}, {x.@Param1, x.@Param2, x.@ParamTiming})
        End Using
    End Sub

    <Fact>
    Public Sub GroupEditorDefinesGroupsThatExpandToLeftRightAndRatioParameters()
        Using d = Open(New ParameterDialog, Name)
            Dim images = 0
            ' The group editor is modal, so OnModal works it while the click is still running.
            OnModal("GroupParameterDefiner", Sub() d.EditGroupBtn.PerformClick(),
                    Sub(f)
                        Dim g = CType(f, GroupParameterDefiner)
                        images = g.ButtonImages.Images.Count
                        g.SW.EnterEditMode()
                        Choose(g.VariableFilterCombo, "Point")
                        ' KNE(L/R) stands for the pair LKNE and RKNE.
                        Dim i = g.VariableListBox.FindStringExact("KNE(L/R)")
                        g.VariableListBox.SetItemChecked(i, True)
                        g.VariableListBox.SelectedIndex = i
                        For Each c In {1, 2}
                            ' Unchecking components 1 and 2 leaves only X.
                            g.ComponentsListBox.SelectedIndex = c : g.ComponentsListBox.SetItemChecked(c, False)
                        Next
                        ' The function is chosen by item type, not by text.
                        g.FunctionCombo.SelectedIndex = g.FunctionCombo.Items.Cast(Of Object).ToList.FindIndex(Function(x) TypeOf x Is ValueAt)
                        ' Far pairs LeftFar with RightFar.
                        Choose(g.EventACombo, "Far")
                        g.TokenTB.Text = "At"
                        g.QuantityCombo.SelectedItem = BaseUnit.Length
                        g.AddBtn.PerformClick()
                        g.FunctionsListBox.SelectedIndex = 0 : g.FunctionsListBox.SetItemChecked(0, True)
                        For o = 0 To 2
                            ' Checking all three outputs gives a Left, a Right and a Ratio
                            ' parameter.
                            g.OutputListBox.SelectedIndex = o : g.OutputListBox.SetItemChecked(o, True)
                        Next
                        Btn(g.SW, "SaveBtn").PerformClick()
                        ' Closing the editor after saving lets the click return.
                        g.Cancel_Button.PerformClick()
                    End Sub)
            ' The group editor has 8 button images.
            Assert.Equal(8, images)
        End Using
        Dim calc = NewCalculator()
        calc.ExportTrial(Walk())
        ' A new Calculator loads the saved group from the scheme files and runs all four schemes
        ' on the Walk trial.
        Assert.True(calc.ProcessLastTrial($"{Name};{Name};{Name};{Name}", False))
        ' LKNE.X at LeftFar (0.16 s) and RKNE.X at RightFar (0.11 s), and their ratio.
        Dim shown = ParamList.OfType(Of GroupParam).Select(Function(p) p.Label & " " & p.GetValues().Single().GetOutputString(p.OutputUnit).Trim)
        ' The ratio is 160 / 165, which gives 0.969697.
        Assert.Equal({"Left_KNEX_At 160 mm", "Right_KNEX_At 165 mm", "Ratio_KNEX_At 0.969697"}, shown)
    End Sub

    <Fact>
    Public Sub GroupEditorRenamesComponentsAndKeepsEachVariablesCheckOnAnotherScheme()
        ' Builds a group with L and R side identifiers and one selected component named after the
        ' variable plus X, such as KNEX.
        Dim group = Function(v As String) $"<{v} LeftIdentifier=""L"" RightIdentifier=""R""><Components><{v}X Selected=""True""/></Components><Functions/><Output/></{v}>"
        SaveScheme("Param", Name & "g", "<ParamScheme>" & group("KNE") & group("ANK") & "</ParamScheme>")
        ' The h scheme has no KNE group.
        SaveScheme("Param", Name & "h", "<ParamScheme>" & group("ANK") & "</ParamScheme>")
        Dim checked As String() = Nothing
        ' The parameter dialog opens on the g scheme, and the other three slots on Name.
        Using d = Open(New ParameterDialog, Name & "g", Name)
            OnModal("GroupParameterDefiner", Sub() d.EditGroupBtn.PerformClick(),
                    Sub(f)
                        Dim g = CType(f, GroupParameterDefiner)
                        Choose(g.VariableFilterCombo, "Point")
                        g.VariableListBox.SelectedIndex = g.VariableListBox.FindStringExact("ANK(L/R)")
                        ' The name box is cleared to type a new name, and a colon typed on the way.
                        g.SW.EnterEditMode()
                        g.ComponentsListBox.SelectedIndex = 0
                        g.ComponentNameTB.Text = ""
                        g.ComponentNameTB.Text = "F:"
                        g.ComponentNameTB.Text = "Fwd"
                        Btn(g.SW, "SaveBtn").PerformClick()
                        ' Loading a scheme without KNE while ANK is selected.
                        g.SW.SelectedItem = Name & "h"
                        ' Only ANK stays checked after loading h, even though KNE was checked in
                        ' g.
                        checked = g.VariableListBox.CheckedItems.Cast(Of Object).Select(Function(x) x.ToString).ToArray()
                        g.Cancel_Button.PerformClick()
                    End Sub)
        End Using
        Assert.Equal({"ANK(L/R)"}, checked)
        Dim saved = XDocument.Load(Path.Combine(Folder, "ParamSchemes", Name & "g.ParamScheme")).Root
        ' KNE keeps KNEX, while ANK's component has the last name typed, Fwd.
        Assert.Equal({"KNEX", "Fwd"}, saved.Elements.Select(Function(e) e.<Components>.Elements.Single.Name.LocalName))
    End Sub

    <Fact>
    Public Sub ExportButtonFillsAWorkbook()
        Using d = Open(New ConstantDialog, Name)
            ' Exporting writes a Book text file into the temp folder.
            d.ExportBtn.PerformClick()
        End Using
        ' Takes the most recently written such file.
        Dim book = Directory.GetFiles(Path.GetTempPath(), "Book*.txt").OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Last()
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(book).Worksheets(1)
        ' Reads eight cells, two rows of four: i \ 4 + 1 is the row and i Mod 4 + 1 the column, so
        ' i = 5 is row 2, column 2, Constant Parameter.
        Assert.Equal({"LABEL", "TYPE", "VALUE", "UNIT", "LeftLen", "Constant Parameter", "10", "mm"}, Enumerable.Range(0, 8).Select(Function(i) CStr(sheet.Cells(i \ 4 + 1, i Mod 4 + 1).Value)))
    End Sub

    <Fact>
    Public Sub SelectingRaisesUpdateSelectionAndLogsValues()
        ' Console output is captured to check the logged values.
        Dim seen As New List(Of String), log As New StringWriter, console = System.Console.Out
        ' Records each selection as its label and variable type, with "-" for no selection.
        Dim note As Calculator.UpdateSelectionEventHandler = Sub(v As Object, ByRef t As Globals.VariableType) seen.Add(If(v Is Nothing, "-", CType(v, BaseClassAllVariables).Label) & " " & t.ToString)
        System.Console.SetOut(log)
        Try
            Using d = Open(New ConstantDialog, Name)
                ' The handler is added after Open, so it sees only the pick.
                AddHandler Host.UpdateSelection, note
                Pick(d, "LeftLen")
            End Using
            Using d = Open(New ParameterDialog, Name)
                AddHandler Host.UpdateSelection, note
                Pick(d, "LeftMax")
            End Using
        Finally
            ' Restoring in Finally brings the console back even when an Open or a pick throws.
            System.Console.SetOut(console)
        End Try
        Assert.Contains("LeftLen InputParameter", seen)
        Assert.Contains("LeftMax CalculatedParameter", seen)
        Assert.Contains("LeftLen: 10", log.ToString)
        ' LeftMax is LeftSpan at LeftFar: 160 mm.
        Assert.Contains("LeftMax (mm): 160 mm", log.ToString)
    End Sub

    <Fact>
    Public Sub UndoAndRedoStepThroughEditsAndANewEditClearsRedo()
        Using d = Open(New VariableDialog, Name)
            d.SW.EnterEditMode()
            Pick(d, "LeftSpan")
            ' Each choice is one undo step.
            Choose(d.V1DropDown, "RKNE")
            Choose(d.V2DropDown, "RANK")
            Dim shown = Function() Row(d, "LeftSpan")(2)
            d.UndoBtn.PerformClick()
            Assert.Equal("Distance: RKNE to LANK", shown())
            d.UndoBtn.PerformClick()
            ' Two undos reach the starting definition, and Undo is then disabled.
            Assert.Equal({"Distance: LKNE to LANK", "False"}, {shown(), d.UndoBtn.Enabled.ToString})
            d.RedoBtn.PerformClick()
            Assert.Equal({"Distance: RKNE to LANK", "True"}, {shown(), d.RedoBtn.Enabled.ToString})
            Choose(d.V2DropDown, "LKNE")
            ' A new edit made after an undo empties redo.
            Assert.Equal({"Distance: RKNE to LKNE", "False"}, {shown(), d.RedoBtn.Enabled.ToString})
        End Using
    End Sub

    <Fact>
    Public Sub MirrorNamesSwapSidesAndEmbeddedLabelsThatHaveAMirror()
        Using d = Open(New VariableDialog, Name)
            ' Left and Right swap in names and in embedded marker labels. LXXX has no right-side
            ' marker in the trial, so it stays, and Lab Origin has no side.
            Assert.Equal({"RightSpan", "LeftSpan", "RKNE", "Speed_RKNE", "Speed_LXXX", "Lab Origin"},
                         {"LeftSpan", "RightSpan", "LKNE", "Speed_LKNE", "Speed_LXXX", "Lab Origin"}.Select(AddressOf GetMirrorString))
        End Using
    End Sub

    <Theory, InlineData("ConstantDialog", "LeftLen", "RightLen|Constant Parameter|mm|10"),
        InlineData("EventDialog", "LeftFar", "RightFar|RightSpan crosses 155 absolute value going up."),
        InlineData("ParameterDialog", "LeftMax", "RightMax|Value: RightSpan max [First Valid Frame,RightFar]|mm|")>
    Public Sub CopyAndMirrorGiveTheOtherSidesItem(kind As String, item As String, mirrored As String)
        Using d = Open(Make(kind), Name)
            d.SW.EnterEditMode()
            Pick(d, item)
            d.CopyBtn.PerformClick()
            d.MirrorBtn.PerformClick()
            Dim mirror = d.MyListView.SelectedItems(0)
            ' The mirrored row's cells joined by |, such as RightLen|Constant Parameter|mm|10.
            Assert.Equal(mirrored, String.Join("|", mirror.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text)).Trim)
            ' The mirror is drawn in the list's normal colour.
            Assert.Equal(d.MyListView.ForeColor, mirror.ForeColor)
            ' The original item stays.
            Assert.NotNull(Row(d, item))
        End Using
    End Sub

    <Theory, InlineData("ConstantDialog", "InputParam"), InlineData("VariableDialog", "Variable"), InlineData("EventDialog", "Event"), InlineData("ParameterDialog", "Param")>
    Public Sub BaseSchemeItemsAreMergedButNotSaved(kind As String, scheme As String)
        ' An empty scheme, so every item shown comes from the base.
        SaveScheme(scheme, Name & "b", "<Scheme/>")
        Using d = Open(Make(kind), Name & "b", Name)
            d.SW.EnterEditMode()
            d.BaseSchemeCombo.SelectedItem = Name
            Assert.NotEmpty(d.MyListView.Items)
            Assert.All(d.MyListView.Items.Cast(Of ListViewItem), Sub(i) Assert.Equal(Drawing.Color.DarkGray, i.ForeColor))
            Btn(d.SW, "SaveBtn").PerformClick()
        End Using
        Dim saved = XDocument.Load(Directory.GetFiles(Folder, Name & "b.*", SearchOption.AllDirectories).Single()).Root
        ' The saved file names its base and holds no items.
        Assert.Equal({Name, "0"}, {saved.@BaseScheme, saved.Elements.Count.ToString})
    End Sub
End Class
