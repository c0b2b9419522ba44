Imports DataProviderLib

''' <summary>The live provider against the NexusNative stand-in, which serves the C3D file named by NEXUS_SESSION_C3D.</summary>
Public Class DataProviderNexusTests

    ''' <summary>
    ''' The session file is chosen through a process-wide environment variable, so it must be set
    ''' before the provider is created. An empty path asks CreateDataProvider for the live session
    ''' instead of a file. Sharing the variable relies on the assembly-wide setting that runs test
    ''' classes one at a time.
    ''' </summary>
    Private Shared Function OpenSession(path As String) As DataProvider
        Environment.SetEnvironmentVariable("NEXUS_SESSION_C3D", path)
        Return DataProviderFunctions.CreateDataProvider("")
    End Function

    <Fact>
    Public Sub ReadsTheServedSession()
        ' The trial written with the default ratio of 10 is served as the session.
        Dim dp = OpenSession(DataProviderC3DTests.MakeTrial())
        Assert.Equal({"Walk01", "Pat01"}, {dp.Name, dp.GetSubjectName(0)})
        Assert.Equal({3, 5}, {dp.FirstFrame, dp.LastFrame})
        Assert.Equal({"LASI", "RASI", "LKneeAngles"}, Enumerable.Range(0, dp.TrajectoryCount).Select(Function(i) dp.GetTrajectoryName(i)))
        Assert.Equal({"mm", "deg"}, {dp.GetTrajectoryUnit(0), dp.GetTrajectoryUnit(2)})
        Assert.False(dp.GetTrajectoryPoint(0, 3).Valid)
        ' Frame numbers are absolute, so frame 4 is the second frame of the 3 to 5 trial.
        Assert.Equal(12.5, dp.GetTrajectoryPoint(0, 4).X, 3)
        Assert.Equal({4, 5}, {dp.GetTrajectoryFirstFrame(0), dp.GetTrajectoryLastFrame(0)})
        Assert.Equal(915, dp.GetBoundingBox().Max.Z, 3)
        ' Pat01's two events and the world event; Pat02's is left out.
        Assert.Equal(New EEventTypes() {EEventTypes.LeftFootStrike, EEventTypes.RightFootOff, EEventTypes.GeneralGeneral}, Enumerable.Range(0, dp.EventCount).Select(Function(i) dp.GetEventType(i)).ToArray())
        ' Event 1 is RightFootOff, whose second TIMES value is 0.02.
        Assert.Equal(0.02F, dp.GetEventTime(1), 5)
        ' The session adds the force plate to the name of channel 0, which FORCE_PLATFORM:CHANNEL
        ' lists.
        Assert.Equal({"Fz (Force Plate 1)", "Nmm"}, {dp.GetAnalogChannelName(0), dp.GetAnalogChannelUnit(1)})
        ' Sample 25 falls in frame 3: raw 15, minus offset 10, times scale 0.5.
        Assert.Equal(2.5, dp.GetAnalogData(0, 25), 5)
        Assert.Equal({"Cadence"}, dp.GetAnalysisParameterNames("Pat01"))
        ' A parameter the session lacks gives NaN.
        Assert.Equal({112.5F, Single.NaN}, {dp.GetAnalysisParameter("Pat01", "Cadence"), dp.GetAnalysisParameter("Pat01", "Speed")})
        Assert.Equal("steps/min", dp.GetAnalysisParameterUnit("Pat01", "Cadence"))
    End Sub

    <Fact>
    Public Sub SavesEventsModelOutputsAndParametersIntoTheSessionFile()
        Dim path = DataProviderC3DTests.MakeTrial()
        Dim dp = OpenSession(path)
        dp.AddEvent(EEventTypes.LeftFootOff, 0.045F, "")
        ' An output the session has, read before saving as the program does, and a new one.
        dp.SetTrajectory("LKneeAngles", "deg", 3, {1.5F, 2, 3}, {4, 5, 6}, {7, 8, 9}, {0, -1, 0})
        ' The new values show at once, before any save, on the trajectory's first frame, 3.
        Assert.Equal(1.5, dp.GetTrajectoryPoint(2, 3).X)
        ' Its third residual, -1, makes frame 5 invalid.
        dp.SetTrajectory("LHipMoment", "Nmm", 3, {21.0F, 22, 23}, {0, 0, 0}, {0, 0, 0}, {0, 0, -1})
        dp.SetAnalysisParameter("Pat01", "Speed", "m/s", 1.25F)
        dp.SetAnalysisParameter("Pat01", "Cadence", "steps/min", 110)
        Assert.True(dp.Save())

        ' The session file, read as a C3D trial, holds them on the right frames.
        Dim c3d = DataProviderFunctions.CreateDataProvider(path)
        Assert.Equal(4, c3d.EventCount)
        Assert.Equal({EEventTypes.LeftFootOff, 0.045F}, {c3d.GetEventType(3), c3d.GetEventTime(3)})
        ' Residuals 0, -1, 0 give valid, invalid, valid for frames 3 to 5.
        Assert.Equal({True, False, True}, c3d.GetTrajectoryPoints(2).Select(Function(p) p.Valid))
        Assert.Equal({1.5, 4, 7, 3}, {c3d.GetTrajectoryPoint(2, 3).X, c3d.GetTrajectoryPoint(2, 3).Y, c3d.GetTrajectoryPoint(2, 3).Z, c3d.GetTrajectoryPoint(2, 5).X})
        Assert.Equal({"LHipMoment", "Nmm"}, {c3d.GetTrajectoryName(3), c3d.GetTrajectoryUnit(3)})
        ' LHipMoment is appended as the fourth trajectory, index 3.
        Assert.Equal({21.0, 22}, {c3d.GetTrajectoryPoint(3, 3).X, c3d.GetTrajectoryPoint(3, 4).X})
        Assert.False(c3d.GetTrajectoryPoint(3, 5).Valid)
        ' Cadence 112.5 was overwritten with 110, and Speed was added.
        Assert.Equal({110, 1.25F}, {c3d.GetAnalysisParameter("Pat01", "Cadence"), c3d.GetAnalysisParameter("Pat01", "Speed")})

        ' Saving again after reading the session back writes no second event.
        dp = OpenSession(path)
        Assert.True(dp.Save())
        Assert.Equal(4, DataProviderFunctions.CreateDataProvider(path).EventCount)
        ' The reopened session holds LHipMoment with its unit, and saving it again leaves four
        ' events, not five.
        Assert.Equal({4, "Nmm"}, {dp.TrajectoryCount, dp.GetTrajectoryUnit(3)})
    End Sub

    <Fact>
    Public Sub SetTrajectoryKeepsItsStartFrameAndLeavesNoEmptyEntry()
        Dim path = DataProviderC3DTests.MakeTrial()
        Dim dp = OpenSession(path)
        ' Frames 4 and 5 of the trial's 3 to 5; then residuals shorter than the data, which are refused.
        dp.SetTrajectory("LHipMoment", "Nmm", 4, {21.0F, 22}, {0, 0}, {0, 0}, {0, 0})
        ' Residuals holding one value for three frames make this call change nothing, so only
        ' LHipMoment is added.
        dp.SetTrajectory("RHipMoment", "Nmm", 3, {1.0F, 2, 3}, {0, 0, 0}, {0, 0, 0}, {0})
        Assert.Equal(4, dp.TrajectoryCount)
        ' Frame 3 is invalid because LHipMoment starts at frame 4.
        Assert.Equal({False, True, True}, dp.GetTrajectoryPoints(3).Select(Function(p) p.Valid))
        Assert.Equal(21.0, dp.GetTrajectoryPoint(3, 4).X)
        Assert.True(dp.Save())
        Dim c3d = DataProviderFunctions.CreateDataProvider(path)
        ' After saving, the values sit on frames 4 and 5 of the file, not shifted to its first
        ' frame.
        Assert.Equal({21.0, 22}, {c3d.GetTrajectoryPoint(3, 4).X, c3d.GetTrajectoryPoint(3, 5).X})
    End Sub

    <Fact>
    Public Sub EachSessionGivesItsOwnAnalogRateAndOneWithoutSubjectsOpens()
        ' The rate follows the served file: 100 Hz × 10.
        Assert.Equal(1000.0, OpenSession(DataProviderC3DTests.MakeTrial()).AnalogRate)
        Dim dp = OpenSession(DataProviderC3DTests.MakeTrial(5))
        ' 100 Hz × 5 gives 500, and the ratio is read as 5.
        Assert.Equal({500.0, 5}, {dp.AnalogRate, dp.AnalogToVideoRatio})
        ' Without the SUBJECTS group there are no subjects, yet the session still opens and names
        ' its channels.
        dp = OpenSession(DataProviderC3DTests.MakeTrial(subjects:=False))
        Assert.Equal(0, dp.SubjectCount)
        Assert.Equal("Fz (Force Plate 1)", dp.GetAnalogChannelName(0))
    End Sub

    <Fact>
    Public Sub NoSessionGivesNothing()
        ' An empty variable means no session, so the provider comes back Nothing.
        Assert.Null(OpenSession(""))
    End Sub
End Class
