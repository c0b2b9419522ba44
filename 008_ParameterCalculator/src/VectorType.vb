' Defines direction-like three-component quantities: Vector, with its geometry operations, and
' Moment, Force and Power, which differ only in default unit and XML tag. Each keeps a reference
' point in a field that its constructors set, defaulting to Unknown. Vector's Normalize switches
' the unit to Identity. Both AngleTo overloads return Unknown unless the two units match, so a
' normalized vector only compares with another normalized one. Vector's Copy keeps the current
' unit, while Clone and the Copy of the other three fall back to the default unit.
Option Strict On

Imports System.Math

''' <summary>
'''     Vector class for VBA-library Parameter Calculator.
''' </summary>
<System.Diagnostics.DebuggerDisplay("Vector X = {X}, Y = {Y} Z = {Z}")> Public Class Vector : Inherits Base3D

#Region " VARIABLES "
    ''' <summary>
    ''' Vectors reference point is always unknown.
    ''' </summary>
    Private ReadOnly MyReferencePoint As BaseType = UnknownType.Unknown

#End Region 'VARIABLES

#Region "PROPERTIES"

    ''' <summary>
    ''' Return Unknown-type, because it is not relevant for vectors.
    ''' </summary>
    Public Overrides ReadOnly Property ReferencePoint As BaseType
        Get
            Return MyReferencePoint
        End Get
    End Property

#End Region 'PROPERTIES

#Region "CONSTRUCTORS"

    ''' <summary>
    ''' Constructor: Create a cloned instance.
    ''' </summary>
    Public Overrides Function Clone(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double) As BaseType
        ' Uses the four-argument constructor, so the clone gets BaseUnit.Length even when this
        ' vector is normalized or in another unit.
        Return New Vector(xval, yval, zval, MyReferencePoint)
    End Function

    Public Overrides Function Copy() As BaseType
        ' Passes MyUnit, so a normalized vector keeps its Identity unit in the copy.
        Return New Vector(X, Y, Z, MyUnit, MyReferencePoint)
    End Function

    ''' <summary>
    ''' Constructor: Create an instance.
    ''' </summary>
    Public Sub New()
        MyBase.New(BaseUnit.Length)
        MyReferencePoint = UnknownType.Unknown
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double,
                   ByVal UnitString As String, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, UnitString) ' Make explicit call to Base3D class constructor to set or define Unit.
        MyReferencePoint = refPt
    End Sub

    ''' <summary>
    ''' Constructor: Create an instance with the given unit.
    ''' </summary>
    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double,
                   ByVal Unit As BaseUnit, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, Unit) ' Make explicit call to Base3D class constructor to set or define Unit.
        MyReferencePoint = refPt
    End Sub

    ''' <summary>
    ''' Constructor: Create an instance - default as length type.
    ''' </summary>
    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, BaseUnit.Length)
        MyReferencePoint = refPt
    End Sub

    ''' <summary>
    ''' Constructor: Create an instance - cloned from another instance.
    ''' </summary>
    Public Sub New(ByVal vec As Vector)
        MyBase.New(vec)
        ' Takes the source vector's reference point along with its components.
        MyReferencePoint = vec.MyReferencePoint
    End Sub

#End Region 'CONSTRUCTORS

#Region "Functions"

    Public Function Magnitude() As Length
        ' Euclidean norm of the raw components, wrapped in a Length built from the bare number, so
        ' the vector's own unit is not passed on; (3,4,0) gives 5.
        Return New Length(Math.Sqrt(X * X + Y * Y + Z * Z))
    End Function

#End Region 'Functions

#Region "Public Subs"

    ''' <summary>
    ''' Only the vector is normalized, units remain.
    ''' </summary>
    Public Overrides Sub Normalize()
        Dim norm As Double = Math.Sqrt(X * X + Y * Y + Z * Z)
        ' Components are divided in place, and a zero vector yields NaN in each since 0/0 is NaN.
        ' The unit change to Identity that follows makes the unit test in AngleTo fail against any
        ' vector still in a length unit.
        X /= norm : Y /= norm : Z /= norm
        'Set the unit to identity
        MyUnit = BaseUnit.Identity
    End Sub

#End Region ' Public Subs

#Region "FUNCTIONS"

    Public Function CrossProduct(ByVal other As BaseType) As BaseType
        If TypeOf other Is Vector Then
            Dim v As Vector = CType(other, Vector)
            ' Right-handed cross product: (1,0,0) × (0,1,0) gives (0,0,1), and swapping operands
            ' flips the sign.
            Dim cx As Double = Y * v.Z - Z * v.Y
            Dim cy As Double = Z * v.X - X * v.Z
            Dim cz As Double = X * v.Y - Y * v.X
            ' The result takes this vector's reference point and the default Length unit, whatever
            ' units the operands had.
            Return New Vector(cx, cy, cz, ReferencePoint)
        Else
            Return UnknownType.Unknown
        End If
    End Function

    Public Overrides Function Divide(ByVal Other As BaseType) As BaseType
        Return MyBase.Divide(Other)
    End Function

    Public Overrides Function GetDirection() As BaseType
        ' Returns this instance itself, so changes made through the result change this vector.
        Return Me
    End Function

    Public Overloads Overrides Function AngleTo(ByVal Other As BaseType, ByVal axis As BaseType) As BaseType
        ' Only the units of this vector and Other are compared; the axis may carry any unit since
        ' only its direction is used.
        If TypeOf Other Is Vector AndAlso TypeOf axis Is Vector AndAlso MyUnit = Other.GetUnit() Then
            Dim v As Vector = CType(Other, Vector)
            Dim axs As Vector = CType(axis, Vector)
            ' vRef is perpendicular to both the axis and this vector, and vRefOrtho = vRef × axis
            ' points along this vector's component perpendicular to the axis. If this vector is
            ' parallel to the axis, vRef is zero and normalizing gives NaN.
            Dim vRef As Vector = CType(axs.CrossProduct(Me), Vector)
            Dim vRefOrtho As Vector = CType(vRef.CrossProduct(axs), Vector)
            vRef.Normalize() : vRefOrtho.Normalize()
            ' Signed angle of Other around the axis, measured from this vector, in (−π, π];
            ' magnitudes cancel in Atan2. Example: this (1,0,0) with axis (0,0,1) gives vRef
            ' (0,1,0) and vRefOrtho (1,0,0), so Other (0,1,0) yields π/2 and (0,−1,0) yields −π/2.
            Dim alpha As Double = Math.Atan2(v.X * vRef.X + v.Y * vRef.Y + v.Z * vRef.Z,
                                             v.X * vRefOrtho.X + v.Y * vRefOrtho.Y + v.Z * vRefOrtho.Z)
            Return New Angle(alpha, "rad")
        Else
            Return UnknownType.Unknown
        End If
    End Function

    Public Overloads Overrides Function AngleTo(ByVal Other As BaseType) As BaseType
        If TypeOf Other Is Vector AndAlso MyUnit = Other.GetUnit() Then
            Dim v As Vector = CType(Other, Vector)
            ' Unsigned angle from the normalized dot product, so the result lies in [0, π] and
            ' does not depend on operand order. A zero-length operand makes cosAlpha NaN, which
            ' the range checks below leave unchanged.
            Dim cosAlpha As Double = (X * v.X + Y * v.Y + Z * v.Z) / (Math.Sqrt(X * X + Y * Y + Z * Z) *
                                                                      Math.Sqrt(v.X * v.X + v.Y * v.Y + v.Z * v.Z))
            'for avoiding run time error when value is out of range
            If cosAlpha > 1.0 Then
                ' Rounding can push the ratio just past 1, for example with two equal vectors, and
                ' Math.Acos returns NaN outside [−1, 1].
                cosAlpha = 1.0
            End If
            If cosAlpha < -1.0 Then
                cosAlpha = -1.0
            End If
            Dim alpha As Double = Math.Acos(cosAlpha)
            Return New Angle(alpha, "rad")
        Else
            Return UnknownType.Unknown
        End If
    End Function

    Public Overrides Function ProjectOntoMe(ByVal bt As BaseType) As BaseType
        If TypeOf bt Is Point OrElse TypeOf bt Is Vector Then
            ' Project onto vector that points in the same direction.
            Dim v As New Vector(Me) : v.Normalize()
            ' v is a unit copy of this vector, so v * bt is the length of bt along it, and
            ' multiplying back by v gives the projection; this vector's own length does not
            ' matter. Example: this (2,0,0) and bt (3,4,0) give (3,0,0). A Point is treated as its
            ' position from the origin.
            Return New Vector(CType(v * (v * bt), Vector))
        Else
            Return UnknownType.Unknown
        End If
    End Function

#End Region 'Functions

#Region "XML"

    Protected Overrides Function GetXMLRoot() As XElement
        Return New XElement(XName.Get("Vector", "")) ' An empty tag.
    End Function

#End Region 'XML

#Region "PARSER"

    Protected Overrides Function GetExportStringSymbol() As String
        ' "()" is the export delimiter shared by Vector, Moment, Force and Power; EulerAngle uses
        ' "<>".
        Return "()"
    End Function

#End Region 'PARSER

#Region "DRAWING"

    Public Overrides Overloads Function GetVector() As Vector
        Return Me
    End Function

#End Region 'DRAWING

End Class 'Vector

#Region "Moment"

''' <summary>
''' Moment value whose default unit is BaseUnit.Moment; Force and Power below follow the same layout
''' and differ only in unit and XML tag name.
''' </summary>
Public Class Moment : Inherits Base3D


#Region "PROPERTIES"

    ''' <summary>
    ''' Unlike Vector's field this is not ReadOnly, but only the constructors assign it, so the
    ''' reference point stays fixed after construction.
    ''' </summary>
    Private MyReferencePoint As BaseType = UnknownType.Unknown

    ''' <summary>
    ''' The ReferencePoint is always unknown.
    ''' </summary>
    Public Overrides ReadOnly Property ReferencePoint() As BaseType
        Get
            Return MyReferencePoint
        End Get
    End Property

#End Region 'PROPERTIES

#Region "CONSTRUCTORS"

    Public Sub New()
        MyBase.New(BaseUnit.Moment)
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double,
                   ByVal UnitString As String, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, UnitString)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, BaseUnit.Moment)
        MyReferencePoint = refPt
    End Sub

    ''' <summary>
    ''' Components come from moment through the base constructor, but the reference point comes from
    ''' refPt, so an existing moment can be attached to a new point.
    ''' </summary>
    Public Sub New(ByVal moment As Moment, ByVal refPt As BaseType)
        MyBase.New(moment)
        MyReferencePoint = refPt
    End Sub

    Public Overrides Function Clone(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double) As BaseType
        Return New Moment(xval, yval, zval, MyReferencePoint)
    End Function

    ''' <summary>
    ''' Copy rebuilds with BaseUnit.Moment rather than the current unit; the reference point is
    ''' carried over.
    ''' </summary>
    Public Overrides Function Copy() As BaseType
        Return New Moment(X, Y, Z, MyReferencePoint)
    End Function

#End Region 'CONSTRUCTORS

#Region "XML"

    Protected Overrides Function GetXMLRoot() As XElement
        Return New XElement(XName.Get("Moment", "")) ' An empty tag.
    End Function

#End Region 'XML

#Region "PARSER"

    Protected Overrides Function GetExportStringSymbol() As String
        Return "()"
    End Function

#End Region 'PARSER

#Region "CONVERSIONS"

    ''' <summary>
    ''' Narrows each component to Single for drawing and sets r to 0.
    ''' </summary>
    Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        x = CType(Me.X, Single)
        y = CType(Me.Y, Single)
        z = CType(Me.Z, Single)
        r = 0.0F
    End Sub

#End Region 'CONVERSIONS

End Class 'Moment

#End Region 'Moment

#Region "Force"

''' <summary>
''' Same layout as Moment, with BaseUnit.Force as the default unit and "Force" as the XML tag.
''' </summary>
Public Class Force : Inherits Base3D


#Region "PROPERTIES"

    Private MyReferencePoint As BaseType = UnknownType.Unknown

    ''' <summary>
    ''' The ReferencePoint is always unknown.
    ''' </summary>
    Public Overrides ReadOnly Property ReferencePoint() As BaseType
        Get
            Return MyReferencePoint
        End Get
    End Property

#End Region 'PROPERTIES

#Region "CONSTRUCTORS"

    Public Sub New()
        MyBase.New(BaseUnit.Force)
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double,
                   ByVal UnitString As String, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, UnitString)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, BaseUnit.Force)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal force As Force, ByVal refPt As BaseType)
        MyBase.New(force)
        MyReferencePoint = refPt
    End Sub

    Public Overrides Function Clone(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double) As BaseType
        Return New Force(xval, yval, zval, MyReferencePoint)
    End Function

    Public Overrides Function Copy() As BaseType
        ' As with Moment, Copy resets the unit to BaseUnit.Force and keeps the reference point.
        Return New Force(X, Y, Z, MyReferencePoint)
    End Function

#End Region 'CONSTRUCTORS

#Region "XML"

    Protected Overrides Function GetXMLRoot() As XElement
        Return New XElement(XName.Get("Force", "")) ' An empty tag.
    End Function

#End Region 'XML

#Region "PARSER"

    Protected Overrides Function GetExportStringSymbol() As String
        Return "()"
    End Function

#End Region 'PARSER

#Region "CONVERSIONS"

    Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        x = CType(Me.X, Single)
        y = CType(Me.Y, Single)
        z = CType(Me.Z, Single)
        r = 0.0F
    End Sub

#End Region 'CONVERSIONS

End Class 'Force

#End Region 'Force

#Region "Power"

''' <summary>
''' Same layout as Moment, with BaseUnit.Power as the default unit and "Power" as the XML tag.
''' </summary>
Public Class Power : Inherits Base3D


#Region "PROPERTIES"

    Private MyReferencePoint As BaseType = UnknownType.Unknown

    ''' <summary>
    ''' The ReferencePoint is always unknown.
    ''' </summary>
    Public Overrides ReadOnly Property ReferencePoint() As BaseType
        Get
            Return MyReferencePoint
        End Get
    End Property

#End Region 'PROPERTIES

#Region "CONSTRUCTORS"

    Public Sub New()
        MyBase.New(BaseUnit.Power)
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double,
                   ByVal UnitString As String, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, UnitString)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, BaseUnit.Power)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal power As Power, ByVal refPt As BaseType)
        MyBase.New(power)
        MyReferencePoint = refPt
    End Sub

    Public Overrides Function Clone(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double) As BaseType
        Return New Power(xval, yval, zval, MyReferencePoint)
    End Function

    Public Overrides Function Copy() As BaseType
        ' Copy resets the unit to BaseUnit.Power and keeps the reference point.
        Return New Power(X, Y, Z, MyReferencePoint)
    End Function

#End Region 'CONSTRUCTORS

#Region "XML"

    Protected Overrides Function GetXMLRoot() As XElement
        Return New XElement(XName.Get("Power", "")) ' An empty tag.
    End Function

#End Region 'XML

#Region "PARSER"

    Protected Overrides Function GetExportStringSymbol() As String
        Return "()"
    End Function

#End Region 'PARSER

#Region "CONVERSIONS"

    Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        x = CType(Me.X, Single)
        y = CType(Me.Y, Single)
        z = CType(Me.Z, Single)
        r = 0.0F
    End Sub

#End Region 'CONVERSIONS

End Class 'Power

#End Region 'Power
