' Adapts a C3DFile from C3DLibrary to the DataProvider base class. Callers can then read frames,
' trajectories, analog channels, force plates, events and analysis parameters through that class.
' Most members pass straight through to the wrapped file. A few convert library point types into
' TrajectoryPoint or BoundingBox values, or turn failures into invalid points, NaN, "?" or
' zero-filled arrays. Events are filtered by subject into a private cache, which is built on first
' read and rebuilt after each AddEvent. ForceplateC3D wraps one force plate of the same file and
' looks it up by index when constructed.
Option Strict On
Imports C3DLibrary
Friend Class DataProviderC3D
    Inherits DataProvider
    ''' <summary>
    ''' The wrapped file, set once by the constructor; every member reads or writes through it.
    ''' </summary>
    Private MyC3D As C3DFile
    ''' <summary>
    ''' Holds the events of the first subject plus events with no subject name. An empty array means
    ''' "not yet built" to the event accessors, so a file with no matching events is rescanned on
    ''' every read.
    ''' </summary>
    Private MyEventCache() As C3DEvent = {}
    Friend Sub New(c3d As C3DFile)
        MyC3D = c3d
    End Sub
    Public Overrides ReadOnly Property FirstFrame As Integer
        Get
            Return MyC3D.StartFrame
        End Get
    End Property

    Public Overrides ReadOnly Property AnalogChannelCount As Integer
        Get
            Return MyC3D.AnalogChannelCount
        End Get
    End Property

    Public Overrides ReadOnly Property TrajectoryCount As Integer
        Get
            Return MyC3D.TrajectoryCount
        End Get
    End Property

    ''' <summary>
    ''' Any exception from the library, such as one from a bad index or frame, is caught and
    ''' reported as the point from GetInvalidPoint instead of propagating.
    ''' </summary>
    Public Overrides Function GetTrajectoryPoint(TrajIndex As Integer, FrameNumber As Integer) As TrajectoryPoint
        Try
            Dim p = MyC3D.GetTrajectory(TrajIndex).GetPointAt(FrameNumber)
            Return New TrajectoryPoint With {.X = p.X, .Y = p.Y, .Z = p.Z, .Valid = p.IsValid}
        Catch ex As Exception
            Return GetInvalidPoint()
        End Try
    End Function

    ''' <summary>
    ''' Returns one entry per frame from StartFrame to EndFrame inclusive. For example, frames 5 to
    ''' 104 give 100 points, with frame 5 at index 0. No exception handling surrounds this loop.
    ''' </summary>
    Public Overrides Function GetTrajectoryPoints(TrajIndex As Integer) As TrajectoryPoint()
        Dim t = MyC3D.GetTrajectory(TrajIndex)
        ' A VB array declaration gives the upper bound, so this array holds EndFrame - StartFrame
        ' + 1 elements.
        Dim res(MyC3D.EndFrame - MyC3D.StartFrame) As TrajectoryPoint
        For i = MyC3D.StartFrame To MyC3D.EndFrame
            Dim p As C3DType = t.GetPointAt(i)
            With res(i - MyC3D.StartFrame)
                .X = p.X
                .Y = p.Y
                .Z = p.Z
                .Valid = p.IsValid
            End With
        Next
        Return res
    End Function

    ''' <summary>
    ''' Always False for this provider.
    ''' </summary>
    Public Overrides ReadOnly Property IsRealTime As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property LastFrame As Integer
        Get
            Return MyC3D.EndFrame
        End Get
    End Property

    Public Overrides ReadOnly Property SubjectCount As Integer
        Get
            Return MyC3D.SubjectCount
        End Get
    End Property

    Public Overrides Function GetTrajectoryUnit(TrajectoryIndex As Integer) As String
        Return MyC3D.GetTrajectory(TrajectoryIndex).Unit
    End Function

    ''' <summary>
    ''' Uses the trajectory's own first valid frame, not the file's StartFrame.
    ''' </summary>
    Public Overrides Function GetTrajectoryFirstFrame(TrajectoryIndex As Integer) As Integer
        Return MyC3D.GetTrajectory(TrajectoryIndex).FirstValidFrame
    End Function

    ''' <summary>
    ''' Uses the trajectory's own last valid frame, not the file's EndFrame.
    ''' </summary>
    Public Overrides Function GetTrajectoryLastFrame(TrajectoryIndex As Integer) As Integer
        Return MyC3D.GetTrajectory(TrajectoryIndex).LastValidFrame
    End Function

    Public Overrides Function GetTrajectoryName(TrajectoryIndex As Integer) As String
        Return MyC3D.GetTrajectory(TrajectoryIndex).Name
    End Function


    Public Overrides ReadOnly Property Name As String
        Get
            Return MyC3D.FileName
        End Get
    End Property

    Public Overrides ReadOnly Property Path As String
        Get
            Return MyC3D.FilePath
        End Get
    End Property

    Public Overrides ReadOnly Property PathFolder As String
        Get
            Return IO.Path.GetDirectoryName(Path)
        End Get
    End Property

    Public Overrides ReadOnly Property ForcePlateCount As Integer
        Get
            Return MyC3D.ForceplateCount
        End Get
    End Property

    Public Overrides Function GetSubjectName(SubjectIndex As Integer) As String
        Return MyC3D.GetSubject(SubjectIndex).Name
    End Function
    ''' <summary>
    ''' Writes the new name onto the library trajectory object.
    ''' </summary>
    Public Overrides Sub SetTrajectoryName(TrajectoryIndex As Integer, name As String)
        MyC3D.GetTrajectory(TrajectoryIndex).Name = name
    End Sub

    ''' <summary>
    ''' Starts from a fresh library box and lets every trajectory widen it. The two corner points
    ''' are then converted with GetTrajectoryPointFromC3DPoint.
    ''' </summary>
    Public Overrides Function GetBoundingBox() As BoundingBox
        Dim bbox As New C3DBoundingBox
        For ti = 0 To MyC3D.TrajectoryCount - 1
            MyC3D.GetTrajectory(ti).ExpandBoundingBox(bbox)
        Next
        Return New BoundingBox With {.Max = GetTrajectoryPointFromC3DPoint(bbox.MaxPoint), .Min = GetTrajectoryPointFromC3DPoint(bbox.MinPoint)}
    End Function

    ''' <summary>
    ''' Widens BB only with trajectories whose subject name and trajectory name both match. Each
    ''' match gets its own box, and only its valid corners are passed to BB.Expand. An exception on
    ''' one trajectory is ignored and the loop moves on to the next.
    ''' </summary>
    Public Overrides Sub ExpandBoundingBox(subject As String, trajectory As String, ByRef BB As BoundingBox)
        For ti = 0 To MyC3D.TrajectoryCount - 1
            Try
                Dim traj = MyC3D.GetTrajectory(ti)
                If traj.Subject.Name = subject AndAlso traj.Name = trajectory Then
                    Dim b As New C3DBoundingBox
                    traj.ExpandBoundingBox(b)
                    If b.MaxPoint.IsValid Then BB.Expand(b.MaxPoint.X, b.MaxPoint.Y, b.MaxPoint.Z)
                    If b.MinPoint.IsValid Then BB.Expand(b.MinPoint.X, b.MinPoint.Y, b.MinPoint.Z)
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    Public Overrides ReadOnly Property VideoRate As Double
        Get
            Return MyC3D.VideoRate
        End Get
    End Property

    ''' <summary>
    ''' A ratio of at least 1 scales the video rate; for example, ratio 10 at 100 Hz gives 1000 Hz.
    ''' Any ratio below 1 falls back to the video rate itself.
    ''' </summary>
    Public Overrides ReadOnly Property AnalogRate As Double
        Get
            If MyC3D.AnalogToVideoRatio >= 1 Then
                Return MyC3D.AnalogToVideoRatio * MyC3D.VideoRate
            Else
                Return MyC3D.VideoRate
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property AnalogToVideoRatio As Integer
        Get
            Return MyC3D.AnalogToVideoRatio
        End Get
    End Property


    ''' <summary>
    ''' Works in two passes. The first pass counts matching events so the array can be sized
    ''' exactly, and the second fills it in file order. An event matches when its subject name is
    ''' empty or equals the first subject's name, which is "" when there are no subjects. With no
    ''' matches, ReDim 0 To -1 leaves an empty array.
    ''' </summary>
    Private Sub UpdateEventCache()
        Dim subjectName = If(MyC3D.SubjectCount > 0, GetSubjectName(0), "")
        Dim count = 0
        For ei = 0 To MyC3D.EventCount - 1
            Dim ev = MyC3D.GetEvent(ei)
            If String.IsNullOrEmpty(ev.Subject.Name) OrElse ev.Subject.Name = subjectName Then
                count += 1
            End If
        Next

        ReDim MyEventCache(0 To count - 1)
        count = 0
        For ei = 0 To MyC3D.EventCount - 1
            Dim ev = MyC3D.GetEvent(ei)
            If String.IsNullOrEmpty(ev.Subject.Name) OrElse ev.Subject.Name = subjectName Then
                MyEventCache(count) = ev
                count += 1
            End If
        Next
    End Sub
    Public Overrides ReadOnly Property EventCount As Integer
        Get
            ' Builds the cache on first use. Because an empty cache looks unbuilt, zero matching
            ' events cause a rescan on each call.
            If MyEventCache.Count < 1 Then UpdateEventCache()
            Return MyEventCache.Count
        End Get
    End Property
    Public Overrides Function GetEventLabel(index As Integer) As String
        If MyEventCache.Count < 1 Then UpdateEventCache()
        ' index counts into the filtered cache, not into the file's full event list.
        Return MyEventCache(index).Label
    End Function


    Public Overrides Function GetEventTime(index As Integer) As Single
        If MyEventCache.Count < 1 Then UpdateEventCache()
        Return MyEventCache(index).Time
    End Function

    ''' <summary>
    ''' Maps the context name and the label to an enum value. The context Left, Right or General
    ''' picks the side. The label Foot Strike, Foot Off or Event picks a standard kind, and any
    ''' other label gives that side's Custom value. Any other context gives None, whatever the
    ''' label.
    ''' </summary>
    Public Overrides Function GetEventType(index As Integer) As EEventTypes
        If MyEventCache.Count < 1 Then UpdateEventCache()
        Dim ev = MyEventCache(index)
        Dim Label = ev.Label
        Dim Context = ev.Context.Name
        Select Case Context
            Case "Left"
                Select Case Label
                    Case "Foot Strike"
                        Return EEventTypes.LeftFootStrike
                    Case "Foot Off"
                        Return EEventTypes.LeftFootOff
                    Case "Event"
                        Return EEventTypes.LeftGeneral
                    Case Else
                        Return EEventTypes.LeftCustom
                End Select

            Case "Right"
                Select Case Label
                    Case "Foot Strike"
                        Return EEventTypes.RightFootStrike
                    Case "Foot Off"
                        Return EEventTypes.RightFootOff
                    Case "Event"
                        Return EEventTypes.RightGeneral
                    Case Else
                        Return EEventTypes.RightCustom
                End Select
            Case "General"
                Select Case Label
                    Case "Foot Strike"
                        Return EEventTypes.GeneralFootStrike
                    Case "Foot Off"
                        Return EEventTypes.GeneralFootOff
                    Case "Event"
                        Return EEventTypes.GeneralGeneral
                    Case Else
                        Return EEventTypes.GeneralCustom
                End Select
            Case Else
                Return EEventTypes.None
        End Select
    End Function

    ''' <summary>
    ''' Returns whatever result the library's Save reports.
    ''' </summary>
    Public Overrides Function Save() As Boolean
        Return MyC3D.Save()
    End Function

    Public Overrides Function GetAnalogChannelName(ChannelIndex As Integer) As String
        Return MyC3D.GetAnalogChannel(ChannelIndex).Name
    End Function

    Public Overrides Function GetAnalogChannelUnit(ChannelIndex As Integer) As String
        Return MyC3D.GetAnalogChannel(ChannelIndex).Unit
    End Function

    ''' <summary>
    ''' A sample that the library marks invalid is returned as NaN instead of a number.
    ''' </summary>
    Public Overrides Function GetAnalogData(ChannelIndex As Integer, analogFrameNumber As Integer) As Double
        Dim p = MyC3D.GetAnalogChannel(ChannelIndex).GetDataAt(analogFrameNumber)
        If p.IsValid Then
            Return p.ToDouble
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' Reverses GetEventType. Standard kinds ignore label and use fixed label text, while Custom
    ''' kinds pass label through. Any other type, None included, becomes a General event carrying
    ''' label.
    ''' </summary>
    Public Overrides Sub AddEvent(type As EEventTypes, time As Single, label As String)
        Dim e As C3DAddEvent
        Select Case type
            Case EEventTypes.LeftCustom
                e = New C3DAddEvent(time, "Left", label)
            Case EEventTypes.LeftFootStrike
                e = New C3DAddEvent(time, "Left", "Foot Strike")
            Case EEventTypes.LeftFootOff
                e = New C3DAddEvent(time, "Left", "Foot Off")
            Case EEventTypes.LeftGeneral
                e = New C3DAddEvent(time, "Left", "Event")
            Case EEventTypes.RightCustom
                e = New C3DAddEvent(time, "Right", label)
            Case EEventTypes.RightFootStrike
                e = New C3DAddEvent(time, "Right", "Foot Strike")
            Case EEventTypes.RightFootOff
                e = New C3DAddEvent(time, "Right", "Foot Off")
            Case EEventTypes.RightGeneral
                e = New C3DAddEvent(time, "Right", "Event")
            Case EEventTypes.GeneralCustom
                e = New C3DAddEvent(time, "General", label)
            Case EEventTypes.GeneralFootStrike
                e = New C3DAddEvent(time, "General", "Foot Strike")
            Case EEventTypes.GeneralFootOff
                e = New C3DAddEvent(time, "General", "Foot Off")
            Case EEventTypes.GeneralGeneral
                e = New C3DAddEvent(time, "General", "Event")
            Case Else
                e = New C3DAddEvent(time, "General", label)
        End Select
        MyC3D.AddEvent(e)
        ' Rebuilds the cache at once, because the accessors only rebuild when it is empty and
        ' would otherwise miss the new event.
        UpdateEventCache()
    End Sub

    ''' <summary>
    ''' The arrays are passed on to the library unchanged.
    ''' </summary>
    Public Overrides Sub SetTrajectory(TrajectoryLabel As String, Unit As String, startFrame As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Z() As Single, ByRef R() As Single)
        MyC3D.SetTrajectory(TrajectoryLabel, Unit, startFrame, X, Y, Z, R)
    End Sub

    ''' <summary>
    ''' Compares by reference: the result is True only when the trajectory's Subject is the same
    ''' object that GetSubject returns.
    ''' </summary>
    Public Overrides Function TrajectoryBelongsToSubject(TrajectoryIndex As Integer, SubjectIndex As Integer) As Boolean
        Return MyC3D.GetSubject(SubjectIndex) Is MyC3D.GetTrajectory(TrajectoryIndex).Subject
    End Function

    Public Overrides Sub Quit()
    End Sub

    ''' <summary>
    ''' Returns NaN when the library finds no parameter with this name for the subject.
    ''' </summary>
    Public Overrides Function GetAnalysisParameter(subjectName As String, parameterName As String) As Single
        Dim p = MyC3D.GetParameter(parameterName, subjectName)
        If p IsNot Nothing Then
            Return p.Value
        End If
        Return Single.NaN
    End Function

    Public Overrides Function GetAnalysisParameterNames(SubjectName As String) As String()
        Return MyC3D.GetParameterNames(SubjectName)
    End Function

    ''' <summary>
    ''' Returns "?" when the parameter is not found.
    ''' </summary>
    Public Overrides Function GetAnalysisParameterUnit(subjectName As String, parameterName As String) As String
        Dim p = MyC3D.GetParameter(parameterName, subjectName)
        If p IsNot Nothing Then
            Return p.Unit
        End If
        Return "?"
    End Function

    ''' <summary>
    ''' Packs the four values into a library transfer object and hands it to SetParameter.
    ''' </summary>
    Public Overrides Sub SetAnalysisParameter(subjectName As String, parameterName As String, unit As String, value As Single)
        Dim par As New C3DParamTransferClass(parameterName, subjectName, unit, value)
        MyC3D.SetParameter(par)
    End Sub

    ''' <summary>
    ''' The region of interest is the whole file, the same as FirstFrame.
    ''' </summary>
    Public Overrides ReadOnly Property FirstFrameInROI As Integer
        Get
            Return MyC3D.StartFrame
        End Get
    End Property

    ''' <summary>
    ''' Likewise ends at the file's last frame, the same as LastFrame.
    ''' </summary>
    Public Overrides ReadOnly Property LastFrameInROI As Integer
        Get
            Return MyC3D.EndFrame
        End Get
    End Property

    ''' <summary>
    ''' Each call builds a new wrapper around the plate at this index.
    ''' </summary>
    Public Overrides Function GetForceplate(index As Integer) As Forceplate
        Return New ForceplateC3D(MyC3D, index)
    End Function

    ''' <summary>
    ''' Reads six values from the plate's first six analog channels. The stored channel indices are
    ''' treated as 1-based, so 1 is subtracted from each. A video frame is turned into an analog
    ''' index as (frame - 1) * ratio; for example, frame 3 with ratio 10 reads analog index 20.
    ''' </summary>
    Public Overrides Function GetForcesAndMoments(index As Integer, frame As Integer) As Double()
        Try
            Dim chix = MyC3D.GetForceplate(index).AnalogChannelIndices
            Dim aFrame = (frame - 1) * MyC3D.AnalogToVideoRatio
            Return {MyC3D.GetAnalogChannel(chix(0) - 1).GetDataAt(aFrame).ToDouble,
                    MyC3D.GetAnalogChannel(chix(1) - 1).GetDataAt(aFrame).ToDouble,
                    MyC3D.GetAnalogChannel(chix(2) - 1).GetDataAt(aFrame).ToDouble,
                    MyC3D.GetAnalogChannel(chix(3) - 1).GetDataAt(aFrame).ToDouble,
                    MyC3D.GetAnalogChannel(chix(4) - 1).GetDataAt(aFrame).ToDouble,
                    MyC3D.GetAnalogChannel(chix(5) - 1).GetDataAt(aFrame).ToDouble}
        Catch ex As Exception
        End Try
        ' Any failure above falls through to here. The array bound 5 gives six zeros, so callers
        ' always get six values.
        Return New Double(5) {}
    End Function

End Class

''' <summary>
''' Exposes one force plate's channel mapping and geometry. The library plate is fetched once in the
''' constructor, and every property reads from that object.
''' </summary>
Public Class ForceplateC3D
    Inherits Forceplate

    Dim MyC3D As C3DFile
    Dim MyC3DFP As C3DForcePlate
    Public Sub New(c3d As C3DFile, fpIndex As Integer)
        MyC3D = c3d
        MyC3DFP = MyC3D.GetForceplate(fpIndex)
    End Sub
    ''' <summary>
    ''' Returned as the library stores them; GetForcesAndMoments treats these indices as 1-based.
    ''' </summary>
    Public Overrides ReadOnly Property AnalogChannelIndices() As Short()
        Get
            Return MyC3DFP.AnalogChannelIndices
        End Get
    End Property
    Public Overrides ReadOnly Property Corners() As Single(,)
        Get
            Return MyC3DFP.Corners
        End Get
    End Property
    Public Overrides ReadOnly Property Origin() As Single()
        Get
            Return MyC3DFP.Origin
        End Get
    End Property
    Public Overrides ReadOnly Property PlateType() As Integer
        Get
            Return MyC3DFP.PlateType
        End Get
    End Property
End Class
