Imports System.Windows.Forms.Integration
Imports DataProviderLib
Imports ParameterCalculator
Imports Workspace

''' <summary>
''' The 3D view (010's WPF Workspace3D) in an ElementHost, joined to the Calculator and the trial.
''' Every WPF-typed member lives here, so MainWindow creates this only where WPF can run.
''' </summary>
Public Class WorkspaceView
    ''' <summary>
    ''' WithEvents on both fields lets the Handles clauses below bind to the view's and the
    ''' Calculator's events.
    ''' </summary>
    Private WithEvents View As Workspace3D
    Private WithEvents Calc As Calculator
    Private ReadOnly Reload As Action
    ''' <summary>
    ''' The calculated variable last picked; ShowValue does nothing while it is Nothing, and
    ''' ShowTrial clears it so no value of an older selection is shown on a new trial.
    ''' </summary>
    Private Selected As Object

    Public Sub New(ByVal calc As Calculator, ByVal host As Control, ByVal reload As Action)
        Dim images As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Images")
        ' The texture images are looked up in an Images folder beside the executable.
        View = New Workspace3D(IO.Path.Combine(images, "Wall.png"), IO.Path.Combine(images, "Floor.png"), IO.Path.Combine(images, "Walkway.png"), True)
        host.Controls.Add(New ElementHost With {.Dock = DockStyle.Fill, .Child = View})
        Me.Calc = calc
        Me.Reload = reload
    End Sub

    Public Sub ShowTrial(ByVal dp As DataProvider)
        Selected = Nothing
        View.InitializeData(dp)
    End Sub

    Public Sub LoadSubject(ByVal path As String)
        View.LoadSubject(path)
    End Sub

    Private Sub Calc_UpdateSelection(selectedVariable As Object, ByRef type As Globals.VariableType) Handles Calc.UpdateSelection
        ' Without data there is nothing to plot or mark, so both kinds of selection are ignored.
        If Not Calc.HasData() Then Return
        Select Case type
            Case Globals.VariableType.CalculatedVariable
                Selected = selectedVariable
                Dim first, last As Integer
                ' first and last are filled by the call and passed on, so the graph's first trace
                ' point is drawn at the variable's first frame.
                Dim values As BaseType() = Calc.GetVariableValues(selectedVariable, first, last)
                ' One trace per component of the variable's type, NaN where a frame is not valid.
                Dim traces As Double()() = If(values.Length = 0, Nothing,
                    [Enum].GetValues(values(0).GetComponentEnum()).Cast(Of Object)().Select(Function(c) values.Select(Function(v) If(v.IsValid(), v.GetComponent(c), Double.NaN)).ToArray()).ToArray())
                View.VisualizeGraph(selectedVariable.ToString(), traces, first)
                ' Called directly so the value at the frame already shown appears at once, without
                ' waiting for the next NewFrame.
                ShowValue(Me, View.GetCurrentFrameNumber())
            Case Globals.VariableType.CalculatedEvent
                ' The extra events are cleared first, so each selection replaces the marks of the
                ' one before.
                View.ClearExtraEvents()
                For Each t As Single In Calc.GetEventTimes(selectedVariable)
                    View.AddEvent(t, Calc.GetEventType(selectedVariable))
                Next
                ' Refreshed once, after every event of the selection has been added.
                View.UpdateTimebar()
        End Select
    End Sub

    Private Sub ShowValue(sender As Object, frame As Integer) Handles View.NewFrame
        If Selected Is Nothing OrElse Not Calc.HasData() Then Return
        Dim xe As XElement = Calc.GetVariableVisual(frame, Selected)
        ' The visual element is labelled with the variable's name and its value at that frame
        ' before the view draws it.
        xe.SetAttributeValue("Name", Selected.ToString())
        xe.SetAttributeValue("Value", Calc.GetVariableValue(frame, Selected))
        View.VisualizeValue(xe)
    End Sub

    Private Sub View_LabelClicked(sender As Object, text As String) Handles View.LabelClicked
        Calc.LabelClicked(text)
    End Sub

    Private Sub View_MarkerRenamed(sender As Object, oldName As String, newName As String) Handles View.MarkerRenamed
        Calc.RenameTrajectory(oldName, newName)
    End Sub

    Private Sub View_F5Pressed(sender As Object) Handles View.F5Pressed
        ' The delegate from MainWindow reopens its current trial.
        Reload()
    End Sub

    Private Sub View_ShowGraphChanged(sender As Object) Handles View.ShowGraphChanged
        ' The view's own flag is read back, so graph visibility follows whatever the view has just
        ' toggled.
        View.ShowOrHideGraph(View.m_bShowGraph)
    End Sub
End Class
