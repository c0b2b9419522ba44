''' <summary>
''' A value of a parameter with an optional time span given by start and end events.
''' </summary>
<System.Diagnostics.DebuggerDisplay("Value = {MyValue.GetValueString()} Start={MyStart.GetTime()} End={MyEnd.GetTime()} Ref={MyParameter.MyLabel}")> _
Class ValueWithTime
    Implements IComparable

    ''' <summary>
    ''' Initially we implement only static data and will build dynamic data later.
    ''' The dynamic data will use a static type. Data can be a function though - more work when loading...
    ''' two options: parse and evaluate on time basis! this is more general. OTOH parse on input and get to a string.
    ''' (how does this get parsed by EditableGrid?)
    ''' </summary>
    ''' <remarks></remarks>
    Public MyValue As BaseType
    Public MyStart As EventClass
    Public MyEnd As EventClass
    Public MyParameter As ParamClass

    Public Sub New(ByRef value As BaseType, _
                   ByRef param As ParamClass)
        MyValue = value
        ' Without timing, both events are UnknownEvent.Unknown.
        MyStart = UnknownEvent.Unknown
        MyEnd = UnknownEvent.Unknown
        MyParameter = param
    End Sub

    Public Sub New(ByRef value As BaseType, _
                   ByRef ev As EventClass, _
                   ByRef param As ParamClass)
        MyValue = value
        ' A single event is used as both start and end.
        MyStart = ev
        MyEnd = ev
        MyParameter = param
    End Sub

    Public Sub New(ByRef value As BaseType, _
                   ByRef ev1 As EventClass, _
                   ByRef ev2 As EventClass, _
                   ByRef param As ParamClass)
        MyValue = value
        MyStart = ev1
        MyEnd = ev2
        MyParameter = param
    End Sub

    ''' <summary>
    ''' Orders by start time, then by end time. Anything that is not a ValueWithTime compares equal.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is ValueWithTime Then
            Dim v As ValueWithTime = obj
            If MyStart.GetTime < v.MyStart.GetTime Then
                Return -1
            ElseIf MyStart.GetTime > v.MyStart.GetTime Then
                Return 1
            ElseIf MyEnd.GetTime < v.MyEnd.GetTime Then
                Return -1
            ElseIf MyEnd.GetTime > v.MyEnd.GetTime Then
                Return 1
            End If
        End If
        Return 0
    End Function
End Class
