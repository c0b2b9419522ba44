' Abstract base of the frame-indexed variables. Subclasses supply GetValue for a frame and Count.
' GetValue for an event turns the event time into a fractional sample through TimeToSampleSingle,
' then either reads the nearest sample or interpolates linearly between two neighbouring ones. The
' default timing members describe a variable that is not time-based: frames run from 1 to 1, times
' are 0 and the frequency is 0. Equals matches strings by label and variables by identity.
' Together with ToString returning the label, this lets the base = operator compare variables by
' label.
Imports GlobalUtilities.Utils, GlobalUtilities, System.Xml.Linq

<DebuggerDisplay("Name = {MyLabel} Type = {MyType.ToString()}")>
Friend MustInherit Class VariableBase
  Inherits BaseClassAllVariables
  Protected MyType As BaseType = UnknownType.Unknown
  Public MustOverride Function GetValue(VideoFrameNumber As Integer, Optional allowCache As Boolean = True) As BaseType
  Public MustOverride Function Count() As Integer
  Public Shared Function GetXMLVisual(ByRef v As VariableBase, VideoFrameNumber As Integer) As XElement
    Dim xe As New XElement(XName.Get("Visual", ""))
    ' The empty text content keeps the element non-empty. A Nothing variable yields this bare
    ' Visual element.
    xe.Add("")
    If v IsNot Nothing Then v.GetVisual(VideoFrameNumber, xe)
    Return xe
  End Function

  Public Sub New()
    ' New variables start with the default label and draw a fresh ID.
    MyBase.New(Globals.DefaultVariableName)
  End Sub
  ''' <summary>
  ''' The copy takes the label and default value type, but gets its own new ID.
  ''' </summary>
  Public Sub New(ByRef source As VariableBase)
    MyBase.New(source.MyLabel)
    MyType = source.MyType
  End Sub
  Public Overrides Function ToString() As String
    Return MyLabel
  End Function
  Public Overridable Sub ClearCache()
  End Sub

  Protected Overridable Function GetVisual(VideoFrameNumber As Integer, ByRef xe As XElement) As Boolean
    ' The visual is always read with the cache bypassed.
    xe.Add(GetValue(VideoFrameNumber, False).ToXML())
    Return  True
  End Function
  Public Overrides Function Equals(obj As Object) As Boolean
    If TypeOf obj Is String Then Return (CStr(obj) = MyLabel)
    If TypeOf obj Is VariableBase Then Return (obj Is Me)
    Return False
  End Function

  Public Function GetUnit() As BaseUnit
    Return GetDefaultValue().GetUnit()
  End Function
  Public Overridable Function IsSimpleCalculatedParameter() As Boolean
    Return False
  End Function
  Public Overridable Function GetValue(ByRef ev As EventClass, Optional allowCache As Boolean = True) As BaseType
    If ev.IsValid = False Then Return UnknownType.Unknown
    Dim dSample As Double = TimeToSampleSingle(ev.GetTime)
    Dim d As Double = Math.Round(dSample)
    ' A time within tolerance of a whole sample reads that sample directly. For example,
    ' 12.0000001 reads sample 12.
    If dSample - d < Globals.SampleErrorTolerance AndAlso dSample - d > -Globals.SampleErrorTolerance Then Return GetValue(CInt(d), allowCache)
    Dim samp1 As Integer = Math.Floor(dSample)
    Dim samp2 As Integer = Math.Ceiling(dSample)
    ' If dSample is whole, both interpolation weights below would be zero.
    If samp2 = samp1 Then Return GetValue(samp1, allowCache)
    ' The neighbours are read with the caller's allowCache.
    Dim r1 As BaseType = GetValue(samp1, allowCache)
    Dim r2 As BaseType = GetValue(samp2, allowCache)
    ' The weights are the distances to the opposite neighbour. For dSample = 12.25, the result is
    ' r1 × 0.75 + r2 × 0.25, using samples 12 and 13.
    Return r1.Mult(samp2 - dSample) + r2.Mult(dSample - samp1)
  End Function
  Public Overrides Function GetDefaultValue() As BaseType
    Return MyType
  End Function
  Public Overridable Function GetStartFrame() As Integer
    Return 1
  End Function
  Public Overridable Function GetStopFrame() As Integer
    Return 1
  End Function
  Public Overridable Function GetStartTime() As Single
    Return 0.0
  End Function
  Public Overridable Function GetStopTime() As Single
    Return 0.0
  End Function
  Public Overridable Function IsTimeBased() As Boolean
    Return False
  End Function
  Public Overridable Function GetSampleFrequency() As Double
    Return 0
  End Function
  ''' <summary>
  ''' Near-whole estimates round, and the rest go up, or down when bFloor is set. For example, 12.4
  ''' gives 13, or 12 with bFloor.
  ''' </summary>
  Public Function TimeToSample(ByVal time As Single, Optional ByVal bFloor As Boolean = False) As Integer
    Dim sampleEst As Double = TimeToSampleSingle(time)
    Dim isample As Double = Math.Round(sampleEst)
    If sampleEst - isample < Globals.SampleErrorTolerance AndAlso isample - sampleEst < Globals.SampleErrorTolerance Then Return CInt(isample)
    If bFloor Then Return CInt(Math.Floor(sampleEst))
    Return CInt(Math.Ceiling(sampleEst))
  End Function
  Public Overridable Function TimeToSampleSingle(ByVal time As Single) As Single
    Return 0.0F
  End Function
  Public Overridable Function SampleToTime(ByVal sample As Single) As Single
    Return 0.0F
  End Function
  Public Overridable Function GetVariableComponent(comp As Object, ByRef min As Double, ByRef max As Double) As Double()
    min = Double.MaxValue
    max = Double.MinValue
    ' Count() of 0 gives an empty array. If every sample is NaN, min stays at Double.MaxValue and
    ' max at Double.MinValue.
    Dim results(Count() - 1) As Double
    Dim iFrame As Integer = GetStartFrame()
    For n As Integer = 0 To results.Length - 1
      results(n) = GetValue(n + iFrame).GetComponent(comp)
      If Not Double.IsNaN(results(n)) AndAlso results(n) < min Then min = results(n)
      If Not Double.IsNaN(results(n)) AndAlso results(n) > max Then max = results(n)
    Next
    Return results
  End Function
  Protected Overrides Function SaveXML() As XElement
    'these are all calculated results
    Return Nothing
  End Function
  ''' <summary>
  ''' Variables are valid by default, and NoVariable overrides this to False.
  ''' </summary>
  Public Overrides Function IsValid() As Boolean
    Return True
  End Function
End Class
