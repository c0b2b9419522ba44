''' <summary>
''' Abstract parameter that collects computed values, each tied to no event, one event or a
''' start/end event pair. GetValues flattens them for the average and standard deviation. Only the
''' first component is used for the deviation. SaveToXMP stores the average in CurrentVariablesList
''' as an XMP entry under this parameter's label. The per-frame and per-event lookups always return
''' Unknown here, and Calculate does nothing unless a subclass overrides it.
''' </summary>
MustInherit Class ParamClass
    Inherits VariableBase

    Protected MyOutputUnitString As String = ""
    ''' <summary>
    ''' Values in insertion order; they are only cleared through ClearValues.
    ''' </summary>
    Private ReadOnly MyValues As New List(Of ValueWithTime)

    Protected Sub ClearValues()
        MyValues.Clear()
    End Sub

    Public Sub AddValueWithoutTiming(ByRef value As BaseType)
        MyValues.Add(New ValueWithTime(value, Me))
    End Sub

    ''' <summary>
    ''' A single event is stored as both the start and the end of the value.
    ''' </summary>
    Public Sub AddSingleEventValue(ByRef value As BaseType, ByRef ev1 As EventClass)
        MyValues.Add(New ValueWithTime(value, ev1, Me))
    End Sub

    Public Sub AddDoubleEventValue(ByRef value As BaseType, ByRef ev1 As EventClass, ByRef ev2 As EventClass)
        MyValues.Add(New ValueWithTime(value, ev1, ev2, Me))
    End Sub

    Public Overridable ReadOnly Property ExportExcel As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Return all values. This should match current output format - for now I don't worry about
    ''' tied values.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetValues() As BaseType()
        ' With no values the upper bound is -1, which gives an empty array rather than an error.
        Dim baseValues(MyValues.Count - 1) As BaseType
        For i = 0 To MyValues.Count - 1
            baseValues(i) = MyValues(i).MyValue
        Next
        Return baseValues
    End Function


    Public Function GetList() As List(Of ValueWithTime)
        ' Returns the internal list itself, so a caller's changes alter this parameter's values.
        Return MyValues
    End Function

    Public Overridable Function GetAvg() As BaseType
        'Default version: used only for parameters without block output
        Dim baseValues() As BaseType = GetValues()
        If baseValues.Length < 1 Then
            Return UnknownType.Unknown
        End If
        If baseValues.Length = 1 Then
            Return baseValues(0)
        End If
        ' The sum starts from a copy of the first value, then the others are added and the total
        ' is divided by the count; for example 2, 4 and 6 give 12 / 3 = 4.
        Dim sum = baseValues(0).Copy
        For i As Integer = 1 To MyValues.Count - 1
            sum += baseValues(i)
        Next
        sum = sum.Divide(baseValues.Length)
        Return sum
    End Function


    Public Overridable Function GetStdev() As BaseType
        Dim baseValues() As BaseType = GetValues()
        If baseValues.Length < 2 Then
            Return UnknownType.Unknown
        End If

        'Based on Chan 2 variance algorithm (consider changing to Knuth)
        Dim sum As Double = baseValues(0).GetComponent(0)
        ' Sample deviation from running sums of component 0; for example 1, 2 and 3 give sum 6 and
        ' sumSq 14, so sqrt((3*14 - 36) / (3*2)) = 1, expressed in the first value's unit.
        Dim sumSq As Double = sum * sum
        For i As Integer = 1 To MyValues.Count - 1
            sum += baseValues(i).GetComponent(0)
            sumSq += baseValues(i).GetComponent(0) * baseValues(i).GetComponent(0)
        Next
        'We can estimate only if we have 2 or more values.
        Return baseValues(0).GetUnit.Create1DType(Math.Sqrt((baseValues.Length * sumSq - sum * sum) / (baseValues.Length * (baseValues.Length - 1))))
    End Function


    ''' <summary>
    ''' Default does nothing; subclasses that produce values override it.
    ''' </summary>
    Public Overridable Sub Calculate(ByVal eventList As List(Of BaseClassAllVariables))

    End Sub

    Protected Overrides Function SaveXML() As XElement

    End Function

    Public Overrides Function GetValue(videoFrameNumber As Integer, Optional ByVal allowCache As Boolean = True) As BaseType
        Return UnknownType.Unknown
    End Function

    Public Overrides Function GetValue(ByRef ev As EventClass, Optional ByVal allowCache As Boolean = True) As BaseType
        Return UnknownType.Unknown
    End Function

    Public Overrides Function Count() As Integer
        Return MyValues.Count
    End Function

    Public Overridable Function NeedsCalculation() As Boolean
        Return False
    End Function

    Public Overridable ReadOnly Property Combination() As EParameterCombination
        Get
            Return EParameterCombination.EachA_EachB
        End Get
    End Property

    Public Sub SaveToXMP()
        If GetAvg().IsValid Then
            ' Find returns the first XMP entry with this label, which is removed before the new
            ' one is added, so normally one XMP entry exists per label.
            Dim paramToRemove = CurrentVariablesList.Find(Function(item) item.Label = Label AndAlso item.IsXMP)
            If paramToRemove IsNot Nothing Then
                CurrentVariablesList.Remove(paramToRemove)
            End If
            CurrentVariablesList.Add(New XMPParameter(Label, GetAvg))
        End If
    End Sub

End Class
