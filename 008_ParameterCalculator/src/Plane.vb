' Represents a plane as a point on it plus a normal vector, and projects points and vectors onto
' it. Both non-default constructors normalize the normal, and ProjectOntoMe relies on that unit
' length to remove exactly the normal component. Clone returns Unknown and SetValue throws, so a
' plane cannot be built from bare numbers.
Option Strict On

Imports System.Math

''' <summary>
''' Plane class for VBA-library Parameter Calculator.
''' </summary>
Public Class Plane : Inherits BaseType

#Region "ATTRIBUTES"

    ''' <summary>
    ''' An plane has a point and a vector.
    ''' There is no ReferencePoint and Unit is length.
    ''' The Unit refers to the point and the vector.
    ''' </summary>
    Private MyPt As Point
    Private MyDir As Vector

#End Region 'ATTRIBUTES

#Region "PROPERTIES"

    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        Return UnknownType.Unknown
    End Function

    Public Overrides Sub SetValue(ByRef values As Double(), UnitString As String)
        Throw New Exception("NOT YET IMPLEMENTED")
    End Sub

    Public Overrides Function Copy() As BaseType
        Return New Plane(MyPt, MyDir)
    End Function

#End Region 'PROPERTIES

#Region "CONSTRUCTORS"

    Public Sub New()
        MyPt = New Point(0.0, 0.0, 0.0, "mm")
        ' (0,0,1) is already unit length, so Normalize is not called and the normal keeps the "mm"
        ' unit.
        MyDir = New Vector(0.0, 0.0, 1.0, "mm", MyPt)
    End Sub

    Public Sub New(ByVal pt1 As Point, ByVal pt2 As Point, ByVal pt3 As Point)
        Dim cp As New CrossProd
        ' The normal is (pt2 − pt1) × (pt3 − pt1), so point order sets its side: (0,0,0), (1,0,0),
        ' (0,1,0) give (0,0,1), and swapping the last two gives (0,0,−1). Collinear points give a
        ' zero vector, which Normalize turns into NaN components.
        Dim cpInput As BaseType() = {pt2 - pt1, pt3 - pt1}
        Me.MyDir = CType(cp.Calculate(cpInput, Nothing), Vector)
        MyDir.Normalize()
        MyPt = New Point(pt1)
    End Sub

    Public Sub New(ByVal pt As Point, ByVal normal As Vector)
        ' Copies are taken so that normalizing here and later changes to the caller's objects do
        ' not affect each other.
        MyPt = CType(pt.Copy, Point)
        MyDir = CType(normal.Copy, Vector)
        MyDir.Normalize()
    End Sub

#End Region 'CONSTRUCTORS

#Region "XML"

    Public Overrides Function ToXML() As XElement
        Dim root As New XElement(XName.Get("Plane", ""))
        ' <Plane></Plane>
        root.Add("")
        ' Add the two components of the plane.
        root.Add(MyPt.ToXML())
        root.Add(MyDir.ToXML())
        Return root
    End Function

#End Region 'XML

#Region "Functions"

    Public Overrides Function GetUnit() As BaseUnit
        Return BaseUnit.GetUnit("mm") 'Plane doesn't know any unit.
    End Function

    Public Overrides Function GetPosition(
      Optional ByVal PlaneOrAxis As Object = Globals.ELineRotation.X) As BaseType
        Return MyPt.GetPosition(PlaneOrAxis)
    End Function

    Public Overrides Function GetDirection() As BaseType
        Return MyDir
    End Function

    Public Overrides Function ProjectOntoMe(ByVal bt As BaseType) As BaseType
        If TypeOf bt Is Point Then
            ' Removes the point's offset along the unit normal, scaling MyDir by the scalar from
            ' (bt − MyPt) * MyDir; with MyPt at the origin and normal (0,0,1), point (1,2,5) maps
            ' to (1,2,0).
            Return bt - MyDir * ((bt - MyPt) * MyDir)
        ElseIf TypeOf bt Is Vector Then
            ' A vector has no position, so only its normal component is removed, with no offset by
            ' MyPt.
            Return bt - MyDir * (bt * MyDir)
        Else
            Return UnknownType.Unknown
        End If
    End Function

    Public Overrides Function GetOutputString(ByVal unit As String) As String
        Return "Pt: " & MyPt.GetOutputString(unit) & ", Normal: " & MyDir.GetOutputString(MyDir.GetUnit.ToString)
    End Function

#End Region 'Functions

#Region "DRAWING"
    Public Overrides Function GetPoint() As Point
        Return MyPt
    End Function

    Public Overrides Function GetVector() As Vector
        Return MyDir
    End Function

#End Region

End Class 'Plane
