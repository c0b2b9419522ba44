' Holds three angles and can derive them from a rotation matrix for one of six axis orderings. The
' matrix constructor picks an index permutation from the shared mi table and a sign from dir. It
' extracts the middle angle first, then the outer two, and converts all three from radians to
' degrees. Clone and Copy rebuild with the default angle unit and carry the reference point over.
Option Strict On

Imports System.Math
Imports MatrixLibrary

''' <summary>
''' EulerAngle class for VBA-library Parameter Calculator.
''' </summary>
<System.Diagnostics.DebuggerDisplay("EulerAngle X = {X}, Y = {Y} Z = {Z}")> Public Class EulerAngle : Inherits Base3D

#Region "ATTRIBUTES"

    ''' <summary>
    ''' EulerAngle reference point is always unknown.
    ''' </summary>
    Private ReadOnly MyReferencePoint As BaseType = UnknownType.Unknown

#End Region 'ATTRIBUTES

#Region "PROPERTIES"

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
        Return New EulerAngle(xval, yval, zval, MyReferencePoint)
    End Function

    Public Overrides Function Copy() As BaseType
        ' Copy passes no unit, so the result gets BaseUnit.Angle even if this instance was built
        ' from another unit string.
        Return New EulerAngle(X, Y, Z, MyReferencePoint)
    End Function

    Public Sub New()
        MyBase.New(BaseUnit.Angle)
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double,
                   ByVal UnitString As String, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, UnitString)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal xval As Double, ByVal yval As Double, ByVal zval As Double, ByVal refPt As BaseType)
        MyBase.New(xval, yval, zval, BaseUnit.Angle)
        MyReferencePoint = refPt
    End Sub

    Public Sub New(ByVal angle As EulerAngle, ByVal refPt As BaseType)
        MyBase.New(angle)
        MyReferencePoint = refPt
    End Sub

    ''' <summary>
    ''' For creating an EulerAngle from a matrix.
    ''' </summary>
    Public Sub New(ByVal m As Matrix, ByVal s As Globals.EEulerSequence)
        MyBase.New(BaseUnit.Angle)
        ' CInt(s) must be 0 to 5 because it indexes the six rows of mi and dir; any other value
        ' throws IndexOutOfRangeException.
        Dim i As Integer = CInt(s)
        Dim ix As Integer = mi(i, 0), iy As Integer = mi(i, 1), iz As Integer = mi(i, 2)
        ' r is the cosine magnitude of the middle angle, taken from two entries of row ix; for the
        ' identity matrix r = 1 and all three angles come out 0.
        Dim r As Double = Sqrt(m(ix, ix) * m(ix, ix) + m(ix, iy) * m(ix, iy))
        Me.Y = Math.Atan2(dir(i) * m(ix, iz), r)
        ' When r is about zero the middle angle is ±90 degrees and the outer two cannot be told
        ' apart, so Z is fixed at 0 and the whole remaining rotation goes into X, read from other
        ' matrix entries.
        If r > 0.0000000000001 Then
            Me.X = Math.Atan2(-dir(i) * m(iy, iz), m(iz, iz))
            Me.Z = Math.Atan2(-dir(i) * m(ix, iy), m(ix, ix))
        Else
            Me.X = Math.Atan2(dir(i) * m(iz, iy), m(iy, iy))
            Me.Z = 0.0
        End If
        ' Atan2 returns radians in (-π, π], so each angle ends in (-180, 180] degrees.
        Me.X = Me.X * 180.0 / PI
        Me.Y = Me.Y * 180.0 / PI
        Me.Z = Me.Z * 180.0 / PI
    End Sub

    Private Shared ReadOnly mi As Integer(,) =
        {{0, 1, 2}, {0, 2, 1}, {1, 0, 2}, {1, 2, 0}, {2, 0, 1}, {2, 1, 0}}
    ''' <summary>
    ''' dir is -1 for the cyclic orderings {0,1,2}, {1,2,0}, {2,0,1} and +1 for the other three, so
    ''' one set of Atan2 formulas serves both kinds of ordering.
    ''' </summary>
    Private Shared ReadOnly dir As Double() = {-1, 1, 1, -1, -1, 1}

#End Region 'CONSTRUCTORS

#Region "XML"

    Protected Overrides Function GetXMLRoot() As XElement
        Return New XElement(XName.Get("EulerAngle", "")) ' An empty tag.
    End Function

#End Region 'XML

#Region "PARSER"

    Protected Overrides Function GetExportStringSymbol() As String
        Return "<>"
    End Function

#End Region 'PARSER

#Region "DRAWING"

    ''' <summary>
    ''' Narrows each angle to Single for drawing; the fourth output r is always 0.
    ''' </summary>
    Public Overrides Sub ToC3D(ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef r As Single)
        x = CType(Me.X, Single)
        y = CType(Me.Y, Single)
        z = CType(Me.Z, Single)
        r = 0.0F
    End Sub

#End Region 'DRAWING

End Class 'EulerAngle
