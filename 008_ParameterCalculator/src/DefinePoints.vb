Imports System.Xml.Linq

''' <summary>
''' The three scalar arguments become X, Y and Z in that order.
''' </summary>
Friend Class DefinePointABC
    Inherits BaseFunction
    'Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Point(argList(0).GetValue, argList(1).GetValue, argList(2).GetValue)
    End Function
End Class

Friend Class DefinePointInSegment
    Inherits BaseFunction
    'Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' The three values form a local point, which is handed to argList(3).Divide.
        Return argList(3).Divide(New Point(argList(0).GetValue, argList(1).GetValue, argList(2).GetValue))
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)

        ' The XML traces the path axis by axis. Example: (10,20,30) is built from (10,0,0), then
        ' (10,20,0), then (10,20,30). Each leg starts from the previous one, and the first starts
        ' from argList(3).GetPosition(0).
        Dim x As Point = New Point(argList(0).GetValue, 0, 0)
        Dim Xy As Point = New Point(argList(0).GetValue, argList(1).GetValue, 0)
        Dim p As Point = New Point(argList(0).GetValue, argList(1).GetValue, argList(2).GetValue)
        x = argList(3).Divide(x)
        Xy = argList(3).Divide(Xy)
        p = argList(3).Divide(p)
        xe.Add((x - argList(3).GetPosition(0)).ToXML)
        xe.Add((Xy - x).ToXML)
        xe.Add((p - Xy).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePoint
    Inherits BaseFunction
    'Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Point(argList(0).GetPoint + argList(1).GetVector)
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        'We flip the signs on the vector here!!!!

        Dim v = argList(1).GetVector
        v = New Vector(v.X, v.Y, v.Z, argList(0))

        xe.Add(v.ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePointHalf
    Inherits BaseFunction
    'Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Midpoint: for example, (0,0,0) and (2,4,6) give (1,2,3).
        Return argList(0).Plus(argList(1)).Divide(2)
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        ' One entry is written per input, giving the difference between the result and that input.
        xe.Add((res - argList(0)).ToXML)
        xe.Add((res - argList(1)).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePointThird
    Inherits BaseFunction
    'Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0).Plus(argList(1)).Plus(argList(2)).Divide(3)
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        xe.Add((res - argList(0)).ToXML)
        xe.Add((res - argList(1)).ToXML)
        xe.Add((res - argList(2)).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePointQuarter
    Inherits BaseFunction
    'Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0).Plus(argList(1)).Plus(argList(2)).Plus(argList(3)).Divide(4)
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        xe.Add((res - argList(0)).ToXML)
        xe.Add((res - argList(1)).ToXML)
        xe.Add((res - argList(2)).ToXML)
        xe.Add((res - argList(3)).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePointBetween
    Inherits BaseFunction
    'Defines a point a certain distance from one point towards another
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        'argList(0) is a distance
        'argList(1) is the start point
        'argList(2) is the end point
        Dim v As BaseType = argList(2).GetPoint - argList(1).GetPoint
        v.Normalize()
        Return argList(1).GetPoint + v.Mult(argList(0))
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        xe.Add((res - argList(1)).ToXML) 'This is actually the start point
        xe.Add((res - argList(2)).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePointAlong
    Inherits BaseFunction
    'Defines a point along a given vector direction some distance from a starting point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        'argList(0) is a distance
        'argList(1) is the start point
        'argList(2) is a vector displacement from the start point
        Dim v As Vector = argList(2).GetVector
        ' Normalizing makes the result independent of the vector's length. Example: start (0,0,0),
        ' vector (0,0,5) and distance 2 give (0,0,2).
        v.Normalize()
        Return argList(1).GetPoint + v.Mult(argList(0))
    End Function
    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        xe.Add((res - argList(1)).ToXML) 'This is actually the start point
        xe.Add((res - argList(2)).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class DefinePointPlaneLineIntersection
    Inherits BaseFunction
    'Point
    'Returns the point at the intersection of a plane and line.  
    'From method referenced by tag from page: https://studiofreya.com/3d-math-and-physics/simple-aabb-vs-segment-collision/
    'We need to solve the eqn for the line P=P0+Vt, plug that into the eqn for the plane, solve for and evaluate t, then plug the value of t into the line eqn to obtain P
    '(P-P0)*N=0 where P0 is a point on the plane and N is the plane normal.  
    'P=Pt+V(t)
    '(P+V(t)-P0)*N=0
    't((-V).N)=(P-P0).N
    'Multiply both sides by -V
    'tI=(-V)(P-P0).N         *(-V)
    'I=[(-tv)x(-v)]+v(P0.N)
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Solves t = -((Pt - P0)·N) / (V·N) and returns Pt + tV. Example: the plane z = 0 with N =
    ''' (0,0,1), and a line through (1,2,5) along (0,0,1), give t = -5 and the point (1,2,0).
    ''' </summary>
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        'argList(0) is the plane
        'argList(1) is the line
        Dim N = argList(0).GetVector
        Dim V = argList(1).GetVector
        Dim P0 = argList(0).GetPoint
        Dim Pt = argList(1).GetPoint


        ' The first column is -V. The other two columns are nonzero vectors perpendicular to N, so
        ' the first entry of the solution is t.
        Dim m As System.Windows.Media.Media3D.Matrix3D = System.Windows.Media.Media3D.Matrix3D.Identity
        m.M11 = -V.X : m.M21 = -V.Y : m.M31 = -V.Z
        ' The general columns (0,Nz,-Ny) and (-Nz,0,Nx) both lie along Z when Nz is 0, so N on the
        ' X axis, and any other N with Nz = 0, use separate columns.
        If N.Y = 0 AndAlso N.Z = 0 Then
            m.M22 = -N.X : m.M33 = N.X
        ElseIf N.Z = 0 Then
            m.M12 = N.Y : m.M22 = -N.X : m.M33 = -N.Y
        Else
            m.M22 = N.Z : m.M32 = -N.Y : m.M13 = -N.Z : m.M33 = N.X
        End If

        ' Invert throws when the matrix is singular, which happens when the line is parallel to
        ' the plane (V·N = 0). That case returns a NaN point.
        Try
            m.Invert()
        Catch ex As System.Exception
            Return New Point(Double.NaN, Double.NaN, Double.NaN)
        End Try
        Dim P0Pt = New System.Windows.Media.Media3D.Vector3D(Pt.X - P0.X, Pt.Y - P0.Y, Pt.Z - P0.Z)
        ' First row of the inverse times (Pt - P0), which gives t.
        Dim t = m.M11 * P0Pt.X + m.M12 * P0Pt.Y + m.M13 * P0Pt.Z
        Return New Point(Pt.X + t * V.X, Pt.Y + t * V.Y, Pt.Z + t * V.Z)

    End Function
End Class

''' <summary>
''' The result lies at distance radius from I, in the plane through I, J and K.
''' </summary>
Friend Class DefineChord
    Inherits BaseFunction
    'Point
    'Returns true point closest to a given point in a cluster of three

    Dim I As Point
    Dim J As Point
    Dim K As Point
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Dim nRes As New Point
        'argList(0) is the radius
        Dim radius As Double = argList(0).GetValue
        'argList(1) is the first point
        I = argList(1).GetPoint
        J = argList(2).GetPoint
        K = argList(3).GetPoint

        ' mult1 is the distance back along IJ and sqrt(t2) the distance sideways, so their squares
        ' sum to r². Example: r = 3 and |IJ| = 9 give mult1 = 1 and t2 = 8.
        Dim r2 = radius * radius
        Dim IJ As Vector = I - J
        Dim fi1 As Vector = CType(K - I, Vector).CrossProduct(IJ)
        fi1 = fi1.CrossProduct(IJ)
        fi1.Normalize()
        Dim mult1 = r2 / IJ.Magnitude.MyDouble
        Dim t2 = r2 - mult1 * mult1
        ' When |IJ| is smaller than the radius, t2 is negative and the result stays as New Point.
        If t2 >= 0 Then
            IJ.Normalize()
            nRes = I + fi1.Mult(Math.Sqrt(t2)) - IJ.Mult(mult1)
        End If
        Return nRes
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        xe.Add((I - res).ToXML)
        xe.Add((J - res).ToXML)
        xe.Add((K - res).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

''' <summary>
''' The projection itself is done by argList(1).ProjectOntoMe. The XML records the projecting object
''' and the offset between the point and its projection.
''' </summary>
Friend Class PointProject
    Inherits BaseFunction
    'Point
    'Vector
    'Projects a point onto a line or plane
    'Returns the line defined by the xyz system onto the plane 
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        'argList(0)= the point to project
        'arglist(1)= the vector that defines the projecting plane
        Return argList(1).ProjectOntoMe(argList(0))
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)
        xe.Add(argList(1).ToXML)
        xe.Add((res - argList(0)).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

''' <summary>
''' Same calculation as PointProject, but without an AddXML override, so only the result is written.
''' </summary>
Friend Class VectorProject
    Inherits BaseFunction
    'Vector
    'Projects a point onto a line or plane
    'Returns the line defined by the xyz system onto the plane 
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        'argList(0)= the point to project
        'arglist(1)= the vector that defines the projecting plane
        Return argList(1).ProjectOntoMe(argList(0))
    End Function
End Class
