Option Strict On

''' <summary>
''' Line class for VBA-library Parameter Calculator.
''' </summary>
Public Class Line : Inherits BaseType

#Region "ATTRIBUTES"

    ''' <summary>
    ''' An line has a point and a vector.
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

    Public Overrides Function Copy() As BaseType
        ' The constructor copies the point and the vector, so the copy shares no objects with
        ' this line.
        Return New Line(MyPt, MyDir)
    End Function

#End Region 'PROPERTIES

#Region "CONSTRUCTORS"

    Public Sub New()
        MyPt = New Point(0.0, 0.0, 0.0, "mm")
        MyDir = New Vector(1.0, 0.0, 0.0, "mm", MyPt)
    End Sub

    ''' <summary>
    ''' Create a new line with two points, the direction is in the sense pt1 -> pt2.
    ''' </summary>
    Public Sub New(ByVal pt1 As Point, ByVal pt2 As Point)
        MyPt = New Point(pt1)
        ' The direction is not normalised and has the length of pt2 - pt1. Equal points give a
        ' zero direction.
        MyDir = New Vector(CType(pt2 - pt1, Vector))
    End Sub

    ''' <summary>
    ''' Create a new line with a point pt and a direction vec.
    ''' </summary>
    Public Sub New(ByVal pt As Point, ByVal vec As Vector)
        MyPt = New Point(pt)
        MyDir = New Vector(vec)
    End Sub

#End Region 'CONSTRUCTORS

#Region "XML"

    ''' <summary>
    ''' Return an XElement, it represents the line and can be added to a XDocument to obtain a valid XML-file with the
    ''' line as root.
    ''' </summary>
    Public Overrides Function ToXML() As XElement
        Dim root As XElement = New XElement(XName.Get("Line", ""))
        ' <Line></Line>
        root.Add("")
        ' Add the two components of the line.
        root.Add(MyPt.ToXML())
        root.Add(MyDir.ToXML())
        Return root
    End Function

#End Region 'XML

#Region "Functions"

    Public Overrides Sub SetValue(ByRef values As Double(), UnitString As String)
        Throw New Exception("NOT YET IMPLEMENTED")
    End Sub

    Public Overrides Function GetProjectionEnum() As Type
        Return GetType(Globals.ELineProjection)
    End Function

    Public Overrides Function GetUnit() As BaseUnit
        Return BaseUnit.GetUnit("mm") 'Line doesn't know any unit.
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
            ' The direction is normalised on a copy, so MyDir keeps its length.
            Dim dir As BaseType = MyDir.Copy()
            dir.Normalize()
            Dim pt As Point = CType(bt, Point)
            ' This gives the foot of the perpendicular from pt. For example, a line through
            ' the origin along (2,0,0) and pt = (3,4,0) give (3,0,0).
            Return MyPt + dir * ((pt - MyPt) * dir)
        Else
            Return UnknownType.Unknown
        End If
    End Function

    Public Overrides Function ProjectPlaneOrAxis(
      Optional ByVal PlaneOrAxis As Object = Globals.ELineRotation.X) As BaseType
        Select Case CType(PlaneOrAxis, Globals.ELineProjection)
            Case Globals.ELineProjection.XY
                Return New Line(New Point(MyPt.X, MyPt.Y, 0.0), New Vector(MyDir.X, MyDir.Y, 0.0, MyDir.ReferencePoint))
            Case Globals.ELineProjection.XZ
                Return New Line(New Point(MyPt.X, 0.0, MyPt.Z), New Vector(MyDir.X, 0.0, MyDir.Z, MyDir.ReferencePoint))
            Case Globals.ELineProjection.YZ
                Return New Line(New Point(0.0, MyPt.Y, MyPt.Z), New Vector(0.0, MyDir.Y, MyDir.Z, MyDir.ReferencePoint))
        End Select
        ' Any other value returns this line itself, not a copy.
        Return Me
    End Function

    Public Overrides Function GetOutputString(ByVal unit As String) As String
        ' Only the point uses the requested unit. The direction is printed in its own unit.
        Return "Pt: " & MyPt.GetOutputString(unit) & ", Dir: " & MyDir.GetOutputString(MyDir.GetUnit.ToString)
    End Function

#End Region 'Functions

#Region "DRAWING"
    ''' <summary>
    ''' Both drawing getters return the internal objects, so changes made through them alter the
    ''' line.
    ''' </summary>
    Public Overrides Function GetPoint() As Point
        Return MyPt
    End Function

    Public Overrides Function GetVector() As Vector
        Return MyDir
    End Function

#End Region

End Class 'Line
