' Finds the sample times at which one component of a time-based variable crosses a threshold, or
' reaches its largest or smallest local peak, and writes those times as TrialEvent entries into an
' event list. Calculate first computes the optional start and stop events, then builds time ranges
' between them, or one whole-trial range. When a condition variable is applied, it narrows those
' ranges to the stretches where that condition holds. Each remaining range is then scanned on its
' own. Settings are read in two passes: ReadXML keeps the element, and ResolveXML later turns the
' labels in it into variable and event objects. SaveXML writes the same attributes back out.
Imports ParameterCalculator.Globals
Imports DataProviderLib
Imports GlobalUtilities.Utils
Imports System.ComponentModel.TypeDescriptor

Friend Class CalculatedEvent
    Inherits EventClass

    ''' <summary>
    ''' Variable whose component data is scanned; NoVariable means none is set, so Calculate does
    ''' nothing until ResolveXML or Mirror replaces it.
    ''' </summary>
    Friend MyVariable As VariableBase = New NoVariable
    ''' <summary>
    ''' Holds a value of the component enum of MyVariable's default value, which ResolveXML chooses,
    ''' so its type depends on the variable.
    ''' </summary>
    Friend MyComponent = EDefaultComponent.NA
    Friend MyEventDefinition As EnumEventDefinition = EnumEventDefinition.ThresholdUp
    Friend MyThresholdType As EnumThresholdType = EnumThresholdType.Absolute
    Friend MyThresholdValue As Double = 0
    ''' <summary>
    ''' Start and stop events that bound the search ranges; UnknownEvent.Unknown means no bound,
    ''' which gives one whole-trial range.
    ''' </summary>
    Friend MyBetweenEventsStart As EventClass = UnknownEvent.Unknown
    Friend MyBetweenEventsStop As EventClass = UnknownEvent.Unknown
    Friend MyApplyConditionVariable As Boolean = False
    Friend MyConditionVariable As VariableBase = New NoVariable
    Friend MyConditionComponent = EDefaultComponent.NA
    Friend MyConditionOperator As EComparisonOperator = EComparisonOperator.GreaterThan
    Friend MyConditionNumber As Double = 0
    Friend MyConditionUnit As String = ""
    ''' <summary>
    ''' Minimum time in milliseconds that a threshold crossing must last before it counts as an
    ''' event.
    ''' </summary>
    Friend MyMinDuration As Double = 0
    Public Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.CalculatedEvent
        End Get
    End Property

    ''' <summary>
    ''' Element kept by ReadXML until ResolveXML can look up the labels it holds.
    ''' </summary>
    Private MyXERoot As XElement = Nothing

    Sub New(ByVal type As EEventTypes)
        MyBase.New(type)
    End Sub

    ''' <summary>
    ''' Copies every setting from Other; the variable and event fields share Other's objects and are
    ''' not duplicated.
    ''' </summary>
    Sub New(ByRef Other As CalculatedEvent)
        MyBase.New(Other.MyType)
        Me.MyType = Other.MyType
        Me.Label = Other.Label
        Me.MyVariable = Other.MyVariable
        Me.MyComponent = Other.MyComponent
        Me.MyEventDefinition = Other.MyEventDefinition
        Me.MyThresholdType = Other.MyThresholdType
        Me.MyThresholdValue = Other.MyThresholdValue
        Me.MyBetweenEventsStart = Other.MyBetweenEventsStart
        Me.MyBetweenEventsStop = Other.MyBetweenEventsStop
        Me.MyMinDuration = Other.MyMinDuration
        Me.MyApplyConditionVariable = Other.MyApplyConditionVariable
        Me.MyIsInternal = Other.MyIsInternal
        Me.MyConditionVariable = Other.MyConditionVariable
        Me.MyConditionComponent = Other.MyConditionComponent
        Me.MyConditionOperator = Other.MyConditionOperator
        Me.MyConditionNumber = Other.MyConditionNumber
        Me.MyConditionUnit = Other.MyConditionUnit
    End Sub
    ''' <summary>
    ''' Turns a definition into its mirror by mapping each label with GetMirrorString and looking
    ''' the result up again; condition numbers stay as they are.
    ''' </summary>
    Public Overrides Sub Mirror()
        Me.Label = GetMirrorString(Me.Label)
        Dim mirrorString = GetMirrorString(Me.MyType.ToString())

        ' Looks for an EEventTypes member whose name is the mirrored type name; the index in
        ' GetNames matches the index in GetValues.
        Dim ind As Integer = Array.IndexOf([Enum].GetNames(GetType(EEventTypes)), mirrorString)
        If (ind >= 0) Then Me.MyType = [Enum].GetValues(GetType(EEventTypes))(ind) 'if not defined -> do not change.
        Me.MyVariable = GetVariable(GetMirrorString(Me.MyVariable.Label), "Mirror error: ")
        'the mirrored event (can be variable based, but also other calculated event)
        Me.MyBetweenEventsStart = GetEvent(GetMirrorString(Me.MyBetweenEventsStart.Label))
        Me.MyBetweenEventsStop = GetEvent(GetMirrorString(Me.MyBetweenEventsStop.Label))

        'Y values for conditional variable should not been mirrored. Only the box is checked / unchecked
        Me.MyConditionVariable = GetVariable(GetMirrorString(Me.MyConditionVariable.Label), "Mirror error: ")
    End Sub

    ''' <summary>
    ''' Removes every CalculatedEvent in the list whose label equals depEv's label, collecting them
    ''' first because a list can't be changed while For Each walks it.
    ''' </summary>
    Private Sub RecalcDependentEvent(ByRef inputEventList As List(Of BaseClassAllVariables), ByVal depEv As CalculatedEvent)
        'Delete all event occurences from eventlist.
        'Do this before actual calculation to avoid dependecy on order in Event-list of other events on which this event depends.
        Dim eventOccurences As New List(Of BaseClassAllVariables)
        For Each curEvent In inputEventList
            If (TypeOf (curEvent) Is CalculatedEvent) AndAlso (curEvent.Label = depEv.Label) Then
                eventOccurences.Add(curEvent)
            End If
        Next
        For Each curEvent In eventOccurences
            inputEventList.Remove(curEvent)
        Next
    End Sub

    ''' <summary>
    ''' Results go into outputEventList; the start and stop events write into inputEventList, which
    ''' is sorted before the ranges are built from it.
    ''' </summary>
    Public Overrides Sub Calculate(ByRef inputEventList As List(Of BaseClassAllVariables), ByRef outputEventList As List(Of BaseClassAllVariables))

        If Not (Me.MyVariable.IsValid AndAlso MyVariable.IsTimeBased()) Then Exit Sub
        'variable is always time based

        'First calculate Between events (those are CalculatedEvents).
        Me.MyBetweenEventsStart.Calculate(inputEventList, inputEventList)
        Me.MyBetweenEventsStop.Calculate(inputEventList, inputEventList)
        inputEventList.Sort()
        'Then make range list
        Dim rangeList = NormalizationRange.GetRangeList(inputEventList, MyBetweenEventsStart, MyBetweenEventsStop)

        'No "Between" events -> rangeList only has one element: whole trial.
        If (rangeList.Count = 0) Then
            ' Bounds were set but none of their occurrences gave a range, so no event is searched
            ' for at all.
            If MyBetweenEventsStart.IsValid OrElse MyBetweenEventsStop.IsValid Then Exit Sub
            ' Whole-trial range from the variable's first to its last sample time.
            rangeList.Add(New WholeTrialRange(New TrialEvent(MyVariable.GetStartTime(), Nothing, "General", True), New TrialEvent(MyVariable.GetStopTime(), Nothing, "General", True)))
        End If

        'Data
        Dim CalcMin, CalcMax As Double
        ' CalcMin and CalcMax come back ByRef as the overall bounds of the component and are later
        ' passed to FindThresholdValue.
        Dim calcData As Double() = MyVariable.GetVariableComponent(MyComponent, CalcMin, CalcMax)

        'localStartFrame
        Dim MyStartFrame As Integer = MyVariable.GetStartFrame()

        'Condition variable data
        Dim allowedFrames As Integer = MyMinDuration * MyVariable.GetSampleFrequency() / 1000 'these many frames required (at least) for event

        ' Replaces each range by the sub-ranges in which the condition comparison holds sample by
        ' sample.
        If Me.MyApplyConditionVariable AndAlso MyConditionVariable.IsValid Then
            Dim CondVarMin, CondVarMax As Double
            Dim condData As Double() = MyConditionVariable.GetVariableComponent(MyConditionComponent, CondVarMin, CondVarMax)
            Dim newRangeList As New List(Of NormalizationRange)
            For Each curRange In rangeList
                ' Range times become indexes into the component arrays, counted from the
                ' variable's first frame.
                Dim localStartFrame As Integer = MyVariable.TimeToSample(curRange.MyStartEvent.GetTime(), True) - MyStartFrame
                Dim localStopFrame As Integer = MyVariable.TimeToSample(curRange.MyEndEvent.GetTime(), False) - MyStartFrame

                ' Converts MyConditionNumber with the unit named by MyConditionUnit before it is
                ' compared with the condition data.
                Dim compNumber As Double = BaseUnit.GetUnit(MyConditionUnit).ConvertFrom(MyConditionNumber, MyConditionUnit)
                Dim inTrue As Boolean = False 'current segment is True
                Dim lastEnter As Integer = -1
                For i = localStartFrame To localStopFrame
                    Dim val As Boolean = False
                    Select Case MyConditionOperator
                        Case EComparisonOperator.Equal
                            val = (condData(i) = compNumber)
                        Case EComparisonOperator.GreaterThan
                            val = (condData(i) > compNumber)
                        Case EComparisonOperator.GreaterThanEqual
                            val = (condData(i) >= compNumber)
                        Case EComparisonOperator.LessThan
                            val = (condData(i) < compNumber)
                        Case EComparisonOperator.LessThanEqual
                            val = (condData(i) <= compNumber)
                        Case EComparisonOperator.NotEqual
                            val = (condData(i) <> compNumber)
                    End Select
                    ' Entering a true stretch records its first frame in lastEnter.
                    If (val AndAlso Not inTrue) Then
                        inTrue = True
                        lastEnter = i
                    ElseIf Not val AndAlso inTrue Then
                        inTrue = False
                        ' A stretch ending mid-range needs at least two true samples; true at 5
                        ' and 6 with false at 7 gives 7 > 6 and a range from 5 to 6, while true
                        ' only at 5 gives 6 > 6 and is dropped.
                        If (i > lastEnter + 1) Then
                            newRangeList.Add(New WholeTrialRange(New TrialEvent(MyVariable.SampleToTime(lastEnter + MyStartFrame), Nothing, "General", True), New TrialEvent(MyVariable.SampleToTime(i - 1 + MyStartFrame), Nothing, "General", True)))
                        End If
                        lastEnter = -1
                    End If
                Next
                ' A stretch still true at the range end is closed at localStopFrame, and here even
                ' a single sample is kept.
                If inTrue AndAlso lastEnter >= 0 Then
                    newRangeList.Add(New WholeTrialRange(New TrialEvent(MyVariable.SampleToTime(lastEnter + MyStartFrame), Nothing, "General", True), New TrialEvent(MyVariable.SampleToTime(localStopFrame + MyStartFrame), Nothing, "General", True)))
                End If
            Next
            rangeList = newRangeList
        End If

        For Each curRange In rangeList

            Dim localStartFrame As Integer = MyVariable.TimeToSample(curRange.MyStartEvent.GetTime(), True) - MyStartFrame
            Dim localStopFrame As Integer = MyVariable.TimeToSample(curRange.MyEndEvent.GetTime(), False) - MyStartFrame

            ' If no strict local peak is found, the frames stay at the range start and the values
            ' stay at these extremes.
            Dim minValue As Double = Double.MaxValue
            Dim maxValue As Double = Double.MinValue
            Dim minFrame As Integer = localStartFrame
            Dim maxFrame As Integer = localStartFrame

            'First calculate minima and maxima
            For i = localStartFrame + 1 To localStopFrame - 1
                ' Stops before i+1 would read past the end of the data.
                If i + 1 >= calcData.Length Then Exit For
                If calcData(i) < calcData(i - 1) AndAlso calcData(i) < calcData(i + 1) AndAlso calcData(i) < minValue Then
                    minValue = calcData(i)
                    minFrame = i
                ElseIf calcData(i) > calcData(i - 1) AndAlso calcData(i) > calcData(i + 1) AndAlso calcData(i) > maxValue Then
                    maxValue = calcData(i)
                    maxFrame = i
                End If
            Next

            Select Case Me.MyEventDefinition
                Case EnumEventDefinition.MaximumValue
                    ' Frames are local, so MyStartFrame is added back before AddEvent turns them
                    ' into times.
                    Me.AddEvent(MyStartFrame + maxFrame, outputEventList)
                Case EnumEventDefinition.MinimumValue
                    Me.AddEvent(MyStartFrame + minFrame, outputEventList)
                Case EnumEventDefinition.ThresholdUp, EnumEventDefinition.ThresholdDown
                    ' The threshold tr is taken from FindThresholdValue, given the threshold type
                    ' and value, this range's peak values and the component's overall bounds.
                    Dim tr = FindThresholdValue(MyThresholdType, MyThresholdValue, minValue, maxValue, CalcMin, CalcMax)

                    Dim belowThr = True
                    Dim curFrame = localStartFrame
                    'Find inital state
                    While (curFrame < calcData.Length AndAlso Double.IsNaN(calcData(curFrame)))
                        curFrame += 1
                    End While
                    If (curFrame >= calcData.Length) Then Continue For
                    ' A value equal to tr counts as below.
                    If (calcData(curFrame) > tr) Then belowThr = False

                    While (curFrame <= localStopFrame AndAlso curFrame < calcData.Length)
                        If Double.IsNaN(calcData(curFrame)) Then
                            curFrame += 1
                            Continue While
                        End If
                        ' An upward crossing is a sample strictly above tr while the state is
                        ' still below.
                        If (MyEventDefinition = EnumEventDefinition.ThresholdUp) AndAlso (belowThr) AndAlso (calcData(curFrame) > tr) Then
                            belowThr = False
                            'found state change
                            'check minimum duration
                            For i = curFrame To curFrame + allowedFrames - 1
                                If i >= calcData.Length Then Exit For
                                If calcData(i) < tr Then
                                    curFrame = i
                                    belowThr = True
                                    Continue While
                                End If
                            Next
                            ' The event sits on the first sample above tr, and the confirmed
                            ' window is then skipped. With allowedFrames 0 the frame is kept, and
                            ' the next pass moves on, because the state is no longer below.
                            Me.AddEvent(MyStartFrame + curFrame, outputEventList)
                            curFrame += allowedFrames
                            Continue While
                        ElseIf (MyEventDefinition = EnumEventDefinition.ThresholdDown) AndAlso (Not belowThr) AndAlso (calcData(curFrame) < tr) Then
                            belowThr = True
                            'check minimum duration
                            For i = curFrame To curFrame + allowedFrames - 1
                                If i >= calcData.Length Then Exit For
                                If calcData(i) > tr Then
                                    curFrame = i
                                    belowThr = False
                                    Continue While
                                End If
                            Next
                            Me.AddEvent(MyStartFrame + curFrame, outputEventList)
                            curFrame += allowedFrames
                            Continue While
                        End If
                        ' With no crossing found, the state is updated from this sample and the
                        ' scan moves on by one.
                        belowThr = calcData(curFrame) < tr
                        curFrame += 1

                    End While

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Turns a frame of the variable into a time and adds a TrialEvent with this definition's type,
    ''' label and internal flag, unless an entry already in the list is Equal to it.
    ''' </summary>
    Public Sub AddEvent(ByVal frame As Double, ByRef evList As List(Of BaseClassAllVariables))
        Dim ev = New TrialEvent(Me.MyVariable.SampleToTime(CSng(frame)), Me.MyType, Me.Label, Me.MyIsInternal)
        For Each Other In evList
            If ev.Equals(Other) Then
                Exit Sub
            End If
        Next
        evList.Add(ev)
    End Sub
    ''' <summary>
    ''' The definition itself has no time; only the TrialEvents it adds do.
    ''' </summary>
    Public Overrides Function GetTime() As Single
        Return 0 'time-less
    End Function

    ''' <summary>
    ''' Builds readable text from the settings; the threshold type's text is the value of the first
    ''' element in EnumStringsXML whose local name equals that type's name.
    ''' </summary>
    Public Overrides ReadOnly Property Description As String
        Get
            Dim Builder = MyVariable.Label
            If MyComponent.ToString <> EDefaultComponent.NA.ToString Then
                Builder &= "(" & MyComponent.ToString() & ")"
            End If
            Builder &= " "

            Dim ETtext = From p In XMLDefs.EnumStringsXML.Elements Where p.Name.LocalName = Me.MyThresholdType.ToString() Select p

            Select Case MyEventDefinition
                Case EnumEventDefinition.ThresholdUp
                    Builder &= "crosses " & MyThresholdValue.ToString() & " " & ETtext(0).Value & " going up"
                Case EnumEventDefinition.ThresholdDown
                    Builder &= "crosses " & MyThresholdValue.ToString() & " " & ETtext(0).Value & " going down"
                Case EnumEventDefinition.MaximumValue
                    Builder &= "attains maximum value"
                Case EnumEventDefinition.MinimumValue
                    Builder &= "attains minimum value"
            End Select
            'Conditional variable if checked
            If MyApplyConditionVariable = True Then
                Dim cComp = "(" & MyConditionComponent.ToString() & ")"
                ' The condition component is left out of the text when it is an EDefaultComponent
                ' value.
                If TypeOf (MyConditionComponent) Is EDefaultComponent Then cComp = ""
                Builder &= " when " & MyConditionVariable.Label & cComp & " " & ComparisonOperatorStrings(MyConditionOperator) & " " & MyConditionNumber.ToString() & MyConditionUnit & " "
            Else
                Builder &= ". "
            End If
            ' Bounds are mentioned only when both start and stop events are valid.
            If (MyBetweenEventsStart.IsValid AndAlso MyBetweenEventsStop.IsValid) Then
                Builder &= "Added beween each " & MyBetweenEventsStart.Label & " and " & MyBetweenEventsStop.Label & ". "
            End If
            If (MyMinDuration > 0) Then
                Builder &= "Minimum duration: " & MyMinDuration.ToString() & "ms."
            End If

            Return Builder
        End Get
    End Property
    Public Overrides ReadOnly Property TypeString As String
        Get
            Return Me.MyEventDefinition.ToString()
        End Get
    End Property


    ''' <summary>
    ''' Needs ReadXML to have stored MyXERoot first. Turns labels into objects and always returns
    ''' True.
    ''' </summary>
    Public Overrides Function ResolveXML(ByRef varList As List(Of BaseClassAllVariables)) As Boolean
        Dim tmpStartEvent As String
        Dim tmpEndEvent As String
        With Me.MyXERoot
            Me.MyVariable = GetVariable(GetString(.@Variable, ""), "Event scheme error: ")
            ' The variable must be resolved first, since its default value sets which enum the
            ' Component attribute is parsed into.
            Me.MyComponent = GetEnum(.@Component, Me.MyVariable.GetDefaultValue.GetComponentEnum, Me.MyComponent)
            Me.MyEventDefinition = GetEnum(.@Definition, Me.MyEventDefinition.GetType, Me.MyEventDefinition)
            Me.MyThresholdType = GetEnum(.@ThresholdType, Me.MyThresholdType.GetType, Me.MyThresholdType)
            Me.MyThresholdValue = GetDouble(.@Threshold, Me.MyThresholdValue)
            tmpStartEvent = GetString(.@BetweenEventsStart, "")
            tmpEndEvent = GetString(.@BetweenEventsStop, "")
            Me.MyMinDuration = GetDouble(.@MinDuration, Me.MyMinDuration)
            Me.MyIsInternal = GetBoolean(.@IsInternal, False)
            Me.MyApplyConditionVariable = GetBoolean(.@ApplyConditionVariable, False)
            ' Error text is passed only when the condition is applied, so a missing condition
            ' variable matters only then.
            Me.MyConditionVariable = GetVariable(GetString(.@ConditionVariable, ""), If(Me.MyApplyConditionVariable, "Event scheme error: ", ""))
            ' Same order rule as the main component: the condition variable decides the enum type.
            Me.MyConditionComponent = GetEnum(.@ConditionComponent, Me.MyConditionVariable.GetDefaultValue.GetComponentEnum, Me.MyConditionComponent)
            Me.MyConditionOperator = GetEnum(.@ConditionOperator, Me.MyConditionOperator.GetType, Me.MyConditionOperator)
            Me.MyConditionNumber = GetDouble(.@ConditionNumber, Me.MyConditionNumber)
            Me.MyConditionUnit = GetString(.@ConditionUnit, "")
        End With
        ' Start and stop events are matched by label in TemplateEventList, and the last match
        ' wins; without a match they keep their earlier values.
        For Each Ev In TemplateEventList
            If Ev.Label = tmpStartEvent Then Me.MyBetweenEventsStart = Ev
            If Ev.Label = tmpEndEvent Then Me.MyBetweenEventsStop = Ev
        Next
        Return True
    End Function
    ''' <summary>
    ''' Writes the attributes that ResolveXML reads back; threshold and minimum duration use
    ''' invariant number format so the text parses the same in any locale.
    ''' </summary>
    Protected Overrides Function SaveXML() As XElement
        Dim XERoot As XElement = <CalculatedEvent
                                     Label=<%= MyBase.Label %>
                                     Type=<%= MyType.ToString() %>
                                     Variable=<%= Me.MyVariable.Label %>
                                     Component=<%= Me.MyComponent %>
                                     IsInternal=<%= Me.MyIsInternal %>
                                     Definition=<%= Me.MyEventDefinition %>
                                     ThresholdType=<%= Me.MyThresholdType %>
                                     Threshold=<%= Me.MyThresholdValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo) %>
                                     BetweenEventsStart=<%= Me.MyBetweenEventsStart.Label %>
                                     BetweenEventsStop=<%= Me.MyBetweenEventsStop.Label %>
                                     MinDuration=<%= Me.MyMinDuration.ToString(System.Globalization.NumberFormatInfo.InvariantInfo) %>
                                     ApplyConditionVariable=<%= Me.MyApplyConditionVariable %>
                                     ConditionVariable=<%= Me.MyConditionVariable.Label %>
                                     ConditionComponent=<%= Me.MyConditionComponent %>
                                     ConditionOperator=<%= Me.MyConditionOperator %>
                                     ConditionNumber=<%= Me.MyConditionNumber %>
                                     ConditionUnit=<%= Me.MyConditionUnit %>/>

        Return XERoot


    End Function

    ''' <summary>
    ''' Sets the type from the Type attribute, then from the label parsed as an EEventTypes name,
    ''' then GeneralCustom, and keeps the element for ResolveXML.
    ''' </summary>
    Public Overrides Sub ReadXML(ByRef XERoot As System.Xml.Linq.XElement)
        MyBase.ReadXML(XERoot)
        With XERoot
            Me.MyType = GetEnum(.@Type, GetType(EEventTypes), GetEnum(.@Label, GetType(EEventTypes), EEventTypes.GeneralCustom))
        End With
        Me.MyXERoot = XERoot
    End Sub
End Class
