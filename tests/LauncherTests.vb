Imports System.IO
Imports DataProviderLib
Imports Launcher
Imports ParameterCalculator

''' <summary>
''' Drives the launcher's Program.Main end to end and checks its exit codes: 0 when it runs, 2 for
''' an unknown scheme or option, and 3 for a trial it cannot open. A headless run exports a computed
''' parameter to CSV and saves it into the trial file. A windowed run is inspected from an
''' Application.Idle handler, which then closes the window so Main can return. The tests share a
''' collection with other Calculator tests so that they do not run in parallel over shared static
''' state.
''' </summary>
<Collection("Calculator")>
Public Class LauncherTests

    <Fact>
    Public Sub CommandLineProcessesExportsAndSavesATrial()
        ' The scheme defines Dist between markers A and B, and MaxDist as its maximum in mm.
        Dim options = SaveSchemes({Calc("Dist", "DistBetween", Arg("A"), Arg("B"))}, "", Param("MaxDist", "MaximumValue", "Variable=""Dist"" Unit=""mm"""))
        Dim trialPath = Trial().Path
        Dim csv = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".csv")
        Try
            Assert.Equal(0, Program.Main({trialPath, options, "--csv", csv}))
        Finally
            ' The export flag is static on Calculator, so it is cleared even if Main throws;
            ' otherwise later tests in the collection would keep exporting.
            Calculator.DoExportParameters = False
        End Try
        ' At 0.2 s A is at (200, 0, 0) and B at (0, 100, 0).
        Dim distance = Math.Sqrt(200 ^ 2 + 100 ^ 2)
        ' Index 1 is the first data row after the header.
        Dim row = File.ReadAllLines(csv)(1).Split(","c)
        Assert.Equal({"Walk", "S", "MaxDist", "Average"}, row.Skip(1).Take(4))
        Assert.Equal(distance, Double.Parse(row(5), Globalization.CultureInfo.InvariantCulture), 3)
        ' The same value must also have been written back into the trial, so it reads back from a
        ' fresh data provider.
        Assert.Equal(distance, DataProviderFunctions.CreateDataProvider(trialPath).GetAnalysisParameter("S", "MaxDist"), 3)
    End Sub

    <Fact>
    Public Sub CommandLineRefusesAnUnknownSchemeAndATrialThatCannotBeOpened()
        Dim options = SaveSchemes({}, "", "")
        Dim trialPath = Trial().Path
        ' This swaps the last ';'-separated field of the options for a scheme name that does not
        ' exist.
        Assert.Equal(2, Program.Main({trialPath, options.Substring(0, options.LastIndexOf(";"c)) & ";Nope"}))
        Assert.Equal(2, Program.Main({trialPath, options, "--bogus"}))
        Assert.Equal(3, Program.Main({Path.Combine(Folder, "missing.c3d"), options}))
    End Sub

    <Fact>
    Public Sub WindowOpensTheTrialWithTheFourSchemeDialogs()
        GlobalUtilities.Utils.ManufacturerDirectory = Folder
        Dim trialPath = Trial().Path
        Dim dialogs As String() = Nothing, log As String = Nothing, listBottom As Integer, addTop As Integer
        ' Main runs the message loop and does not return until the window closes, so the window is
        ' inspected from the idle event.
        Dim inspect As EventHandler = Sub(sender, e)
                                          Dim window = Application.OpenForms.OfType(Of MainWindow)().FirstOrDefault()
                                          ' Idle fires repeatedly, and this guard makes the
                                          ' inspection run only once.
                                          If window Is Nothing OrElse dialogs IsNot Nothing Then Return
                                          ' This records the type name of the first control on
                                          ' each tab page, in tab order.
                                          dialogs = window.Controls.OfType(Of TabControl)().Single().TabPages.Cast(Of TabPage)().Select(Function(p) p.Controls(0).GetType().Name).ToArray()
                                          log = window.Controls.OfType(Of RichTextBox)().Single().Text
                                          ' The first tab's dialog is laid out while the window is built: its list must end above its Add button.
                                          Dim first = window.Controls.OfType(Of TabControl)().Single().TabPages(0).Controls(0)
                                          listBottom = first.Controls.Find("MyListView", True)(0).Bottom
                                          addTop = first.Controls.Find("AddBtn", True)(0).Top
                                          window.Close()
                                      End Sub
        AddHandler Application.Idle, inspect
        Try
            Assert.Equal(0, Program.Main({trialPath}))
        Finally
            ' The handler is removed so it cannot fire during later tests that pump messages.
            RemoveHandler Application.Idle, inspect
        End Try
        Assert.Equal({"ConstantDialog", "VariableDialog", "EventDialog", "ParameterDialog"}, dialogs)
        Assert.DoesNotContain("Cannot open", log)
        Assert.True(listBottom < addTop, $"The list ends at {listBottom}, below the Add button at {addTop}.")
    End Sub

End Class
