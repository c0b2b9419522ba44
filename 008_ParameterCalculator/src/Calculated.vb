' Computes a derived variable frame by frame: up to four argument variables are each projected
' onto a plane or axis, optionally scaled, and optionally sampled at an event or at an extreme
' rather than at the current frame. The results go into a BaseFunction, and the function's result
' is negated according to a token. Start, stop, sample rate and sample/time conversion all come
' from whichever arguments are time based. GetValue fills a lazily sized per-frame cache through
' CalculateValue, and ClearCache throws that cache and the frame count away so they are rebuilt on
' next use. Loading takes two steps: ReadXML keeps the element and empties the argument slots, and
' ResolveXML later binds the saved labels to variables from the full list.
Imports GlobalUtilities

Friend Class Calculated
    Inherits VariableBase


    ''' <summary>
    ''' Cached results indexed by frame minus MyCachedStartFrame; Nothing means the cache has not
    ''' been sized yet, and a Nothing entry means that frame has not been computed.
    ''' </summary>
    Private MyCachedValues() As BaseType = Nothing
    Private MyCachedStartFrame As Integer = 0
    ''' <summary>
    ''' Zero means the count has not been computed yet, so Count recomputes it on the next call.
    ''' </summary>
    Private MyCachedCount As Integer = 0

    Private MyFunction As BaseFunction = New Add
    ''' <summary>
    ''' PPP is the token for which TypeString adds no suffix; any other token is applied through
    ''' Negate to every single-frame result.
    ''' </summary>
    Private MyNegateToken As ENegateValues = ENegateValues.PPP

    Private MyParamLabel As String = ""
    Private MyParamUnit As String = ""
    ''' <summary>
    ''' For MultiFrameParamValueInMilliseconds functions this is the window length in milliseconds
    ''' that CalculateValue turns into a frame count.
    ''' </summary>
    Private MyParamValue As Double = 0

    Private MyReferenceVariable As String = ""     'Variable with which this variable is aligned

    ''' <summary>
    ''' Exactly four argument slots; a NoVariable in a slot marks it as empty or not yet resolved,
    ''' which is what ResolveXML looks for.
    ''' </summary>
    Private MyArgList() As VariableBase = {New NoVariable, New NoVariable, New NoVariable, New NoVariable}
    ''' <summary>
    ''' Scratch buffer shared by CalculateValue and GetDefaultValue; each call overwrites all four
    ''' entries before handing the array to the function.
    ''' </summary>
    Private MyArgValues() As BaseType = {UnknownType.Unknown, UnknownType.Unknown, UnknownType.Unknown, UnknownType.Unknown}
    ''' <summary>
    ''' Window buffer for multi-frame functions; it is reallocated only when the required frame
    ''' count changes, so it is reused across frames.
    ''' </summary>
    Private MyMultiFrameValues() As BaseType = {}
    ''' <summary>
    ''' Typed as Object because each slot holds a member of whatever projection enum its argument's
    ''' value type uses; NA leaves the value unprojected.
    ''' </summary>
    Private MyProjection() As Object = {EDefaultComponent.NA, EDefaultComponent.NA, EDefaultComponent.NA, EDefaultComponent.NA}
    ''' <summary>
    ''' Per-slot multipliers; a factor of exactly 1.0 makes CalculateValue skip the Mult call.
    ''' </summary>
    Private MyFactors() As Double = {1.0, 1.0, 1.0, 1.0}
    Private MyTimeOptions(3) As ETimeOptions
    ''' <summary>
    ''' Event names are kept as strings and matched later against event lists with Equals, so an
    ''' event is found again by name rather than by instance.
    ''' </summary>
    Private MyEvents() As String = {"", "", "", ""}

    Public ParentVariable As String = ""                    '"Segment"
    Public AttachedMarkers() As String = {}                 '{"ACC", "RAS", "RPS", "C7", "T2"}

    Private MyWriteToC3D As Boolean = False

    ''' <summary>
    ''' Holds the element read by ReadXML until ResolveXML can bind the argument labels once every
    ''' variable exists.
    ''' </summary>
    Private MyXERoot As XElement = Nothing

    Public Overrides ReadOnly Property VariableType() As VariableType
        Get
            Return Globals.VariableType.CalculatedVariable
        End Get
    End Property

    ''' <summary>
    ''' When the function needs all its arguments valid, the variable counts as not found if any
    ''' slot is; otherwise it never reports not found.
    ''' </summary>
    Public Overrides Function NotFound() As Boolean
        If MyFunction.AllArgumentsMustBeValid Then
            Return MyArgList(0).NotFound Or MyArgList(1).NotFound Or MyArgList(2).NotFound Or MyArgList(3).NotFound
        Else
            Return False
        End If
    End Function

    Public Overrides ReadOnly Property TypeString() As String
        Get
            ' The type name comes from evaluating the function on default argument values, so it
            ' follows the function's result type rather than a fixed type.
            If NegateToken = ENegateValues.PPP Then
                Return GetDefaultValue.GetType.Name
            Else
                Return GetDefaultValue.GetType.Name & "(" & NegateStrings(NegateToken) & ")"
            End If
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies the function, the argument variables and the ParentVariable string by reference,
    ''' while AttachedMarkers gets its own array; the cache and the stored XML element are not
    ''' copied, so the new instance computes its values afresh.
    ''' </summary>
    Public Sub New(ByRef Other As Calculated)
        Me.MyLabel = Other.MyLabel

        Me.MyFunction = Other.MyFunction
        Me.MyNegateToken = Other.MyNegateToken
        Me.MyWriteToC3D = Other.MyWriteToC3D

        Me.MyParamLabel = Other.MyParamLabel
        Me.MyParamUnit = Other.MyParamUnit
        Me.MyParamValue = Other.MyParamValue

        Me.MyReferenceVariable = Other.MyReferenceVariable

        Me.ParentVariable = Other.ParentVariable
        ReDim Me.AttachedMarkers(Other.AttachedMarkers.Length - 1)
        For i As Integer = 0 To Other.AttachedMarkers.Length - 1
            Me.AttachedMarkers(i) = Other.AttachedMarkers(i)
        Next i

        For i As Integer = 0 To 3
            Me.MyArgList(i) = Other.MyArgList(i)
            Me.MyProjection(i) = Other.MyProjection(i)
            Me.MyFactors(i) = Other.MyFactors(i)
            Me.MyTimeOptions(i) = Other.MyTimeOptions(i)
            Me.MyEvents(i) = Other.MyEvents(i)
        Next

    End Sub

    ''' <summary>
    ''' Replaces each valid argument with the variable found under the mirrored label and mirrors
    ''' its event name; empty slots, projections and factors are left unchanged.
    ''' </summary>
    Public Overrides Sub Mirror()
        MyLabel = GetMirrorString(MyLabel)
        MyReferenceVariable = GetMirrorString(MyReferenceVariable)
        For i As Integer = 0 To 3
            If MyArgList(i).IsValid Then
                MyArgList(i) = GetVariable(GetMirrorString(MyArgList(i).Label), "Mirror error: ")
                MyEvents(i) = GetMirrorString(MyEvents(i))
            End If
        Next
    End Sub

    Public Property WriteToC3D() As Boolean
        Get
            Return MyWriteToC3D
        End Get
        Set(ByVal value As Boolean)
            MyWriteToC3D = value
        End Set
    End Property

    Public Property VariableFunction() As BaseFunction
        Get
            Return MyFunction
        End Get
        Set(ByVal value As BaseFunction)
            MyFunction = value
        End Set
    End Property

    Public Property NegateToken() As ENegateValues
        Get
            Return MyNegateToken
        End Get
        Set(ByVal value As ENegateValues)
            MyNegateToken = value
        End Set
    End Property

    ''' <summary>
    ''' ParamLabel and ParamUnit are read from the current function, so changing VariableFunction
    ''' changes them as well.
    ''' </summary>
    Public ReadOnly Property ParamLabel() As String
        Get
            Return MyFunction.ParamLabel
        End Get
    End Property

    Public ReadOnly Property ParamUnit() As String
        Get
            Return MyFunction.ParamUnit
        End Get
    End Property

    Public Property ParamValue() As Double
        Get
            Return MyParamValue
        End Get
        Set(ByVal value As Double)
            MyParamValue = value
        End Set
    End Property

    Public Property ReferenceVariable() As String
        Get
            Return MyReferenceVariable
        End Get
        Set(ByVal value As String)
            MyReferenceVariable = value
        End Set
    End Property

    ''' <summary>
    ''' The index must be between 0 and 3 because the slot arrays have exactly four elements; the
    ''' same holds for the other indexed setters and getters.
    ''' </summary>
    Public Sub SetArgumentVariable(ByRef var As Global.ParameterCalculator.VariableBase, ByVal index As Integer)
        MyArgList(index) = var
    End Sub

    Public Sub SetComponent(ByVal component As Object, ByVal index As Integer)
        MyProjection(index) = component
    End Sub

    Public Sub SetFactor(ByVal factor As Double, ByVal index As Integer)
        MyFactors(index) = factor
    End Sub


    ''' <summary>
    ''' Only valid arguments are considered, so a variable whose arguments are all constant or empty
    ''' is evaluated at frame 0 alone.
    ''' </summary>
    Public Overrides Function IsTimeBased() As Boolean
        For i As Integer = 0 To 3
            If MyArgList(i).IsValid AndAlso MyArgList(i).IsTimeBased Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Takes the earliest start among the time-based arguments and returns 0 when none is time
    ''' based, because the Double.MaxValue sentinel is left unchanged.
    ''' </summary>
    Public Overrides Function GetStartTime() As Single
        Dim startTime As Double = Double.MaxValue
        For Each var As VariableBase In MyArgList
            If var.IsTimeBased Then
                Dim t As Single = var.GetStartTime
                If t < startTime Then
                    startTime = t
                End If
            End If
        Next
        If startTime = Double.MaxValue Then
            Return 0.0
        Else
            Return startTime
        End If
    End Function


    ''' <summary>
    ''' Takes the latest stop among the time-based arguments; with no time-based argument the result
    ''' stays 0.
    ''' </summary>
    Public Overrides Function GetStopTime() As Single
        Dim stopTime As Double = 0.0
        For Each var As VariableBase In MyArgList
            If var.IsTimeBased Then
                Dim t As Single = var.GetStopTime
                If t > stopTime Then
                    stopTime = t
                End If
            End If
        Next
        Return stopTime
    End Function


    ''' <summary>
    ''' Uses the smallest sample index any time-based argument gives for this time, and returns 0
    ''' when there is none.
    ''' </summary>
    Public Overrides Function TimeToSampleSingle(ByVal time As Single) As Single
        Dim sample As Single = Single.MaxValue
        For Each var As VariableBase In MyArgList
            If var.IsTimeBased Then
                Dim s As Single = var.TimeToSampleSingle(time)
                If s < sample Then
                    sample = s
                End If
            End If
        Next
        If sample = Single.MaxValue Then
            Return 0.0
        Else
            Return sample
        End If
    End Function

    ''' <summary>
    ''' Converts through the time-based argument with the lowest sample rate; on a tie the earlier
    ''' slot wins, and NaN is returned when no argument is time based.
    ''' </summary>
    Public Overrides Function SampleToTime(ByVal sample As Single) As Single
        Dim tb As VariableBase = Nothing
        For Each var As VariableBase In MyArgList
            If var.IsTimeBased Then
                If tb Is Nothing Then
                    tb = var
                ElseIf var.GetSampleFrequency < tb.GetSampleFrequency Then
                    tb = var
                End If
            End If
        Next
        If Not (tb Is Nothing) Then
            Return tb.SampleToTime(sample)
        Else
            Return Single.NaN
        End If
    End Function

    ''' <summary>
    ''' Starts from AnalogFrequency and lowers it to the slowest time-based argument; for example,
    ''' arguments at 100 and 200 Hz give 100 when AnalogFrequency is not lower.
    ''' </summary>
    Public Overrides Function GetSampleFrequency() As Double
        Dim SampleFrequency As Double = AnalogFrequency
        For Each var As VariableBase In MyArgList
            If var.IsTimeBased Then
                If var.GetSampleFrequency < SampleFrequency Then
                    SampleFrequency = var.GetSampleFrequency
                End If
            End If
        Next
        Return SampleFrequency
    End Function

    Public Overrides Function GetStartFrame() As Integer
        ' Start and stop frames go through the same TimeToSample conversion with opposite flags,
        ' and Count and the cache bounds in GetValue depend on both of them.
        Return TimeToSample(GetStartTime, True)
    End Function


    Public Overrides Function GetStopFrame() As Integer
        Return TimeToSample(GetStopTime, False)
    End Function

    ''' <summary>
    ''' Inclusive frame span, so a start frame of 10 and a stop frame of 19 give 10; it stays cached
    ''' until ClearCache resets it to zero.
    ''' </summary>
    Public Overrides Function Count() As Integer
        If MyCachedCount = 0 Then
            MyCachedCount = TimeToSample(GetStopTime, False) - TimeToSample(GetStartTime, True) + 1
        End If
        Return MyCachedCount
    End Function


    Public Function GetArgumentVariable(ByVal index As Integer) As VariableBase
        Return MyArgList(index)
    End Function

    Public Function GetProjection(ByVal index As Integer) As Object
        Return MyProjection(index)
    End Function

    Public Function GetFactor(ByVal index As Integer) As Double
        Return MyFactors(index)
    End Function

    Public Sub SetTimeOption(ByVal timeOption As ETimeOptions, ByVal index As Integer)
        MyTimeOptions(index) = timeOption
    End Sub

    Public Function GetTimeOption(ByVal index As Integer) As ETimeOptions
        Return MyTimeOptions(index)
    End Function

    ''' <summary>
    ''' The event is stored by its string form, and GetEvent finds it again by comparing that string
    ''' with the template events.
    ''' </summary>
    Public Sub SetEvent(ByVal ev As EventClass, ByVal index As Integer)
        MyEvents(index) = ev.ToString
    End Sub

    ''' <summary>
    ''' Returns the template event whose Equals matches the stored name, or UnknownEvent.Unknown
    ''' when nothing matches, for example when the name is empty.
    ''' </summary>
    Public Function GetEvent(ByVal index As Integer) As EventClass
        For Each e As BaseClassAllVariables In TemplateEventList
            If e.Equals(MyEvents(index)) Then
                Return e
            End If
        Next
        Return UnknownEvent.Unknown
    End Function


    Public Overrides ReadOnly Property Description() As String
        Get
            Return MyFunction.GetDescWithVariableNames(MyArgList, MyProjection, MyFactors, MyTimeOptions, MyEvents)
        End Get
    End Property

    ''' <summary>
    ''' MyCachedStartFrame is not reset here because GetValue sets it again when it reallocates the
    ''' cache.
    ''' </summary>
    Public Overrides Sub ClearCache()
        MyCachedValues = Nothing
        MyCachedCount = 0
    End Sub

    ''' <summary>
    ''' Evaluates uncached with the caller's element, so the event and extreme cases of
    ''' CalculateValue can record Time attributes on it; the computed value itself is dropped.
    ''' </summary>
    Protected Overrides Function GetVisual(ByVal VideoFrameNumber As Integer, ByRef xe As XElement) As Boolean
        CalculateValue(VideoFrameNumber, False, xe)
        Return True
    End Function


    ''' <summary>
    ''' Produces one frame's value: frames outside the variable's span give Unknown, multi-frame
    ''' functions get a window of argument 0, and other functions get all four slots resolved by
    ''' their time options; any exception is turned into Unknown.
    ''' </summary>
    Private Function CalculateValue(ByVal videoFrameNumber As Integer, ByVal AllowCache As Boolean, ByRef xe As XElement) As BaseType
        Try
            If Not IsTimeBased() Then videoFrameNumber = 0
            If videoFrameNumber < GetStartFrame() OrElse videoFrameNumber > GetStopFrame() Then
                Return UnknownType.Unknown
            Else
                Dim n As Integer = videoFrameNumber - GetStartFrame()

                Dim FrameCount As Integer = 1
                ' A multi-frame window length is either derived from ParamValue in milliseconds,
                ' for example 100 Hz × 50 ms / 1000 = 5 frames, or fixed by the function; every
                ' other function type uses one frame.
                Select Case MyFunction.FunctionType
                    Case Functions.EFunctionType.MultiFrameParamValueInMilliseconds
                        FrameCount = CInt(GetSampleFrequency() * ParamValue / 1000.0)
                    Case Functions.EFunctionType.MultiFrameAskFunction
                        FrameCount = MyFunction.RequiredFrames
                End Select

                If FrameCount > 1 Then
                    If MyMultiFrameValues.Length <> FrameCount Then
                        ReDim MyMultiFrameValues(FrameCount - 1)
                    End If
                    ' The window is centred on the requested frame and pushed inward until it fits
                    ' within argument 0's frames; startFrameCorrection keeps the shift so that the
                    ' requested frame sits at index FrameCount \ 2 + startFrameCorrection.
                    Dim startFrameCorrection As Integer = 0
                    Dim midFrameNumber As Integer = videoFrameNumber
                    Dim firstFrameNumber As Integer = MyArgList(0).GetStartFrame
                    Dim lastFrameNumber As Integer = MyArgList(0).GetStartFrame + MyArgList(0).Count() - 1

                    ' For example, with 5 frames and argument 0 starting at frame 0, frame 1 moves
                    ' the centre to 2 and sets the correction to -1, giving a window of frames
                    ' 0–4.
                    While midFrameNumber - FrameCount \ 2 < firstFrameNumber
                        midFrameNumber += 1
                        startFrameCorrection -= 1
                    End While

                    ' Near the end the window moves back instead; with the last frame at 99, frame
                    ' 98 gives a centre of 97, a correction of +1 and a window of 95–99.
                    While midFrameNumber + FrameCount \ 2 > lastFrameNumber
                        midFrameNumber -= 1
                        startFrameCorrection += 1
                    End While

                    ' Only slot 0 feeds a multi-frame function; its projection and factor are
                    ' applied to each frame, and the result is returned without the negate token.
                    For i As Integer = 0 To FrameCount - 1
                        'Multiframe functions do not allow time formulas, so do not check for that
                        MyMultiFrameValues(i) = _
                            MyArgList(0).GetValue(i + midFrameNumber - FrameCount \ 2, AllowCache).ProjectPlaneOrAxis(MyProjection(0)).Mult(MyFactors(0))
                    Next
                    Return MyFunction.CalcMultiFrame(MyMultiFrameValues, startFrameCorrection)
                End If

                ' Each slot is resolved to one value: Continuous reads the same frame, and every
                ' other option takes the argument at an event time, at an extreme, or at the first
                ' or last valid frame.
                For j As Integer = 0 To MyArgList.Length - 1
                    Dim calculated As BaseType = UnknownType.Unknown
                    If (MyTimeOptions(j) <> ETimeOptions.Continuous) Then
                        Dim currentTime = SampleToTime(videoFrameNumber)
                        Dim startFrameOfArg = MyArgList(j).GetStartFrame
                        Dim stopFrameOfArg = MyArgList(j).GetStopFrame
                        Dim FirstEvent As EventClass = UnknownEvent.Unknown
                        Dim LastEvent As EventClass = UnknownEvent.Unknown
                        Select Case MyTimeOptions(j)
                            Case ETimeOptions.Maximum
                                'AllowCache is assumed to be False
                                calculated = GetMaximumOrMinimumValue(xe, AllowCache, startFrameOfArg, stopFrameOfArg, j, True)
                            Case ETimeOptions.Minimum
                                'AllowCache is assumed to be False
                                calculated = GetMaximumOrMinimumValue(xe, AllowCache, startFrameOfArg, stopFrameOfArg, j, False)
                            ' Finds, among events with the stored name, the last in list order at
                            ' or before the current time and the first in list order after it;
                            ' both must exist or the slot stays Unknown.
                            Case ETimeOptions.MaxBetween, ETimeOptions.MinBetween
                                For i As Integer = 0 To CurrentEventList.Count - 1
                                    If CurrentEventList.Item(i).Equals(MyEvents(j)) Then
                                        Dim eventTime As Single = CType(CurrentEventList.Item(i), EventClass).GetTime
                                        If eventTime <= currentTime Then
                                            FirstEvent = CType(CurrentEventList.Item(i), EventClass)
                                        ElseIf eventTime > currentTime AndAlso Not LastEvent.IsValid Then
                                            LastEvent = CType(CurrentEventList.Item(i), EventClass)
                                        End If
                                    End If
                                Next
                                If FirstEvent.IsValid AndAlso LastEvent.IsValid Then
                                    'AllowCache is assumed to be False
                                    calculated = GetMaximumOrMinimumValue(xe, AllowCache, TimeToSample(FirstEvent.GetTime, False), TimeToSample(LastEvent.GetTime, True), j, MyTimeOptions(j) = ETimeOptions.MaxBetween)
                                End If

                            ' Uses the first matching event in list order whose time is not before
                            ' the current time, and records that time on the element when one is
                            ' supplied.
                            Case ETimeOptions.Following
                                For i As Integer = 0 To CurrentEventList.Count - 1
                                    If CurrentEventList.Item(i).Equals(MyEvents(j)) Then
                                        If CType(CurrentEventList.Item(i), EventClass).GetTime >= currentTime Then
                                            If Not (xe Is Nothing) Then
                                                AddTimeInfoToXML(xe, CType(CurrentEventList.Item(i), EventClass).GetTime)
                                            End If
                                            calculated = MyArgList(j).GetValue(CurrentEventList.Item(i), AllowCache)
                                            Exit For
                                        End If
                                    End If
                                Next

                            ' Scans backwards for the first matching event that is not after the
                            ' current time.
                            Case ETimeOptions.Previous
                                For i As Integer = CurrentEventList.Count - 1 To 0 Step -1
                                    If CurrentEventList.Item(i).Equals(MyEvents(j)) Then
                                        If CType(CurrentEventList.Item(i), EventClass).GetTime <= currentTime Then
                                            If Not (xe Is Nothing) Then
                                                AddTimeInfoToXML(xe, CType(CurrentEventList.Item(i), EventClass).GetTime)
                                            End If
                                            calculated = MyArgList(j).GetValue(CurrentEventList.Item(i), AllowCache)
                                            Exit For
                                        End If
                                    End If
                                Next

                            ' First and Last take the first or last matching event in list order,
                            ' whatever the current time.
                            Case ETimeOptions.First
                                For i As Integer = 0 To CurrentEventList.Count - 1
                                    If CurrentEventList.Item(i).Equals(MyEvents(j)) Then
                                        If Not (xe Is Nothing) Then
                                            AddTimeInfoToXML(xe, CType(CurrentEventList.Item(i), EventClass).GetTime)
                                        End If
                                        calculated = MyArgList(j).GetValue(CurrentEventList.Item(i), AllowCache)
                                        Exit For
                                    End If
                                Next

                            Case ETimeOptions.Last
                                For i As Integer = CurrentEventList.Count - 1 To 0 Step -1
                                    If CurrentEventList.Item(i).Equals(MyEvents(j)) Then
                                        If Not (xe Is Nothing) Then
                                            AddTimeInfoToXML(xe, CType(CurrentEventList.Item(i), EventClass).GetTime)
                                        End If
                                        calculated = MyArgList(j).GetValue(CurrentEventList.Item(i), AllowCache)
                                        Exit For
                                    End If
                                Next

                            ' Steps forward from the argument's start until a valid value appears;
                            ' if none does, it stops at the stop frame with that frame's invalid
                            ' value and still records its time.
                            Case ETimeOptions.FirstValidFrame
                                calculated = MyArgList(j).GetValue(startFrameOfArg, AllowCache)
                                While Not calculated.IsValid AndAlso stopFrameOfArg > startFrameOfArg
                                    startFrameOfArg += 1
                                    calculated = MyArgList(j).GetValue(startFrameOfArg, AllowCache)
                                End While
                                If Not (xe Is Nothing) Then
                                    AddTimeInfoToXML(xe, SampleToTime(startFrameOfArg))
                                End If

                            ' Same walk in reverse, from the argument's stop frame back towards
                            ' its start.
                            Case ETimeOptions.LastValidFrame
                                calculated = MyArgList(j).GetValue(stopFrameOfArg, AllowCache)
                                While Not calculated.IsValid AndAlso stopFrameOfArg > startFrameOfArg
                                    stopFrameOfArg -= 1
                                    calculated = MyArgList(j).GetValue(stopFrameOfArg, AllowCache)
                                End While
                                If Not (xe Is Nothing) Then
                                    AddTimeInfoToXML(xe, SampleToTime(stopFrameOfArg))
                                End If

                            ' Any other time option leaves the slot Unknown.
                            Case Else

                        End Select
                    Else
                        calculated = MyArgList(j).GetValue(videoFrameNumber, AllowCache)
                    End If
                    ' The projection is always applied, while the factor is applied only when it
                    ' differs from 1.0.
                    If (MyFactors(j) <> 1.0) Then
                        MyArgValues(j) = calculated.ProjectPlaneOrAxis(MyProjection(j)).Mult(MyFactors(j))
                    Else
                        MyArgValues(j) = calculated.ProjectPlaneOrAxis(MyProjection(j))
                    End If
                Next

                ' The negate token is applied to the function's result, not to the individual
                ' arguments.
                Return MyFunction.Calculate(MyArgValues, xe).Negate(MyNegateToken)
            End If
        Catch ex As Exception
            Return UnknownType.Unknown      'After 'clear log'
        End Try

    End Function


    ''' <summary>
    ''' Scans frames firstFrame through lastFrame inclusive, comparing the projected and scaled
    ''' scalar of the argument. Because the comparison is strict, the earliest frame wins a tie:
    ''' values 3, 7, 7, 2 on frames 10–13 give frame 11 for a maximum. The raw value at that frame
    ''' is returned, and the caller projects and scales it.
    ''' </summary>
    Private Function GetMaximumOrMinimumValue(ByRef xe As XElement, ByVal AllowCache As Boolean, ByVal firstFrame As Integer, ByVal lastFrame As Integer, ByVal argumentIndex As Integer, ByVal IsMax As Boolean) As BaseType
        Dim result As Double = If(IsMax, Double.MinValue, Double.MaxValue)
        Dim resFrame As Integer = -1
        For frame As Integer = firstFrame To lastFrame
            Dim value = MyArgList(argumentIndex).GetValue(frame, AllowCache).ProjectPlaneOrAxis(MyProjection(argumentIndex)).Mult(MyFactors(argumentIndex)).GetValue
            If (IsMax AndAlso value > result) OrElse (Not IsMax AndAlso value < result) Then
                result = value
                resFrame = frame
            End If

        Next
        ' resFrame stays -1 when the range is empty or no value beats the starting sentinel, and
        ' that case gives Unknown.
        If resFrame >= 0 Then
            If Not (xe Is Nothing) Then
                AddTimeInfoToXML(xe, SampleToTime(resFrame))
            End If
            Return MyArgList(argumentIndex).GetValue(resFrame, AllowCache)
        End If
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Writes the time to the first unused attribute among Time1, Time2, and so on; if Time1
    ''' already exists, Time2 is written, so each slot resolved at an event keeps its own attribute.
    ''' </summary>
    Private Sub AddTimeInfoToXML(ByRef xe As XElement, ByRef time As Double)
        Dim attributeName = "Time"
        Dim timeIndex As Integer = 1
        While Not xe.Attribute(attributeName & timeIndex.ToString) Is Nothing
            timeIndex += 1
        End While
        xe.SetAttributeValue(attributeName & timeIndex.ToString, time)
    End Sub

    ''' <summary>
    ''' Cached entry point: with allowCache False it computes directly and stores nothing; otherwise
    ''' it sizes the cache to Count on first use and fills each frame's entry once.
    ''' </summary>
    Public Overrides Function GetValue(ByVal videoFrameNumber As Integer, Optional ByVal allowCache As Boolean = True) As BaseType
        Try
            If Not IsTimeBased() Then videoFrameNumber = 0
            If Not allowCache Then Return CalculateValue(videoFrameNumber, False, Nothing) 'xml=nothing
            If MyCachedValues Is Nothing Then
                ReDim MyCachedValues(Count() - 1)
                MyCachedStartFrame = GetStartFrame()
            End If
            ' The cache covers Count frames from the start frame captured when it was allocated;
            ' with a start of 5 and a count of 100, frames 5–104 are served and frame 105 gives
            ' Unknown.
            If videoFrameNumber - MyCachedStartFrame >= MyCachedValues.Count OrElse _
           videoFrameNumber - MyCachedStartFrame < 0 Then
                Return UnknownType.Unknown
            End If
            If MyCachedValues(videoFrameNumber - MyCachedStartFrame) Is Nothing Then
                MyCachedValues(videoFrameNumber - MyCachedStartFrame) = CalculateValue(videoFrameNumber, True, Nothing) 'xml=nothing
            End If
            Return MyCachedValues(videoFrameNumber - MyCachedStartFrame)
        Catch ex As Exception
            ' On failure the warning is logged and the slot is cleared, so the next request for
            ' that frame tries the calculation again.
            Log.Add("Cache failure for function " & MyFunction.GetType.Name & vbCrLf & _
                    "Message: " & ex.Message, ELogLevel.WARNING, True, True)
            MyCachedValues(videoFrameNumber - MyCachedStartFrame) = Nothing
            Return UnknownType.Unknown
        End Try
    End Function

    ''' <summary>
    ''' Walks the argument graph depth first, carrying the chain of variables visited so far.
    ''' Finding this variable already in the chain returns that chain as the cycle, and Nothing
    ''' means no cycle was found. For example, A using B using A gives {A, B}.
    ''' </summary>
    Public Overrides Function CheckForCircularReference(ByVal variables() As Global.ParameterCalculator.BaseClassAllVariables) As Global.ParameterCalculator.BaseClassAllVariables()
        Dim index As Integer = Array.IndexOf(variables, Me)
        If index >= 0 Then Return variables

        ' ReDim Preserve creates a new, longer array and the parameter is passed ByVal, so the
        ' caller's chain is not changed by this append.
        ReDim Preserve variables(variables.Length)
        variables(variables.Length - 1) = Me

        Dim check As BaseClassAllVariables()
        For Each var As VariableBase In MyArgList
            check = var.CheckForCircularReference(variables)
            If Not (check Is Nothing) Then
                Return check
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Evaluates the function on each argument's projected default value, without factors or
    ''' negation, to get a representative result type; a failing function gives Unknown.
    ''' </summary>
    Public Overrides Function GetDefaultValue() As BaseType
        For i As Integer = 0 To MyArgList.Length - 1
            MyArgValues(i) = MyArgList(i).GetDefaultValue.ProjectPlaneOrAxis(MyProjection(i))
        Next
        Try
            Return MyFunction.Calculate(MyArgValues, Nothing)
        Catch ex As Exception
            Return UnknownType.Unknown
        End Try
    End Function

    ''' <summary>
    ''' Writes one Variable element per resolved slot, with numbers in invariant culture so they
    ''' read back the same under any locale; the shared Param and ReferenceVariable values are
    ''' repeated on every element.
    ''' </summary>
    Protected Overrides Function SaveXML() As System.Xml.Linq.XElement
        Dim ret As XElement = <Calculated Label=<%= MyLabel %> Function=<%= MyFunction.ToString() %> Negate=<%= MyNegateToken.ToString %> WriteToC3D=<%= MyWriteToC3D.ToString %>></>

        ' SegmentProperties is written only when there is a parent or at least one marker, with
        ' the markers joined by commas.
        If Not String.IsNullOrEmpty(ParentVariable) OrElse AttachedMarkers.Length > 0 Then
            Dim sMarkers = String.Join(",", AttachedMarkers)
            ret.Add(<SegmentProperties Parent=<%= ParentVariable %> AttachedMarkers=<%= sMarkers %>/>)
        End If

        For i As Integer = 0 To MyArgList.Length - 1
            ' An empty slot is written only through its own SaveXML, and only when that returns an
            ' element.
            If TypeOf (MyArgList(i)) Is NoVariable Then
                Dim x As XElement = MyArgList(i).SaveXML(False, False)
                If Not (x Is Nothing) Then
                    ret.Add(x)
                End If
            Else
                ret.Add(<Variable Label=<%= MyArgList(i).Label %> Type=<%= MyArgList(i).GetType.Name %> Factor=<%= MyFactors(i).ToString(Globalization.NumberFormatInfo.InvariantInfo) %> Projection=<%= MyProjection(i).ToString %>
                            TimeOption=<%= MyTimeOptions(i).ToString %> Event=<%= MyEvents(i) %> Param=<%= MyParamValue.ToString(Globalization.NumberFormatInfo.InvariantInfo) %> ReferenceVariable=<%= MyReferenceVariable %>/>)
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Binds saved Variable elements to slots by position, filling only slots that still hold
    ''' NoVariable, so already resolved slots are left as they are. A reference to this variable's
    ''' own label, or an element without a type, leaves its slot empty.
    ''' </summary>
    Public Overrides Function ResolveXML(ByRef varList As List(Of BaseClassAllVariables)) As Boolean
        Dim XV = From xe As XElement In MyXERoot.Descendants("Variable") Select xe
        For i As Integer = 0 To XV.Count - 1

            If TypeOf (MyArgList(i)) Is NoVariable Then
                Dim typeName As String = GetString(XV.ElementAtOrDefault(i).@Type, "")
                Dim referencedLabel As String = GetString(XV.ElementAtOrDefault(i).@Label, "")
                If referencedLabel <> MyLabel Then
                    If Not String.IsNullOrEmpty(typeName) Then
                        For Each var In varList
                            If var.Equals(referencedLabel) Then
                                ' A variable that already leads back to this one would close a
                                ' cycle; it is left unresolved, as a missing one is.
                                If var.DependsOn(Me) Then Exit For
                                ' The slot is taken before the referenced variable is resolved,
                                ' if it is still unresolved, so a reference back to this variable
                                ' met there is seen as a cycle. Its default value, and with it its
                                ' projection type, is then available below.
                                MyArgList(i) = var
                                ' A referenced variable that is still unresolved is resolved
                                ' first, so that its default value, and with it the projection
                                ' enum read below, is known.
                                If TypeOf (var) Is NoVariable OrElse Not var.GetDefaultValue.IsValid Then
                                    var.ResolveXML(varList)
                                End If
                                ' The projection name is looked up in the referenced value's own
                                ' projection enum; an unknown name leaves NA.
                                MyProjection(i) = EDefaultComponent.NA
                                MyFactors(i) = GetDouble(XV.ElementAtOrDefault(i).@Factor, 1.0)
                                Me.MyParamValue = GetDouble(XV.ElementAtOrDefault(i).@Param, 0.0)
                                Me.MyReferenceVariable = GetString(XV.ElementAtOrDefault(i).@ReferenceVariable, "")

                                Dim projEnum As Type = var.GetDefaultValue.GetProjectionEnum
                                Dim names() As String = System.Enum.GetNames(projEnum)
                                Dim pos = Array.IndexOf(names, GetString(XV.ElementAtOrDefault(i).@Projection, ""))
                                If pos >= 0 Then MyProjection(i) = System.Enum.GetValues(projEnum)(pos)

                                MyEvents(i) = ""
                                MyTimeOptions(i) = GetEnum(XV.ElementAtOrDefault(i).@TimeOption, GetType(ETimeOptions), ETimeOptions.Continuous)
                                ' An event name is read only for non-continuous time options, so
                                ' continuous slots always keep an empty event.
                                If MyTimeOptions(i) <> ETimeOptions.Continuous Then
                                    MyEvents(i) = GetString(XV.ElementAtOrDefault(i).@Event, "")
                                End If

                                Exit For
                            End If
                        Next
                        ' A label that is missing, or rejected because it would close a cycle,
                        ' becomes a NotFoundVariable that keeps the saved element, and is logged
                        ' as an error.
                        If TypeOf (MyArgList(i)) Is NoVariable Then
                            MyArgList(i) = New NotFoundVariable(referencedLabel, XV.ElementAtOrDefault(i))
                            Log.Add("Variable """ & referencedLabel & """ referenced by variable """ & MyLabel & """ not found.", ELogLevel.ERROR_VariableNotFound, False, True)
                        End If
                    End If
                End If
            End If
        Next

    End Function


    ''' <summary>
    ''' First step of loading: reads the scalar settings, keeps the element for ResolveXML and
    ''' empties all four slots, so ResolveXML has to run afterwards with the complete variable list
    ''' before the variable is used.
    ''' </summary>
    Public Overrides Sub ReadXML(ByRef XERoot As XElement)
        MyBase.ReadXML(XERoot)
        ' An unknown or missing function name is handled entirely by Functions.GetFunction, with
        ' an empty string standing in for a missing attribute.
        MyFunction = Functions.GetFunction(GetString(XERoot.@Function, ""))
        MyNegateToken = GetEnum(XERoot.@Negate, GetType(ENegateValues), ENegateValues.PPP)
        MyWriteToC3D = GetBoolean(XERoot.@WriteToC3D, False)

        MyXERoot = XERoot

        Try
            ' The attribute axis on the element sequence reads from the first SegmentProperties
            ' element; read errors are swallowed, which leaves the segment settings at their
            ' defaults.
            If XERoot.Elements("SegmentProperties") IsNot Nothing Then
                ParentVariable = XERoot.Elements("SegmentProperties").@Parent
                If XERoot.Elements("SegmentProperties").@AttachedMarkers IsNot Nothing Then
                    ' Splits on the same comma used by String.Join in SaveXML; an empty list
                    ' gives no markers.
                    AttachedMarkers = XERoot.Elements("SegmentProperties").@AttachedMarkers.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                End If
            End If
        Catch ex As Exception
        End Try

        MyArgList(0) = New NoVariable
        MyArgList(1) = New NoVariable
        MyArgList(2) = New NoVariable
        MyArgList(3) = New NoVariable

    End Sub

    ''' <summary>
    ''' Reports true when v is this variable or appears anywhere below any argument, which is how
    ''' ResolveXML spots a reference that would close a cycle.
    ''' </summary>
    Public Overrides Function DependsOn(ByRef v As BaseClassAllVariables) As Boolean
        If v Is Me Then Return True
        For i As Integer = 0 To MyArgList.Count - 1
            If MyArgList(i).DependsOn(v) Then Return True
        Next
        Return False
    End Function

End Class
