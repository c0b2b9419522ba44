Imports System.IO
Imports DataProviderLib
Imports ParameterCalculator

''' <summary>
''' Writes a trial, saves schemes where the scheme classes keep them (a temporary folder) and drives
''' the Calculator. In the trial A moves along X at 1 m/s from the origin, B stands at (0, 100, 0) and
''' C at (300, 0, 0); P and Q turn about Z through O by 90 degrees over 0.2 s (100 Hz, frames 1 to 21).
''' </summary>
Friend Module CalcFixture
    ''' <summary>
    ''' One folder per test run, unique by GUID, that holds every trial, scheme file and export the
    ''' tests write.
    ''' </summary>
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "calc" & Guid.NewGuid().ToString("N"))

    ''' <summary>A calculated variable's value at a frame, as it is written out.</summary>
    Friend Function At(label As String, frame As Integer) As String
        ' The text form the assertions compare against, e.g. "75.00 75.00 0.00" for a point.
        Return Globals.GetVariable(label, "").GetValue(frame).GetValueString(False)
    End Function

    ''' <summary>A float C3D file at 100 Hz, frames 1..n, subject S, markers given as name and point per time.</summary>
    Friend Function WriteTrial(file As String, n As Integer, ParamArray markers As Tuple(Of String, Func(Of Double, Double()))()) As DataProvider
        Dim prm As New List(Of Byte) From {1, 80, 1, 84}
        ' Each entry is the name's length, the low byte of its id, the name, a 16-bit count of the
        ' rest and the body; the count covers itself plus the body, so a 1-byte body gives 3.
        Dim ent = Sub(name As String, id As Integer, body As Byte())
                      prm.AddRange({CByte(name.Length), CByte(id And 255)}) : prm.AddRange(Text.Encoding.ASCII.GetBytes(name))
                      prm.AddRange(BitConverter.GetBytes(CShort(body.Length + 2))) : prm.AddRange(body)
                  End Sub
        Dim strs = Sub(name As String, id As Integer, v As String())
                       Dim len = v.Max(Function(s) s.Length)
                       ' Every string is padded with spaces to the longest, so the body holds
                       ' equal-width rows; "S:A" and "S:P1" both become 4 bytes.
                       ent(name, id, New Byte() {255, 2, CByte(len), CByte(v.Length)}.Concat(v.SelectMany(Function(s) Text.Encoding.ASCII.GetBytes(s.PadRight(len)))).Concat({CByte(0)}).ToArray())
                   End Sub
        ' Group entries take a negative id and their parameters the matching positive one: POINT
        ' is -1 with parameters of id 1, SUBJECTS is -2 with id 2.
        ent("POINT", -1, {0}) : strs("LABELS", 1, markers.Select(Function(x) "S:" & x.Item1).ToArray()) : strs("UNITS", 1, {"mm"})
        ent("SUBJECTS", -2, {0}) : strs("NAMES", 2, {"S"}) : strs("LABEL_PREFIXES", 2, {"S:"})
        Dim h(511) As Byte
        h(0) = 2 : h(1) = 80
        ' Header words count from 1 and are 16 bits wide, so word k starts at byte 2k-2; word 11
        ' takes bytes 20 to 23.
        Dim w = Sub(word As Integer, b As Byte()) Array.Copy(b, 0, h, 2 * word - 2, b.Length)
        ' Word 2 is the marker count, and words 4 and 5 are the first frame (1) and the last (n).
        w(2, BitConverter.GetBytes(CShort(markers.Length))) : w(4, BitConverter.GetBytes(1S)) : w(5, BitConverter.GetBytes(CShort(n)))
        ' A negative scale factor marks float data in C3D, and 100.0 is the 100 Hz frame rate;
        ' data starts in block 3 because the header and the parameters take one 512-byte block
        ' each.
        w(7, BitConverter.GetBytes(-1.0F)) : w(9, BitConverter.GetBytes(3S)) : w(11, BitConverter.GetBytes(100.0F))
        Using f As New BinaryWriter(IO.File.Create(file))
            ' The parameters are padded to a full 512 bytes; New Byte(511 - prm.Count) makes 512 -
            ' prm.Count bytes, so the parameters must not exceed one block.
            f.Write(h) : f.Write(prm.ToArray()) : f.Write(New Byte(511 - prm.Count) {})
            For i = 0 To n - 1
                For Each mk In markers
                    ' VB's / gives a Double, so frame i + 1 is at time i / 100 (frame 13 at 0.12
                    ' s); a fourth float of 0 follows each point's three coordinates.
                    For Each v In mk.Item2(i / 100).Concat({0.0})
                        f.Write(CSng(v))
                    Next
                Next
            Next
        End Using
        Return DataProviderFunctions.CreateDataProvider(file)
    End Function

    Private Function M(name As String, p As Func(Of Double, Double())) As Tuple(Of String, Func(Of Double, Double()))
        Return Tuple.Create(name, p)
    End Function

    ''' <summary>The trial, with Left Foot Strike events read from the file at the given times.</summary>
    Friend Function Trial(ParamArray strikes As Single()) As DataProvider
        ' Each trial gets its own folder, so every file can be named Walk.c3d without clashing.
        Dim dir = Path.Combine(Folder, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The angle is t·π/0.4, so at 0.2 s it reaches π/2 and at 0.12 s 0.3π (54 degrees); Q
        ' starts 90 degrees ahead of P, both 100 from the origin.
        Dim turn = Function(t As Double, a As Double) New Double() {100 * Math.Cos(t * Math.PI / 0.4 + a), 100 * Math.Sin(t * Math.PI / 0.4 + a), 0}
        ' Each is built in the opposite order to the one it is decomposed in: E1 reads Tilt1 (ZYX
        ' 40, 30, 20) as XYZ 20, 30, 40, and E2 reads Tilt2 as ZYX 40, 30, 20.
        Dim t1 = Axes("ZYX", 40, 30, 20), t2 = Axes("XYZ", 20, 30, 40)
        Dim dp = WriteTrial(Path.Combine(dir, "Walk.c3d"), 21, M("A", Function(t) {1000 * t, 0, 0}), M("B", Function(t) {0, 100, 0}), M("C", Function(t) {300, 0, 0}),
                            M("D", Function(t) {100, 0, 0}), M("O", Function(t) {0, 0, 0}), M("P", Function(t) turn(t, 0)), M("Q", Function(t) turn(t, Math.PI / 2)),
                            M("P1", Function(t) t1(0)), M("Q1", Function(t) t1(1)), M("P2", Function(t) t2(0)), M("Q2", Function(t) t2(1)))
        ' The strikes are saved and the file opened again, so the Calculator reads them from the
        ' file.
        For Each s In strikes
            dp.AddEvent(EEventTypes.LeftFootStrike, s, "")
        Next
        dp.Save()
        Return DataProviderFunctions.CreateDataProvider(dp.Path)
    End Function

    ''' <summary>The X and Y axes (times 100) of R = R1(a1) R2(a2) R3(a3), rotations about the axes named in order, in degrees.</summary>
    Friend Function Axes(order As String, ParamArray deg As Double()) As Double()()
        ' Starts at the identity and multiplies each rotation on the right, so the result is R1 R2
        ' R3 in the named order.
        Dim r = New Double(,) {{1, 0, 0}, {0, 1, 0}, {0, 0, 1}}
        For k = 0 To 2
            ' i is the rotation axis and j, l the next two in cyclic order; for Z, i = 2, j = 0, l
            ' = 1.
            Dim i = "XYZ".IndexOf(order(k)), j = (i + 1) Mod 3, l = (i + 2) Mod 3, a = deg(k) * Math.PI / 180
            Dim e(2, 2) As Double
            ' For Z this puts sin at (1, 0) and -sin at (0, 1), the usual rotation in the XY
            ' plane.
            e(i, i) = 1 : e(j, j) = Math.Cos(a) : e(l, l) = Math.Cos(a) : e(l, j) = Math.Sin(a) : e(j, l) = -Math.Sin(a)
            Dim p(2, 2) As Double
            For x = 0 To 8
                Dim row = x \ 3, col = x Mod 3
                ' Each of the nine entries of r·e; x runs over row-major positions.
                p(row, col) = Enumerable.Range(0, 3).Sum(Function(y) r(row, y) * e(y, col))
            Next
            r = p
        Next
        ' Columns 0 and 1 of R, scaled by 100, are the rotated X and Y axes as points 100 from the
        ' origin, used as P1/Q1 and P2/Q2 with O at the origin.
        Return {({100 * r(0, 0), 100 * r(1, 0), 100 * r(2, 0)}), ({100 * r(0, 1), 100 * r(1, 1), 100 * r(2, 1)})}
    End Function

    Friend Function Arg(label As String, Optional type As String = "Trajectory", Optional more As String = "") As String
        Return $"<Variable Label=""{label}"" Type=""{type}"" Factor=""1"" {more}/>"
    End Function

    Friend Function Calc(label As String, func As String, ParamArray args As String()) As String
        Return $"<Calculated Label=""{label}"" Function=""{func}"">{String.Concat(args)}</Calculated>"
    End Function

    Friend Function Param(label As String, func As String, Optional attributes As String = "") As String
        ' A default is added only when its name with "=" is not already present; with EventB="Far"
        ' given, only EventA="First Valid Frame" is added.
        For Each e In {"EventA=""First Valid Frame""", "EventB=""Last Valid Frame"""}
            If Not attributes.Contains(e.Substring(0, 7)) Then attributes &= " " & e
        Next
        Return $"<CalculatedParameter Label=""{label}"" Function=""{func}"" {attributes}/>"
    End Function

    ''' <summary>
    ''' At frame 13 A is at (120, 0, 0), so Dist is √(120² + 100²) ≈ 156.2; Toward is marked
    ''' WriteToC3D so that it is saved into the trial as a trajectory.
    ''' </summary>
    Friend ReadOnly JobVariables As String() = {Calc("Mid", "DefinePointHalf", Arg("A"), Arg("B")), Calc("Dist", "DistBetween", Arg("A"), Arg("B")),
        Calc("Seg", "DefineSegmentXZ", Arg("O"), Arg("P"), Arg("Q")),
        Calc("Turn", "EulerAngleXYZ", Arg("Seg", "Calculated"), Arg("Lab Coordinate System", "DefaultParameter")),
        Calc("Toward", "DefinePointBetween", Arg("Offset", "InputParameter"), Arg("B"), Arg("A")).Replace("<Calculated ", "<Calculated WriteToC3D=""True"" ")}

    ''' <summary>Saves the four schemes under one new name, in the files the scheme classes read, and returns the Options string.</summary>
    Friend Function SaveSchemes(variables As IEnumerable(Of String), events As String, params As String) As String
        ' Points the scheme classes at Folder, so the files written below are the ones they read.
        GlobalUtilities.Utils.ManufacturerDirectory = Folder
        Dim name = Guid.NewGuid().ToString("N")
        ' Each triple is the folder prefix, the root element and its content; the input scheme
        ' always holds the Offset constant of 50 mm.
        For Each s In {({"InputParam", "InputScheme", "<InputParameter Label=""Offset"" Type=""ConstantParameter"" Value=""50 mm"" Unit=""mm""/>"}),
                       ({"Variable", "VariableScheme", String.Concat(variables)}), ({"Event", "EventScheme", events}), ({"Param", "ParamScheme", params})}
            Dim dir = Path.Combine(Folder, s(0) & "Schemes")
            Directory.CreateDirectory(dir)
            ' Files are named name.InputParamScheme, name.VarScheme, name.EventScheme and
            ' name.ParamScheme, in InputParamSchemes, VariableSchemes, EventSchemes and
            ' ParamSchemes.
            File.WriteAllText(Path.Combine(dir, name & "." & If(s(0) = "Variable", "Var", s(0)) & "Scheme"), $"<{s(1)}>{s(2)}</{s(1)}>")
        Next
        ' The same name four times, in the order input;variable;event;parameter.
        Return String.Join(";", {name, name, name, name})
    End Function

    ''' <summary>
    ''' A new Calculator, as a host makes it: it loads the schemes saved so far, and logs to the console. The scheme
    ''' folders lie under the program data folder, Utils.ManufacturerDirectory under the common application data;
    ''' an absolute path there puts them under Folder.
    ''' </summary>
    Friend Function NewCalculator() As Calculator
        ' Set again before construction, so a Calculator made without SaveSchemes still loads from
        ' Folder.
        GlobalUtilities.Utils.ManufacturerDirectory = Folder
        Dim c As New Calculator
        c.SetCommandLine()
        Return c
    End Function
End Module

<Collection("Calculator")>
Public Class CalculatorJobTests
    Private Shared Function SaveJobSchemes() As String
        ' Far is the first frame with Dist over 150: 1000t > √(150² − 100²) ≈ 111.8 first holds at
        ' 0.12 s; MidX is half of A's X there, 60.
        Return SaveSchemes(JobVariables, "<CalculatedEvent Label=""Far"" Type=""Custom"" Variable=""Dist"" Definition=""ThresholdUp"" Threshold=""150""/>",
                           Param("MaxDist", "MaximumValue", "Variable=""Dist"" EventB=""Far"" Unit=""mm""") &
                           Param("MidX", "ValueAt", "Variable=""Mid"" Component=""X"" EventA=""Far"" Unit=""mm"""))
    End Function

    <Fact>
    Public Sub ProcessesATrialAndSavesTheResultsIntoIt()
        Dim options = SaveJobSchemes()
        ' The trial carries one Left Foot Strike, at 0.05 s.
        Dim dp = Trial(0.05F)
        Dim calc = NewCalculator()
        calc.ExportTrial(dp)
        Assert.True(calc.ProcessLastTrial(options, False))
        Assert.True(dp.Save())
        ' Opened again from disk, so the checks read what Save wrote, not what is held in memory.
        dp = DataProviderFunctions.CreateDataProvider(dp.Path)
        ' The distance first exceeds 150 mm at 0.12 s.
        Assert.Equal(Math.Sqrt(120 ^ 2 + 100 ^ 2), dp.GetAnalysisParameter("S", "MaxDist"), 3)
        Assert.Equal(60, dp.GetAnalysisParameter("S", "MidX"), 3)
        Assert.Equal({"Left Foot Strike 0.05", "Far 0.12"}, Enumerable.Range(0, dp.EventCount).Select(Function(i) If(dp.GetEventLabel(i) = "Far", "Far", EventNames(dp.GetEventType(i))) & " " & dp.GetEventTime(i)))
        Dim toward = dp.GetTrajectoryPoint(Enumerable.Range(0, dp.TrajectoryCount).First(Function(i) dp.GetTrajectoryName(i) = "Toward"), 13)
        ' Toward lies 50 mm from B toward A; at 0.12 s that is B + 50·(120, −100)/156.2 = (38.41,
        ' 67.99).
        Assert.Equal({38.41, 67.99}, {Math.Round(toward.X, 2), Math.Round(toward.Y, 2)})
    End Sub

    <Theory, InlineData(Calculator.EExportType.Excel), InlineData(Calculator.EExportType.CSV), InlineData(Calculator.EExportType.TAB)>
    Public Sub ExportsTheParametersAppendingAcrossTrials(type As Calculator.EExportType)
        Dim options = SaveJobSchemes()
        Dim calc = NewCalculator()
        Dim file = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".out")
        ' All three names point to one file, so whichever type the theory runs writes there.
        Calculator.ExportFilenameExcel = file : Calculator.ExportFilenameCSV = file : Calculator.ExportFilenameTAB = file
        Calculator.ExportType = type
        Calculator.DoExportParameters = True
        Try
            ' Two trials go to the same file, so the second one appends after the first.
            For i = 1 To 2
                calc.ExportTrial(Trial())
                calc.ProcessLastTrial(options, False)
            Next
        Finally
            Calculator.DoExportParameters = False
        End Try
        Dim rows As String()()
        If type = Calculator.EExportType.Excel Then
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(file).Worksheets(1)
            ' Six rows are read, so the sixth can be checked empty after the header and four data
            ' rows.
            rows = Enumerable.Range(1, 6).Select(Function(r) Enumerable.Range(1, 7).Select(Function(c) CStr(sheet.Cells(r, c).Value)).ToArray()).ToArray()
            Assert.Null(rows(5)(0))
        Else
            rows = IO.File.ReadAllLines(file).Select(Function(l) l.Split(If(type = Calculator.EExportType.CSV, ","c, vbTab(0)))).ToArray()
            ' A header and two parameters for each of the two trials.
            Assert.Equal(5, rows.Length)
        End If
        Assert.Equal({"SessionPath", "TrialName", "SubjectName", "ParameterName", "RecordType", "Value", "Units"}, rows(0))
        ' The last row is the second trial's MidX; SessionPath is skipped because each trial lies
        ' in its own folder.
        Assert.Equal({"Walk", "S", "MidX", "Average", "60", "mm"}, rows(4).Skip(1))
        ' From SubjectName on, both trials give the same MidX row.
        Assert.Equal(rows(2).Skip(2), rows(4).Skip(2))
    End Sub

    <Fact>
    Public Sub UpdatesTheSubjectFileFromAFrame()
        ' Only the input and variable scheme names, the two GenerateVSK takes.
        Dim options = String.Join(";", SaveJobSchemes().Split(";"c).Take(2))
        Dim calc = NewCalculator()
        calc.ExportTrial(Trial())
        Dim vst = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".vst")
        ' The template gives Seg empty attributes to be filled, a required marker A that is in the
        ' trial and an optional marker Z that is not.
        IO.File.WriteAllText(vst, "<KinematicModel><Skeleton><Segment NAME=""Seg"" BOUNDS="""" PRE-POSITION="""" PRE-ORIENTATION="""">" &
            "<JointTemplate PRE-POSITION="""" PRE-ORIENTATION="""" TPOSE-MEAN=""""/></Segment></Skeleton>" &
            "<MarkerSet><Markers><Marker NAME=""A"" STATUS=""required""/><Marker NAME=""Z"" STATUS=""optional""/></Markers>" &
            "<TargetLocalPointToWorldPoint MARKER=""A"" SEGMENT=""Seg"" POSITION=""""/></MarkerSet></KinematicModel>")
        ' Frame 13 is 0.12 s.
        Assert.True(calc.GenerateVSK(options, 13, vst))
        Dim vsk = XDocument.Load(Path.ChangeExtension(vst, ".vsk")).Root
        ' At 0.12 s the segment has turned 54 degrees (0.94 rad) about Z, and A is at (120, 0, 0).
        Assert.Equal("70.53 -97.08 0.00", vsk...<TargetLocalPointToWorldPoint>.@POSITION)
        Assert.Equal("0.00 0.00 0.94 0.00 0.00 0.00", vsk...<JointTemplate>.@<TPOSE-MEAN>)
        ' Z has no trajectory in the trial, and its status comes out as "missing".
        Assert.Equal("missing", vsk...<Marker>(1).@STATUS)
    End Sub

    <Fact>
    Public Sub GivesTheValuesOfAVariableAndTheTimesOfAnEvent()
        Dim names = SaveJobSchemes().Split(";"c)
        Dim calc = NewCalculator()
        calc.ExportTrial(Trial())
        ' The schemes are loaded without processing, and the queries below read the values from
        ' them.
        calc.LoadSchemes(names(0), names(1), names(2), names(3))
        Dim first, last As Integer
        Dim dist = calc.GetVariableValues(Globals.GetVariable("Dist", ""), first, last)
        ' One value per frame from 1 to 21, so index 12 is frame 13.
        Assert.Equal({1, 21, 21}, {first, last, dist.Length})
        Assert.Equal(Math.Sqrt(120 ^ 2 + 100 ^ 2), dist(12).GetValue("mm"), 6)
        Assert.Equal("<0, 0, 54.0000> deg", calc.GetVariableValue(13, Globals.GetVariable("Turn", "")))
        Dim far = Globals.GetEvent("Far")
        ' Only one crossing of 150, at 0.12 s.
        Assert.Equal({0.12F}, calc.GetEventTimes(far))
        Assert.Equal(EEventTypes.Custom, calc.GetEventType(far))
    End Sub
End Class

<Collection("Calculator")>
Public Class CalculatorRuleTests
    Private Shared Function Timed(label As String, timeOption As String) As String
        ' The argument is taken in a window set by the Left Foot Strike events, chosen by
        ' timeOption.
        Return Arg(label, "Trajectory", $"TimeOption=""{timeOption}"" Event=""Left Foot Strike""")
    End Function

    ''' <summary>Processes the trial (Left Foot Strike read at 0.05, 0.10 and 0.15 s) through the rule schemes.</summary>
    Private Shared Sub Process()
        Dim options = SaveSchemes(JobVariables.Concat({Calc("DistC", "DistBetween", Arg("A"), Arg("C")), Calc("DistD", "DistBetween", Arg("A"), Arg("D")),
                Calc("Speed", "PointSpeed", Arg("A")), Calc("Accel", "PointAcceleration", Arg("A")), Calc("Spin", "AngularSpeed", Arg("Turn", "Calculated")),
                Calc("Local", "TransLocal", Arg("A"), Arg("Seg", "Calculated")), Calc("Peak", "DistBetween", Timed("A", "MaxBetween"), Arg("B")),
                Calc("Tilt1", "DefineSegmentXZ", Arg("O"), Arg("P1"), Arg("Q1")), Calc("Tilt2", "DefineSegmentXZ", Arg("O"), Arg("P2"), Arg("Q2")),
                Calc("E1", "EulerAngleXYZ", Arg("Tilt1", "Calculated"), Arg("Lab Coordinate System", "DefaultParameter")),
                Calc("E2", "EulerAngleZYX", Arg("Tilt2", "Calculated"), Arg("Lab Coordinate System", "DefaultParameter"))}),
            "<CalculatedEvent Label=""Far"" Type=""Custom"" Variable=""Dist"" Definition=""ThresholdUp"" Threshold=""150""/>" &
            "<CalculatedEvent Label=""Near"" Type=""Custom"" Variable=""DistC"" Definition=""ThresholdDown"" Threshold=""150""/>" &
            "<CalculatedEvent Label=""Low"" Type=""Custom"" Variable=""DistD"" Definition=""MinimumValue""/>" &
            "<CalculatedEvent Label=""Rise"" Type=""Custom"" Variable=""DistD"" Definition=""ThresholdUp"" Threshold=""35"" BetweenEventsStart=""Low"" BetweenEventsStop=""Last Valid Frame""/>",
            Param("Stance", "Duration", "EventA=""Far"" EventB=""Near"" Unit=""s""") & Param("LowAt", "TimeOfMin", "Variable=""DistD"" Unit=""s""") &
            Param("FarAt", "TimeOf", "EventA=""Far"" StartEvent=""First Valid Frame"" EndEvent=""Last Valid Frame"" Unit=""%""") &
            Param("Mean", "Average", "Variable=""DistD"" EventA=""Low"" EventB=""Rise"" Unit=""mm""") &
            Param("Over", "TimeOverThreshold", "Variable=""DistC"" Value=""50"" ValueEnum=""RelativeCycleMax"" Unit=""s""") &
            Param("InSeg", "AverageLocalCoordinates", "Variable=""A"" Variable2=""Seg"" Unit=""mm"""))
        Dim calculator = NewCalculator()
        ' Strikes at 0.05, 0.10 and 0.15 s bound the windows of the timed arguments.
        calculator.ExportTrial(Trial(0.05F, 0.1F, 0.15F))
        calculator.ProcessLastTrial(options, False)
    End Sub

    Private Shared Function Values(label As String) As Double()
        ' Each value in the parameter's output unit, rounded to four places.
        Dim p = CType(Globals.ParamList.First(Function(x) x.Label = label), ParamClass)
        Return p.GetValues().Select(Function(v) Math.Round(v.GetValue(p.OutputUnit), 4)).ToArray()
    End Function

    <Fact>
    Public Sub ConvertsUnits()
        NewCalculator()
        Assert.Equal(20.0, BaseUnit.GetUnit("cm").ConvertFrom(2, "cm"))
        Assert.Equal(180.0, BaseUnit.GetUnit("rad").ConvertFrom(Math.PI, "rad"), 5)
        Assert.Equal(50.0, New Percentage(0.5).GetValue("%"))
        Assert.Equal(50.0, New UnitlessNumber(0.5).GetValue("%"))
        ' Unit algebra: length over time is the shared speed unit, and a length times a percentage
        ' stays a length.
        Assert.Same(BaseUnit.Speed, BaseUnit.Length.Div(BaseUnit.Time))
        Assert.Same(BaseUnit.Length, BaseUnit.Length.Mult(BaseUnit.Percent))
    End Sub

    <Fact>
    Public Sub DecomposesRotationsInTheAskedOrder()
        Process()
        ' The same kind of turn read in two orders gives each set of angles back in the order it
        ' was built.
        Assert.Equal("20.00 30.00 40.00", At("E1", 1))
        Assert.Equal("40.00 30.00 20.00", At("E2", 1))
    End Sub

    <Fact>
    Public Sub ComputesPointSegmentAndDerivativeFunctions()
        Process()
        ' A at (120, 0, 0) seen from Seg turned 54 degrees: (120·cos 54°, −120·sin 54°) = (70.53,
        ' −97.08).
        Assert.Equal("70.53 -97.08 0.00", At("Local", 13))
        Assert.Equal("1000.00 0.00 0.00", At("Speed", 11))
        Assert.Equal("0.00 0.00 0.00", At("Accel", 11))
        ' A moves at a steady 1000 mm/s, and Seg turns 90 degrees in 0.2 s, which is 450 degrees
        ' per second.
        Assert.Equal("0.00 0.00 450.00", At("Spin", 11))
        ' At 0.06 s the window runs from the strike before (0.05 s) to the next one (0.10 s), where A is farthest.
        Assert.Equal(Math.Sqrt(2) * 100, Globals.GetVariable("Peak", "").GetValue(7).GetValue("mm"), 6)
    End Sub

    <Fact>
    Public Sub DetectsEvents()
        Process()
        Dim times = Globals.CurrentEventList.OfType(Of TrialEvent).Where(Function(e) e.Type = EEventTypes.Custom).Select(Function(e) e.Label & " " & e.GetTime())
        ' Low: |1000t − 100| is least at 0.1 s; Rise: it exceeds 35 mm after Low from 0.14 s;
        ' Near: 300 − 1000t drops below 150 after 0.15 s, at 0.16 s.
        Assert.Equal({"Low 0.1", "Far 0.12", "Rise 0.14", "Near 0.16"}, times)
        ' Every kind has its name, which labels the events of kinds without a name of their own.
        Assert.Equal([Enum].GetValues(GetType(EEventTypes)).Length, EventNames.Length)
        Assert.Equal("First Valid Frame", Globals.CurrentEventList(0).Label)
    End Sub

    <Fact>
    Public Sub ComputesParametersBetweenEvents()
        Process()
        ' Stance 0.16 − 0.12; FarAt 0.12 of the 0.2 s trial is 60%; Mean averages DistD 0 to 40 mm
        ' over 0.10 to 0.14 s, giving 20.
        Assert.Equal({0.04}, Values("Stance"))
        Assert.Equal({0.1}, Values("LowAt"))
        Assert.Equal({60.0}, Values("FarAt"))
        Assert.Equal({20.0}, Values("Mean"))
        ' Above half the distance's maximum (150 of 300 mm) until 0.15 s.
        Assert.Equal({0.15}, Values("Over"))
        ' A's local X at frame i + 1 is 10i·cos(iπ/40): its distance along X times the cosine of
        ' the turn at that time.
        Dim local = Enumerable.Range(0, 21).Select(Function(i) 10.0 * i * Math.Cos(i * Math.PI / 40)).Average()
        Assert.Equal(local, CType(Globals.ParamList.First(Function(x) x.Label = "InSeg"), ParamClass).GetValues()(0).GetPoint().X, 4)
    End Sub
    <Fact>
    Public Sub SavesASchemeWithoutItsBaseSchemeEntries()
        ' Two parameter schemes, the first holding Stance and the second Again.
        Dim base = SaveSchemes({}, "", Param("Stance", "Duration", "Unit=""s""")).Split(";"c)(3)
        Dim own = SaveSchemes({}, "", Param("Again", "Duration", "Unit=""s""")).Split(";"c)(3)
        Dim file = Path.Combine(Folder, "ParamSchemes", own & ".ParamScheme")
        ' The second scheme's root is rewritten to name the first as its base scheme.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("<ParamScheme>", $"<ParamScheme BaseScheme=""{base}"">"))
        NewCalculator().LoadSchemes("", "", "", own)
        ' Loading the second gives its own Again plus Stance from the base.
        Assert.Equal(2, Globals.ParamList.Count)
        Globals.ParamSchemeList.GetScheme(own).Save()
        ' Saving writes back only the scheme's own entry, not the one from its base.
        Assert.Equal({"Again"}, XDocument.Load(file).Root.Elements().Select(Function(e) e.@Label))
    End Sub

    <Fact>
    Public Sub LoadsVariablesThatReferToEachOther()
        ' Loop1 and Loop2 refer to each other; Dist is added to show the other variables are still
        ' computed.
        Dim options = SaveSchemes({Calc("Loop1", "DefinePointHalf", Arg("Loop2", "Calculated"), Arg("B")),
                                   Calc("Loop2", "DefinePointHalf", Arg("Loop1", "Calculated"), Arg("B")), JobVariables(1)}, "", "")
        Dim calculator = NewCalculator()
        calculator.ExportTrial(Trial())
        calculator.ProcessLastTrial(options, False)
        ' Loop2's reference back to Loop1 would close a cycle: it is kept unresolved and logged.
        Assert.True(calculator.OutputErrorsToLog())
        Assert.Equal("<?: Loop1>", CType(Globals.GetVariable("Loop2", ""), Calculated).GetArgumentVariable(0).Label)
        Assert.Equal(Math.Sqrt(120 ^ 2 + 100 ^ 2), Globals.GetVariable("Dist", "").GetValue(13).GetValue("mm"), 6)
    End Sub

    <Fact>
    Public Sub GivesAnUncachedValueAtAnEventBetweenFrames()
        ' Then is Toward's distance from B, the offset, at the strike at 0.055 s (between frames 6 and 7). The
        ' offset is changed after processing, as the input parameter dialog does; an uncached value follows it.
        Dim options = SaveSchemes(JobVariables.Concat({Calc("Then", "DistBetween", Arg("Toward", "Calculated", "TimeOption=""Following"" Event=""Left Foot Strike"""), Arg("B"))}), "", "")
        Dim calculator = NewCalculator()
        calculator.ExportTrial(Trial(0.055F))
        calculator.ProcessLastTrial(options, False)
        ' The offset goes from 50 mm to 80 mm after processing.
        CType(Globals.GetVariable("Offset", ""), InputParameter).Value.SetValue({80.0}, "mm")
        Assert.Equal("79.9411 mm", calculator.GetVariableValue(6, Globals.GetVariable("Then", "")))
    End Sub
End Class
