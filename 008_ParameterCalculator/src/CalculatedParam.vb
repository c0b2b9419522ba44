' Computes a derived parameter for a trial, either from two other parameters or by walking an
' ordered event list and applying a parameter function between matched events. Its configuration
' sits in public fields: ReadXML fills them from an XML element, SaveXML writes them back, and the
' copy constructor goes through that round trip. Calculate clears old values first. It then either
' resolves parameters by label from ParamList and hands them to the function, or builds a sorted
' event list, splits it into normalization ranges and scans each range for the events the function
' needs. Mirror and the string properties rename or format that same configuration.
Imports GlobalUtilities

Class CalculatedParam
    Inherits ParamClass
    ''' <summary>
    ''' The function chooses the branch in Calculate and how many variables and events ReadXML reads
    ''' (VariableCount, EventCount). It also gives the enum type that ValueEnum is parsed against.
    ''' </summary>
    Public MyFunction As BaseParamFunction = UnknownParamFunction.Unknown
    ''' <summary>
    ''' Slots 0 and 1 match the Variable and Variable2 attributes. A slot the function does not use
    ''' holds a NoVariable.
    ''' </summary>
    Public MyVariables As VariableBase() = New VariableBase() {New NoVariable, New NoVariable}
    ''' <summary>
    ''' One component per variable slot. A value of type EDefaultComponent means the label is shown
    ''' without a component in brackets.
    ''' </summary>
    Public MyComponents() As Object = {EDefaultComponent.NA, EDefaultComponent.NA}
    ''' <summary>
    ''' Event slots A to D. Calculate matches A and B along the list, and looks for C and D only
    ''' between a matched A and B when EventCount is 3 or more.
    ''' </summary>
    Public MyEvents() As EventClass = {UnknownEvent.Unknown, UnknownEvent.Unknown, UnknownEvent.Unknown, UnknownEvent.Unknown}
    ''' <summary>
    ''' Start and end events bound the normalization ranges. If either is not valid, the whole trial
    ''' is used as one range.
    ''' </summary>
    Public MyStartEvent As EventClass = UnknownEvent.Unknown
    Public MyEndEvent As EventClass = UnknownEvent.Unknown
    ''' <summary>
    ''' Labels of other parameters, matched against ParamList by label only when the function is a
    ''' FunctionsOfParametersBaseClass.
    ''' </summary>
    Public MyParam1Label As String = ""
    Public MyParam2Label As String = ""
    Public MyParamCombination As EParameterCombination = EParameterCombination.EachA_EachB
    ''' <summary>
    ''' MyValue and MyValueEnum are passed unchanged to the function on every call and substituted
    ''' into Description.
    ''' </summary>
    Public MyValue As Double = 0.0
    Public MyValueEnum As Object = ENotDefined.NONE
    Public MyXMPExport As Boolean = False
    Public MyExcelExport As Boolean = True

    Sub New()
    End Sub

    ''' <summary>
    ''' A copy of Other, made through the XML it saves, so it shares none of Other's arrays.
    ''' </summary>
    Sub New(ByRef Other As CalculatedParam)
        ReadXML(Other.SaveXML(False, True))
    End Sub

    Public Overrides ReadOnly Property VariableType() As VariableType
        Get
            Return VariableType.CalculatedParameter
        End Get
    End Property

    Public Overrides ReadOnly Property Combination() As EParameterCombination
        Get
            Return MyParamCombination
        End Get
    End Property

    ''' <summary>
    ''' Only the two variable slots and the four event slots are checked; start and end events do
    ''' not make the parameter count as not found.
    ''' </summary>
    Public Overrides Function NotFound() As Boolean
        Return MyVariables(0).NotFound Or MyVariables(1).NotFound _
            Or MyEvents(0).NotFound Or MyEvents(1).NotFound _
            Or MyEvents(2).NotFound Or MyEvents(3).NotFound
    End Function

    Public Overrides ReadOnly Property ExportExcel() As Boolean
        Get
            Return MyExcelExport
        End Get
    End Property

    Public Overrides Function IsSimpleCalculatedParameter() As Boolean
        Return True
    End Function

    Public Overrides Function NeedsCalculation() As Boolean
        ' Returns True unconditionally, so callers run Calculate for this parameter on every pass.
        Return True
    End Function

    ''' <summary>
    ''' Variables are remapped only when valid, so an unused NoVariable slot stays as it is. Every
    ''' event slot, including unused ones, is looked up again by its mirrored ToString. Parameter
    ''' labels are only renamed here; they are resolved by label later in GetMyParameters.
    ''' </summary>
    Public Overrides Sub Mirror()
        If MyVariables(0).IsValid Then MyVariables(0) = GetVariable(GetMirrorString(MyVariables(0).Label), "Mirror error: ")
        If MyVariables(1).IsValid Then MyVariables(1) = GetVariable(GetMirrorString(MyVariables(1).Label), "Mirror error: ")
        For i = 0 To MyEvents.Length - 1
            MyEvents(i) = GetEvent(GetMirrorString(MyEvents(i).ToString))
        Next
        MyStartEvent = GetEvent(GetMirrorString(MyStartEvent.ToString))
        MyEndEvent = GetEvent(GetMirrorString(MyEndEvent.ToString))
        MyLabel = GetMirrorString(MyLabel)
        MyParam1Label = GetMirrorString(MyParam1Label)
        MyParam2Label = GetMirrorString(MyParam2Label)
    End Sub

    ''' <summary>
    ''' With duplicate labels in ParamList the last match wins. A one-parameter function needs only
    ''' p1 to be valid, so p2 may come back as UnknownParam.Unknown while the result is True.
    ''' </summary>
    Private Function GetMyParameters(ByRef p1 As ParamClass, ByRef p2 As ParamClass) As Boolean
        p1 = UnknownParam.Unknown
        p2 = UnknownParam.Unknown
        For Each p In ParamList
            If p.Label = MyParam1Label Then p1 = p
            If p.Label = MyParam2Label Then p2 = p
        Next
        If MyFunction.ParameterCount > 1 Then
            Return p1.IsValid And p2.IsValid
        Else
            Return p1.IsValid
        End If
    End Function

    ''' <summary>
    ''' Calculates the event into evList, passed as both arguments. It then does the same for every
    ''' other CalculatedEvent instance in TemplateEventList that has the same label, so same-named
    ''' definitions all add their events to this list.
    ''' </summary>
    Private Sub EnsureEventsCalculated(ByRef ev As EventClass, ByRef evList As List(Of BaseClassAllVariables))
        If ev.IsValid Then
            ev.Calculate(evList, evList)
            For Each e In TemplateEventList
                If Not e Is ev AndAlso e.Label = ev.Label AndAlso TypeOf e Is CalculatedEvent Then
                    DirectCast(e, CalculatedEvent).Calculate(evList, evList)
                End If
            Next
        End If
    End Sub

    Public Overrides Sub Calculate(eventList As List(Of BaseClassAllVariables))
        ' Values are cleared before anything else, so the Add...Value calls below hold only the
        ' results of this run.
        ClearValues()
        If TypeOf MyFunction Is FunctionsOfParametersBaseClass Then
            'here, the parameters themselves have to be calculated, no further events necessary
            Dim p1 As ParamClass, p2 As ParamClass
            If GetMyParameters(p1, p2) Then
                ' A referenced parameter with no values yet is calculated first with the same
                ' eventList, so one calculated parameter can depend on another.
                If p1.GetValues.Length = 0 Then p1.Calculate(eventList)
                If p2.GetValues.Length = 0 Then p2.Calculate(eventList)
                DirectCast(MyFunction, FunctionsOfParametersBaseClass).Calculate(p1, p2, Me)
            End If
        Else
            ' With no list given, a new list is filled from CurrentEventList and the needed
            ' calculated events are added to it. Sorting afterwards matters because the scan below
            ' relies on list order between startInd and endInd.
            If eventList Is Nothing Then
                eventList = New List(Of BaseClassAllVariables)
                For Each e In CurrentEventList
                    eventList.Add(e)
                Next
                EnsureEventsCalculated(MyStartEvent, eventList)
                EnsureEventsCalculated(MyEndEvent, eventList)
                For Each e In MyEvents
                    EnsureEventsCalculated(e, eventList)
                Next
                eventList.Sort()
            End If

            ' An empty list produces no values and also skips the XMP export at the end.
            If eventList.Count < 1 Then Exit Sub

            'Initializes the list of normalization range. If no start/end event of the parameter is found or 
            'NOT_VALID, the total trial is an appropriate range to add.
            Dim rangeList As List(Of NormalizationRange) = New List(Of NormalizationRange)
            If (Not MyStartEvent.IsValid) OrElse (Not MyEndEvent.IsValid) Then
                ' The whole-trial range runs from the first to the last event of the sorted list.
                rangeList.Add(New WholeTrialRange(eventList(0), eventList(eventList.Count - 1)))
            Else
                rangeList = NormalizationRange.GetRangeList(eventList, MyStartEvent, MyEndEvent)
            End If

            'Calculates the events defined by stepping along the trial and applying the description 'MyFunction'.
            For Each rng In rangeList
                ' IndexOf returns -1 when a range event is not in this list. The two lines below
                ' then fall back to the list ends.
                Dim startInd As Integer = eventList.IndexOf(rng.MyStartEvent)
                Dim endInd As Integer = eventList.IndexOf(rng.MyEndEvent)
                'If the indices are negative (in the case of event not found), set indices to the first and the last event in the list.
                If startInd < 0 Then startInd = 0
                If endInd < 0 Then endInd = eventList.Count - 1

                Dim e2 As EventClass = Nothing
                Dim e1 As EventClass = Nothing

                'Steps along the trial between the start and end indices.
                For eventListIndex = startInd To endInd

                    ' for functions that need a starting event (MyEventCount = 1) but no end event 
                    If MyFunction.EventCount = 1 Then
                        'Makes sure to only take valid MyEvents(0) events.
                        If eventList(eventListIndex).IsValid AndAlso MyEvents(0) = eventList(eventListIndex) Then
                            ' One value per valid occurrence of event A. For example, A at indexes
                            ' 2, 5 and 9 gives three values, each stored against its own event.
                            Dim events = New EventClass() {eventList(eventListIndex)}
                            Dim result As BaseType = MyFunction.Calculate(events, rng, MyVariables, MyComponents, MyValue, MyValueEnum)
                            If result.IsValid Then AddSingleEventValue(result, events(0))
                        End If

                        ' for functions that need both evenst but do not extend over the whole range
                    ElseIf MyFunction.EventCount = 2 AndAlso Not MyFunction.EventsFormRange Then
                        ' Pairs the first A and first B seen, in either order, then resets both so
                        ' each event is used in at most one pair. Trace for B, A, B: index 0 sets
                        ' e2, index 1 sets e1 and computes (A1, B0), and the last B has no
                        ' partner, so it is dropped. If A and B are the same event, one occurrence
                        ' fills both.
                        If e1 Is Nothing AndAlso MyEvents(0) = eventList(eventListIndex) Then e1 = eventList(eventListIndex)
                        If e2 Is Nothing AndAlso MyEvents(1) = eventList(eventListIndex) Then e2 = eventList(eventListIndex)
                        If Not e1 Is Nothing AndAlso Not e2 Is Nothing Then
                            'to prevent double calculations
                            Dim events = New EventClass() {e1, e2, UnknownEvent.Unknown, UnknownEvent.Unknown}
                            Dim result As BaseType = MyFunction.Calculate(events, rng, MyVariables, MyComponents, MyValue, MyValueEnum)
                            If result.IsValid Then AddDoubleEventValue(result, events(0), events(1))
                            e1 = Nothing
                            e2 = Nothing
                        End If

                        ' for functions that need all possible events (for the whole trial)
                    ElseIf MyFunction.EventCount >= 2 Then
                        'Finds the time were MyEvents(0) is occured.
                        If e1 Is Nothing AndAlso MyEvents(0) = eventList(eventListIndex) Then
                            ' Keeps the earliest A until a B arrives after it; later A occurrences
                            ' are ignored meanwhile. For A0, A1, B2 the pair is (A0, B2).
                            e1 = eventList(eventListIndex)
                            'and MyEvents(1) is after it
                        ElseIf Not e1 Is Nothing AndAlso MyEvents(1) = eventList(eventListIndex) Then
                            Dim e3 As EventClass = UnknownEvent.Unknown
                            Dim e4 As EventClass = UnknownEvent.Unknown
                            If MyFunction.EventCount >= 3 Then
                                ' C and D are the first matches strictly between e1 and the
                                ' current B. Either stays UnknownEvent.Unknown when absent.
                                For ii = eventList.IndexOf(e1) + 1 To eventListIndex - 1
                                    If Not e3.IsValid AndAlso MyEvents(2) = eventList(ii) Then e3 = eventList(ii)
                                    If Not e4.IsValid AndAlso MyEvents(3) = eventList(ii) Then e4 = eventList(ii)
                                Next
                            End If
                            Dim events = New EventClass() {e1, eventList(eventListIndex), e3, e4}
                            Dim result As BaseType = MyFunction.Calculate(events, rng, MyVariables, MyComponents, MyValue, MyValueEnum)
                            If result.IsValid Then AddDoubleEventValue(result, events(0), events(1))
                            ' When A and B are the same object, the closing event starts the next
                            ' pair. For A0, A1, A2 this gives (A0, A1) and (A1, A2) instead of
                            ' skipping every other interval.
                            If MyEvents(1) Is MyEvents(0) Then
                                e1 = eventList(eventListIndex)
                            Else
                                e1 = Nothing
                            End If
                        End If
                    End If
                Next

            Next
            ' XMP export happens only in the event-based branch; values computed from parameters
            ' are not exported here.
            If MyXMPExport Then SaveToXMP()
        End If
    End Sub

    ''' <summary>
    ''' For parameter functions the default is unknown when the referenced parameters cannot be
    ''' resolved. Otherwise the function is told whether both start and end events are valid,
    ''' meaning the values are normalized to a range.
    ''' </summary>
    Public Overrides Function GetDefaultValue() As BaseType
        If TypeOf MyFunction Is FunctionsOfParametersBaseClass Then
            Dim p1 As ParamClass, p2 As ParamClass
            If GetMyParameters(p1, p2) Then
                Return DirectCast(MyFunction, FunctionsOfParametersBaseClass).GetDefaultValue(p1, p2)
            Else
                Return UnknownType.Unknown
            End If
        Else
            Return MyFunction.GetDefaultValue(MyVariables, MyStartEvent.IsValid And MyEndEvent.IsValid)
        End If
    End Function

    Protected Overrides Function SaveXML() As System.Xml.Linq.XElement
        ' All four event slots and both variable slots are written whatever the function's counts.
        ' Value uses invariant formatting, so the text does not depend on the current culture.
        Dim e As XElement = <CalculatedParameter
                                Label=<%= MyLabel %>
                                Function=<%= MyFunction.ToString %>
                                Variable=<%= MyVariables(0).Label %>
                                Component=<%= MyComponents(0).ToString %>
                                Variable2=<%= MyVariables(1).Label %>
                                Component2=<%= MyComponents(1).ToString %>
                                Param1=<%= MyParam1Label %>
                                Param2=<%= MyParam2Label %>
                                ParamTiming=<%= MyParamCombination.ToString %>
                                EventA=<%= MyEvents(0).Label %>
                                EventB=<%= MyEvents(1).Label %>
                                EventC=<%= MyEvents(2).Label %>
                                EventD=<%= MyEvents(3).Label %>
                                StartEvent=<%= MyStartEvent.Label %>
                                EndEvent=<%= MyEndEvent.Label %>
                                Unit=<%= MyOutputUnitString %>
                                Value=<%= MyValue.ToString(Globalization.NumberFormatInfo.InvariantInfo) %>
                                ValueEnum=<%= MyValueEnum %>
                                ExportXMP=<%= MyXMPExport %>
                                ExportExcel=<%= MyExcelExport %>/>
        Return e
    End Function

    Public Overrides Sub ReadXML(ByRef XERoot As System.Xml.Linq.XElement)
        ' The function must be resolved first, because its VariableCount and EventCount decide
        ' which attributes are read below. Slots beyond those counts are reset to NoVariable or
        ' UnknownEvent.Unknown rather than left from earlier.
        MyBase.ReadXML(XERoot)
        Dim f = Utils.GetString(XERoot.@<Function>, "")
        MyFunction = BaseParamFunction.GetFunction(f)
        If MyFunction.VariableCount > 0 Then
            MyVariables(0) = GetVariable(Utils.GetString(XERoot.@<Variable>, ""), "Param scheme error: ")
        Else
            MyVariables(0) = New NoVariable
        End If
        If MyFunction.VariableCount > 1 Then
            MyVariables(1) = GetVariable(Utils.GetString(XERoot.@<Variable2>, ""), "Param scheme error: ")
        Else
            MyVariables(1) = New NoVariable
        End If
        MyParam1Label = Utils.GetString(XERoot.@<Param1>, "")
        MyParam2Label = Utils.GetString(XERoot.@<Param2>, "")
        MyParamCombination = Utils.GetEnum(XERoot.@<ParamTiming>, GetType(EParameterCombination), EParameterCombination.EachA_EachB)
        If MyVariables(0).IsValid Then
            ' The component is parsed with the enum type of the variable's default value. If the
            ' attribute is missing, the current component is kept, which is NA on a fresh object.
            MyComponents(0) = Utils.GetEnum(XERoot.@<Component>, MyVariables(0).GetDefaultValue.GetComponentEnum, MyComponents(0))
        End If
        If MyVariables(1).IsValid Then
            MyComponents(1) = Utils.GetEnum(XERoot.@<Component2>, MyVariables(1).GetDefaultValue.GetComponentEnum, MyComponents(1))
        End If
        If MyFunction.EventCount >= 1 Then
            MyEvents(0) = GetEvent(Utils.GetString(XERoot.@<EventA>, ""))
        Else
            MyEvents(0) = UnknownEvent.Unknown
        End If
        If MyFunction.EventCount >= 2 Then
            MyEvents(1) = GetEvent(Utils.GetString(XERoot.@<EventB>, ""))
        Else
            MyEvents(1) = UnknownEvent.Unknown
        End If
        If MyFunction.EventCount >= 3 Then
            MyEvents(2) = GetEvent(Utils.GetString(XERoot.@<EventC>, ""))
        Else
            MyEvents(2) = UnknownEvent.Unknown
        End If
        If MyFunction.EventCount >= 4 Then
            MyEvents(3) = GetEvent(Utils.GetString(XERoot.@<EventD>, ""))
        Else
            MyEvents(3) = UnknownEvent.Unknown
        End If
        ' Start and end events are always read, whatever the function's event count.
        MyStartEvent = GetEvent(Utils.GetString(XERoot.@<StartEvent>, ""))
        MyEndEvent = GetEvent(Utils.GetString(XERoot.@<EndEvent>, ""))
        MyOutputUnitString = Utils.GetString(XERoot.@<Unit>, "")
        MyValue = Utils.GetDouble(XERoot.@<Value>, 0.0)
        ' ValueEnum is parsed against the function's own enum type, falling back to
        ' ENotDefined.NONE.
        MyValueEnum = Utils.GetEnum(XERoot.@<ValueEnum>, MyFunction.ValueEnum, ENotDefined.NONE)
        MyXMPExport = Utils.GetBoolean(XERoot.@<ExportXMP>, False)
        MyExcelExport = Utils.GetBoolean(XERoot.@<ExportExcel>, True)
    End Sub

    ''' <summary>
    ''' The unit is stored in MyOutputUnitString, which ReadXML fills from the Unit attribute and
    ''' SaveXML writes back.
    ''' </summary>
    Public Overrides Property OutputUnit() As String
        Get
            Return MyOutputUnitString
        End Get
        Set(ByVal Value As String)
            MyOutputUnitString = Value
        End Set
    End Property

    Public Function GetValueEnumDisplayString(valueEnum As Object) As String
        'For the value enumeration, we cannot take the label from the enumaration, 
        'because it is language and unit dependend. 
        'We look for the label in the function definition xml list and append the value.

        If TypeOf valueEnum Is EnumThresholdType AndAlso DirectCast(valueEnum, EnumThresholdType) = EnumThresholdType.Absolute Then
            Return MyVariables(0).GetUnit.ToString
        End If
        ' The text is taken from the EnumStringsXML element whose local name equals the enum name.
        ' It is used only when exactly one such element exists; otherwise the raw enum name is
        ' returned.
        Dim e = From f In XMLDefs.EnumStringsXML.Elements Where f.Name.LocalName = valueEnum.ToString Select f
        If e.Count = 1 Then
            Return e.ElementAtOrDefault(0).Value
        Else
            Return valueEnum.ToString
        End If
    End Function

    Public Overrides ReadOnly Property Description() As String
        Get
            Dim D As String
            ' Starts from "Group: Description" of the function. Each placeholder string, taken
            ' from attributes of ParamFunctionDefinitionXML, is then replaced with the configured
            ' event, parameter and variable labels.
            D = MyFunction.Group & ": "
            D += MyFunction.Description
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<EventAString>, MyEvents(0).Label)
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<EventBString>, MyEvents(1).Label)
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<EventCString>, MyEvents(2).Label)
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<EventDString>, MyEvents(3).Label)
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<ParamAString>, MyParam1Label)
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<ParamBString>, MyParam2Label)
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<VarAString>, GetLabelString(0))
            D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<VarBString>, GetLabelString(1))

            ' The value placeholder is replaced only for functions that declare a value enum. Here
            ' MyValue uses the current culture, unlike SaveXML.
            If MyFunction.ValueEnum IsNot GetType(ENotDefined) Then
                Dim s As String = MyValue.ToString & GetValueEnumDisplayString(MyValueEnum)
                D = D.Replace(XMLDefs.ParamFunctionDefinitionXML.@<ValueString>, s)
            End If
            Return D
        End Get
    End Property

    Public Overrides ReadOnly Property Group() As String
        Get
            Return MyFunction.Group
        End Get
    End Property

    Private Function GetLabelString(index As Integer) As String
        ' Gives "Label(Component)" unless the component is an EDefaultComponent, in which case
        ' only the variable label is returned.
        If MyComponents(index).GetType Is GetType(EDefaultComponent) Then
            Return MyVariables(index).Label
        Else
            Return MyVariables(index).Label & "(" & MyComponents(index).ToString & ")"
        End If
    End Function

    Public Overrides ReadOnly Property VariableString() As String
        Get
            ' Functions with no variables or more than two give an empty string. With two, the
            ' labels are joined by one space, and each gets its component in brackets where it has
            ' one.
            Select Case MyFunction.VariableCount
                Case 1
                    If MyComponents(0).GetType Is GetType(EDefaultComponent) Then
                        Return MyVariables(0).Label
                    Else
                        Return MyVariables(0).Label & "(" & MyComponents(0).ToString & ")"
                    End If
                Case 2
                    If MyComponents(0).GetType Is GetType(EDefaultComponent) Then
                        Return MyVariables(0).Label & " " & GetLabelString(1)
                    Else
                        Return MyVariables(0).Label & "(" & MyComponents(0).ToString & ") " & GetLabelString(1)
                    End If
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property EventsString() As String
        Get
            Dim s As String = ""
            ' Slot A is shown whenever valid; slots B to D only when valid and within the
            ' function's event count. Parts are joined by "-", so a missing A with a valid B gives
            ' a string that starts with "-".
            If MyEvents(0).IsValid Then s += MyEvents(0).Label
            If MyEvents(1).IsValid AndAlso MyFunction.EventCount >= 2 Then s += "-" + MyEvents(1).Label
            If MyEvents(2).IsValid AndAlso MyFunction.EventCount >= 3 Then s += "-" + MyEvents(2).Label
            If MyEvents(3).IsValid AndAlso MyFunction.EventCount >= 4 Then s += "-" + MyEvents(3).Label
            Return s
        End Get
    End Property
    Public Overrides ReadOnly Property NormalizationString() As String
        Get
            ' Empty unless both start and end events are valid, matching the case where Calculate
            ' uses real ranges instead of the whole trial.
            If MyStartEvent.IsValid AndAlso MyEndEvent.IsValid Then
                Return MyStartEvent.Label & "-" & MyEndEvent.Label
            Else
                Return ""
            End If
        End Get
    End Property
End Class
