Friend MustInherit Class TimeBasedVariable
  Inherits VariableBase
  ''' <summary>
  ''' Label and type are assigned after the base constructor, replacing its placeholder name.
  ''' </summary>
  Protected Sub New(ByVal label As String, ByRef type As BaseType)
    MyBase.New()
    MyLabel = label
    MyType = type
  End Sub
  Public Overrides Function IsTimeBased() As Boolean
    Return True
  End Function

  ' The trial's samples, MyRatio per video frame, numbered as the data provider does: MyFirst is
  ' the number of the sample at time 0 (video frames count from 1, analog samples from 0). Sample s
  ' is at (s - MyFirst) / rate seconds, as the trial's events are.
  Protected MyDP As DataProviderLib.DataProvider
  Protected MyIndex As Integer
  Protected MyUnitString As String
  Protected MyRatio As Integer = 1
  Protected MyFirst As Integer = 1
  Public Overrides Function Count() As Integer
    Return GetStopFrame() - GetStartFrame() + 1
  End Function
  Public Overrides Function GetStartFrame() As Integer
    Return (MyDP.FirstFrame - 1) * MyRatio + MyFirst
  End Function
  Public Overrides Function GetStopFrame() As Integer
    Return MyDP.LastFrame * MyRatio - 1 + MyFirst
  End Function
  Public Overrides Function GetSampleFrequency() As Double
    Return MyDP.VideoRate * MyRatio
  End Function
  Public Overrides Function TimeToSampleSingle(ByVal time As Single) As Single
    Return CSng(time * GetSampleFrequency() + MyFirst)
  End Function
  Public Overrides Function SampleToTime(ByVal sample As Single) As Single
    Return CSng((sample - MyFirst) / GetSampleFrequency())
  End Function
  Public Overrides Function GetStartTime() As Single
    Return SampleToTime(GetStartFrame())
  End Function
  Public Overrides Function GetStopTime() As Single
    Return SampleToTime(GetStopFrame())
  End Function
End Class

''' <summary>
''' A marker trajectory of the trial: one Point per video frame, in the trajectory's unit.
''' </summary>
Friend Class Trajectory
  Inherits TimeBasedVariable
  Public Sub New(ByRef dp As DataProviderLib.DataProvider, ByVal index As Integer)
    MyBase.New(dp.GetTrajectoryName(index), New Point(0, 0, 0, dp.GetTrajectoryUnit(index)))
    MyDP = dp
    MyIndex = index
    MyUnitString = dp.GetTrajectoryUnit(index)
  End Sub
  Public Overrides Function GetValue(VideoFrameNumber As Integer, Optional allowCache As Boolean = True) As BaseType
    If VideoFrameNumber < GetStartFrame() OrElse VideoFrameNumber > GetStopFrame() Then Return UnknownType.Unknown
    Dim p As DataProviderLib.TrajectoryPoint = MyDP.GetTrajectoryPoint(MyIndex, VideoFrameNumber)
    If Not p.Valid Then Return UnknownType.Unknown
    Return New Point(p.X, p.Y, p.Z, MyUnitString)
  End Function
End Class

''' <summary>
''' An analog channel of the trial: one Number per analog sample, in the channel's unit.
''' </summary>
Friend Class AnalogChannel
  Inherits TimeBasedVariable
  Public Sub New(ByRef dp As DataProviderLib.DataProvider, ByVal index As Integer)
    MyBase.New(dp.GetAnalogChannelName(index), New Number(0, dp.GetAnalogChannelUnit(index)))
    MyDP = dp
    MyIndex = index
    MyUnitString = dp.GetAnalogChannelUnit(index)
    MyRatio = CInt(dp.AnalogRate / dp.VideoRate)
    MyFirst = 0
  End Sub
  Public Overrides Function GetValue(VideoFrameNumber As Integer, Optional allowCache As Boolean = True) As BaseType
    If VideoFrameNumber < GetStartFrame() OrElse VideoFrameNumber > GetStopFrame() Then Return UnknownType.Unknown
    Dim v As Double = MyDP.GetAnalogData(MyIndex, VideoFrameNumber)
    If Double.IsNaN(v) Then Return UnknownType.Unknown
    Return New Number(v, MyUnitString)
  End Function
End Class
