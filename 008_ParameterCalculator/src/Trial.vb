' Wraps one recording opened through a data provider: the constructor collects its trajectories,
' analog channels and distinct events, and reads per-subject measurements from .mp text files
' beside it. Calculate drives a whole run: it loads the recording's variables into the shared
' Globals lists and imports earlier XMP parameters. It then writes calculated trajectories and new
' events back to the provider, computes parameters, saves the XMP file and returns an Excel-ready
' table. Globals.CurrentVariablesList, CurrentEventList and ParamList are shared state that is
' cleared and refilled here, so the order of the steps in Calculate matters.
Imports DataProviderLib.MetadataStructures
Imports System.IO

' Contains all information and functions to read information to/from DP and import/export XMP files.
''' <summary>
''' Holds one recording's variables, events and subject measurements, and moves results between the
''' data provider, the side XMP file and the shared lists in Globals.
''' </summary>
Friend Class Trial
    Private MyDP As DataProviderLib.DataProvider
    ''' <summary>
    ''' Filled once in the constructor, with all trajectories first and then all analog channels,
    ''' each in provider index order.
    ''' </summary>
    Private MyVariables As New List(Of VariableBase)
    ''' <summary>
    ''' Events that already exist in the recording; Calculate uses this list to avoid writing them
    ''' back to the provider.
    ''' </summary>
    Private MyEvents As New List(Of EventClass)
    Private MyForcePlates As New List(Of ForcePlate)
    ''' <summary>
    ''' Reset to False at the start of Calculate and set to True whenever a trajectory, an event or
    ''' an analysis parameter is written to the provider.
    ''' </summary>
    Private MyStuffToSave As Boolean = False
    ''' <summary>
    ''' Keys are stored without their leading "$"; when several subjects' files hold the same label,
    ''' the first value read is kept.
    ''' </summary>
    Private MySubjectMeasurements As New Hashtable   ' Contains subject measurements in mp-file, e.g. ("weight', 79.2)

    ''' <summary>
    ''' Variables and events are read eagerly here, so later changes to the provider's trajectories
    ''' or events are not seen by this object.
    ''' </summary>
    Public Sub New(ByRef dp As DataProviderLib.DataProvider)
        MyDP = dp
        For i As Integer = 0 To MyDP.TrajectoryCount - 1
            MyVariables.Add(New Trajectory(MyDP, i))
        Next
        For i As Integer = 0 To MyDP.AnalogChannelCount - 1
            MyVariables.Add(New AnalogChannel(MyDP, i))
        Next

        For i As Integer = 0 To MyDP.EventCount - 1
            ' An event is added only if IndexOf finds no equal one, so duplicates as judged by the
            ' event's Equals keep only their first occurrence.
            Dim nEvent = New TrialEvent(MyDP.GetEventTime(i), MyDP.GetEventType(i), MyDP.GetEventLabel(i), False)
            If MyEvents.IndexOf(nEvent) < 0 Then MyEvents.Add(nEvent)
        Next

        ' Must run in the constructor because AddCurrentSubjectMeasurementsToCurrentVariables and
        ' the measurement properties only read the table filled here.
        ReadSubjectMeasurements()
    End Sub
    Public ReadOnly Property Name() As String
        Get
            Return MyDP.Name
        End Get
    End Property
    Public ReadOnly Property FilePath() As String
        Get
            Return MyDP.Path
        End Get
    End Property
    Public ReadOnly Property StuffToSave() As Boolean
        Get
            Return MyStuffToSave
        End Get
    End Property
    Public ReadOnly Property VideoFrequency As Double
        Get
            Return MyDP.VideoRate
        End Get
    End Property
    Public ReadOnly Property AnalogFrequency As Double
        Get
            Return MyDP.AnalogRate
        End Get
    End Property
    Public ReadOnly Property VariableCount() As Integer
        Get
            Return MyVariables.Count
        End Get
    End Property

    ' Used for automatically putting subject measurements into the posterior val of InputParameters
    Public Sub AddCurrentSubjectMeasurementsToCurrentVariables()

        ' Only constant InputParameters whose label exactly matches a measurement key get a value;
        ' for example, the .mp line "$weight = 79.2" fills an input labelled "weight".
        For Each var As BaseClassAllVariables In Globals.CurrentVariablesList
            If TypeOf var Is InputParameter Then
                Dim inputPar As InputParameter = var
                If inputPar.ParameterType = EParameterType.ConstantParameter Then
                    If MySubjectMeasurements.ContainsKey(var.Label) Then
                        ' The number is wrapped in a one-element array and set in the parameter's
                        ' OutputUnit, so the .mp value is taken as already being in that unit.
                        Dim value As Double() = {MySubjectMeasurements(var.Label)}
                        ' TryParse accepts the text "NaN", so this guard leaves the input
                        ' untouched when the file holds such an entry.
                        If Not Double.IsNaN(value(0)) Then inputPar.Value.SetValue(value, inputPar.OutputUnit)
                    End If
                End If
            End If
        Next
    End Sub
    ' Searches for additional parameters in the "participant.mp" file
    Private Sub ReadSubjectMeasurements()
        ' Each subject is read in its own Try, so an unreadable file shows a message box and
        ' reading continues with the next subject.
        For iSubject As Integer = 0 To MyDP.SubjectCount - 1
            Try
                Dim subject As String = MyDP.GetSubjectName(iSubject)
                ' The file is named after the trimmed subject name with ".mp" and must sit in the
                ' recording's folder.
                Dim mpfilename As String = System.IO.Path.Combine(MyDP.PathFolder, subject.Trim & ".mp")
                If File.Exists(mpfilename) Then
                    Using mpfile As StreamReader = File.OpenText(mpfilename)

                        While Not mpfile.EndOfStream
                            Dim line As String = mpfile.ReadLine
                            If Not String.IsNullOrEmpty(line) Then
                                Dim linesplit As String() = line.Split("="c)
                                ' Lines without exactly one "=" are skipped; for example, "a=b=c"
                                ' splits into three parts and is ignored.
                                If linesplit.Length = 2 Then
                                    Dim label As String = linesplit(0).Trim
                                    Dim Value As Double
                                    ' Values are parsed in invariant culture with
                                    ' NumberStyles.Any, so "79.2" reads as 79.2 while "1,234"
                                    ' reads as 1234 because the comma is taken as a thousands
                                    ' separator.
                                    If label.StartsWith("$") AndAlso Double.TryParse(linesplit(1).Trim(), Globalization.NumberStyles.Any, Globalization.NumberFormatInfo.InvariantInfo, Value) = True Then
                                        label = label.Substring(1)
                                        ' Only include if not containing %-sign and not already in list
                                        If Not label.StartsWith("%") AndAlso Not MySubjectMeasurements.ContainsKey(label) Then
                                            MySubjectMeasurements.Add(label, Value)
                                        End If
                                    End If
                                End If
                            End If
                        End While
                    End Using
                End If
            Catch ex As Exception
                MsgBox("Error reading subject measurements for subject: " & MyDP.GetSubjectName(iSubject) & vbNewLine & "Message: " & ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Retrieves alphabetical list of available auxilliary measurements for this particular trial
    ''' </summary>
    ''' <returns>List(Of string) with measurement names</returns>
    ''' <remarks>Number of items will be calculated every time this function is called.</remarks>
    Public ReadOnly Property SubjectMeasurements() As List(Of String)
        Get
            ' A new sorted copy is built on every read, using the default string comparer, so
            ' changing the returned list does not touch the table.
            Dim output As New List(Of String)
            For i As Integer = 0 To MySubjectMeasurements.Count - 1
                output.Add(MySubjectMeasurements.Keys(i))
            Next
            output.Sort()
            Return output
        End Get
    End Property
    ''' <summary>
    ''' Returns the value for particular subject measurement
    ''' </summary>
    ''' <param name="key">Name of measurement</param>
    ''' <returns>Double value corresponding to measurement. Will be NaN if key is not contained in hash table.</returns>
    Public ReadOnly Property SubjectMeasurementValues(key As String) As Double
        Get
            ' A missing key gives NaN rather than an exception, which matches the NaN checks used
            ' elsewhere in this class.
            If MySubjectMeasurements.ContainsKey(key) Then
                Return MySubjectMeasurements(key)
            Else
                Return Double.NaN
            End If
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return MyDP.Name
    End Function
    Public Overrides Function Equals(obj As Object) As Boolean
        ' Matches either another Trial or a plain string by recording name, so a list of trials
        ' can be searched using just a name.
        Return (TypeOf (obj) Is Trial OrElse TypeOf (obj) Is String) AndAlso obj.ToString = MyDP.Name
    End Function
    Public Sub AddToCurrentEventsList()
        ' The shared list is cleared first, so events from a previously processed trial never
        ' carry over.
        Globals.CurrentEventList.Clear()
        ' Add normal events
        For Each ev As EventClass In MyEvents
            Globals.CurrentEventList.Add(ev)
        Next
        ' Add Tstart and Tend
        Globals.CurrentEventList.Add(New FirstFrameEvent((MyDP.FirstFrameInROI - 1) / MyDP.VideoRate))
        Globals.CurrentEventList.Add(New LastFrameEvent((MyDP.LastFrameInROI - 1) / MyDP.VideoRate))

        ' Sorting after the two boundary events are added keeps the shared list ordered before
        ' calculated events read it.
        Globals.CurrentEventList.Sort()
    End Sub
    Public Sub AddToCurrentVariablesList()
        ' Appends without clearing; callers that need only this recording's variables must clear
        ' the shared list first.
        For Each var As VariableBase In MyVariables
            Globals.CurrentVariablesList.Add(var)
        Next
    End Sub
    Private ReadOnly Property XMPFilename() As String
        Get
            ' A single subject gives "<subject>.XMP" in the recording folder; zero or several
            ' subjects share "ALLPARAMS.XMP".
            If MyDP.SubjectCount = 1 Then
                Return System.IO.Path.Combine(MyDP.PathFolder, MyDP.GetSubjectName(0) & ".XMP")
            Else
                Return System.IO.Path.Combine(MyDP.PathFolder, "ALLPARAMS.XMP")
            End If
        End Get
    End Property
    ''' <summary>
    ''' Rewrites the whole XMP file from the shared list; a failure shows a message box and is not
    ''' passed on to the caller.
    ''' </summary>
    Public Sub SaveXMP()
        Try
            ' Create empty XMP document, we will append the parameters later
            Dim XMPParams As XElement = <XMPParameters></XMPParameters>

            ' Look for XMP params in Globals.CurrentVariablesList (including unused, NeedsCalc=false)
            For Each param As BaseClassAllVariables In Globals.CurrentVariablesList
                ' Every entry flagged IsXMP is written, whether or not it needed calculation in
                ' this run.
                If param.IsXMP Then XMPParams.Add(param.SaveXML(False, False))
            Next

            XMPParams.Save(Me.XMPFilename)

        Catch ex As Exception
            MsgBox("Failed to save calculated parameters to XMP file." & vbCrLf & vbCrLf & "Error: " & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    Public Sub ImportXMP()
        Try
            ' Remove old params
            For i As Integer = Globals.CurrentVariablesList.Count - 1 To 0 Step -1
                If Globals.CurrentVariablesList(i).IsXMP Then Globals.CurrentVariablesList.RemoveAt(i)
            Next
            ' When no file exists, the list is simply left without XMP entries.
            If File.Exists(Me.XMPFilename) = False Then Exit Sub
            Dim xelements As IEnumerable(Of XElement)
            ' Descendants finds XMPParameter elements at any depth below the root, not only its
            ' direct children.
            xelements = From p In XDocument.Load(Me.XMPFilename).Root.Descendants("XMPParameter") Select p
            For Each element As XElement In xelements
                Dim param As New XMPParameter
                param.ReadXML(element)
                Globals.CurrentVariablesList.Add(param)
            Next
        Catch ex As Exception
            ' Errors are only logged; any parameters already added before the failure remain in
            ' the list.
            Globals.Log.Add("Failed to read the XMP file """ & Me.XMPFilename & """: " & ex.Message, ELogLevel.ERROR_ExceptionThrown, False)
        End Try
    End Sub
    ''' <summary>
    ''' Renames only the first trajectory with exactly that label; analog channels with the same
    ''' label are never changed.
    ''' </summary>
    Public Sub RenameTrajectory(ByVal OldName As String, ByVal NewName As String)
        For Each var As VariableBase In MyVariables
            If var.GetType Is GetType(Trajectory) AndAlso var.Label = OldName Then
                var.Label = NewName
                Return
            End If
        Next
    End Sub
    ''' <summary>
    ''' Expects the seven-column table built by Calculate: path, file, subject, label, cycle, value
    ''' and unit.
    ''' </summary>
    Public Sub WriteParamsToDP(results As Object(,), bCycles As Boolean)

        For i = 0 To results.GetLength(0) - 1
            ' Rows whose value is Nothing are skipped, which covers unfilled trailing rows of the
            ' table, and so are Stddev rows.
            If Not results(i, 5) Is Nothing AndAlso Not results(i, 4).ToString = "Stddev" Then   ' Don't export stddev values
                Dim extension As String = "_" & results(i, 4).ToString
                ' "Average" rows get no suffix and "CycleN" rows get "_N"; for example, label
                ' "StepLen" in row "Cycle3" is stored as "StepLen_3".
                If results(i, 4).ToString = "Average" Then extension = ""

                ' Column 4 must hold at least five characters here, otherwise Substring throws.
                If results(i, 4).ToString.Substring(0, 5) = "Cycle" Then
                    extension = "_" & results(i, 4).ToString.Substring(5)
                End If

                ' The subject column goes first, then the label with its suffix and the unit, and
                ' the value is narrowed to Single.
                MyDP.SetAnalysisParameter(results(i, 2).ToString, results(i, 3).ToString & extension, results(i, 6).ToString, CSng(results(i, 5)))
                MyStuffToSave = True

            End If
        Next
    End Sub
    Public Function Calculate(ByRef inputScheme As GlobalUtilities.Schemes.EditableItemBaseClass, ByRef varScheme As GlobalUtilities.Schemes.EditableItemBaseClass, ByRef evScheme As GlobalUtilities.Schemes.EditableItemBaseClass, ByRef parScheme As GlobalUtilities.Schemes.EditableItemBaseClass, proEMGFileName As String, bIncludeCycles As Boolean) As Object(,)

        MyStuffToSave = False
        Me.AddToCurrentEventsList()
        ' The following Clear and refill leave the shared variable list holding only this
        ' recording's trajectories and channels before XMP and scheme variables are added.
        Me.AddToCurrentVariablesList()

        Globals.CurrentVariablesList.Clear()
        For Each var As VariableBase In MyVariables
            Globals.CurrentVariablesList.Add(var)
        Next

        ' Must follow the reset so the parameters saved by the previous run are loaded again.
        Me.ImportXMP()

        inputScheme.GenerateVariablesFromXMLFile()
        varScheme.GenerateVariablesFromXMLFile()

        ' Add trajectories in case of sequencial calculations
        For Each par As BaseClassAllVariables In Globals.CurrentVariablesList
            Dim outputPar As Calculated = TryCast(par, Calculated)
            If outputPar IsNot Nothing Then
                ' Only Calculated entries flagged WriteToC3D are evaluated, over their own frame
                ' range, and stored as trajectories.
                If outputPar.WriteToC3D Then

                    Dim iStart As Integer = outputPar.GetStartFrame
                    Dim iStop As Integer = outputPar.GetStopFrame
                    ' The upper bound is iStop - iStart, so frames 10 to 20 give 11 elements
                    ' indexed 0 to 10.
                    Dim tmp As BaseType() = New BaseType(iStop - iStart) {}

                    Dim bAtLeastOneValid As Boolean = False
                    For i As Integer = iStart To iStop
                        tmp(i - iStart) = outputPar.GetValue(i, True)
                        If tmp(i - iStart).IsValid Then
                            ' Check if at least one valid value
                            Dim x, y, z, res As Single
                            tmp(i - iStart).ToC3D(x, y, z, res)
                            ' A negative C3D residual marks a point as invalid, so a series needs
                            ' at least one frame with a residual of 0 or more to be written.
                            If res >= 0 Then
                                bAtLeastOneValid = True
                            End If
                        End If
                    Next

                    ' Make sure at least one valid value in time series, otherwise C3D-file is spoiled
                    If outputPar.WriteToC3D Then
                        If bAtLeastOneValid Then

                            Dim iC3DStartFrame As Integer = MyDP.FirstFrame
                            ' The arrays get N + 1 elements and cover every frame of the file; for
                            ' example, frames 1 to 500 give 500 elements.
                            Dim N As Integer = MyDP.LastFrame - iC3DStartFrame

                            Dim x(N) As Single
                            Dim y(N) As Single
                            Dim z(N) As Single
                            Dim res(N) As Single

                            For i = MyDP.FirstFrame To MyDP.LastFrame
                                If i >= iStart AndAlso i <= iStop Then
                                    tmp(i - iStart).ToC3D(x(i - iC3DStartFrame), y(i - iC3DStartFrame), z(i - iC3DStartFrame), res(i - iC3DStartFrame))
                                Else
                                    ' Frames outside the calculated range are zeroed and given
                                    ' residual -1, so they read as missing points.
                                    x(i - iC3DStartFrame) = 0
                                    y(i - iC3DStartFrame) = 0
                                    z(i - iC3DStartFrame) = 0
                                    res(i - iC3DStartFrame) = -1
                                End If
                            Next

                            ' The trajectory is stored under the parameter's label and unit,
                            ' starting at the file's first frame.
                            MyDP.SetTrajectory(outputPar.Label, outputPar.GetUnit.ToString(), iC3DStartFrame, x, y, z, res)
                            Globals.Log.Add("Saving variable: """ & outputPar.Label & """", ELogLevel.Info, True, True)
                            MyStuffToSave = True

                        End If
                    End If
                End If
            End If
        Next


        ' Reading data in EVT-file
        evScheme.GenerateVariablesFromXMLFile()
        ' The same list is passed as both source and target, so each calculated event can build on
        ' events added before it; sorting before each one keeps the list ordered after those
        ' additions.
        For Each ev As EventClass In Globals.TemplateEventList
            Globals.CurrentEventList.Sort()
            If TypeOf (ev) Is CalculatedEvent Then
                Globals.Log.Add("Calculating event: " & ev.Label, ELogLevel.Info, True, True)
                DirectCast(ev, CalculatedEvent).Calculate(Globals.CurrentEventList, Globals.CurrentEventList)
            End If
        Next

        ' Write new events to DP
        Globals.CurrentEventList.Sort()
        For Each ev As BaseClassAllVariables In Globals.CurrentEventList
            If TypeOf (ev) Is TrialEvent Then
                Dim tev As TrialEvent = ev
                ' Internal events, and those read from the recording, are not written back to it.
                If Not tev.MyIsInternal AndAlso Not MyEvents.Contains(tev) Then
                    MyDP.AddEvent(tev.Type, tev.GetTime, tev.Label)
                    MyStuffToSave = True
                End If
            End If
        Next

        ' Reading data in PAR-file
        parScheme.GenerateVariablesFromXMLFile()
        ' ProEMG-parameters
        If File.Exists(proEMGFileName) Then
            ' Only Channel elements directly under the root whose Enabled attribute is exactly
            ' "true" are used, and each of their Parameter children becomes a ProEMGParam.
            Dim xchannels As IEnumerable(Of XElement) = From p In XDocument.Load(proEMGFileName).Root.Elements("Channel") Where p.@Enabled = "true" Select p
            For Each xchannel As XElement In xchannels
                Dim xparams As IEnumerable(Of XElement) = (From p In xchannel.Elements("Parameter") Select p)
                For Each xparam As XElement In xparams
                    Globals.ParamList.Add(New ProEMGParam(xparam))
                Next
            Next
        End If

        Dim MaxNumberOfCycles As Integer = 0
        Dim bExportToExcel As Boolean = False

        For Each param As ParamClass In Globals.ParamList
            If param.NeedsCalculation Then
                Globals.Log.Add("Calculating parameter: " & param.Label, ELogLevel.Info, True, True)
                param.Calculate(Globals.CurrentEventList)
            End If

            ' Tracks the largest cycle count across all parameters, including those not exported,
            ' and this bounds the cycle loop further down.
            If param.GetValues().Length > MaxNumberOfCycles Then
                MaxNumberOfCycles = param.GetValues.Length
            End If

            If param.ExportExcel Then
                bExportToExcel = True
            End If
        Next
        Me.SaveXMP()

        ' SaveXMP has already run at this point, so results are kept in the XMP file even when
        ' nothing is exported.
        If bExportToExcel = False Then Return Nothing

        ' PLACE RESULTS IN AN OBJECT ARRAY THAT EXCEL CAN READ
        Dim c As Integer = 7
        ' preserve a count for when the array 'results' is filled out.
        Dim r As Integer = 0
        If Globals.ParamList.Count = 0 Then Return Nothing

        ' number of rows = (AVG,STD) * (1+num_cycles) * num_params
        Dim NumberOfRows As Integer = 0
        ' Gives an upper bound of two rows per exported parameter plus its cycle count; for
        ' example, two parameters with 3 and 5 cycles and cycles included give 2 + 3 + 2 + 5 = 12
        ' rows.
        For Each param As ParamClass In Globals.ParamList
            If param.ExportExcel Then
                NumberOfRows += 2
                If bIncludeCycles Then NumberOfRows += param.GetValues.Count
            End If
        Next
        Dim results(NumberOfRows - 1, c - 1) As Object
        For Each param As ParamClass In Globals.ParamList
            If param.ExportExcel Then
                Dim Path As String = System.IO.Path.GetDirectoryName(MyDP.Path)
                Dim FileName As String = MyDP.Name
                Dim Subject As String = MyDP.GetSubjectName(0)
                Dim Value As Double = param.GetAvg.GetValue(param.OutputUnit)
                ' A NaN average or standard deviation leaves out that row, so trailing rows of the
                ' table can stay Nothing.
                If Not Double.IsNaN(Value) Then
                    c = 0
                    results(r, c) = Path       ' Path 
                    c += 1
                    results(r, c) = FileName   ' Filename 
                    c += 1
                    results(r, c) = Subject    ' Subject 
                    c += 1
                    results(r, c) = param.Label ' Parameter 
                    c += 1
                    results(r, c) = "Average"   ' Cycle 
                    c += 1
                    results(r, c) = Value      ' Value
                    c += 1
                    results(r, c) = param.OutputUnit    ' Unit 

                    r += 1
                End If


                Value = param.GetStdev.GetValue(param.OutputUnit)
                If Not Double.IsNaN(Value) Then
                    c = 0
                    results(r, c) = Path       ' Path 
                    c += 1
                    results(r, c) = FileName   ' Filename 
                    c += 1
                    results(r, c) = Subject    ' Subject 
                    c += 1
                    results(r, c) = param.Label  ' Parameter 
                    c += 1
                    results(r, c) = "Stddev"   ' Cycle 
                    c += 1
                    results(r, c) = Value      ' Value
                    c += 1
                    results(r, c) = param.OutputUnit   ' Unit 

                    r += 1
                End If

                If bIncludeCycles Then
                    Dim vals As BaseType() = param.GetValues()
                    ' Loops up to the largest cycle count but writes only the cycles this
                    ' parameter has, labelled from "Cycle1".
                    For i As Integer = 0 To MaxNumberOfCycles - 1
                        If i < vals.Length Then
                            c = 0
                            results(r, c) = Path           ' Path 
                            c += 1
                            results(r, c) = FileName       ' Filename 
                            c += 1
                            results(r, c) = Subject        ' Subject 
                            c += 1
                            results(r, c) = param.Label    ' Parameter 
                            c += 1
                            results(r, c) = "Cycle" & (i + 1).ToString()  ' Cycle 
                            c += 1
                            results(r, c) = vals(i).GetValue(param.OutputUnit)    ' Value
                            c += 1
                            results(r, c) = param.OutputUnit       ' Unit 
                            r += 1
                        End If
                    Next
                End If
            End If
        Next
        ' Returns Nothing when every value was NaN and no row was filled.
        If r = 0 Then Return Nothing
        Return results
    End Function

End Class
