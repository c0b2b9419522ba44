Imports DataProviderLib
Imports ParameterCalculator

''' <summary>
''' The main window: the four scheme dialogs on tabs over the Calculator's log, with menus for the trial,
''' processing, export and the subject file.
''' </summary>
Public Class MainWindow
    Inherits Form

    ''' <summary>
    ''' WithEvents lets Calc_UpdateSchemeList handle the Calculator's UpdateSchemeList event through
    ''' its Handles clause.
    ''' </summary>
    Private WithEvents Calc As New Calculator()
    Private WithEvents Tabs As New TabControl With {.Dock = DockStyle.Fill}
    Private ReadOnly LogBox As New RichTextBox With {.Dock = DockStyle.Bottom, .Height = 160, .ReadOnly = True}
    ''' <summary>
    ''' The index order is shared by the tab titles, SchemeNames and Tabs.SelectedIndex: 0 input, 1
    ''' variable, 2 event, 3 parameter.
    ''' </summary>
    Private ReadOnly Dialogs As DialogBaseClass() = {New ConstantDialog(), New VariableDialog(), New EventDialog(), New ParameterDialog()}
    ''' <summary>
    ''' The selected scheme of each kind, "" while none is known; the four are joined in this order
    ''' into the options string for processing.
    ''' </summary>
    Private ReadOnly SchemeNames As String() = {"", "", "", ""}
    Private ReadOnly ExportCycles As New ToolStripMenuItem("Export cycles") With {.CheckOnClick = True}
    ''' <summary>
    ''' Starts from the shared Calculator.DoExportParameters, and the CheckedChanged handler in the
    ''' constructor writes every change back to it.
    ''' </summary>
    Private ReadOnly ExportParameters As New ToolStripMenuItem("Export parameters") With {.CheckOnClick = True, .Checked = Calculator.DoExportParameters}
    Private DataProvider As DataProvider
    ''' <summary>
    ''' Kept so the F5 reload can reopen the same trial; "" stands for the live trial.
    ''' </summary>
    Private CurrentPath As String
    ' The 3D view (a WorkspaceView), only where WPF can run; late bound so no WPF type is loaded under Mono.
    Private View As Object

    Public Sub New(ByVal trialPath As String)
        Text = "Parameter calculator"
        Size = New Size(1000, 760)
        Dim titles As String() = {"Input parameters", "Variables", "Events", "Parameters"}
        For i As Integer = 0 To 3
            Dim page As New TabPage(titles(i))
            page.Controls.Add(Dialogs(i))
            Tabs.TabPages.Add(page)
        Next
        ' The first name of each kind becomes the default selection; an empty list leaves that
        ' entry as "".
        Dim lists As String()() = {Calc.GetInputSchemeNames(), Calc.GetVariableSchemeNames(), Calc.GetEventSchemeNames(), Calc.GetParamSchemeNames()}
        For i As Integer = 0 To 3
            If lists(i).Length > 0 Then SchemeNames(i) = lists(i)(0)
        Next

        Dim menu As New MenuStrip()
        menu.Items.Add(New ToolStripMenuItem("File", Nothing,
            New ToolStripMenuItem("Open trial...", Nothing, AddressOf OpenTrialClick),
            New ToolStripMenuItem("Open live trial", Nothing, Sub() OpenTrial("")),
            New ToolStripMenuItem("Update subject (VSK)...", Nothing, AddressOf GenerateVSKClick),
            New ToolStripMenuItem("Exit", Nothing, Sub() Close())))
        AddHandler ExportParameters.CheckedChanged, Sub() Calculator.DoExportParameters = ExportParameters.Checked
        menu.Items.Add(New ToolStripMenuItem("Process", Nothing,
            New ToolStripMenuItem("Process trial", Nothing, AddressOf ProcessClick),
            ExportCycles, ExportParameters,
            New ToolStripMenuItem("Export to Excel file...", Nothing, Sub() ChooseExportFile(Calculator.EExportType.Excel, "Excel workbook|*.xlsx")),
            New ToolStripMenuItem("Export to CSV file...", Nothing, Sub() ChooseExportFile(Calculator.EExportType.CSV, "CSV file|*.csv")),
            New ToolStripMenuItem("Export to TAB file...", Nothing, Sub() ChooseExportFile(Calculator.EExportType.TAB, "TAB file|*.txt")),
            New ToolStripMenuItem("ProEMG file...", Nothing, AddressOf ProEMGClick)))
        ' Docking goes from the last-added control back: the menu takes the top, the log the
        ' bottom, the view pane its right strip, and the tabs fill the rest.
        Controls.Add(Tabs)
        ' Type.GetType returns Nothing when the Mono.Runtime type does not exist, so the view is
        ' only built off Mono; otherwise View stays Nothing and every use checks it.
        If Type.GetType("Mono.Runtime") Is Nothing Then AddView()
        Controls.Add(LogBox)
        Controls.Add(menu)
        MainMenuStrip = menu
        Calc.SetLogWindow(LogBox)
        OpenTrial(trialPath)
    End Sub

    ''' <summary>Opens a .c3d file, or with an empty path the live trial, and hands it to the Calculator.</summary>
    Public Sub OpenTrial(ByVal path As String)
        CurrentPath = path
        ' ClearTrials runs before the open, whether or not the open then succeeds.
        Calc.ClearTrials()
        DataProvider = DataProviderFunctions.CreateDataProvider(path)
        If DataProvider Is Nothing Then
            Calc.AddToLog("Cannot open the trial: " & If(path = "", "the live trial", path), ELogLevel.ERROR_Other)
        Else
            Calc.ExportTrial(DataProvider)
            ' View is an Object, so ShowTrial is bound at run time and no WPF type appears in this
            ' class.
            If View IsNot Nothing Then View.ShowTrial(DataProvider)
        End If
        ' Runs after success and failure alike, so the visible dialog is initialised again either
        ' way.
        ShowCurrentDialog()
    End Sub

    ''' <summary>The 3D view beside the dialog tabs; F5 in it reloads the trial.</summary>
    Private Sub AddView()
        Dim pane As New Panel With {.Dock = DockStyle.Right, .Width = 480}
        Controls.Add(New Splitter With {.Dock = DockStyle.Right})
        Controls.Add(pane)
        ' The lambda reads CurrentPath when it is called, so F5 reopens whichever trial is current
        ' at that moment, not the one open when the view was built.
        View = New WorkspaceView(Calc, pane, Sub() OpenTrial(CurrentPath))
    End Sub

    ''' <summary>
    ''' The dialogs fill their pages only once the window has its size: under Mono the visible page's dialog
    ''' would otherwise get its handle while the page is at its default size, and keep that layout.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        For Each dialog As DialogBaseClass In Dialogs
            dialog.Dock = DockStyle.Fill
        Next
        ' The docking is set before the base raises Load, so Load handlers already see the filled
        ' dialogs.
        MyBase.OnLoad(e)
    End Sub

    Private Sub ShowCurrentDialog()
        ' The dialog of the selected tab is initialised together with all four selected scheme
        ' names, not only its own.
        Calc.InitDialog(Dialogs(Tabs.SelectedIndex), SchemeNames(0), SchemeNames(1), SchemeNames(2), SchemeNames(3))
    End Sub

    Private Sub Tabs_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles Tabs.Selecting
        ' Selecting fires before the switch, so cancelling it while the Calculator is editing
        ' keeps the tab and SelectedIndexChanged never runs.
        If Calc.IsEditing() Then e.Cancel = True
    End Sub

    Private Sub Tabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Tabs.SelectedIndexChanged
        ShowCurrentDialog()
    End Sub

    Private Sub Calc_UpdateSchemeList(ByRef selectedScheme As String, type As Globals.SchemeType) Handles Calc.UpdateSchemeList
        ' The SchemeType value is used directly as the index into SchemeNames; Unknown is skipped
        ' so it never indexes the array.
        If type <> Globals.SchemeType.Unknown Then SchemeNames(type) = selectedScheme
    End Sub

    Private Sub OpenTrialClick(sender As Object, e As EventArgs)
        Using dlg As New OpenFileDialog With {.Filter = "C3D trial|*.c3d"}
            If dlg.ShowDialog(Me) = DialogResult.OK Then OpenTrial(dlg.FileName)
        End Using
    End Sub

    Public Sub ProcessClick(sender As Object, e As EventArgs)
        If Calc.IsEditing() OrElse DataProvider Is Nothing Then Return
        ' Empty names stay in the join, so each scheme keeps its position; the trial is saved only
        ' when processing returns True.
        If Calc.ProcessLastTrial(String.Join(Calc.GetSeparationChar(), SchemeNames), ExportCycles.Checked) Then DataProvider.Save()
    End Sub

    Private Sub ChooseExportFile(ByVal type As Calculator.EExportType, ByVal filter As String)
        ' With OverwritePrompt off, an existing file is chosen without a question; the export
        ' tests show that later trials append to it.
        Using dlg As New SaveFileDialog With {.Filter = filter, .OverwritePrompt = False}
            If dlg.ShowDialog(Me) = DialogResult.OK Then SetExportFile(type, dlg.FileName)
        End Using
    End Sub

    Private Sub ProEMGClick(sender As Object, e As EventArgs)
        Using dlg As New OpenFileDialog()
            If dlg.ShowDialog(Me) = DialogResult.OK Then Calc.SetProEMGFileName(dlg.FileName)
        End Using
    End Sub

    Private Sub GenerateVSKClick(sender As Object, e As EventArgs)
        Using dlg As New OpenFileDialog With {.Filter = "Subject file|*.vst;*.vsk"}
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim frame As Integer
            ' The suggested frame is the trial's first frame, or 1 without a trial; Cancel or any
            ' non-integer makes TryParse fail and nothing is generated.
            If Not Integer.TryParse(InputBox("Frame number", "Update subject", If(DataProvider Is Nothing, "1", DataProvider.FirstFrame.ToString())), frame) Then Return
            ' Only the input and variable schemes are passed; the view reloads the .vsk beside the
            ' chosen file only after success and when both a view and a trial exist.
            If Calc.GenerateVSK(SchemeNames(0) & Calc.GetSeparationChar() & SchemeNames(1), frame, dlg.FileName) AndAlso View IsNot Nothing AndAlso DataProvider IsNot Nothing Then
                View.LoadSubject(IO.Path.ChangeExtension(dlg.FileName, ".vsk"))
            End If
        End Using
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Excel is released and the data provider quit before the base raises FormClosed.
        Calc.ReleaseExcel()
        If DataProvider IsNot Nothing Then DataProvider.Quit()
        MyBase.OnFormClosed(e)
    End Sub

End Class
