Imports System.IO
Imports DataProviderLib

Public Class DataProviderC3DTests

    ''' <summary>Writes an Intel integer-format C3D file (point scale 0.1); parameters are {group, name, String()/Short()/Single()}.</summary>
    Private Shared Sub WriteC3D(path As String, firstFrame As Integer, ratio As Integer, pars As Object()(), pts As Single(,,), analog As Short(,))
        ' The parameter section is built in memory first because the header must name the block
        ' where point data starts, and that depends on how many 512-byte blocks the parameters
        ' fill.
        Dim prm As New MemoryStream, w As New BinaryWriter(prm)
        ' This is the four-byte start of the parameter section. Its third byte, the block count,
        ' stays 0 here and is patched once the section length is known.
        w.Write(New Byte() {1, 80, 0, 84})
        ' Groups keep the order in which they first appear in pars. A group's number is its index
        ' plus one, written negative on the group entry and positive on each of its parameters, so
        ' POINT is -1/1 and SUBJECTS -2/2 in MakeTrial's list.
        Dim groups = pars.Select(Function(p) CStr(p(0))).Distinct().ToList()
        ' Writes one entry: name length, id, name characters, then a 16-bit offset to the next
        ' entry. The offset is body + 3, which covers the two offset bytes themselves and the zero
        ' description length written last.
        Dim entry = Sub(name As String, id As Integer, body As List(Of Byte))
                        w.Write(CSByte(name.Length)) : w.Write(CSByte(id)) : w.Write(name.ToCharArray())
                        w.Write(CShort(body.Count + 3)) : w.Write(body.ToArray()) : w.Write(CByte(0))
                    End Sub
        For Each g In groups
            ' A group entry has an empty body, so its offset is 3.
            entry(g, -groups.IndexOf(g) - 1, New List(Of Byte))
            For Each p In pars.Where(Function(q) CStr(q(0)) = g)
                ' A body starts with the data type (255 for characters, 2 for integers, 4 for
                ' floats), the dimension count and each dimension as one byte. Lengths and counts
                ' must stay within 0 to 255, or CByte throws.
                Dim body As New List(Of Byte), s = TryCast(p(2), String())
                If s IsNot Nothing Then
                    ' Strings are padded to the longest one and stored as a two-dimensional
                    ' character array, so POINT:LABELS with lengths 10, 10 and 17 becomes 17 by 3,
                    ' or 51 bytes.
                    Dim len = s.Max(Function(x) x.Length)
                    body.AddRange(New Byte() {255, 2, CByte(len), CByte(s.Length)})
                    body.AddRange(s.SelectMany(Function(x) Text.Encoding.ASCII.GetBytes(x.PadRight(len))))
                ElseIf TypeOf p(2) Is Short() Then
                    body.AddRange(New Byte() {2, 1, CByte(p(2).Length)})
                    body.AddRange(CType(p(2), Short()).SelectMany(Function(x) BitConverter.GetBytes(x)))
                Else
                    body.AddRange(New Byte() {4, 1, CByte(p(2).Length)})
                    body.AddRange(CType(p(2), Single()).SelectMany(Function(x) BitConverter.GetBytes(x)))
                End If
                ' The parameter entry carries its group's number as a positive id.
                entry(CStr(p(1)), groups.IndexOf(g) + 1, body)
            Next
        Next
        ' Takes one block more than the whole blocks used: 600 bytes give 2 blocks, and exactly
        ' 512 bytes also give 2, leaving a zero block as padding.
        Dim blocks = CInt(prm.Length \ 512 + 1), nF = pts.GetLength(0), nP = pts.GetLength(1), nC = analog.GetLength(1)
        Using f As New BinaryWriter(File.Create(path))
            ' Header words: parameter block 2 with key 80, point count, analog values per frame
            ' (channels times ratio, 2 × 10 = 20 in MakeTrial), then first frame and last frame (3
            ' + 3 - 1 = 5).
            f.Write(New Byte() {2, 80}) : f.Write(CShort(nP)) : f.Write(CShort(nC * ratio)) : f.Write(CShort(firstFrame))
            ' Next come a zero word, the point scale 0.1 (positive, so point data are 16-bit
            ' integers), the first data block and the analog samples per frame. The first data
            ' block is 2 + parameter blocks, because the header is block 1.
            f.Write(CShort(firstFrame + nF - 1)) : f.Write(0S) : f.Write(0.1F) : f.Write(CShort(2 + blocks)) : f.Write(CShort(ratio))
            ' The frame rate 100 and 488 zero bytes bring the header to exactly 512 bytes, since
            ' 24 bytes are written before the padding.
            f.Write(100.0F) : f.Write(New Byte(487) {})
            ' Zero-fills the parameter section to whole blocks, so the data start where the header
            ' says.
            prm.SetLength(blocks * 512)
            Dim pb = prm.ToArray()
            pb(2) = CByte(blocks)
            f.Write(pb)
            For i = 0 To nF - 1
                For j = 0 To nP - 1
                    For k = 0 To 3
                        ' X, Y and Z are divided by the 0.1 scale, so 12.5 mm is written as 125.
                        ' The fourth word, the residual, is written as is, and -1 there marks the
                        ' point missing in that frame.
                        f.Write(CShort(If(k = 3, pts(i, j, k), pts(i, j, k) * 10)))
                    Next
                Next
                ' Each frame's points are followed by that frame's ratio analog samples, rows i ×
                ' ratio to i × ratio + ratio - 1, each holding every channel in order.
                For s = i * ratio To i * ratio + ratio - 1
                    For c = 0 To nC - 1
                        f.Write(analog(s, c))
                    Next
                Next
            Next
        End Using
    End Sub

    ''' <summary>Frames 3 to 5 at 100 Hz: LASI has a gap at frame 3; two analog channels at 100 * ratio Hz hold raw sample numbers.</summary>
    Friend Shared Function MakeTrial(Optional ratio As Integer = 10, Optional subjects As Boolean = True) As String
        ' Each call gets its own folder, so every trial can be named Walk01.c3d, which the
        ' provider reports as its name.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Walk01.c3d")
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        ' Indexed by frame, point, then X, Y, Z and residual. LASI's residual -1 in the first
        ' frame (frame 3) is the gap, and LKneeAngles is the point listed under POINT:ANGLES.
        Dim pts As Single(,,) = {{{0, 0, 0, -1}, {100, 0, 900, 2}, {10, 0, 0, 1}},
                                 {{12.5, 20, 910, 3}, {110, -5, 905, 2}, {11, 0, 0, 1}},
                                 {{13, 21, 915, 3}, {120, -4, 900, 2}, {12, 0, 0, 1}}}
        ' Holds three frames of ratio samples each. Channel 0 is the sample number plus 10, so its
        ' OFFSET of 10 cancels out and its SCALE 0.5 halves the number; channel 1 is the bare
        ' sample number with scale 2.
        Dim analog(3 * ratio - 1, 1) As Short
        For s = 0 To 3 * ratio - 1
            analog(s, 0) = CShort(s + 10)
            analog(s, 1) = CShort(s)
        Next
        ' EVENT:TIMES holds two values per event, and only the second, 0.01 to 0.04 s, varies; the
        ' fourth event belongs to Pat02. CORNERS is four corners of three coordinates, and CHANNEL
        ' maps the plate's six signals onto channels 1 and 2. With subjects False the SUBJECTS
        ' group is dropped, which shifts the numbers of later groups.
        WriteC3D(path, 3, ratio, {
            New Object() {"POINT", "LABELS", New String() {"Pat01:LASI", "Pat01:RASI", "Pat01:LKneeAngles"}},
            New Object() {"POINT", "UNITS", New String() {"mm"}}, New Object() {"POINT", "ANGLES", New String() {"Pat01:LKneeAngles"}},
            New Object() {"SUBJECTS", "NAMES", New String() {"Pat01"}}, New Object() {"SUBJECTS", "LABEL_PREFIXES", New String() {"Pat01:"}},
            New Object() {"ANALOG", "LABELS", New String() {"Fz", "Mx"}}, New Object() {"ANALOG", "UNITS", New String() {"N", "Nmm"}},
            New Object() {"ANALOG", "SCALE", New Single() {0.5, 2}}, New Object() {"ANALOG", "OFFSET", New Short() {10, 0}},
            New Object() {"EVENT", "USED", New Short() {4}}, New Object() {"EVENT", "CONTEXTS", New String() {"Left", "Right", "General", "Left"}},
            New Object() {"EVENT", "LABELS", New String() {"Foot Strike", "Foot Off", "Event", "Foot Off"}},
            New Object() {"EVENT", "SUBJECTS", New String() {"Pat01", "Pat01", "", "Pat02"}},
            New Object() {"EVENT", "TIMES", New Single() {0, 0.01, 0, 0.02, 0, 0.03, 0, 0.04}},
            New Object() {"ANALYSIS", "NAMES", New String() {"Cadence"}}, New Object() {"ANALYSIS", "SUBJECTS", New String() {"Pat01"}},
            New Object() {"ANALYSIS", "UNITS", New String() {"steps/min"}}, New Object() {"ANALYSIS", "VALUES", New Single() {112.5}},
            New Object() {"FORCE_PLATFORM", "USED", New Short() {1}}, New Object() {"FORCE_PLATFORM", "TYPE", New Short() {2}},
            New Object() {"FORCE_PLATFORM", "CORNERS", New Single() {500, 0, 0, 0, 0, 0, 0, 600, 0, 500, 600, 0}},
            New Object() {"FORCE_PLATFORM", "ORIGIN", New Single() {1, 2, -40}},
            New Object() {"FORCE_PLATFORM", "CHANNEL", New Short() {1, 2, 1, 2, 1, 2}}}.Where(Function(p) subjects OrElse CStr(p(0)) <> "SUBJECTS").ToArray(), pts, analog)
        Return path
    End Function

    <Fact>
    Public Sub ReadsATrialThroughTheDataProvider()
        Dim dp = DataProviderFunctions.CreateDataProvider(MakeTrial())
        Assert.Equal("Walk01", dp.Name)
        ' 1000 Hz is the 100 Hz frame rate times the default ratio of 10.
        Assert.Equal({3, 5, 1000}, {dp.FirstFrame, dp.LastFrame, CInt(dp.AnalogRate)})
        Assert.Equal("Pat01", dp.GetSubjectName(0))
        ' The labels come back without their Pat01: prefix.
        Assert.Equal({"LASI", "RASI", "LKneeAngles"}, Enumerable.Range(0, dp.TrajectoryCount).Select(Function(i) dp.GetTrajectoryName(i)))
        Assert.True(dp.TrajectoryBelongsToSubject(0, 0))
        ' LKneeAngles gets deg because POINT:ANGLES names it; the other points take POINT:UNITS.
        Assert.Equal({"mm", "deg"}, {dp.GetTrajectoryUnit(0), dp.GetTrajectoryUnit(2)})
        Assert.False(dp.GetTrajectoryPoint(0, 3).Valid)
        ' Index 1 of the point list is frame 4, because the list starts at the first frame, 3. The
        ' stored 125 times the 0.1 scale gives 12.5.
        Assert.Equal(12.5, dp.GetTrajectoryPoints(0)(1).X, 3)
        ' LASI's first valid frame is 4 because its frame 3 carries residual -1.
        Assert.Equal({4, 5}, {dp.GetTrajectoryFirstFrame(0), dp.GetTrajectoryLastFrame(0)})
        Dim box = dp.GetBoundingBox()
        ' The box takes in LKneeAngles too, giving min X 10 and min Z 0. It leaves out LASI's
        ' invalid frame 3, whose X of 0 would otherwise be the minimum.
        Assert.Equal({10.0, -5, 0, 120, 21, 915}, {box.Min.X, box.Min.Y, box.Min.Z, box.Max.X, box.Max.Y, box.Max.Z})
        Assert.Equal({"Mx", "Nmm"}, {dp.GetAnalogChannelName(1), dp.GetAnalogChannelUnit(1)})
        ' Sample 25 counts from frame 1, so it is the sixth sample of frame 3: (15 - 10) * 0.5.
        Assert.Equal(2.5, dp.GetAnalogData(0, 25), 5)
        ' The Pat02 event is left out.
        Assert.Equal(3, dp.EventCount)
        ' The general event with an empty subject is kept alongside Pat01's two.
        Assert.Equal(New EEventTypes() {EEventTypes.LeftFootStrike, EEventTypes.RightFootOff, EEventTypes.GeneralGeneral}, Enumerable.Range(0, 3).Select(Function(i) dp.GetEventType(i)).ToArray())
        ' The third kept event is the general one, whose second TIMES value is 0.03.
        Assert.Equal(0.03F, dp.GetEventTime(2))
        Dim plate = dp.GetForceplate(0)
        ' Corners is indexed by corner and then axis, so (2, 1) is the Y of the third corner, 600.
        Assert.Equal({2.0F, 600, -40}, {plate.PlateType, plate.Corners(2, 1), plate.Origin(2)})
        Assert.Equal(New Short() {1, 2, 1, 2, 1, 2}, plate.AnalogChannelIndices)
        ' Index 1 is fed by channel 2 (scale 2, no offset), which holds raw sample numbers. Frame
        ' 4's samples start at 10, hence 2 × 10.
        Assert.Equal(2 * 10.0, dp.GetForcesAndMoments(0, 4)(1), 5)
        Assert.Equal(112.5F, dp.GetAnalysisParameter("Pat01", "Cadence"))
        Assert.Equal("steps/min", dp.GetAnalysisParameterUnit("Pat01", "Cadence"))
        ' A name the file does not hold gives NaN rather than an error.
        Assert.True(Single.IsNaN(dp.GetAnalysisParameter("Pat01", "Speed")))
    End Sub

    <Fact>
    Public Sub SavesEventsTrajectoriesAndParametersIntoTheFile()
        Dim path = MakeTrial()
        Dim dp = DataProviderFunctions.CreateDataProvider(path)
        dp.AddEvent(EEventTypes.RightFootStrike, 0.045F, "")
        ' Starts at frame 4 with two values. Residual -1 makes frame 5 invalid, and frame 3, which
        ' is not given, comes back invalid as well.
        dp.SetTrajectory("Pat01:LKneePower", "W", 4, {1.5F, 2}, {0, 0}, {0, 0}, {0, -1})
        dp.SetAnalysisParameter("Pat01", "Speed", "m/s", 1.25F)
        ' Overwrites the Cadence of 112.5 already in the file.
        dp.SetAnalysisParameter("Pat01", "Cadence", "steps/min", 110)
        Assert.True(dp.Save())

        ' Reopening from disk shows that Save wrote the changes into the file itself.
        dp = DataProviderFunctions.CreateDataProvider(path)
        Assert.Equal(4, dp.EventCount)
        Assert.Equal(EEventTypes.RightFootStrike, dp.GetEventType(3))
        Assert.Equal(0.045F, dp.GetEventTime(3))
        ' The new trajectory is appended after the three in the file, with its subject prefix
        ' stripped as for the others.
        Assert.Equal({"LKneePower", "W"}, {dp.GetTrajectoryName(3), dp.GetTrajectoryUnit(3)})
        Assert.True(dp.TrajectoryBelongsToSubject(3, 0))
        Assert.Equal({False, True, False}, dp.GetTrajectoryPoints(3).Select(Function(p) p.Valid))
        Assert.Equal(1.5, dp.GetTrajectoryPoint(3, 4).X)
        Assert.Equal({"Cadence", "Speed"}, dp.GetAnalysisParameterNames("Pat01"))
        Assert.Equal({110, 1.25F}, {dp.GetAnalysisParameter("Pat01", "Cadence"), dp.GetAnalysisParameter("Pat01", "Speed")})
        ' What was not touched stays: markers, angle units, analog scaling and the force plate.
        Assert.Equal(12.5, dp.GetTrajectoryPoint(0, 4).X, 3)
        Assert.Equal("deg", dp.GetTrajectoryUnit(2))
        Assert.Equal(2.5, dp.GetAnalogData(0, 25), 5)
        Assert.Equal(600.0F, dp.GetForceplate(0).Corners(2, 1))
    End Sub

    <Fact>
    Public Sub APathWithoutTheExtensionOpensItsC3DFile()
        ' ChangeExtension with Nothing strips .c3d, and the provider still opens Walk01.c3d.
        Dim dp = DataProviderFunctions.CreateDataProvider(IO.Path.ChangeExtension(MakeTrial(), Nothing))
        Assert.Equal({"Walk01", "Pat01"}, {dp.Name, dp.GetSubjectName(0)})
    End Sub

    <Fact>
    Public Sub MissingOrUnreadableFileGivesNothing()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".c3d")
        ' A path with no file behind it gives Nothing rather than throwing.
        Assert.Null(DataProviderFunctions.CreateDataProvider(path))
        File.WriteAllText(path, "not a trial")
        ' So does a file whose contents are not a C3D trial.
        Assert.Null(DataProviderFunctions.CreateDataProvider(path))
    End Sub
End Class
