Imports GlobalUtilities

''' <summary>
''' Base1D is the parent for 1D types (Numbers, angles, lengths etc.)
''' Forces 1 number (MyDouble) and 1 unit (MyUnit) for each type
''' </summary>
''' <remarks></remarks>
<DebuggerDisplay("Number Val = {MyDouble} Unit = {MyUnit.ToString()}")>
Public MustInherit Class Base1D
    Inherits BaseType

	''' <summary>
	''' value of the current object, in terms of the current units
	''' </summary>
	''' <remarks></remarks>
	Public MyDouble As Double

	''' <summary>
	''' unit of the current object.
	''' </summary>
	''' <remarks></remarks>
	Public MyUnit As BaseUnit = BaseUnit.Unknown

	''' <summary>
	''' sets the values of "Me" from the input information
	''' </summary>
	''' <param name="values">input values (x,y,z)</param>
	''' <param name="UnitString">input unit</param>
	''' <remarks></remarks>
	Public Overrides Sub SetValue(ByRef values() As Double, ByVal UnitString As String)
		' Only values(0) is read; y and z are ignored. The array must have at least one element.
		SetValAndUnit(values(0), UnitString)
	End Sub

	''' <summary>
	''' Sets the value in MyDouble and ensures "unitsString" is legal for the current type
	''' </summary>
	''' <param name="value">value that "Me" will become</param>
	''' <param name="UnitString">units to use</param>
	''' <remarks></remarks>
	Protected Sub SetValAndUnit(ByVal value As Double, ByVal UnitString As String)
		' The unit is resolved first because the conversion below belongs to that unit.
		MyUnit = BaseUnit.GetUnit(UnitString)
		' MyDouble is stored in MyUnit's base units, not in the unit given. That is why the
		' arithmetic can combine raw MyDouble values.
		MyDouble = MyUnit.ConvertFrom(value, UnitString)
	End Sub

#Region "values and formatting"

	Public Overrides Function GetValueString(Optional bIncludeUnit As Boolean = True) As String
		' This shows the stored base-unit value whatever unit string was used on input.
		Return (Utils.GetString(MyDouble) & If(bIncludeUnit, " " & MyUnit.ToString(), ""))
	End Function

	Public Overrides Function GetOutputString(unit As String) As String
		' The value is converted to the requested unit and formatted with GetString4, for example
		' "<value> <unit>".
		Return Utils.GetString4(MyUnit.ConvertTo(MyDouble, unit)) & " " & unit
	End Function

	Public Overrides Sub ExtractValueFromString(ByRef s As String)
		Try
			' The input is VALUE then UNIT, separated by a space (Chr(32)).
			SetValAndUnit(Utils.ExtractDouble(s, Chr(32)), Utils.ExtractString(s, Chr(32)))
		Catch e As Exception
			' Any parse or unit failure resets both fields, so a half-set value never survives.
			MyUnit = BaseUnit.Unknown
			MyDouble = 0.0
		End Try
	End Sub

	''' <summary>
	''' The unit of me.
	''' </summary>
	''' <returns>the unit of the current value</returns>
	''' <remarks></remarks>
	Public Overrides Function GetUnit() As BaseUnit
		Return MyUnit
	End Function

#End Region

#Region "operators"

	Public Overrides Function Plus(Other As BaseType) As BaseType
		' Both operands need equal units, and no conversion is done. A 3D operand or a different
		' unit yields Unknown. For example, 2 + 3 in one unit gives Create1DType(5).
		If TypeOf Other Is Base1D AndAlso Other.GetUnit() = MyUnit Then
			Return MyUnit.Create1DType(MyDouble + CType(Other, Base1D).MyDouble)
		End If
		Return UnknownType.Unknown
	End Function

	Public Overrides Function Minus(Other As BaseType) As BaseType
		If TypeOf Other Is Base1D AndAlso Other.GetUnit() = MyUnit Then
			Return MyUnit.Create1DType(MyDouble - CType(Other, Base1D).MyDouble)
		End If
		Return UnknownType.Unknown
	End Function

	Public Overrides Function Mult(Other As BaseType) As BaseType
		If TypeOf Other Is Base1D Then
			' There is no unit check here. The product unit comes from MyUnit.Mult, and that
			' unit's Create1DType chooses the result type.
			Return (MyUnit.Mult(Other.GetUnit())).Create1DType(MyDouble * CType(Other, Base1D).MyDouble)
		End If
		Return UnknownType.Unknown
	End Function

	Public Overrides Function Divide(Other As BaseType) As BaseType
		If TypeOf Other Is Base1D Then
			' A zero divisor gives Infinity or NaN under IEEE rules; it does not throw.
			Return (MyUnit.Div(Other.GetUnit())).Create1DType(MyDouble / CType(Other, Base1D).MyDouble)
		End If
		Return UnknownType.Unknown
	End Function

	Public Overrides Function IsGreaterThan(other As BaseType) As Boolean
		' The units must be equal, or the comparison throws below.
		If TypeOf other Is Base1D AndAlso other.GetUnit() = MyUnit Then
            Return MyDouble > CType(other, Base1D).MyDouble
        End If
		Throw New Exception("Invalid Comparison")
	End Function

	Public Overrides Function IsEqualTo(other As BaseType) As Boolean
		If TypeOf other Is Base1D AndAlso other.GetUnit() = MyUnit Then
			' This is exact floating-point equality with no tolerance.
			Return MyDouble = CType(other, Base1D).MyDouble
		End If
		Throw New Exception("Invalid Comparison")
	End Function

	Public Overrides Function ReturnLargestOrSmallest(Other As BaseType, bReturnlargest As Boolean) As BaseType
		' A mismatched type or unit gives Unknown here, unlike IsGreaterThan, which throws.
		If TypeOf Other Is Base1D AndAlso Other.GetUnit() = MyUnit Then
			If bReturnlargest Then
				If MyDouble > CType(Other, Base1D).MyDouble Then
					Return Me
				End If
			ElseIf MyDouble < CType(Other, Base1D).MyDouble Then
				Return Me
			End If
			' Ties go to Other: comparing 3 with 3 returns Other. The existing instances are
			' returned, not copies.
			Return Other
		End If
		Return UnknownType.Unknown
	End Function

	Public Overrides Function Plus(Other As Double) As BaseType
		' Other is taken to be in MyUnit's stored base units. The unit is not checked.
		Return MyUnit.Create1DType(MyDouble + Other)
	End Function

	Public Overrides Function Minus(Other As Double) As BaseType
		Return MyUnit.Create1DType(MyDouble - Other)
	End Function

	Public Overrides Function Mult(Other As Double) As BaseType
		Return MyUnit.Create1DType(MyDouble * Other)
	End Function

	Public Overrides Function Divide(Other As Double) As BaseType
		' Dividing by 0.0 gives Infinity or NaN, not an exception.
		Return MyUnit.Create1DType(MyDouble / Other)
	End Function

#End Region

	Public Overrides Function GetComponent(comp As Object) As Double
		' A 1D value has one component, so comp is ignored.
		Return MyDouble
	End Function

	Public Overrides Function GetValue(unitString As String) As Double
		Return MyUnit.ConvertTo(MyDouble, unitString)
	End Function


#Region "XML"

	Public Overrides Function ToXML() As XElement
		Dim xxml As New XElement("Number")
		' Invariant culture keeps "." as the decimal separator in any locale.
		xxml.Add(New XAttribute("Value", MyDouble.ToString(System.Globalization.NumberFormatInfo.InvariantInfo)))
		' Every 1D subtype writes a "Number" element, so the Unit attribute is what tells them
		' apart.
		xxml.Add(New XAttribute("Unit", MyUnit.ToString()))
		Return xxml
	End Function

#End Region

End Class

''' <summary>
''' Number is the base 1D type - all others are derived from this
''' </summary>
''' <remarks></remarks>
Public Class Number
	Inherits Base1D
#Region "overrides"

	''' <summary>
	''' Returns a copy of the current number
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <returns>A copy of the current number</returns>
	''' <remarks></remarks>
	Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
		' Only xval is used. The unit stays MyUnit, so this clone keeps whatever unit Me holds.
		Return New Number(xval, MyUnit)
	End Function

	''' <summary>
	''' Copies a number
	''' </summary>
	''' <returns>returns a number</returns>
	''' <remarks></remarks>
	Public Overrides Function Copy() As BaseType
		' The unit is carried over, unlike the fixed-unit subclasses, which reset it.
		Return New Number(MyDouble, MyUnit)
	End Function
#End Region

#Region "constructors"

	''' <summary>
	''' default constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Constructor with preset values
	''' </summary>
	''' <param name="number">new value for the number</param>
	''' <param name="UnitString">new unit for the number</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double, ByVal UnitString As String)
		MyBase.New
		' The unit string picks MyUnit, and the value is converted to that unit's base.
		SetValAndUnit(number, UnitString)
	End Sub

	''' <summary>
	''' Constructor with preset values
	''' </summary>
	''' <param name="number">new value for the number</param>
	''' <param name="Unit">new unit for the number</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double, ByVal Unit As BaseUnit)
		MyBase.New
		MyDouble = number
		' The number is stored as given and taken to be in Unit's base units already.
		MyUnit = Unit
	End Sub
#End Region

End Class

''' <summary>
''' A unitless number
''' </summary>
''' <remarks></remarks>
Public Class UnitlessNumber
	Inherits Base1D

#Region "overrides"

	''' <summary>
	''' Returns a copy of the current number
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <returns>A copy of the current number</returns>
	''' <remarks></remarks>
	Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
		' Clone always uses the Identity unit, even if Me was built with another unit string.
		Return New UnitlessNumber(xval)
	End Function

	''' <summary>
	''' Copies a unitless number
	''' </summary>
	''' <returns>returns a uuntless number</returns>
	''' <remarks></remarks>
	Public Overrides Function Copy() As BaseType
		' Copy also resets the unit to Identity.
		Return New UnitlessNumber(MyDouble)
	End Function
#End Region

	''' <summary>
	''' default constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Constructor with preset values
	''' </summary>
	''' <param name="number">new value for the number</param>
	''' <param name="UnitString">new unit for the number</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double, ByVal UnitString As String)
		MyBase.New
		' This unit comes from the string and need not be Identity.
		SetValAndUnit(number, UnitString)
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="number">value to convert</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double)
		MyBase.New
		MyDouble = number
		MyUnit = BaseUnit.Identity
	End Sub

End Class

''' <summary>
''' percentage
''' </summary>
''' <remarks></remarks>
Public Class Percentage
	Inherits Base1D
#Region "overrides"

	''' <summary>
	''' returns a new percentage type from the parameters provided
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <returns>A copy of the current number</returns>
	''' <remarks></remarks>
	Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
		' The result is always a Percent; y and z are ignored.
		Return New Percentage(xval)
	End Function

	''' <summary>
	''' Copies a percentage
	''' </summary>
	''' <returns>returns a percentage</returns>
	''' <remarks></remarks>
	Public Overrides Function Copy() As BaseType
		Return New Percentage(MyDouble)
	End Function
#End Region

	''' <summary>
	''' default constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Constructor with preset values
	''' </summary>
	''' <param name="number">value in percent</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double)
		MyBase.New
		MyDouble = number
		' The value is stored as given, for example 50 stays 50 under BaseUnit.Percent.
		MyUnit = BaseUnit.Percent
	End Sub

End Class

''' <summary>
''' A Time
''' </summary>
''' <remarks></remarks>
Public Class Time
	Inherits Base1D
#Region "overrides"

	''' <summary>
	''' Makes a new time
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <returns>A copy of the current number</returns>
	''' <remarks></remarks>
	Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
		' The result always uses BaseUnit.Time; y and z are ignored.
		Return New Time(xval)
	End Function

	''' <summary>
	''' Copies a time
	''' </summary>
	''' <returns>returns a time</returns>
	''' <remarks></remarks>
	Public Overrides Function Copy() As BaseType
		Return New Time(MyDouble)
	End Function
#End Region

#Region "constructors"

	''' <summary>
	''' default constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Constructor given a value in seconds
	''' </summary>
	''' <param name="number">value in timey unit to convert</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double)
		MyBase.New
		MyDouble = number
		' The value is stored unconverted in BaseUnit.Time's base unit.
		MyUnit = BaseUnit.Time
	End Sub

#End Region

End Class

''' <summary>
''' A Frequency (seconds)
''' </summary>
''' <remarks></remarks>
Public Class Frequency
	Inherits Base1D

#Region "overrides"

	''' <summary>
	''' Makes a new frequency
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <returns>A copy of the current number</returns>
	''' <remarks></remarks>
	Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
		' The result always uses BaseUnit.Frequency; y and z are ignored.
		Return New Frequency(xval)
	End Function

	''' <summary>
	''' Copies a frequency
	''' </summary>
	''' <returns>returns a frequency</returns>
	''' <remarks></remarks>
	Public Overrides Function Copy() As BaseType
		Return New Frequency(MyDouble)
	End Function
#End Region

#Region "constructors"

	''' <summary>
	''' default constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="number">value of time</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double)
		MyBase.New
		MyDouble = number
		' The value is stored unconverted in BaseUnit.Frequency's base unit.
		MyUnit = BaseUnit.Frequency
	End Sub

#End Region

End Class

''' <summary>
''' Angle
''' </summary>
''' <remarks></remarks>
Public Class Angle
    Inherits Base1D

#Region "overrides"

    ''' <summary>
    ''' Makes a new angle
    ''' </summary>
    ''' <param name="xval">x value</param>
    ''' <param name="yval">y value</param>
    ''' <param name="zval">z value</param>
    ''' <returns>A copy of the current number</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        Return New Angle(xval)
    End Function

    ''' <summary>
    ''' Copies an angle
    ''' </summary>
    ''' <returns>returns an angle</returns>
    ''' <remarks></remarks>
    Public Overrides Function Copy() As BaseType
        ' Copy rebuilds with BaseUnit.Angle, so the value must already be in that unit's base.
        Return New Angle(MyDouble)
    End Function
#End Region

#Region "constructors"

    ''' <summary>
    ''' default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="number">angle in specified unit</param>
    ''' <param name="UnitString">angular unit to convert</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal number As Double, ByVal UnitString As String)
        MyBase.New
        SetValAndUnit(number, UnitString)
    End Sub

    ''' <summary>
    ''' constructor in radians
    ''' </summary>
    ''' <param name="number">angle value in radians to convert</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal number As Double)
        MyBase.New
        MyDouble = number
        ' The value is stored unconverted under BaseUnit.Angle.
        MyUnit = BaseUnit.Angle
    End Sub

#End Region

#Region "C3D"

    Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        ' The value goes into x only. CSng narrows it to Single, about seven significant digits.
        x = CSng(MyDouble)
        y = 0
        z = 0
        r = 0
    End Sub

#End Region
End Class

''' <summary>
''' A Length (meters)
''' </summary>
''' <remarks></remarks>
Public Class Length
    Inherits Base1D

#Region "overrides"

    ''' <summary>
    ''' Makes a new length
    ''' </summary>
    ''' <param name="xval">x value</param>
    ''' <param name="yval">y value</param>
    ''' <param name="zval">z value</param>
    ''' <returns>A copy of the current number</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        Return New [Length](xval)
    End Function

    ''' <summary>
    ''' Copies a length
    ''' </summary>
    ''' <returns>returns a length</returns>
    ''' <remarks></remarks>
    Public Overrides Function Copy() As BaseType
        ' Copy always uses BaseUnit.Length, whatever unit string built Me.
        Return New [Length](MyDouble)
    End Function
#End Region

#Region "constructors"

    ''' <summary>
    ''' default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="number">length value with unit</param>
    ''' <param name="UnitString">unit of the input number</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal number As Double, ByVal UnitString As String)
        MyBase.New
        SetValAndUnit(number, UnitString)
    End Sub

    ''' <summary>
    ''' Constructor given a value in meters
    ''' </summary>
    ''' <param name="number">Value in meters</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal number As Double)
        MyBase.New
        MyDouble = number
        ' The value is stored unconverted under BaseUnit.Length.
        MyUnit = BaseUnit.Length
    End Sub

#End Region

#Region "C3D"

    Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        ' Same C3D layout as Angle: the value is in x, and y, z and r are 0.
        x = CSng(MyDouble)
        y = 0
        z = 0
        r = 0
    End Sub
#End Region

End Class

''' <summary>
''' A Voltage
''' </summary>
''' <remarks></remarks>
Public Class Voltage
	Inherits Base1D

#Region "overrides"

	''' <summary>
	''' Makes a new voltage
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <returns>A copy of the current number</returns>
	''' <remarks></remarks>
	Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
		Return New Voltage(xval)
	End Function

	''' <summary>
	''' Copies a voltage
	''' </summary>
	''' <returns>returns a voltage</returns>
	''' <remarks></remarks>
	Public Overrides Function Copy() As BaseType
		' Copy always uses BaseUnit.Voltage.
		Return New Voltage(MyDouble)
	End Function
#End Region

#Region "constructors"

	''' <summary>
	''' default constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="number">voltage value in specified unit</param>
	''' <param name="UnitString">voltage unit to convert</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double, ByVal UnitString As String)
		MyBase.New
		SetValAndUnit(number, UnitString)
	End Sub

	''' <summary>
	''' constructor from voltage in volts
	''' </summary>
	''' <param name="number">voltage number in volts</param>
	''' <remarks></remarks>
	Public Sub New(ByVal number As Double)
		MyBase.New
		MyDouble = number
		' The value is stored unconverted under BaseUnit.Voltage.
		MyUnit = BaseUnit.Voltage
	End Sub

#End Region

End Class
