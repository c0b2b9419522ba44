''' <summary>
''' Turns event times into values relative to a start event and an end event. GetRangeList pairs
''' each occurrence of ev1 in evList with the next occurrence of ev2, returns an empty list if
''' either event is invalid, and drops a final start that has no end; when the closing event also
''' equals ev1, it opens the next range. Normalize divides elapsed time by Range, so with a start at
''' 1.0, an end at 3.0 and an event at 2.5, it passes (2.5 - 1.0) / 2.0 = 0.75 to Percentage.
''' WholeTrialRange reports Normalized as False and returns raw Time values instead.
''' </summary>
Friend Class NormalizationRange
    Public MyStartEvent As EventClass = UnknownEvent.Unknown
    Public MyEndEvent As EventClass = UnknownEvent.Unknown

    Public Shared Function GetRangeList(ByRef evList As List(Of BaseClassAllVariables), ByRef ev1 As EventClass, ByRef ev2 As EventClass) As List(Of NormalizationRange)
        Dim rangeList As New List(Of NormalizationRange)
        If ev1.IsValid AndAlso ev2.IsValid Then
            Dim range As New NormalizationRange
            For Each ev As BaseClassAllVariables In evList
                If range.MyStartEvent.IsValid Then
                    'We are currently accumulating events, so check for the end
                    If ev2 = ev Then
                        range.MyEndEvent = ev
                        rangeList.Add(range)
                        range = New NormalizationRange
                        If ev1 = ev Then
                            range.MyStartEvent = ev
                        End If
                    End If
                Else
                    'Not collecting events, so check for start
                    If ev1 = ev Then range.MyStartEvent = ev
                End If
            Next
        End If
        Return rangeList
    End Function

    Public Sub New()
    End Sub
    Public Sub New(ByRef ev1 As EventClass, ByRef ev2 As EventClass)
        MyStartEvent = ev1
        MyEndEvent = ev2
    End Sub
    Public Overridable ReadOnly Property Normalized As Boolean
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property Range As Double
        Get
            Return MyEndEvent.GetTime - MyStartEvent.GetTime
        End Get
    End Property
    Public Overridable Function Normalize(ByRef ev As EventClass) As BaseType
        Return New Percentage((ev.GetTime - Me.MyStartEvent.GetTime) / Me.Range)
    End Function
    Public Overridable Function Normalize(ByRef ev1 As EventClass, ByRef ev2 As EventClass) As BaseType
        Return New Percentage((ev2.GetTime - ev1.GetTime) / Me.Range)
    End Function
    Public Overridable Function Normalize(time As Double) As BaseType
        If Double.IsNaN(time) Then Return UnknownType.Unknown
        Return New Percentage(time / Me.Range)
    End Function
End Class

Friend Class WholeTrialRange
    Inherits NormalizationRange
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef ev1 As EventClass, ByRef ev2 As EventClass)
        MyBase.New(ev1, ev2)
    End Sub
    Public Overrides ReadOnly Property Normalized As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Function Normalize(ByRef ev As EventClass) As BaseType
        Return New Time(ev.GetTime)
    End Function
    Public Overrides Function Normalize(ByRef ev1 As EventClass, ByRef ev2 As EventClass) As BaseType
        Return New Time(ev2.GetTime - ev1.GetTime)
    End Function
    Public Overrides Function Normalize(time As Double) As BaseType
        Return New Time(time)
    End Function
End Class
