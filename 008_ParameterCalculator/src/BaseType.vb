Imports GlobalUtilities

''' <summary>
''' Base ParameterType.  Parameter Types can be 1D primitives, 3Dprimitives or composite types
''' </summary>
''' <remarks></remarks>
Public MustInherit Class BaseType

#Region "abstract methods - Must be defined in derived classes"

    ''' <summary>
    ''' Creates a copy of "Me" with the following values.
    ''' Assumption is that the current object is a <1> mutable quantity with multiple values
    ''' </summary>
    ''' <param name="xval"></param>
    ''' <param name="yval"></param>
    ''' <param name="zval"></param>
    ''' <returns></returns>
    ''' <remarks>Make a copy of this item with the same units but new values</remarks>
    Public MustOverride Function Clone(xval As Double, yval As Double, zval As Double) As BaseType

    ''' <summary>
    ''' Sets Values into "Me".  Me must be initialized.
    ''' </summary>
    ''' <param name="values">input values (x,y,z)</param>
    ''' <param name="UnitString">input unit</param>
    ''' <remarks></remarks>
    Public MustOverride Sub SetValue(ByRef values() As Double, ByVal UnitString As String)

    ''' <summary>
    ''' Makes a copy of the current object
    ''' </summary>
    ''' <returns>Point-in-time copy of the current object</returns>
    ''' <remarks></remarks>
    Public MustOverride Function Copy() As BaseType

    ''' <summary>
    ''' Serialize to XML
    ''' </summary>
    ''' <returns>xml node containing the serialized representation of Me</returns>
    ''' <remarks></remarks>
    Public MustOverride Function ToXML() As XElement

#End Region

    ''' <summary>
    ''' Two objects are equal when they are of the same type
    ''' </summary>
    ''' <param name="obj">object to compare to</param>
    ''' <returns>true if obj has the same type as "Me"</returns>
    ''' <remarks></remarks>
    Public Overrides Function Equals(obj As Object) As Boolean
        ' A Nothing argument is never equal, even though Me always exists.
        If obj Is Nothing Then
            Return False
        End If
        ' Only the runtime types are compared, not the values, so two Numbers holding 1 and 2 are
        ' Equal. Use IsEqualTo to compare values.
        Return Me.GetType Is obj.GetType
    End Function

    ''' <summary>
    ''' Name of the actual type (without the namespace)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            ' The runtime type is read, so each derived class reports its own name without
            ' overriding this.
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns C3D coordinates - defaults to the origin with r = -1
    ''' </summary>
    ''' <param name="x">x value</param>
    ''' <param name="y">y value</param>
    ''' <param name="z">z value</param>
    ''' <param name="r">r value</param>
    ''' <remarks></remarks>
    Public Overridable Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        x = 0
        y = 0
        z = 0
        ' Types with no C3D form report r = -1. The Angle, Length and Point overrides report r = 0
        ' and fill in coordinates.
        r = -1
    End Sub

#Region "arithmetic operations"

    ''' <summary>
    ''' Adds V2 to V1
    ''' </summary>
    ''' <param name="v1"></param>
    ''' <param name="v2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal v1 As BaseType, ByVal v2 As BaseType) As BaseType
        ' The operator calls the left operand's virtual method, so the result type depends on v1.
        ' An invalid pairing returns UnknownType.Unknown rather than throwing. A Nothing v1 throws
        ' NullReferenceException.
        Return v1.Plus(v2)
    End Operator

    ''' <summary>
    ''' Subtracts V2 from V1
    ''' </summary>
    ''' <param name="v1"></param>
    ''' <param name="v2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal v1 As BaseType, ByVal v2 As BaseType) As BaseType
        ' Same dispatch as +: the result is v1.Minus, or Unknown for an invalid pairing.
        Return v1.Minus(v2)
    End Operator

    ''' <summary>
    ''' Multiplies V1 by V2
    ''' </summary>
    ''' <param name="v1"></param>
    ''' <param name="v2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal v1 As BaseType, ByVal v2 As BaseType) As BaseType
        ' Same dispatch as +: the result is v1.Mult, or Unknown for an invalid pairing.
        Return v1.Mult(v2)
    End Operator

    ''' <summary>
    ''' Divides V1 by V2
    ''' </summary>
    ''' <param name="v1"></param>
    ''' <param name="v2"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal v1 As BaseType, ByVal v2 As BaseType) As BaseType
        ' Same dispatch as +: the result is v1.Divide, or Unknown for an invalid pairing.
        Return v1.Divide(v2)
    End Operator

    ''' <summary>
    ''' compares this to other.
    ''' </summary>
    ''' <param name="other">object to compare it to</param>
    ''' <returns>true if "this" is equal to "other"</returns>
    ''' <remarks></remarks>
    Public Overridable Function IsEqualTo(other As BaseType) As Boolean
        ' Comparisons throw by default instead of returning Unknown. Only overrides that accept
        ' the other operand return a value, so callers must check types or catch the exception.
        Throw New Exception("Invalid Comparison")
    End Function

    ''' <summary>
    ''' compares this to other.
    ''' </summary>
    ''' <param name="other">object to compare it to</param>
    ''' <returns>true if "this" is greater than "other"</returns>
    ''' <remarks></remarks>
    Public Overridable Function IsGreaterThan(other As BaseType) As Boolean
        ' Throws for the same reason as IsEqualTo. No ordering exists unless a derived type
        ' defines one.
        Throw New Exception("Invalid Comparison")
    End Function

    ''' <summary>
    ''' Returns the largest (or smallest) of this and other.  Used for Min/Max-ing
    ''' For multi-dimensional objects - takes the object with the largest ( or smallest) vector magnitude
    ''' </summary>
    ''' <param name="Other">object to compare to</param>
    ''' <param name="bReturnLargest">true if you want the largest, false for the smallest</param>
    ''' <returns>largest (or smallest) of this or other.</returns>
    ''' <remarks></remarks>
    Public Overridable Function ReturnLargestOrSmallest(ByVal Other As BaseType, ByVal bReturnLargest As Boolean) As BaseType
        ' Unlike IsGreaterThan this does not throw. Types without an ordering hand back the shared
        ' Unknown instance.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Adds Other to me.  Only works for points, all others are invalid
    ''' </summary>
    ''' <param name="Other">Value to add</param>
    ''' <remarks></remarks>
    Public Overridable Sub AddToAverage(ByVal Other As BaseType)
        'does nothing for unknowns

    End Sub

#Region "adding"

    ''' <summary>
    ''' Adds Other to me - Vector addition for everybody but numbers which will add their values
    ''' </summary>
    ''' <param name="Other">Value to add</param>
    ''' <returns>returns "me + Other" based on the summation rules below.</returns>
    ''' <remarks>
    ''' Valid operations are as follows:
    ''' <list type="bullet">
    ''' <item><description>point + Vector			=	Point</description></item>
    ''' <item><description>vector + vector			=	Vector</description></item>
    ''' <item><description>double + double			=	double (starting base units: angles, degrees, frequencies)</description></item>
    ''' <item><description>All others are invalid</description></item>
    ''' </list></remarks>
    Public Overridable Function Plus(ByVal Other As BaseType) As BaseType
        ' Every arithmetic default returns the shared Unknown instance. Callers detect a failed
        ' operation through IsValid.
        Return UnknownType.Unknown
    End Function


    ''' <summary>
    ''' adds a double - Base1D only
    ''' </summary>
    ''' <param name="Other">number to add</param>
    ''' <returns>Returns "Me" + Other, where the units assumed to be the same as Me's units</returns>
    ''' <remarks></remarks>
    Public Overridable Function Plus(ByVal Other As Double) As BaseType
        ' The Double overloads have no unit check in derived types; the number is taken to be in
        ' Me's stored units.
        Return UnknownType.Unknown
    End Function

#End Region

#Region "subtracting"

    ''' <summary>
    ''' subtracts Other from me.
    ''' </summary>
    ''' <param name="Other">value to subtract</param>
    ''' <returns>returns "me - Other" based on the summation rules below.</returns>
    ''' <remarks>
    ''' Valid operations are as follows:
    ''' <list type="bullet">
    ''' <item><description>Point - Point							=	Vector</description></item>
    ''' <item><description>Vector - Vector							=	Vector</description></item>
    ''' <item><description>double - double							=	double (starting base units: angles, degrees, frequencies)</description></item>
    ''' <item><description>All others invalid</description></item>
    ''' </list></remarks>
    Public Overridable Function Minus(ByVal Other As BaseType) As BaseType
        ' Default for types that have no subtraction rule.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' subtracts a double - Base1D only
    ''' </summary>
    ''' <param name="Other">number to subtract</param>
    ''' <returns>Returns "Me" - Other, where the units assumed to be the same as Me's units</returns>
    ''' <remarks></remarks>
    Public Overridable Function Minus(ByVal Other As Double) As BaseType
        ' Default for types with no scalar subtraction.
        Return UnknownType.Unknown
    End Function

#End Region

#Region "multiplying"

    ''' <summary>
    ''' multiplies Me by other.
    ''' </summary>
    ''' <param name="Other">value to multiply by</param>
    ''' <returns>returns "me * Other" based on the summation rules below.</returns>
    ''' <remarks>
    ''' Valid operations are as follows:
    ''' <list type="bullet">
    ''' <item><description>vector * number							=	vector								</description></item>
    ''' <item><description>vector * vector							=	number								</description></item>
    ''' <item><description>segment * number							=	segment (start + number* vec)		</description></item>
    ''' <item><description>number * number							=	number								</description></item>
    ''' <item><description>All others invalid</description></item>
    ''' </list></remarks>
    Public Overridable Function Mult(ByVal Other As BaseType) As BaseType
        ' Default for types with no multiplication rule.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' multiplies a double - Base1D only
    ''' </summary>
    ''' <param name="Other">number to multiply</param>
    ''' <returns>Returns "Me" * Other, where the units assumed to be the same as Me's units</returns>
    ''' <remarks></remarks>
    Public Overridable Function Mult(ByVal Other As Double) As BaseType
        ' Default for types with no scalar multiplication.
        Return UnknownType.Unknown
    End Function

#End Region

#Region "dividing"

    ''' <summary>
    ''' divides me by other.
    ''' </summary>
    ''' <param name="Other">value to divide by</param>
    ''' <returns>returns "me / Other" based on the summation rules below.</returns>
    ''' <remarks>
    ''' Valid operations are as follows:
    ''' <list type="bullet">
    ''' <item><description>vector / number							=	vector								</description></item>
    ''' <item><description>number / number							=	number								</description></item>
    ''' <item><description>all others are invalid</description></item>
    ''' </list></remarks>
    Public Overridable Function Divide(ByVal Other As BaseType) As BaseType
        ' Default for types with no division rule.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' divides by a double - Base1D only
    ''' </summary>
    ''' <param name="Other">number to divide by</param>
    ''' <returns>Returns "Me" / Other, where the units assumed to be the same as Me's units</returns>
    ''' <remarks></remarks>
    Public Overridable Function Divide(ByVal Other As Double) As BaseType
        ' Default for types with no scalar division.
        Return UnknownType.Unknown
    End Function

#End Region

    ''' <summary>
    ''' Gets the angle (in radians) from this to other about an optional axis
    ''' </summary>
    ''' <param name="other">other object to get the angle to</param>
    ''' <returns>returns a 1d object with units of angles</returns>
    ''' <remarks>	
    ''' Valid values for AngleTo()
    ''' <list type="bullet">
    ''' <item><description>vector.AngleTo(vector) 	=	returns the angle between two vectors</description></item>
    ''' <item><description>points are treated as an anchored vector from 0,0,0</description></item>
    ''' <item><description>All others are invalid</description></item>
    ''' </list>
    ''' </remarks>
    Public Overridable Function AngleTo(other As BaseType) As BaseType
        ' Default for types with no angle rule.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Gets the angle from this to other about an axis
    ''' </summary>
    ''' <param name="other">object to get the angle to</param>
    ''' <param name="axis">the axis about which to measure the angle</param>
    ''' <returns>returns a 1d object with units of angles</returns>
    ''' <remarks>Vector only until angles are points</remarks>
    Public Overridable Function AngleTo(other As BaseType, axis As BaseType) As BaseType
        ' Default for types with no axis-based angle rule.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Negates the indicated components of the vector.  vector types only.
    ''' </summary>
    ''' <param name="Token">what's being negated</param>
    ''' <returns>Returns a negated version of the 3d vector for 3d vectors.  All other 3d types just return "Me"
    ''' Note that this returns a brand new object.</returns>
    ''' <remarks></remarks>
    Public Overridable Function Negate(ByVal Token As Globals.ENegateValues) As BaseType
        'just return me
        Return Me
    End Function

    ''' <summary>
    ''' Test to see if "Me" can be negated.
    ''' </summary>
    ''' <returns>false by default</returns>
    ''' <remarks></remarks>
    Public Overridable Function Negatable() As Boolean
        ' Kept in step with CanNegate. Base3D overrides both to return True.
        Return False
    End Function

    ''' <summary>
    ''' Test to see if "Me" can be negated.
    ''' </summary>
    ''' <returns>false by default</returns>
    ''' <remarks></remarks>
    Public Overridable Function CanNegate() As Boolean
        ' Same answer as Negatable. Both members exist and both must be overridden together.
        Return False
    End Function
#End Region

#Region "components and projections"

    ''' <summary>
    ''' Returns the component "comp" as a Base1d  type, meaning the following
    '''   for vectors - returns the specified component
    '''   for base1d - returns "Me"
    ''' </summary>
    ''' <param name="comp">what component of Me is returned</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetComponentAsNumber(ByVal comp As Object) As BaseType
        ' NaN is the "no such component" signal from GetComponent. GetComponent is called twice
        ' here, so it must return the same value on each call.
        If Double.IsNaN(GetComponent(comp)) Then
            Return UnknownType.Unknown
        End If
        ' The component keeps Me's unit, and that unit's Create1DType picks the concrete 1D type.
        Return GetUnit.Create1DType(GetComponent(comp))
    End Function

    ''' <summary>
    ''' gets the indicated component as a double
    ''' </summary>
    ''' <param name="comp">vector component being obtained</param>
    ''' <returns>returns the value of "me"s component as a double.</returns>
    ''' <remarks>for Base1d items - it returns "me"'s value regardless of the value of "comp"</remarks>
    Public Overridable Function GetComponent(ByVal comp As Object) As Double
        ' Derived types must return NaN, not 0, if GetComponentAsNumber is to report Unknown for a
        ' missing component.
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Returns a projection of Me onto the componets specified.
    ''' </summary>
    ''' <param name="PlaneOrAxis">Vector only: which components to return</param>
    ''' <returns>Current values projected onto the selected component</returns>
    ''' <remarks>	For vectors, this occurs when you select the projection menu.
    ''' 	The EVectorProjection Enum determines the values that can be returned.</remarks>
    Public Overridable Function ProjectPlaneOrAxis(Optional ByVal PlaneOrAxis As Object = 0) As BaseType
        ' The same instance is returned, not a copy, so changing the result changes Me.
        Return Me
    End Function

    ''' <summary>
    ''' Normalizes the values. 
    ''' </summary>
    ''' <remarks>
    ''' Only applies to vectors
    ''' 	Oddly, also applies to directions.  In this case, we're saying "A Direction is normal - dont' normalize it again</remarks>
    Public Overridable Sub Normalize()
    End Sub

#End Region

#Region "Get Base Unit, base enum types and add string routine"

    ''' <summary>
    ''' Returns the basetype of the current type
    ''' </summary>
    ''' <remarks>
    ''' For baseunits - returns an "identity" type
    ''' for any other type, returns the base.
    ''' No other translations needed.</remarks>
    Public Overridable Function GetUnit() As BaseUnit
        'Unknown is a basic type from which all types are derived.  It handles
        'all unknown and/or illegal value sets
        Return BaseUnit.Unknown
    End Function

    ''' <summary>
    ''' returns the enumerated type used in projecting objects
    ''' </summary>
    ''' <returns>the projection type</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetProjectionEnum() As System.Type
        ' Types without their own projection enum share EDefaultComponent.
        Return GetType(Globals.EDefaultComponent)
    End Function

    ''' <summary>
    ''' returns the programatic enumerated type for using in components
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>In all cases, either none, this or the previous one is needed</remarks>
    Public Overridable Function GetComponentEnum() As System.Type
        ' Base3D overrides this with EVectorComponents. All other types use the default enum.
        Return GetType(Globals.EDefaultComponent)
    End Function

    ''' <summary>
    ''' Returns the name of the type
    ''' </summary>
    ''' <returns>The type name in string format</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' This returns the type name, not the value. Use GetValueString or GetOutputString for the
        ' value.
        Return Me.GetType.Name
    End Function
#End Region

#Region "values and final calcs (i.e. formatting"

    ''' <summary>
    ''' Gets the value in output format with units
    ''' </summary>
    ''' <param name="bIncludeUnit">true(default) if the unit string is desired</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function GetValueString(Optional bIncludeUnit As Boolean = True) As String
        ' The placeholder "?" is returned by types that have no value to format.
        Return "?"
    End Function

    ''' <summary>
    ''' Exports a string using the symbol provided as input.
    ''' </summary>
    ''' <param name="unit">Unit to be used for the export string</param>
    ''' <returns>string containing the values and unit for export</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetOutputString(ByVal unit As String) As String
        ' Same placeholder as GetValueString, for types that cannot be exported.
        Return "?"
    End Function

    ''' <summary>
    ''' Extracts a value from a string into me
    ''' </summary>
    ''' <param name="s">string containing value and units (VALUE [UNIT])</param>
    ''' <remarks>Value and units must be separated by spaces</remarks>
    Public Overridable Sub ExtractValueFromString(ByRef s As String)
    End Sub

    ''' <summary>
    ''' Tests the value for validity
    ''' </summary>
    ''' <returns>returns TRUE if the value and unit are legal.</returns>
    ''' <remarks>
    ''' This is used primarily as a confirmation that this is a valid value i.e. not null.
    ''' </remarks>
    Public Overridable Function IsValid() As Boolean
        ' In the code shown, only UnknownType and its subclasses return False.
        Return True
    End Function

    ''' <summary>
    ''' Tests for initialization
    ''' </summary>
    ''' <returns>returns true if initialized</returns>
    ''' <remarks></remarks>
    Public Overridable Function IsInitialized() As Boolean
        ' Only UninitializedType returns False here.
        Return True
    End Function

#End Region

#Region "getting values"

    ''' <summary>
    ''' Gets value as a point object.
    ''' </summary>
    ''' <returns>"me" as a Point Object.  Throws an error if its not a point.		
    ''' </returns>
    ''' <remarks>Only defined for point types.  All others are invalid object types</remarks>
    Public Overridable Function GetPoint() As Point
        ' Only Point overrides this, so every other type throws.
        Throw New Exception("TYPE ERROR")
    End Function

    ''' <summary>
    ''' Gets value as a vector object.
    ''' </summary>
    ''' <returns>"me" as a vector Object.  Throws an error if its not a vector.		
    ''' </returns>
    ''' <remarks>Only defined for vector types.  Use GetPoint for points and use GetValue to get component values as doubles.</remarks>
    Public Overridable Function GetVector() As Vector
        ' Every type that does not override this throws.
        Throw New Exception("TYPE ERROR")
    End Function

    ''' <summary>
    ''' Gets the value for a one-dimensional object only
    ''' </summary>
    ''' <returns>value as a double regardless of the value of unit string for 1d-objects only</returns>
    ''' <remarks>
    ''' The unit used is the first unitstring in the array for that type
    ''' Implements GetValue(Element(0).unitString)
    ''' Defined for all numeric types. </remarks>
    Public Function GetValue() As Double
        ' The value is expressed in the first entry of the unit's UnitStrings.
        Return GetValue(GetUnit.UnitStrings(0))
    End Function

    ''' <summary>
    ''' Gets the value for a one-dimensional double only
    ''' </summary>
    ''' <param name="unitString">units value is currently in and will be returned as</param>
    ''' <returns>value as a double in the unit string indicated for 1d-objects only</returns>
    ''' <remarks>Defined for all numeric types.  Base types are numbers (ul), times (sec), Frequencies (hz), Angles (deg)
    ''' 										 For 1d-objects where GetComponent(i) is legal.  GetValue(string) should be legal as well.
    ''' For composite objects GetComponent(i) will provide the same value.  Returns INVALID for 3D points</remarks>
    ''' <example>
    ''' GetValue("sec") returns value of me in seconds
    ''' GetValue("min") returns value of me in mins
    ''' GetValue("hz") returns raw me value in hertz
    ''' GetValue("khz") returns value of me in khz
    ''' GetValue("s2") returns value of me/s2
    ''' GetValue("m/s2") returns value of me/s2 (automagically converts m to s)
    ''' GetValue("s3") returns raw me value in s3 (assuming me was originally in s3)
    ''' etc..
    ''' </example>
    Public Overridable Function GetValue(unitString As String) As Double
        ' NaN is the default, so non-numeric types give NaN rather than throwing.
        Return Double.NaN
    End Function

    ''' <summary>
    ''' Gets the position of "Me".  Point types only
    ''' </summary>
    ''' <param name="PlaneOrAxis">projected component of the position (EVectorProjection)</param>
    ''' <returns>unknown for all types but points</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetPosition(Optional ByVal PlaneOrAxis As Object = 0) As BaseType
        ' Only Point overrides this; it forwards to ProjectPlaneOrAxis.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Gets the euler angle for the sequence given
    ''' </summary>
    ''' <param name="sequence">euler sequence</param>
    ''' <returns>unknown by default</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetEulerAngle(ByVal sequence As Globals.EEulerSequence) As BaseType
        ' No type shown overrides this, so it yields Unknown.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Gets the direction of "Me"
    ''' </summary>
    ''' <returns>unknown by default</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetDirection() As BaseType
        ' Unknown unless a derived type supplies a direction.
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Projects bt onto "Me"
    ''' </summary>
    ''' <param name="bt">object to project</param>
    ''' <returns>unknown by default</returns>
    ''' <remarks></remarks>
    Public Overridable Function ProjectOntoMe(ByVal bt As BaseType) As BaseType
        ' Unknown unless a derived type defines a projection.
        Return UnknownType.Unknown
    End Function

#End Region

End Class
