''' <summary>
''' Defines parameters computed from other parameters rather than from raw data. GroupParam writes
''' no XML of its own and reports itself as not simple, and RatioParam divides the averages of two
''' stored parameters.
''' </summary>
Friend Class GroupParam
    Inherits CalculatedParam
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function SaveXML() As XElement
        ''completely custom definition
        Return Nothing
    End Function

    Public Overrides Function IsSimpleCalculatedParameter() As Boolean
        Return False
    End Function
End Class
Friend Class RatioParam
    Inherits GroupParam
    Private MyLeftParam As ParamClass
    Private MyRightParam As ParamClass
    Public Sub New(ByRef lPar As ParamClass, ByRef rPar As ParamClass)
        MyLeftParam = lPar
        MyRightParam = rPar
        MyLabel = Globals.EnumSide.Ratio.ToString & Globals.GetNameWithoutContext(lPar.Label)
    End Sub

    Public Overrides Sub Calculate(eventList As List(Of BaseClassAllVariables))
        ClearValues()
        ' Each Calculate replaces any earlier result with one untimed value, the left average
        ' divided by the right; eventList is not read.
        Dim myRatio As BaseType = MyLeftParam.GetAvg.Divide(MyRightParam.GetAvg)
        Me.AddValueWithoutTiming(myRatio)
    End Sub

    Public Overrides ReadOnly Property Description As String
        Get
            Return "Ratio: " & MyLeftParam.Label & "/" & MyRightParam.Label
        End Get
    End Property
End Class
