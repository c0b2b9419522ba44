Imports GlobalUtilities

''' <summary>
''' Base 3D is the base class for all 3D objects (vectors, points etc.)
''' </summary>
Public MustInherit Class Base3D
	Inherits BaseType

#Region "abstract methods"

	''' <summary>
	''' Gets the formatting for export string
	''' </summary>
	''' <returns>2 characters - first is the starting character, second is the ending one</returns>
	''' <remarks></remarks>
	Protected MustOverride Function GetExportStringSymbol() As String
	''' <summary>
	''' ToXML adds attributes to the returned element, so each call must return a fresh element.
	''' </summary>
	Protected MustOverride Function GetXMLRoot() As XElement

#End Region

#Region "class variables"

	''' <summary>
	''' Value with unit for the X component of the vector
	''' </summary>
	''' <remarks></remarks>
	Public X As Double = 0

	''' <summary>
	''' Value with unit for the Y component of the vector
	''' </summary>
	''' <remarks></remarks>
	Public Y As Double = 0

	''' <summary>
	''' Value with unit for the Z component of the vector
	''' </summary>
	''' <remarks></remarks>
	Public Z As Double = 0

	''' <summary>
	''' Unitstring for the current set of values.
	''' </summary>
	''' <remarks>Note that all component values must share the same basic units.  UnitStrings are for inputs only</remarks>
	Protected MyUnit As BaseUnit = BaseUnit.Unknown

#End Region

#Region "virtual methods -- are defined in derived classes but called from base class"

	''' <summary>
	''' Used to force the reference point to unknown for most objects
	''' </summary>
	''' <remarks></remarks>
	Public Overridable ReadOnly Property ReferencePoint() As BaseType
		Get
			' Unknown's IsValid is False, so by default ToXML writes no reference point.
			Return UnknownType.Unknown
		End Get
	End Property

#End Region

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="Unit">sets the unitstring</param>
	''' <remarks></remarks>
	Protected Sub New(ByVal Unit As BaseUnit)
		MyBase.New
		MyUnit = Unit
	End Sub

#Region "ToXML"

	Public Overrides Function ToXML() As XElement
		Dim xxml As XElement = GetXMLRoot()
		' Invariant culture keeps "." as the decimal separator whatever the locale.
		xxml.SetAttributeValue(XName.Get("X"), Me.X.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
		xxml.SetAttributeValue(XName.Get("Y"), Me.Y.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
		xxml.SetAttributeValue(XName.Get("Z"), Me.Z.ToString(System.Globalization.NumberFormatInfo.InvariantInfo))
		xxml.SetAttributeValue(XName.Get("Unit"), Me.MyUnit.ToString())

		' A nested element is added only when the type supplies a valid reference point.
		If ReferencePoint.IsValid Then
			xxml.Add(ReferencePoint.ToXML())
		End If

		Return xxml

	End Function

#End Region

#Region "to string"

	Public Overrides Function GetValueString(Optional bIncludeUnit As Boolean = True) As String
		' This gives "X Y Z UNIT" separated by spaces, the same order ExtractValueFromString
		' reads.
		Return (Utils.GetString(Me.X) & " " & Utils.GetString(Me.Y) & " " & Utils.GetString(Me.Z) & If(bIncludeUnit, " " & MyUnit.ToString(), ""))
	End Function

	Public Overrides Function GetOutputString(unit As String) As String
		' GetExportStringSymbol must have at least two characters. Point's "{}" gives "{x, y, z}
		' unit" with each value converted to unit.
		Return GetExportStringSymbol().Chars(0) & Utils.GetString4(MyUnit.ConvertTo(X, unit)) & ", " & Utils.GetString4(MyUnit.ConvertTo(Y, unit)) & ", " & Utils.GetString4(MyUnit.ConvertTo(Z, unit)) & GetExportStringSymbol().Chars(1) & " " & unit
	End Function

	Public Overrides Sub ExtractValueFromString(ByRef s As String)
		Try
			' VB evaluates arguments left to right, so the three ExtractDouble calls fill X, Y and
			' Z in that order before the unit is read.
			SetValAndUnit(Utils.ExtractDouble(s, Chr(32)), Utils.ExtractDouble(s, Chr(32)), Utils.ExtractDouble(s, Chr(32)), Utils.ExtractString(s, Chr(32)))
		Catch e As Exception
			' Any failure resets the unit and all three components together.
			MyUnit = BaseUnit.Unknown
			X = 0.0
			Y = 0.0
			Z = 0.0
		End Try
	End Sub

#End Region

#Region "NewType"

	Public Overrides Sub SetValue(ByRef values() As Double, ByVal UnitString As String)
		' Index 2 is read, so values must hold at least three elements.
		SetValAndUnit(values(0), values(1), values(2), UnitString)
	End Sub

	Private Sub SetValAndUnit(ByVal XVal As Double, ByVal YVal As Double, ByVal ZVal As Double, ByVal UnitString As String)
		' One unit applies to all three components; components cannot carry separate units.
		MyUnit = BaseUnit.GetUnit(UnitString)
		X = MyUnit.ConvertFrom(XVal, UnitString)
		Y = MyUnit.ConvertFrom(YVal, UnitString)
		Z = MyUnit.ConvertFrom(ZVal, UnitString)
	End Sub

#End Region

#Region "constructors"

	''' <summary>
	''' constructor given a string
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <param name="UnitString">unitstring for the current object</param>
	''' <remarks></remarks>
	Protected Sub New(xval As Double, yval As Double, zval As Double, UnitString As String)
		MyBase.New()
		SetValAndUnit(xval, yval, zval, UnitString)
	End Sub

	''' <summary>
	''' constructor given a unit type
	''' </summary>
	''' <param name="xval">x value</param>
	''' <param name="yval">y value</param>
	''' <param name="zval">z value</param>
	''' <param name="Unit">unit for the current object</param>
	''' <remarks></remarks>
    Protected Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal Unit As BaseUnit)
        MyBase.New()
        X = xval
        Y = yval
        Z = zval
        ' The components are stored as given, taken to be in Unit's base units.
        MyUnit = Unit
    End Sub

	''' <summary>
	''' constructor given an existing point
	''' </summary>
	''' <param name="vec">vec to make a copy of</param>
	''' <remarks></remarks>
	Protected Sub New(ByVal vec As Base3D)
        MyBase.New()
        X = vec.X
        Y = vec.Y
        Z = vec.Z
        ' Values and unit are copied. ReferencePoint is not, because it comes from the derived
        ' type.
        MyUnit = vec.MyUnit
    End Sub

#End Region

#Region "general values"

	''' <summary>
	''' returns the unit of the current Vector
	''' </summary>
	''' <returns>The unit for the current set of components</returns>
	''' <remarks> Note that all component values must share the same basic units.  UnitStrings are for inputs only</remarks>
	Public Overrides Function GetUnit() As BaseUnit
		Return MyUnit
	End Function

	''' <summary>
	''' returns the magnitude of the vector as a value with the unitstring
	''' </summary>
	''' <param name="unitString">unitstring to return the value as</param>
	''' <returns>value of the vector magnitude as a double regardless of input unitstring</returns>
	''' <remarks></remarks>
	Public Overrides Function GetValue(unitString As String) As Double
		' The magnitude is converted as a whole. For example, (3, 4, 0) gives 5 in the base unit
		' before conversion.
		Return MyUnit.ConvertTo(Math.Sqrt(X * X + Y * Y + Z * Z), unitString)
	End Function

#End Region

#Region "comp and proj"

	''' <summary>
	''' Returns the component indicated by the vector component enum
	''' </summary>
	''' <param name="comp">component definition</param>
	''' <returns></returns>
	''' <remarks>
	''' Returns value as a base number regardless of the input unit.
	''' </remarks>
	Public Overrides Function GetComponent(ByVal comp As Object) As Double
		' comp is converted to EVectorComponents. An unlisted value falls through to 0, not NaN,
		' so GetComponentAsNumber returns a zero value rather than Unknown.
		Select Case CType(comp, Globals.EVectorComponents)
			Case Globals.EVectorComponents.X
				Return X
			Case Globals.EVectorComponents.Y
				Return Y
			Case Globals.EVectorComponents.Z
				Return Z
			Case Globals.EVectorComponents.XYZ
				Return Math.Sqrt(X * X + Y * Y + Z * Z)
		End Select
		Return 0
	End Function

	''' <summary>
	''' Returns the programatic enumerated type for vector components
	''' </summary>
	''' <returns></returns>
	''' <remarks>In all cases, either none, this or the previous one is needed</remarks>
	Public Overrides Function GetComponentEnum() As System.Type
		Return GetType(Globals.EVectorComponents)
	End Function

#End Region

#Region "arithmetic operations"

#Region "divide"

	''' <summary>
	''' Divides me by other.
	''' </summary>
	''' <param name="Other">Value to divide by</param>
	''' <returns>This (me) / other</returns>
	''' <remarks></remarks>
	Public Overrides Function Divide(ByVal Other As BaseType) As BaseType

		If TypeOf (Other) Is Base1D Then
			' No unit match is required. The divisor's unit is folded into the result by
			' MyUnit.Div, and a zero divisor gives Infinity or NaN components.
			Dim divisor As Double = CType(Other, Base1D).MyDouble
			Dim unit As BaseUnit = MyUnit.Div(Other.GetUnit())
			If unit Is BaseUnit.Length Then
				' A Length result goes through Clone, so Me's type survives; a Point stays a
				' Point.
				Return Clone(X / divisor, Y / divisor, Z / divisor)
			Else
				' Any other resulting unit turns into a Vector that carries Me's ReferencePoint.
				Return New Vector(X / divisor, Y / divisor, Z / divisor, unit, ReferencePoint)
			End If
		End If
		Return UnknownType.Unknown
	End Function

#End Region

#Region "subtraction"

	''' <summary>
	''' subtracts Other from me.
	''' </summary>
	''' <param name="Other">value to subtract</param>
	''' <returns>returns me - Other</returns>
	''' <remarks></remarks>
	Public Overrides Function Minus(ByVal Other As BaseType) As BaseType

		' Base3D minus Base3D needs equal units and keeps Me's type through Clone.
		If TypeOf (Other) Is Base3D AndAlso Other.GetUnit() = MyUnit Then
            Dim tvec As Base3D = CType(Other, Base3D)
            Return Clone(X - tvec.X, Y - tvec.Y, Z - tvec.Z)
        ElseIf TypeOf (Other) Is Base1D AndAlso Other.GetUnit() = MyUnit Then
            Dim tOtherVal As Double = CType(Other, Base1D).MyDouble
            ' A 1D value is taken from every component: (5, 6, 7) - 1 gives (4, 5, 6).
            Return Clone(X - tOtherVal, Y - tOtherVal, Z - tOtherVal)
        End If
        Return UnknownType.Unknown
    End Function

#End Region

#Region "mult"

    ''' <summary>
    ''' multiplies me by other.
    ''' </summary>
    ''' <param name="Other">value to multiply by</param>
    ''' <returns>returns me * Other</returns>
    ''' <remarks></remarks>
    Public Overrides Function Mult(ByVal Other As BaseType) As BaseType
        'reverse order of multiplication for segments
        If TypeOf (Other) Is Segment Then
            ' Segment operands hand the work to Segment.Mult with Me as the argument.
            Return Other.Mult(Me)
            'do dot product for vectors and points
        ElseIf TypeOf (Other) Is Base3D Then
            Dim tvec As Base3D = CType(Other, Base3D)
            ' This is the dot product, with no unit match required: (1, 2, 3)·(4, 5, 6) = 32, in
            ' the product unit.
            Return (MyUnit.Mult(Other.GetUnit())).Create1DType(X * tvec.X + Y * tvec.Y + Z * tvec.Z)
        ElseIf TypeOf (Other) Is Base1D Then
            Dim tOtherVal As Double = CType(Other, Base1D).MyDouble
            Dim NewUnit As BaseUnit = MyUnit.Mult(Other.GetUnit())
            ' A non-Length product unit gives a Vector. A Length product goes through Clone, so
            ' Me's type is kept.
            If NewUnit <> BaseUnit.Length Then
                Return New Vector(X * tOtherVal, Y * tOtherVal, Z * tOtherVal, NewUnit, ReferencePoint)
            Else
                Return Clone(X * tOtherVal, Y * tOtherVal, Z * tOtherVal)
            End If
        End If
        Return UnknownType.Unknown
    End Function
#End Region

#End Region

#Region "comp and proj"

    ''' <summary>
    ''' Compares "me" with who by magnitude
    ''' </summary>
    ''' <param name="other">object to test against</param>
    ''' <returns>true if "me" is larger than "who"</returns>
    ''' <remarks></remarks>
    Public Overrides Function IsGreaterThan(other As BaseType) As Boolean
        If TypeOf (other) Is Base3D AndAlso other.GetUnit = MyUnit Then
            Dim who As Base3D = CType(other, Base3D)
            ' Squared magnitudes are compared. They order the same way as the magnitudes and avoid
            ' Sqrt.
            Return (X * X + Y * Y + Z * Z > who.X * who.X + who.Y * who.Y + who.Z * who.Z)
        End If
        Throw New Exception("Invalid Comparison")
    End Function

    ''' <summary>
    ''' Tests if "me" is equal to "who"
    ''' </summary>
    ''' <param name="other">object to test against</param>
    ''' <returns>true if ""me"" is equal to "who"</returns>
    ''' <remarks></remarks>
    Public Overrides Function IsEqualTo(other As BaseType) As Boolean
        If TypeOf (other) Is Base3D AndAlso other.GetUnit = MyUnit Then
            Dim who As Base3D = CType(other, Base3D)
            ' This is exact equality of squared magnitudes, so (3, 4, 0) equals (0, 0, 5).
            Return (X * X + Y * Y + Z * Z = who.X * who.X + who.Y * who.Y + who.Z * who.Z)
        End If
        Throw New Exception("Invalid Comparison")
    End Function

    ''' <summary>
    ''' Compares "me" with who and returns the one with the largest magnitude
    ''' </summary>
    ''' <param name="Other">object to test against</param>
    ''' <param name="bReturnlargest">true if  the desired result is the larger of the two, false if we want the smaller object returned</param>
    ''' <returns>largest than "me" is "Other" is asked for and me is larger</returns>
    ''' <remarks></remarks>
    Public Overrides Function ReturnLargestOrSmallest(ByVal Other As BaseType, ByVal bReturnlargest As Boolean) As BaseType
        If TypeOf (Other) Is Base3D AndAlso Other.GetUnit = MyUnit Then
            Dim who As Base3D = CType(Other, Base3D)
            If bReturnlargest Then
                If X * X + Y * Y + Z * Z > who.X * who.X + who.Y * who.Y + who.Z * who.Z Then
                    Return Me
                End If
            ElseIf X * X + Y * Y + Z * Z < who.X * who.X + who.Y * who.Y + who.Z * who.Z Then
                Return Me
            End If
            ' Ties go to Other, the same rule as Base1D.
            Return Other
        End If
        Return UnknownType.Unknown
    End Function

#Region "Addition"

    ''' <summary>
    ''' Adds Other to me.
    ''' </summary>
    ''' <param name="Other">Value to add</param>
    ''' <returns>me + Other</returns>
    ''' <remarks></remarks>
    Public Overrides Function Plus(ByVal Other As BaseType) As BaseType

        'points and vectors are built off the same base so she'll be right.
        If TypeOf (Other) Is Base3D AndAlso Other.GetUnit() = MyUnit Then
            Dim tvec As Base3D = CType(Other, Base3D)
            ' Both operands must share a unit. The result keeps Me's type; Point handles Point +
            ' Vector before reaching here.
            Return Clone(X + tvec.X, Y + tvec.Y, Z + tvec.Z)
        ElseIf TypeOf (Other) Is Base1D AndAlso Other.GetUnit() = MyUnit Then
            Dim tOtherVal As Double = CType(Other, Base1D).MyDouble
            ' A 1D value is added to every component: (1, 2, 3) + 1 gives (2, 3, 4).
            Return Clone(X + tOtherVal, Y + tOtherVal, Z + tOtherVal)
        End If
        Return UnknownType.Unknown
    End Function
#End Region

	''' <summary>
	''' Adds a value to me
	''' </summary>
	''' <param name="Other">Value to add</param>
	''' <returns>me + Other, where the units are assumed to be the same</returns>
	''' <remarks></remarks>
	Public Overrides Function Plus(ByVal Other As Double) As BaseType
		' Other is taken to be in Me's stored units, and no unit check is made.
		Return Clone(X + Other, Y + Other, Z + Other)
	End Function

	''' <summary>
	''' Subtracts a double from "me"
	''' </summary>
	''' <param name="Other">Number to subtract</param>
	''' <returns>me - Other, where the units are assumed to be the same</returns>
	''' <remarks></remarks>
	Public Overrides Function Minus(ByVal Other As Double) As BaseType
		Return Clone(X - Other, Y - Other, Z - Other)
	End Function

	''' <summary>
	''' Multiplies me by a double.
	''' </summary>
	''' <param name="Other">Value to multiply by</param>
	''' <returns>me * Other, where the units are assumed to be the same</returns>
	''' <remarks></remarks>
	Public Overrides Function Mult(ByVal Other As Double) As BaseType

		' Unlike Mult(BaseType), this never changes the unit or the type. AddToAverage relies on
		' that.
		Return Clone(X * Other, Y * Other, Z * Other)
	End Function

	''' <summary>
	''' divides me by Other.
	''' </summary>
	''' <param name="Other">Value to divide by</param>
	''' <returns>me / Other, where the units are assumed to be the same</returns>
	''' <remarks></remarks>
	Public Overrides Function Divide(ByVal Other As Double) As BaseType
		' A zero divisor gives Infinity or NaN components.
		Return Clone(X / Other, Y / Other, Z / Other)
	End Function

#End Region

#Region "comp and proj"

	''' <summary>
	''' Returns the current plane or axis as a new Vector
	''' </summary>
	''' <param name="PlaneOrAxis">EVector Projection value to return</param>
	''' <returns>Current values projected onto the selected component</returns>
	''' <remarks></remarks>
	Public Overrides Function ProjectPlaneOrAxis(Optional ByVal PlaneOrAxis As Object = 0) As BaseType
        ' PlaneOrAxis is converted to EVectorProjection. Each listed case zeroes the other
        ' components in a new object.
        Select Case CType(PlaneOrAxis, Globals.EVectorProjection)
            Case Globals.EVectorProjection.X
                Return Clone(X, 0, 0)
            Case Globals.EVectorProjection.Y
                Return Clone(0, Y, 0)
            Case Globals.EVectorProjection.Z
                Return Clone(0, 0, Z)
            Case Globals.EVectorProjection.XY
                Return Clone(X, Y, 0)
            Case Globals.EVectorProjection.XZ
                Return Clone(X, 0, Z)
            Case Globals.EVectorProjection.YZ
                Return Clone(0, Y, Z)
        End Select
        ' Unlisted values return Me itself, not a copy.
        Return Me
    End Function
#End Region

#Region "negate"

    Public Overrides Function Negatable() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Negates the indicated components of the point.  
    ''' </summary>
    ''' <param name="Token">what point values to negate</param>
    ''' <returns>Returns a negated version of the this typey</returns>
    ''' <remarks>Note that this returns a brand point.</remarks>
    Public Overrides Function Negate(ByVal Token As Globals.ENegateValues) As BaseType
        ' P and N stand for keeping or negating X, Y and Z in that order. PPP still returns a new
        ' copy.
        Select Case Token
            Case Globals.ENegateValues.PPP
                Return Clone(X, Y, Z)
            Case Globals.ENegateValues.PPN
                Return Clone(X, Y, -Z)
            Case Globals.ENegateValues.PNP
                Return Clone(X, -Y, Z)
            Case Globals.ENegateValues.PNN
                Return Clone(X, -Y, -Z)
            Case Globals.ENegateValues.NPP
                Return Clone(-X, Y, Z)
            Case Globals.ENegateValues.NPN
                Return Clone(-X, Y, -Z)
            Case Globals.ENegateValues.NNP
                Return Clone(-X, -Y, Z)
            Case Globals.ENegateValues.NNN
                Return Clone(-X, -Y, -Z)
        End Select
        ' An unlisted token returns Me itself.
        Return Me
    End Function
    Public Overrides Function CanNegate() As Boolean
        Return True
    End Function

#End Region


#Region "get projection enum"

    Public Overrides Function GetProjectionEnum() As Type
        Return GetType(Globals.EVectorProjection)
    End Function

#End Region

End Class

''' <summary>
''' A 3D point
''' </summary>
''' <remarks></remarks>
<DebuggerDisplay("Point X = {X}, Y = {Y} Z = {Z}")>
Public Class Point
	Inherits Base3D

#Region "overrides"

    ''' <summary>
    ''' Makes a new point from the values provided
    ''' </summary>
    ''' <param name="xval">x value</param>
    ''' <param name="yval">y value</param>
    ''' <param name="zval">z value</param>
    ''' <returns>A copy of the current number</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        ' Clone always builds a Length point, so every Base3D operation on a Point returns a
        ' Length point.
        Return New Point(xval, yval, zval)
    End Function

	''' <summary>
	''' Copies a point
	''' </summary>
	''' <returns>returns a point</returns>
	''' <remarks></remarks>
    Public Overrides Function Copy() As BaseType
        ' MyAverageCount is not copied, so a copy starts its running average again.
        Return New Point(Me.X, Me.Y, Me.Z)
    End Function

#End Region

	''' <summary>
	''' Default constructor
	''' </summary>
	''' <remarks></remarks>
    Public Sub New()
        MyBase.New(BaseUnit.Length)
    End Sub

    ''' <summary>
    ''' This counts the points already averaged. At 0, the first AddToAverage replaces the
    ''' coordinates with Other's.
    ''' </summary>
    Private MyAverageCount As Integer = 0
    ''' <summary>
    ''' Adds Other to me.  won't work for anything but Points yet.
    ''' </summary>
    ''' <param name="Other">Value to add</param>
    ''' <remarks></remarks>
    Public Overrides Sub AddToAverage(ByVal Other As BaseType)
        If TypeOf Other Is Point Then
            ' The running mean is (current * n + Other) / (n + 1). Averaging (2, 0, 0) then (4, 0,
            ' 0) gives (2*1 + 4)/2 = 3 in X. If Other's unit differs, Plus returns Unknown and
            ' this cast throws.
            Dim ptAverage As Point = CType(Me.Mult(CDbl(MyAverageCount)).Plus(Other).Divide(CDbl(MyAverageCount + 1)), Point)
            ' The count is raised only after the mean has used the old n.
            MyAverageCount += 1
            X = ptAverage.X
            Y = ptAverage.Y
            Z = ptAverage.Z
        End If
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="xval">x value in unitString units</param>
    ''' <param name="yval">y value in unitString units</param>
    ''' <param name="zval">z value in unitString units</param>
    ''' <param name="UnitString">point unitString</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal UnitString As String)
        MyBase.New(xval, yval, zval, UnitString)
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="xval">x value in unitString units</param>
    ''' <param name="yval">y value in unitString units</param>
    ''' <param name="zval">z value in unitString units</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double)
        ' Without a unit string, the components are stored unconverted under BaseUnit.Length.
        MyBase.New(xval, yval, zval, BaseUnit.Length)
    End Sub

	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="pt">vector to use</param>
	''' <remarks></remarks>
    Public Sub New(ByVal pt As Point)
        MyBase.New(pt)
    End Sub

	''' <summary>
	''' adds a vector to a point is allowed.
	''' </summary>
	''' <param name="Other">value to add</param>
	''' <returns>me + Other</returns>
	''' <remarks>Valid operations are as follows:
	''' Point + Vector			=	Point
	''' All others invalid - point functions forwarded to Base3D</remarks>
    Public Overrides Function Plus(ByVal Other As BaseType) As BaseType

        ' Point + Vector is handled here, so it is not routed through Base3D's equal-unit rule.
        ' The Vector's unit is not checked.
        If TypeOf Other Is Vector Then
            Dim tvec As Vector = CType(Other, Vector)
            ' The result is always a new Length point.
            Return New Point(X + tvec.X, Y + tvec.Y, Z + tvec.Z)
        End If
        Return MyBase.Plus(Other)
    End Function

	''' <summary>
	''' subtracts another point away from this one.
	''' </summary>
	''' <param name="Other">value to subtract</param>
	''' <returns>me - Other</returns>
	''' <remarks>Valid operations are as follows:
	''' Point - Point							=	Vector
	''' All others invalid - point functions forwarded to Base3D</remarks>
    Public Overrides Function Minus(ByVal Other As BaseType) As BaseType
		If TypeOf (Other) Is Point Then
			Dim tpoint As Point = CType(Other, Point)
			' Point - Point gives a Vector, and the subtracted point is passed to it.
			Return New Vector(X - tpoint.X, Y - tpoint.Y, Z - tpoint.Z, tpoint)
		End If
		' Any other operand uses Base3D subtraction, which keeps the Point type through Clone.
		Return MyBase.Minus(Other)
	End Function

	''' <summary>
	''' Gets the point
	''' </summary>
	''' <returns>me as a point</returns>
	''' <remarks></remarks>
	Public Overrides Function GetPoint() As Point
		' The same instance is returned, not a copy.
		Return Me
	End Function

#Region "comp and proj"

	''' <summary>
	''' Returns the projected point by calling the parent base3d method
	''' </summary>
	''' <param name="PlaneOrAxis">projected component of the vector (EVectorProjection)</param>
	''' <returns>base3d method of projection</returns>
	''' <remarks></remarks>
	Public Overrides Function GetPosition(Optional ByVal PlaneOrAxis As Object = 0) As BaseType
		' Position is the projected point. The default 0 is passed to ProjectPlaneOrAxis.
		Return ProjectPlaneOrAxis(PlaneOrAxis)
	End Function

#End Region

#Region "toxml"

	Protected Overrides Function GetXMLRoot() As XElement
		' ToXML adds attributes, so a fresh element is returned on every call.
		Return New XElement("Point")
	End Function

#End Region

#Region "C3D"

	Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
		x = CSng(Me.X)
		y = CSng(Me.Y)
		z = CSng(Me.Z)
		' The coordinates are narrowed to Single; r = 0 sets points apart from the base default of
		' -1.
		r = 0
	End Sub

#End Region

	Protected Overrides Function GetExportStringSymbol() As String
		' The first character opens the export string and the second closes it.
		Return "{}"
	End Function

End Class
