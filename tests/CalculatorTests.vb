Imports System.IO
Imports DataProviderLib
Imports ParameterCalculator

''' <summary>Writes a trial, saves schemes where the scheme classes keep them (a temporary folder) and drives the Calculator.</summary>
Friend Module CalcFixture
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "calc" & Guid.NewGuid().ToString("N"))

    ''' <summary>A float C3D file at 100 Hz, frames 1..n, subject S, markers given as name and point per time (Nothing for a gap).</summary>
    Friend Function WriteTrial(file As String, n As Integer, ParamArray markers As Tuple(Of String, Func(Of Double, Double()))()) As DataProvider
        Dim prm As New List(Of Byte) From {1, 80, 1, 84}
        Dim ent = Sub(name As String, id As Integer, body As Byte())
                      prm.AddRange({CByte(name.Length), CByte(id And 255)}) : prm.AddRange(Text.Encoding.ASCII.GetBytes(name))
                      prm.AddRange(BitConverter.GetBytes(CShort(body.Length + 2))) : prm.AddRange(body)
                  End Sub
        Dim strs = Sub(name As String, id As Integer, v As String())
                       Dim len = v.Max(Function(s) s.Length)
                       ent(name, id, New Byte() {255, 2, CByte(len), CByte(v.Length)}.Concat(v.SelectMany(Function(s) Text.Encoding.ASCII.GetBytes(s.PadRight(len)))).Concat({CByte(0)}).ToArray())
                   End Sub
        ent("POINT", -1, {0}) : strs("LABELS", 1, markers.Select(Function(x) x.Item1).ToArray()) : strs("UNITS", 1, {"mm"})
        ent("SUBJECTS", -2, {0}) : strs("NAMES", 2, {"S"}) : strs("LABEL_PREFIXES", 2, {"S:"})
        Dim h(511) As Byte
        h(0) = 2 : h(1) = 80
        Dim w = Sub(word As Integer, b As Byte()) Array.Copy(b, 0, h, 2 * word - 2, b.Length)
        w(2, BitConverter.GetBytes(CShort(markers.Length))) : w(4, BitConverter.GetBytes(1S)) : w(5, BitConverter.GetBytes(CShort(n)))
        w(7, BitConverter.GetBytes(-1.0F)) : w(9, BitConverter.GetBytes(3S)) : w(11, BitConverter.GetBytes(100.0F))
        Using f As New BinaryWriter(IO.File.Create(file))
            f.Write(h) : f.Write(prm.ToArray()) : f.Write(New Byte(511 - prm.Count) {})
            For i = 0 To n - 1
                For Each mk In markers
                    Dim p = mk.Item2(i / 100)
                    For Each v In If(p, {0.0, 0, 0, -1}).Concat(If(p Is Nothing, {}, {0.0}))
                        f.Write(CSng(v))
                    Next
                Next
            Next
        End Using
        Return DataProviderFunctions.CreateDataProvider(file)
    End Function

    Friend Function M(name As String, p As Func(Of Double, Double())) As Tuple(Of String, Func(Of Double, Double()))
        Return Tuple.Create("S:" & name, p)
    End Function

    Private Calc As Calculator

    ''' <summary>The Calculator, made once with its scheme folders under Folder.</summary>
    Friend Function NewCalculator() As Calculator
        GlobalUtilities.Utils.ManufacturerDirectory = Folder
        If Calc Is Nothing Then Calc = New Calculator : Calc.SetCommandLine()
        Return Calc
    End Function

    ''' <summary>Saves a scheme file as the scheme class names it, then lets the Calculator load the schemes again.</summary>
    Friend Sub SaveScheme(kind As String, name As String, xml As String)
        GlobalUtilities.Utils.ManufacturerDirectory = Folder
        Dim ext = New Dictionary(Of String, String) From {{"InputParam", ".InputParamScheme"}, {"Variable", ".VarScheme"}, {"Event", ".EventScheme"}, {"Param", ".ParamScheme"}}
        Dim dir = Path.Combine(Folder, kind & "Schemes")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, name & ext(kind)), xml)
    End Sub
End Module

<Collection("Calculator")>
Public Class CalculatorJobTests
    ' A moves along X at 1 m/s from the origin, B stands at (0, 100, 0): their distance first exceeds
    ' 150 mm at 0.12 s (frame 13). P and Q turn about Z through O by 90 degrees over 0.2 s.
    Private Shared Function Trial() As DataProvider
        Dim dir = Path.Combine(Folder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim turn = Function(t As Double, a As Double) New Double() {100 * Math.Cos(t * Math.PI / 0.4 + a), 100 * Math.Sin(t * Math.PI / 0.4 + a), 0}
        Dim dp = WriteTrial(Path.Combine(dir, "Walk.c3d"), 21, M("A", Function(t) {1000 * t, 0, 0}), M("B", Function(t) {0, 100, 0}),
                            M("O", Function(t) {0, 0, 0}), M("P", Function(t) turn(t, 0)), M("Q", Function(t) turn(t, Math.PI / 2)))
        dp.AddEvent(EEventTypes.LeftFootStrike, 0.05F, "")
        dp.Save()
        Return DataProviderFunctions.CreateDataProvider(dp.Path)
    End Function

    Private Shared Function Arg(label As String, Optional type As String = "Trajectory") As String
        Return $"<Variable Label=""{label}"" Type=""{type}"" Factor=""1"" TimeOption=""Continuous""/>"
    End Function

    Private Shared Sub SaveJobSchemes()
        SaveScheme("InputParam", "In", "<InputScheme><InputParameter Label=""Offset"" Type=""ConstantParameter"" Value=""50 mm"" Unit=""mm""/></InputScheme>")
        SaveScheme("Variable", "Var", "<VariableScheme>" &
            $"<Calculated Label=""Mid"" Function=""DefinePointHalf"">{Arg("A")}{Arg("B")}</Calculated>" &
            $"<Calculated Label=""Dist"" Function=""DistBetween"">{Arg("A")}{Arg("B")}</Calculated>" &
            $"<Calculated Label=""Seg"" Function=""DefineSegmentXZ"">{Arg("O")}{Arg("P")}{Arg("Q")}</Calculated>" &
            $"<Calculated Label=""Turn"" Function=""EulerAngleXYZ"">{Arg("Seg", "Calculated")}{Arg("Lab Coordinate System", "DefaultParameter")}</Calculated>" &
            $"<Calculated Label=""Toward"" Function=""DefinePointBetween"" WriteToC3D=""True"">{Arg("Offset", "InputParameter")}{Arg("B")}{Arg("A")}</Calculated>" &
            "</VariableScheme>")
        SaveScheme("Event", "Ev", "<EventScheme><CalculatedEvent Label=""Far"" Type=""Custom"" Variable=""Dist"" Definition=""ThresholdUp"" Threshold=""150""/></EventScheme>")
        SaveScheme("Param", "Par", "<ParamScheme>" &
            "<CalculatedParameter Label=""MaxDist"" Function=""MaximumValue"" Variable=""Dist"" EventA=""First Valid Frame"" EventB=""Far"" Unit=""mm""/>" &
            "<CalculatedParameter Label=""MidX"" Function=""ValueAt"" Variable=""Mid"" Component=""X"" EventA=""Far"" Unit=""mm""/>" &
            "</ParamScheme>")
    End Sub

    <Fact>
    Public Sub ProcessesATrialAndSavesTheResultsIntoIt()
        SaveJobSchemes()
        Dim dp = Trial()
        Dim calc = NewCalculator()
        calc.ExportTrial(dp)
        Assert.True(calc.ProcessLastTrial("In;Var;Ev;Par", False))
        Assert.True(dp.Save())
        dp = DataProviderFunctions.CreateDataProvider(dp.Path)
        Assert.Equal(Math.Sqrt(120 ^ 2 + 100 ^ 2), dp.GetAnalysisParameter("S", "MaxDist"), 3)
        Assert.Equal(60, dp.GetAnalysisParameter("S", "MidX"), 3)
        Assert.Equal({"Left Foot Strike 0.05", "Far 0.12"}, Enumerable.Range(0, dp.EventCount).Select(Function(i) If(dp.GetEventLabel(i) = "Far", "Far", EventNames(dp.GetEventType(i))) & " " & dp.GetEventTime(i)))
        Dim toward = dp.GetTrajectoryPoint(Enumerable.Range(0, dp.TrajectoryCount).First(Function(i) dp.GetTrajectoryName(i) = "Toward"), 13)
        Assert.Equal({38.41, 67.99}, {Math.Round(toward.X, 2), Math.Round(toward.Y, 2)})
    End Sub

    <Theory, InlineData(Calculator.EExportType.Excel), InlineData(Calculator.EExportType.CSV), InlineData(Calculator.EExportType.TAB)>
    Public Sub ExportsTheParametersAppendingAcrossTrials(type As Calculator.EExportType)
        SaveJobSchemes()
        Dim calc = NewCalculator()
        Dim file = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".out")
        Calculator.ExportFilenameExcel = file : Calculator.ExportFilenameCSV = file : Calculator.ExportFilenameTAB = file
        Calculator.ExportType = type
        Calculator.DoExportParameters = True
        Try
            For i = 1 To 2
                calc.ExportTrial(Trial())
                calc.ProcessLastTrial("In;Var;Ev;Par", False)
            Next
        Finally
            Calculator.DoExportParameters = False
        End Try
        Dim rows As String()()
        If type = Calculator.EExportType.Excel Then
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(file).Worksheets(1)
            rows = Enumerable.Range(1, 6).Select(Function(r) Enumerable.Range(1, 7).Select(Function(c) CStr(sheet.Cells(r, c).Value)).ToArray()).ToArray()
            Assert.Null(rows(5)(0))
        Else
            rows = IO.File.ReadAllLines(file).Select(Function(l) l.Split(If(type = Calculator.EExportType.CSV, ","c, vbTab(0)))).ToArray()
            Assert.Equal(5, rows.Length)
        End If
        Assert.Equal({"SessionPath", "TrialName", "SubjectName", "ParameterName", "RecordType", "Value", "Units"}, rows(0))
        Assert.Equal({"Walk", "S", "MidX", "Average", "60", "mm"}, rows(4).Skip(1))
        Assert.Equal(rows(2).Skip(2), rows(4).Skip(2))
    End Sub

    <Fact>
    Public Sub UpdatesTheSubjectFileFromAFrame()
        SaveJobSchemes()
        Dim calc = NewCalculator()
        calc.ExportTrial(Trial())
        Dim vst = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".vst")
        IO.File.WriteAllText(vst, "<KinematicModel><Skeleton><Segment NAME=""Seg"" BOUNDS="""" PRE-POSITION="""" PRE-ORIENTATION="""">" &
            "<JointTemplate PRE-POSITION="""" PRE-ORIENTATION="""" TPOSE-MEAN=""""/></Segment></Skeleton>" &
            "<MarkerSet><Markers><Marker NAME=""A"" STATUS=""required""/><Marker NAME=""Z"" STATUS=""optional""/></Markers>" &
            "<TargetLocalPointToWorldPoint MARKER=""A"" SEGMENT=""Seg"" POSITION=""""/></MarkerSet></KinematicModel>")
        Assert.True(calc.GenerateVSK("In;Var", 13, vst))
        Dim vsk = XDocument.Load(Path.ChangeExtension(vst, ".vsk")).Root
        Assert.Equal("70.53 -97.08 0.00", vsk...<TargetLocalPointToWorldPoint>.@POSITION)
        Assert.Equal("0.00 0.00 0.94 0.00 0.00 0.00", vsk...<JointTemplate>.@<TPOSE-MEAN>)
        Assert.Equal("missing", vsk...<Marker>(1).@STATUS)
    End Sub

    <Fact>
    Public Sub GivesTheValuesOfAVariableAndTheTimesOfAnEvent()
        SaveJobSchemes()
        Dim calc = NewCalculator()
        calc.ExportTrial(Trial())
        calc.LoadSchemes("In", "Var", "Ev", "Par")
        Dim first, last As Integer
        Dim dist = calc.GetVariableValues(Globals.GetVariable("Dist", ""), first, last)
        Assert.Equal({1, 21, 21}, {first, last, dist.Length})
        Assert.Equal(Math.Sqrt(120 ^ 2 + 100 ^ 2), dist(12).GetValue("mm"), 6)
        Assert.Equal("<0, 0, 54.0000> deg", calc.GetVariableValue(13, Globals.GetVariable("Turn", "")))
        Dim far = Globals.GetEvent("Far")
        Assert.Equal({0.12F}, calc.GetEventTimes(far))
        Assert.Equal(EEventTypes.Custom, calc.GetEventType(far))
    End Sub
End Class
