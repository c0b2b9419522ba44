''' <summary>
''' Combines the time-stamped value lists of two parameters into a result parameter, and each
''' concrete subclass supplies only the arithmetic in DoCalc and the matching GetDefaultValue.
''' Calculate first checks that every entry of both lists has a valid start and end time. With valid
''' timing and a timed combination, it merges and sorts the entries and pairs neighbours that
''' CheckTiming accepts. Otherwise it pairs entries by index or against averages built by GetAvg.
''' Results reach the CalculatedParam through AddDoubleEventValue when a time span applies, and
''' through AddValueWithoutTiming when it does not.
''' </summary>
Friend MustInherit Class CombineParamsBaseClass
	Inherits FunctionsOfParametersBaseClass

	''' <summary>
	''' Decides whether two sorted neighbours form a pair, where V1 comes before V2 in the sorted
	''' list. Two entries of the same parameter never pair. For the ordering cases the side of A
	''' matters: A_LessThan_B needs V1 to come from A and start strictly before V2, while
	''' A_GreaterThan_B needs the later V2 to come from A.
	''' </summary>
	Private Function CheckTiming(ByRef V1 As ValueWithTime, ByRef V2 As ValueWithTime, ByRef A As ParamClass, ByRef B As ParamClass, ByVal op As Globals.EParameterCombination) As Boolean
		If V1.MyParameter Is V2.MyParameter Then
			CheckTiming = False
		Else
			Select Case op
				Case Globals.EParameterCombination.A_Equal_B
					CheckTiming = V1.MyStart.GetTime() = V2.MyStart.GetTime()
				Case Globals.EParameterCombination.A_GreaterThan_B
					CheckTiming = (V2.MyParameter Is A) AndAlso (V2.MyStart.GetTime() > V1.MyStart.GetTime())
				Case Globals.EParameterCombination.A_GreaterThanEqual_B
					CheckTiming = (V2.MyParameter Is A) OrElse (V1.MyStart.GetTime() = V2.MyStart.GetTime())
				Case Globals.EParameterCombination.A_Intersects_B
					CheckTiming = V1.MyEnd.GetTime() > V2.MyStart.GetTime()
				Case Globals.EParameterCombination.A_LessThan_B
					CheckTiming = (V1.MyParameter Is A) AndAlso (V1.MyStart.GetTime() < V2.MyStart.GetTime())
				Case Globals.EParameterCombination.A_LessThanEqual_B
					CheckTiming = (V1.MyParameter Is A) OrElse (V1.MyStart.GetTime() = V2.MyStart.GetTime())
				Case Else
					Return False
			End Select
		End If
	End Function

	''' <summary>
	''' Averages only the valid values and seeds the sum with the first valid one, so no zero value
	''' of BaseType is needed; for 2, an invalid entry and 4, the sum is 6, the count 2 and the
	''' result 3. With no valid entries, including an empty list, it returns UnknownType.Unknown,
	''' which then goes into DoCalc.
	''' </summary>
	Private Function GetAvg(ByRef list As List(Of ValueWithTime)) As BaseType
		Dim sum As BaseType = Nothing
		Dim count As Integer = 0
		For Each e As ValueWithTime In list
			If e.MyValue.IsValid Then
				If sum Is Nothing Then
					sum = e.MyValue
				Else
					sum = sum + e.MyValue
				End If
				count += 1
			End If
		Next
		If count >= 1 Then
			sum = sum.Divide(count)
			Return sum
		Else
			Return UnknownType.Unknown
		End If
	End Function

	Protected MustOverride Function DoCalc(ByRef b1 As BaseType, ByRef b2 As BaseType) As BaseType

	Friend Overrides Sub Calculate(ByRef A As ParamClass, ByRef B As ParamClass, ByRef result As CalculatedParam)
		Dim la As List(Of ValueWithTime) = A.GetList
		Dim lb As List(Of ValueWithTime) = B.GetList

		'check that the timing information exists
		Dim bValidTiming As Boolean = True
		' One entry with a missing start or end turns off timed pairing for the whole call.
		For Each e As ValueWithTime In la
			If (Not e.MyStart.IsValid) OrElse (Not e.MyEnd.IsValid) Then
				bValidTiming = False
			End If
		Next
		For Each e As ValueWithTime In lb
			If (Not e.MyStart.IsValid) OrElse (Not e.MyEnd.IsValid) Then
				bValidTiming = False
			End If
		Next


		' Relies on the enum ordering: values from A_Equal_B upward take the neighbour-pairing
		' path, and with invalid timing every combination goes to the Select below.
		If (bValidTiming) AndAlso (result.Combination >= Globals.EParameterCombination.A_Equal_B) Then
			'it's A_equal_B, A>B and so forth
			Dim tmp As New List(Of ValueWithTime)
			tmp.AddRange(A.GetList)
			tmp.AddRange(B.GetList)
			tmp.Sort()
			'compare neighbours
			Dim i As Integer = 0
			While i < tmp.Count - 1
				Dim e1 As ValueWithTime = tmp(i)
				Dim e2 As ValueWithTime = tmp(i + 1)
				' DoCalc always receives A's value first, whichever order the sort gave; the span
				' runs from the earlier element's start to the later element's end.
				If CheckTiming(e1, e2, A, B, result.Combination) Then
					'they fit!
					'maybe switch them
					If (tmp(i).MyParameter Is A) AndAlso (tmp(i + 1).MyParameter Is B) Then
						result.AddDoubleEventValue(DoCalc(tmp(i).MyValue, tmp(i + 1).MyValue), tmp(i).MyStart, tmp(i + 1).MyEnd)
					ElseIf (tmp(i).MyParameter Is B) AndAlso (tmp(i + 1).MyParameter Is A) Then
						result.AddDoubleEventValue(DoCalc(tmp(i + 1).MyValue, tmp(i).MyValue), tmp(i).MyStart, tmp(i + 1).MyEnd)
					End If
					'we take both elements, so do not consider them again	
					i += 2
				Else
					' Without a match only one step is taken, so the later element can still pair
					' with its own next neighbour.
					i += 1
				End If
			End While
		Else
			'do combination
			Select Case result.Combination
				Case Globals.EParameterCombination.EachA_EachB
					'without timing!
					Dim i As Integer = 0
					' Pairs by position and stops at the shorter list: 3 A values and 2 B values
					' give 2 untimed results.
					While (i < la.Count) AndAlso (i < lb.Count)
						result.AddValueWithoutTiming(DoCalc(la(i).MyValue, lb(i).MyValue))
						i += 1
					End While
				Case Globals.EParameterCombination.AverageA_EachB
					' A's average is computed once and combined with each B value, and each result
					' keeps that B entry's timing.
					Dim sum As BaseType = GetAvg(la)
					For Each e As ValueWithTime In lb
						result.AddDoubleEventValue(DoCalc(sum, e.MyValue), e.MyStart, e.MyEnd)
					Next
				Case Globals.EParameterCombination.AverageA_AverageB
					Dim suma As BaseType = GetAvg(la)
					Dim sumb As BaseType = GetAvg(lb)
					result.AddValueWithoutTiming(DoCalc(suma, sumb))
				Case Globals.EParameterCombination.EachA_AverageB
					Dim sum As BaseType = GetAvg(lb)
					For Each e As ValueWithTime In la
						result.AddDoubleEventValue(DoCalc(e.MyValue, sum), e.MyStart, e.MyEnd)
					Next
				Case Else
			End Select
		End If

	End Sub

End Class

Friend Class AddParams
	Inherits CombineParamsBaseClass

	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' The default is the same operation applied to both parameters' defaults.
	''' </summary>
	Friend Overrides Function GetDefaultValue(ByRef p1 As ParamClass, ByRef p2 As ParamClass) As BaseType
		Return p1.GetDefaultValue.Plus(p2.GetDefaultValue)
	End Function

	Protected Overrides Function DoCalc(ByRef b1 As BaseType, ByRef b2 As BaseType) As BaseType
		Return b1.Plus(b2)
	End Function

End Class

Friend Class SubParams
	Inherits CombineParamsBaseClass

	Public Sub New()
		MyBase.New()
	End Sub

	Friend Overrides Function GetDefaultValue(ByRef p1 As ParamClass, ByRef p2 As ParamClass) As BaseType
		Return p1.GetDefaultValue.Minus(p2.GetDefaultValue)
	End Function

	Protected Overrides Function DoCalc(ByRef b1 As BaseType, ByRef b2 As BaseType) As BaseType
		Return b1.Minus(b2)
	End Function

End Class

Friend Class MultParams
	Inherits CombineParamsBaseClass

	Public Sub New()
		MyBase.New()
	End Sub

	Friend Overrides Function GetDefaultValue(ByRef p1 As ParamClass, ByRef p2 As ParamClass) As BaseType
		Return p1.GetDefaultValue.Mult(p2.GetDefaultValue)
	End Function

	Protected Overrides Function DoCalc(ByRef b1 As BaseType, ByRef b2 As BaseType) As BaseType
		Return b1.Mult(b2)
	End Function

End Class

Friend Class AverageParams
	Inherits CombineParamsBaseClass

	Public Sub New()
		MyBase.New()
	End Sub

	Friend Overrides Function GetDefaultValue(ByRef p1 As ParamClass, ByRef p2 As ParamClass) As BaseType
		Return p1.GetDefaultValue.Plus(p2.GetDefaultValue).Divide(2.0)
	End Function

	Protected Overrides Function DoCalc(ByRef b1 As BaseType, ByRef b2 As BaseType) As BaseType
		' For 2 and 4 this gives (2 + 4) / 2 = 3.
		Return b1.Plus(b2).Divide(2.0)
	End Function

End Class

Friend Class DivParams
	Inherits CombineParamsBaseClass

	Public Sub New()
		MyBase.New()
	End Sub

	Friend Overrides Function GetDefaultValue(ByRef p1 As ParamClass, ByRef p2 As ParamClass) As BaseType
		Return p1.GetDefaultValue.Divide(p2.GetDefaultValue)
	End Function

	Protected Overrides Function DoCalc(ByRef b1 As BaseType, ByRef b2 As BaseType) As BaseType
		Return b1.Divide(b2)
	End Function

End Class
