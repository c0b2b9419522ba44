' Implements the catalogue of parameter functions, each turning events, a normalization range,
' signal variables and component selectors into one BaseType result through its Calculate
' override. The base constructor configures each function from an XML element named after its
' class: variable, event and parameter counts, normalization, the range flag and the accepted A/B
' types, with Description and Group read from the same element. FunctionList holds one shared
' instance of each class. GetFunction finds an instance by class name, and GetFunctionsList orders
' the instances as the XML does. Abstract bases such as TimeOfMaxOrMin, ThresholdBase and
' RangeValue run the sampling loop and leave the per-sample test and the final value to small
' overrides.
Imports ParameterCalculator.Globals
Imports GlobalUtilities

Friend MustInherit Class BaseParamFunction
#Region "DEFINITIONS"
    ''' <summary>
    ''' These initial values are the fallbacks handed to the constructor; any matching attribute in
    ''' the function's XML element replaces them.
    ''' </summary>
    Protected MyEventCnt As Integer = 0
    Protected MyNormalized As Boolean = False
    Protected MyInputVariableCount As Integer = 0
    Protected MyParamCnt As Integer = 0
    ''' <summary>
    ''' Accepted types for the first and second input variable; CanUseTypeA and CanUseTypeB treat an
    ''' empty list as no restriction.
    ''' </summary>
    Protected MyVariableATypeList As New List(Of BaseType)
    Protected MyVariableBTypeList As New List(Of BaseType)
    ''' <summary>
    ''' True unless the Range attribute of the function's XML element says otherwise.
    ''' </summary>
    Protected MyEventsFormRange As Boolean = True


    ''' <summary>
    ''' Looks up the XML element named after the concrete class on every access, so the definition
    ''' file needs one element per class.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            Return XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Value
        End Get
    End Property
    Public ReadOnly Property Group As String
        Get
            Return XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("Group").Value
        End Get
    End Property

    ''' <summary>
    ''' Any type passes while the list is empty; otherwise IndexOf must find it, which compares with
    ''' the type's Equals.
    ''' </summary>
    Public Function CanUseTypeA(bt As BaseType) As Boolean
        Return MyVariableATypeList.Count = 0 OrElse (MyVariableATypeList.IndexOf(bt) >= 0)
    End Function
    Public Function CanUseTypeB(bt As BaseType) As Boolean
        Return MyVariableBTypeList.Count = 0 OrElse (MyVariableBTypeList.IndexOf(bt) >= 0)
    End Function
    Friend ReadOnly Property EventCount As Integer
        Get
            Return MyEventCnt
        End Get
    End Property
    Friend ReadOnly Property VariableCount As Integer
        Get
            Return MyInputVariableCount
        End Get
    End Property
    Friend ReadOnly Property ParameterCount As Integer
        Get
            Return MyParamCnt
        End Get
    End Property
    Friend ReadOnly Property CanTimeNormalize As Boolean
        Get
            Return MyNormalized
        End Get
    End Property
    Friend ReadOnly Property EventsFormRange As Boolean
        Get
            Return MyEventsFormRange
        End Get
    End Property
    ''' <summary>
    ''' Common entry point: every override reads its inputs by index from these arrays starting at 0
    ''' and returns UnknownType.Unknown when no result can be formed; in this file Value and
    ''' EvaluateValueEnum are read by ThresholdBase.
    ''' </summary>
    Friend MustOverride Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
#End Region

#Region "INSTANCE MANAGEMENT AND INITIALIZATION"

    ''' <summary>
    ''' Filled lazily by GetFunctionsList and empty until its first call.
    ''' </summary>
    Private Shared SortedFunctionList As New List(Of BaseParamFunction)
    ''' <summary>
    ''' One shared instance per function class, created when the shared fields initialize; each
    ''' constructor reads XMLDefs.ParamFunctionDefinitionXML, so that XML must be loaded before any
    ''' shared member of BaseParamFunction is touched. Because every caller gets these same
    ''' instances, the Calculate overrides keep their working data in local variables.
    ''' </summary>
    Private Shared FunctionList() As BaseParamFunction = New BaseParamFunction() {New TimeOf(),
                                                                                  New TimeOfMax(),
                                                                                  New TimeOfMin(),
                                                                                  New Duration(),
                                                                                  New TimeOverThreshold(),
                                                                                  New TimeUnderThreshold(),
                                                                                  New TimeToThresholdUp(),
                                                                                  New TimeToThresholdDown(),
                                                                                  New FrequencyOf(),
                                                                                  New ValueAt(),
                                                                                  New ValuePlus(),
                                                                                  New ValueMinus(),
                                                                                  New Integrated(),
                                                                                  New RMS(),
                                                                                  New RMS2(),
                                                                                  New Average(),
                                                                                  New AverageLocalCoordinates(),
                                                                                  New Stdev(),
                                                                                  New MaximumValue(),
                                                                                  New MinimumValue(),
                                                                                  New Range(),
                                                                                  New DistanceOne(),
                                                                                  New Distance(),
                                                                                  New SpeedBetween(),
                                                                                  New TotalDistance(),
                                                                                  New SingleSupport(),
                                                                                  New DoubleSupport(),
                                                                                  New AddParams(),
                                                                                  New SubParams(),
                                                                                  New MultParams(),
                                                                                  New DivParams(),
                                                                                  New AverageParams()}

    ''' <summary>
    ''' For each XML element in document order, adds the FunctionList instance whose class name
    ''' equals the element's local name. Elements without a matching class are skipped, and classes
    ''' without an element are left out, so the XML decides both order and which functions are
    ''' listed.
    ''' </summary>
    Public Shared Function GetFunctionsList() As List(Of BaseParamFunction)
        ' An empty list means it has not been built yet; later calls return the same list object
        ' rather than a copy.
        If SortedFunctionList.Count < 1 Then
            For Each element As XElement In XMLDefs.ParamFunctionDefinitionXML.Elements
                For Each definedFunction In FunctionList
                    If element.Name.LocalName = definedFunction.GetType.Name Then
                        SortedFunctionList.Add(definedFunction)
                        Exit For
                    End If
                Next
            Next
        End If
        Return SortedFunctionList
    End Function

    ''' <summary>
    ''' Linear search of FunctionList by class name, independent of the XML order; an unknown ID
    ''' yields the shared UnknownParamFunction.Unknown rather than Nothing.
    ''' </summary>
    Public Shared Function GetFunction(ByVal ID As String) As BaseParamFunction
        For Each function_ In FunctionList
            If function_.GetType.Name = ID Then Return function_
        Next
        Return UnknownParamFunction.Unknown
    End Function
    ''' <summary>
    ''' Attribute is called on the result of Element, so an element named after the class must exist
    ''' for every class constructed here, UnknownParamFunction included. For each setting, the
    ''' field's current value is passed as the second argument to the Utils helper.
    ''' </summary>
    Protected Sub New()
        MyInputVariableCount = Utils.GetInteger(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("InputVar")), MyInputVariableCount)
        MyNormalized = Utils.GetBoolean(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("Normalize")), MyNormalized)
        MyEventCnt = Utils.GetInteger(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("Events")), MyEventCnt)
        MyParamCnt = Utils.GetInteger(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("Parameters")), MyParamCnt)
        MyEventsFormRange = Utils.GetBoolean(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("Range")), MyEventsFormRange)
        ' AAA and BBB hold comma-separated type names for the first and second variable; a name
        ' for which BaseTypes.GetBaseType returns an invalid type is dropped.
        For Each tp As String In Utils.GetString(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("AAA")), "").Split(","c)
            Dim Type As BaseType = BaseTypes.GetBaseType(tp)
            If Type.IsValid Then MyVariableATypeList.Add(Type)
        Next
        For Each tp As String In Utils.GetString(CStr(XMLDefs.ParamFunctionDefinitionXML.Element(Me.GetType.Name).Attribute("BBB")), "").Split(","c)
            Dim Type As BaseType = BaseTypes.GetBaseType(tp)
            If Type.IsValid Then MyVariableBTypeList.Add(Type)
        Next
    End Sub
    ''' <summary>
    ''' The class name is the same key used for the XML lookup and by GetFunction, so the text maps
    ''' back to the same instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.GetType.Name
    End Function

#End Region

#Region "PARAMETER MANAGEMENT"
    ''' <summary>
    ''' ThresholdBase overrides this with EnumThresholdType, the type its Calculate casts
    ''' EvaluateValueEnum to; the base answer is ENotDefined.
    ''' </summary>
    Public Overridable Function ValueEnum() As Type
        Return GetType(ENotDefined)
    End Function
#End Region

    ''' <summary>
    ''' Zero in the unit of the first variable, so at least one variable must be passed; the time,
    ''' frequency, integral and speed functions override it with their own unit.
    ''' </summary>
    Friend Overridable Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        Return Variables(0).GetUnit.Create1DType(0)
    End Function
End Class

Friend Class UnknownParamFunction
    Inherits BaseParamFunction

    ''' <summary>
    ''' Shared fallback returned by GetFunction; both of its overrides answer UnknownType.Unknown.
    ''' </summary>
    Public Shared Unknown As New UnknownParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Return UnknownType.Unknown
    End Function
    Friend Overrides Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        Return UnknownType.Unknown
    End Function
End Class
Friend Class TimeOf
    Inherits BaseParamFunction

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only the first event is used, normalized by NormRange; no variable is read.
    ''' </summary>
    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Return NormRange.Normalize(Events(0))
    End Function
    ''' <summary>
    ''' Zero percent when the parameter is time-normalized and zero time otherwise; the TimeOf
    ''' subclasses inherit this default.
    ''' </summary>
    Friend Overrides Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        If TimeNormalized Then Return New Percentage(0) Else Return New Time(0)
    End Function
End Class
''' <summary>
''' Finds the sample between two events where the first variable's component is most extreme: Init
''' supplies the starting value and Evaluate decides whether a sample beats the current one.
''' </summary>
Friend MustInherit Class TimeOfMaxOrMin
    Inherits TimeOf
#Region "MUST OVERRIDE"
    Protected MustOverride Function Init() As Double
    Protected MustOverride Function Evaluate(ByVal d As Double, ByVal CurrMinOrMax As Double) As Boolean

#End Region
    Protected Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Dim Sample(1) As Integer
        ' Both event times become sample numbers of the first variable, and the loop includes both
        ' ends.
        Sample(0) = Variables(0).TimeToSample(Events(0).GetTime)
        Sample(1) = Variables(0).TimeToSample(Events(1).GetTime, True)

        Dim CurrMinOrMax As Double = Init()
        Dim CurrMinOrMaxSampleNumber As Integer = 0
        For i As Integer = Sample(0) To Sample(1)
            ' NaN components are skipped so gaps in the data never become the extreme.
            Dim d As Double = Variables(0).GetValue(i, True).GetComponent(Comps(0))
            If Not Double.IsNaN(d) Then
                ' The comparisons in the subclasses are strict, so among equal extremes the
                ' earliest sample is kept.
                If Evaluate(d, CurrMinOrMax) Then
                    CurrMinOrMax = d
                    CurrMinOrMaxSampleNumber = i
                End If
            End If
        Next
        ' Converts the winning sample back to time and subtracts the start event of the
        ' normalization range before normalizing. If no sample passes Evaluate, the sample number
        ' stays 0.
        Return NormRange.Normalize(Variables(0).SampleToTime(CurrMinOrMaxSampleNumber) - NormRange.MyStartEvent.GetTime)
    End Function
End Class
Friend Class TimeOfMax
    Inherits TimeOfMaxOrMin
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function Evaluate(ByVal d As Double, ByVal CurrMinOrMax As Double) As Boolean
        Return d > CurrMinOrMax
    End Function

    Protected Overrides Function Init() As Double
        ' Double.MinValue is the most negative finite double, so the first finite sample always
        ' replaces it.
        Return Double.MinValue
    End Function
End Class
Friend Class TimeOfMin
    Inherits TimeOfMaxOrMin
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function Evaluate(ByVal d As Double, ByVal CurrMinOrMax As Double) As Boolean
        Return d < CurrMinOrMax
    End Function

    Protected Overrides Function Init() As Double
        ' Double.MaxValue starts above every finite sample, so the first one always replaces it.
        Return Double.MaxValue
    End Function
End Class

Friend Class Duration
    Inherits TimeOf

    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Hands both events to the two-argument Normalize, which forms the span between them
        ' without reading any variable.
        Return NormRange.Normalize(Events(0), Events(1))
    End Function
End Class

''' <summary>
''' Frame for the threshold functions: copies one component of the first variable, maps the events
''' to indices into that copy, finds the extremes inside the range, resolves the threshold and
''' leaves the time measurement to CalculateResult.
''' </summary>
Friend MustInherit Class ThresholdBase
    Inherits BaseParamFunction
#Region "MUST OVERRIDE"
    ''' <summary>
    ''' Receives the copied component, the resolved threshold, inclusive start and end indices into
    ''' localCopy and the sample period, and returns a duration built from whole and partial
    ''' multiples of dt.
    ''' </summary>
    Protected MustOverride Function CalculateResult(ByRef localCopy() As Double, ByRef threshold As Double, ByVal startSample As Integer, ByVal endSample As Integer, ByVal dt As Double) As Double
#End Region

    Protected Sub New()
        MyBase.New()
    End Sub
    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Dim minY, maxY As Double
        ' minY and maxY are filled by reference here and later passed to FindThresholdValue
        ' alongside the extremes inside the range.
        Dim localCopy() As Double = Variables(0).GetVariableComponent(Comps(0), minY, maxY)

        ''get the range as sample values, forget about indexes here
        Dim start As Integer = Variables(0).GetStartFrame
        ' Subtracting GetStartFrame turns the sample numbers from TimeToSample into indices
        ' counted from that frame, which is how localCopy is indexed below.
        Dim startSample As Integer = Variables(0).TimeToSample(Events(0).GetTime) - start
        Dim endSample As Integer = Variables(0).TimeToSample(Events(1).GetTime, True) - start ''find exact value, therefore: true
        ' Sample period; at a sample frequency of 100 this is 0.01.
        Dim dt As Double = 1 / Variables(0).GetSampleFrequency

        ''get the minimum and maximum y in our range
        Dim minRangeY, maxRangeY As Double
        ' Start values that any finite sample replaces; unlike minY and maxY, these end up
        ' covering only the samples between the two events.
        minRangeY = Double.MaxValue
        maxRangeY = Double.MinValue
        For i As Integer = startSample To endSample
            If localCopy(i) < minRangeY Then minRangeY = localCopy(i)
            If localCopy(i) > maxRangeY Then maxRangeY = localCopy(i)

        Next
        ''check threshold
        Value = Globals.FindThresholdValue(CType(EvaluateValueEnum, EnumThresholdType), Value, minRangeY, maxRangeY, minY, maxY)

        ' By this point Value holds the threshold returned by Globals.FindThresholdValue for the
        ' chosen EnumThresholdType, the entered value and both sets of extremes.
        Dim result As Double = CalculateResult(localCopy, Value, startSample, endSample, dt)

        ' The raw duration goes through the one-argument Normalize, as the TimeOf results do.
        Return NormRange.Normalize(result)
    End Function

    ''' <summary>
    ''' Tells callers that EvaluateValueEnum must be an EnumThresholdType, since Calculate casts it
    ''' to that type.
    ''' </summary>
    Public Overrides Function ValueEnum() As System.Type
        Return GetType(Globals.EnumThresholdType)
    End Function

    Friend Overrides Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        If TimeNormalized Then Return New Percentage(0) Else Return New Time(0)
    End Function
End Class
''' <summary>
''' Sums the time inside the event range during which EvaluateValue holds, interpolating linearly
''' wherever the signal crosses the threshold between two samples.
''' </summary>
Friend MustInherit Class TimeOverOrUnderThreshold
    Inherits ThresholdBase
#Region "MUST OVERRIDE"
    Protected MustOverride Function EvaluateValue(ByVal val As Double, ByVal threshold As Double) As Boolean

#End Region

    Protected Sub New()
        MyBase.New()
    End Sub


    Protected Overrides Function CalculateResult(ByRef localCopy() As Double, ByRef threshold As Double, ByVal startSample As Integer, ByVal endSample As Integer, ByVal dt As Double) As Double
        ''add determine time over threshold
        Dim result As Double = 0
        Dim isOverThreshold As Boolean = False

        ''prepare
        isOverThreshold = EvaluateValue(localCopy(startSample), threshold)

        ''add time
        For i As Integer = startSample + 1 To endSample
            Dim resultIsOverThreshold As Boolean = EvaluateValue(localCopy(i), threshold)

            ' An interval whose two end samples are both inside adds a full dt; an interval that
            ' leaves or enters adds only the part on the inside of the crossing. The divisions
            ' below cannot be by zero because the two samples fall on different sides of a strict
            ' test.
            If isOverThreshold Then
                If resultIsOverThreshold Then
                    result += dt
                Else
                    ' Leaving: the part before the crossing counts. For TimeOverThreshold with dt
                    ' 0.01, threshold 3, previous sample 5 and current sample 1, (3-5)/(1-5) =
                    ' 0.5, so 0.005 is added.
                    result += dt * (threshold - localCopy(i - 1)) / (localCopy(i) - localCopy(i - 1))
                End If
            Else
                If resultIsOverThreshold Then
                    ' Entering: the part after the crossing counts. With previous sample 1,
                    ' current sample 5 and threshold 3, (5-3)/(5-1) = 0.5 of dt is added. A sample
                    ' equal to the threshold counts as outside because the tests are strict.
                    result += dt * (localCopy(i) - threshold) / (localCopy(i) - localCopy(i - 1))
                End If
            End If
            ' Carries the state forward so that each interval is judged by both of its end
            ' samples.
            isOverThreshold = resultIsOverThreshold
        Next

        Return result
    End Function
End Class
Friend Class TimeUnderThreshold
    Inherits TimeOverOrUnderThreshold
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function EvaluateValue(ByVal val As Double, ByVal threshold As Double) As Boolean
        Return val < threshold
    End Function

End Class

Friend Class TimeOverThreshold
    Inherits TimeOverOrUnderThreshold
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function EvaluateValue(ByVal val As Double, ByVal threshold As Double) As Boolean
        Return val > threshold
    End Function

End Class

''' <summary>
''' Measures the time from the range start until the signal first enters the state tested by
''' EvaluateValue, interpolated at that crossing.
''' </summary>
Friend MustInherit Class TimeAtThreshold
    Inherits ThresholdBase

#Region "MUST OVERRIDE"
    Protected MustOverride Function EvaluateValue(val As Double, threshold As Double) As Boolean

#End Region

    Protected Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function CalculateResult(ByRef localCopy() As Double, ByRef threshold As Double, ByVal startSample As Integer, ByVal endSample As Integer, ByVal dt As Double) As Double
        ''determine time to threshold
        Dim result As Double = 0
        Dim isOverThreshold As Boolean = False

        ''prepare
        isOverThreshold = EvaluateValue(localCopy(startSample), threshold)

        ''add time
        For i As Integer = startSample + 1 To endSample
            Dim resultIsOverThreshold As Boolean = EvaluateValue(localCopy(i), threshold)

            ' Only a change from not satisfied to satisfied ends the search; if the first sample
            ' already satisfies the test, the signal must leave and re-enter before a time is
            ' returned.
            If Not isOverThreshold AndAlso resultIsOverThreshold Then
                ' Adds the part of the last interval before the crossing. For TimeToThresholdUp
                ' with dt 0.01, threshold 3 and samples 1, 2 and 4, the first interval adds 0.01
                ' and the second adds 0.01*(3-2)/(4-2) = 0.005, giving 0.015.
                result += dt * (threshold - localCopy(i - 1)) / (localCopy(i) - localCopy(i - 1))
                Return result
            Else
                result += dt
            End If
            isOverThreshold = resultIsOverThreshold
        Next
        ' NaN means the state was never entered between the events; the time counted so far is
        ' discarded.
        Return Double.NaN
    End Function
End Class

Friend Class TimeToThresholdDown
    Inherits TimeAtThreshold
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function EvaluateValue(val As Double, threshold As Double) As Boolean
        ' The target state is being below the threshold, so this measures the time until the
        ' signal first drops under it.
        Return val < threshold
    End Function
End Class
Friend Class TimeToThresholdUp
    Inherits TimeAtThreshold
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function EvaluateValue(val As Double, threshold As Double) As Boolean
        Return val > threshold
    End Function
End Class
Friend Class FrequencyOf
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Reciprocal of the time between the two events, with no normalization: events 0.5 apart
        ' give 2.
        Return New Frequency(1 / (Events(1).GetTime - Events(0).GetTime))
    End Function
    Friend Overrides Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        Return New Frequency(1000)
    End Function
End Class

Friend Class DoubleSupport
    Inherits TimeOf
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Needs four events, with 0 and 1 bounding the span and 2 and 3 inside it; an invalid
        ' inner event gives Unknown.
        If Not Events(2).IsValid OrElse Not Events(3).IsValid Then Return UnknownType.Unknown
        ' When event 2 lies after event 3, the result is a normalized zero.
        If Events(2).GetTime > Events(3).GetTime Then Return NormRange.Normalize(0)
        Dim result As Double = 0
        ' Sums the part from event 0 to event 2 and the part from event 3 to event 1. With times
        ' 0, 1.0, 0.1 and 0.9 for events 0 to 3, this gives 0.1 + 0.1 = 0.2.
        result += Events(2).GetTime - Events(0).GetTime
        result += Events(1).GetTime - Events(3).GetTime
        Return NormRange.Normalize(result)
    End Function
End Class
Friend Class SingleSupport
    Inherits TimeOf
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        If Not Events(2).IsValid OrElse Not Events(3).IsValid Then Return UnknownType.Unknown
        ' Starts from the whole span and removes the two parts that DoubleSupport adds, leaving
        ' the time from event 2 to event 3. With times 0, 1.0, 0.1 and 0.9, this gives 1.0 - 0.1 -
        ' 0.1 = 0.8.
        Dim result As Double = Events(1).GetTime - Events(0).GetTime
        ' When event 2 lies after event 3, nothing is removed and the whole span is returned.
        If Events(2).GetTime > Events(3).GetTime Then Return NormRange.Normalize(result)
        result -= Events(2).GetTime - Events(0).GetTime
        result -= Events(1).GetTime - Events(3).GetTime

        Return NormRange.Normalize(result)
    End Function
End Class

Friend Class ValueAt
    Inherits BaseParamFunction

    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Reads the first variable at the first event and returns the chosen component as a number
        ' BaseType.
        Return Variables(0).GetValue(Events(0), True).GetComponentAsNumber(Comps(0))
    End Function
End Class

Friend Class ValuePlus
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Each operand uses its own variable, event and component at the same index, and they are
        ' combined with the BaseType + operator; ValueMinus does the same with subtraction.
        Return Variables(0).GetValue(Events(0), True).GetComponentAsNumber(Comps(0)) + Variables(1).GetValue(Events(1), True).GetComponentAsNumber(Comps(1))
    End Function
End Class
Friend Class ValueMinus
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Return Variables(0).GetValue(Events(0), True).GetComponentAsNumber(Comps(0)) - Variables(1).GetValue(Events(1), True).GetComponentAsNumber(Comps(1))
    End Function
End Class

Friend Class Integrated
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Dim Sample(1) As Integer
        Sample(0) = Variables(0).TimeToSample(Events(0).GetTime)
        Sample(1) = Variables(0).TimeToSample(Events(1).GetTime, True)

        Dim sumval As Double = 0
        ' Trapezoidal rule: the two end samples weigh one half, inner samples weigh one, and the
        ' sum is divided by the sample frequency. At 100 with samples 2, 4 and 6: 1 + 4 + 3 = 8,
        ' giving 0.08. NaN samples add nothing.
        For i As Integer = Sample(0) To Sample(1)
            If Not Double.IsNaN(Variables(0).GetValue(i, True).GetComponent(Comps(0))) Then
                If i = Sample(0) OrElse i = Sample(1) Then
                    sumval += 0.5 * Variables(0).GetValue(i, True).GetComponent(Comps(0))
                Else
                    sumval += Variables(0).GetValue(i, True).GetComponent(Comps(0))
                End If
            End If
        Next
        ' The result's unit is the variable's unit multiplied by the unit "s".
        Return (Variables(0).GetUnit.Mult(BaseUnit.GetUnit("s"))).Create1DType((sumval / Variables(0).GetSampleFrequency))
    End Function
    Friend Overrides Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        Return Variables(0).GetUnit.Mult(BaseUnit.Time).Create1DType(0)
    End Function
End Class

Friend Class AverageLocalCoordinates
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Try
            Dim Sample(1) As Integer
            Sample(0) = Variables(0).TimeToSample(Events(0).GetTime)
            Sample(1) = Variables(0).TimeToSample(Events(1).GetTime, True)

            Dim returnVal As BaseType = UnknownType.Unknown
            For i As Integer = Sample(0) To Sample(1)
                ' Multiplies both variables at the same sample index, using sample numbers taken
                ' from the first variable's timing.
                Dim cBT As BaseType = Variables(0).GetValue(i, True).Mult(Variables(1).GetValue(i, True))
                ' The container type comes from the first valid product, a Point or a Segment, and
                ' every valid product from then on is averaged into it.
                If cBT.IsValid AndAlso Not returnVal.IsValid Then
                    If TypeOf cBT Is Point Then
                        returnVal = New Point
                    ElseIf TypeOf cBT Is Segment Then
                        returnVal = New Segment
                    End If
                End If
                If cBT.IsValid Then returnVal.AddToAverage(cBT)
            Next
            Return returnVal
        Catch e As Exception
            Return UnknownType.Unknown
        End Try
    End Function
End Class

''' <summary>
''' Runs a statistic over the samples between two events: InitArgs seeds two accumulators,
''' CalcProSampleValue updates them for each sample whose first-variable component is not NaN, and
''' CalcReturnValue turns them and the count into the result.
''' </summary>
Friend MustInherit Class RangeValue
    Inherits BaseParamFunction

#Region "MUST OVERRIDE"
    Protected MustOverride Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
    Protected MustOverride Function CalcReturnValue(ByVal arg1 As Double, ByVal arg2 As Double, ByVal cnt As Integer, ByRef Variable As VariableBase) As BaseType
#End Region

    Protected Sub New()
        MyBase.New()
    End Sub
    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Dim Sample(1) As Integer
        Sample(0) = Variables(0).TimeToSample(Events(0).GetTime)
        Sample(1) = Variables(0).TimeToSample(Events(1).GetTime, True)

        Dim arg1, arg2 As Double
        InitArgs(arg1, arg2)
        Dim cnt As Integer = 0
        For i As Integer = Sample(0) To Sample(1)
            Dim val As Double = Variables(0).GetValue(i, True).GetComponent(Comps(0))
            Dim Val2 As Double = Double.NaN
            ' Variables must hold a second entry even when it is invalid, because it is read here;
            ' when it is invalid, Val2 stays NaN.
            If Variables(1).IsValid Then Val2 = Variables(1).GetValue(i, True).GetComponent(Comps(1))

            If Not Double.IsNaN(val) Then
                CalcProSampleValue(arg1, arg2, val, Val2, i)
                cnt += 1
            End If
        Next
        ' With no valid sample the result is Unknown, so CalcReturnValue never receives a zero
        ' count.
        If cnt > 0 Then Return CalcReturnValue(arg1, arg2, cnt, Variables(0)) Else Return UnknownType.Unknown
    End Function


    ''' <summary>
    ''' Zero suits the summing statistics; the extreme-value subclasses override this.
    ''' </summary>
    Protected Overridable Sub InitArgs(ByRef arg1 As Double, ByRef arg2 As Double)
        arg1 = 0
        arg2 = 0
    End Sub
End Class
Friend Class RMS
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        arg1 += val * val
    End Sub

    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        ' Root of the mean square: samples 3 and 4 give sqrt((9+16)/2), about 3.54.
        Return Variable.GetUnit.Create1DType(Math.Sqrt(arg1 / cnt))
    End Function
End Class
Friend Class RMS2
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub


    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        ' Squares the difference from the second variable at the same index; first value 5 and
        ' second value 3 contribute 4.
        arg1 += (val - Val2) * (val - Val2)
    End Sub

    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        Return Variable.GetUnit.Create1DType(Math.Sqrt(arg1 / cnt))
    End Function
End Class
Friend Class Average
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        arg1 += val
    End Sub

    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        ' Divides by the count of non-NaN samples, so gaps shrink the count instead of adding
        ' zeros.
        Return Variable.GetUnit.Create1DType(arg1 / cnt)
    End Function
End Class
Friend Class Stdev
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        arg1 += val
        arg2 += val * val
    End Sub

    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        ' Sample standard deviation from running sums, sqrt((n*Σx² - (Σx)²) / (n(n-1))); for 1, 2
        ' and 3 this is sqrt((3*14 - 36)/6) = 1.
        Return Variable.GetUnit.Create1DType(Math.Sqrt((arg2 * cnt - arg1 * arg1) / (cnt * (cnt - 1))))
    End Function
End Class
Friend Class MaximumValue
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub InitArgs(ByRef arg1 As Double, ByRef arg2 As Double)
        ' The most negative finite double, so the first sample always replaces it; arg2 is not
        ' used by this statistic.
        arg1 = Double.MinValue
    End Sub
    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        If val > arg1 Then arg1 = val
    End Sub


    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        Return Variable.GetUnit.Create1DType(arg1)
    End Function
End Class
Friend Class MinimumValue
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Sub InitArgs(ByRef arg1 As Double, ByRef arg2 As Double)
        arg1 = Double.MaxValue
    End Sub
    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        If val < arg1 Then arg1 = val
    End Sub

    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        Return Variable.GetUnit.Create1DType(arg1)
    End Function
End Class
Friend Class Range
    Inherits RangeValue
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub InitArgs(ByRef arg1 As Double, ByRef arg2 As Double)
        arg1 = Double.MaxValue
        arg2 = Double.MinValue
    End Sub

    Protected Overrides Sub CalcProSampleValue(ByRef arg1 As Double, ByRef arg2 As Double, ByVal val As Double, ByVal Val2 As Double, ByVal sampleNumber As Integer)
        If val < arg1 Then arg1 = val
        If val > arg2 Then arg2 = val
    End Sub

    Protected Overrides Function CalcReturnValue(arg1 As Double, arg2 As Double, cnt As Integer, ByRef Variable As VariableBase) As BaseType
        ' Largest minus smallest valid sample: 2, 7 and 4 give 7 - 2 = 5.
        Return Variable.GetUnit.Create1DType(arg2 - arg1)
    End Function
End Class


Friend Class DistanceOne
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Subtracts the whole values of the first variable at the two events before taking the
        ' component, so the component is taken of the displacement.
        Return (Variables(0).GetValue(Events(1), True) - Variables(0).GetValue(Events(0), True)).GetComponentAsNumber(Comps(0))
    End Function
End Class
Friend Class Distance
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' Same as DistanceOne except that the end value comes from the second variable; both
        ' values use component Comps(0).
        Return (Variables(1).GetValue(Events(1), True) - Variables(0).GetValue(Events(0), True)).GetComponentAsNumber(Comps(0))
    End Function
End Class
Friend Class SpeedBetween
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        ' The elapsed time is wrapped as a Time BaseType, so the unit of the result follows from
        ' BaseType division; a change of 4 over 2 gives 2.
        Dim timeBt As BaseType = BaseUnit.Time.Create1DType(Events(1).GetTime - Events(0).GetTime)
        Return (Variables(0).GetValue(Events(1), True) - Variables(0).GetValue(Events(0), True)).GetComponentAsNumber(Comps(0)) / timeBt
    End Function
    Friend Overrides Function GetDefaultValue(ByRef Variables() As VariableBase, TimeNormalized As Boolean) As BaseType
        Return BaseUnit.Speed.Create1DType(0)
    End Function
End Class
Friend Class TotalDistance
    Inherits BaseParamFunction
    Public Sub New()
        MyBase.New()
    End Sub

    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Dim Sample(1) As Integer
        Sample(0) = Variables(0).TimeToSample(Events(0).GetTime)
        Sample(1) = Variables(0).TimeToSample(Events(1).GetTime, True)

        Dim val As Double = 0
        ' Stops one sample early so that i + 1 stays inside the event range.
        For i As Integer = Sample(0) To Sample(1) - 1
            ' Adds the absolute change between neighbouring samples, giving a path length rather
            ' than a net change: samples 0, 3 and 1 give 3 + 2 = 5, where DistanceOne would give
            ' 1.
            val += Math.Abs((Variables(0).GetValue(i, True) - Variables(0).GetValue(i + 1, True)).GetComponent(Comps(0)))
        Next
        Return Variables(0).GetUnit.Create1DType(val)
    End Function
End Class

''' <summary>
''' Base for functions that combine two computed parameters. Subclasses implement the ParamClass
''' overload of Calculate, which writes into result, and a parameter-based default, while the
''' event-based Calculate answers Unknown.
''' </summary>
Friend MustInherit Class FunctionsOfParametersBaseClass
    Inherits BaseParamFunction
    Friend MustOverride Overloads Sub Calculate(ByRef A As ParamClass, ByRef B As ParamClass, ByRef result As CalculatedParam)
    Protected Sub New()
        MyBase.New()
    End Sub
    Friend Overrides Function Calculate(ByRef Events() As EventClass, ByRef NormRange As NormalizationRange, ByRef Variables() As VariableBase, ByVal Comps() As Object, ByVal Value As Double, ByVal EvaluateValueEnum As Object) As BaseType
        Return UnknownType.Unknown
    End Function

    Friend MustOverride Overloads Function GetDefaultValue(ByRef A As ParamClass, ByRef B As ParamClass) As BaseType
End Class
