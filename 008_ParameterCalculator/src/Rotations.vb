#Region "Functions dealing with rotations calculations"


''' <summary>
''' Function which rotates an object into a new frame
''' </summary>
''' <remarks></remarks>
Friend Class RotateToSegment
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' argList(0) is the segment and argList(1) the object, so the object is the receiver
        ' of Mult.
        Return argList(1).Mult(argList(0))
    End Function
End Class

''' <summary>
''' Function which rotates an object out of a new frame
''' </summary>
''' <remarks></remarks>
Friend Class RotateFromSegment
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Uses the same argument order as RotateToSegment, with Divide in place of Mult.
        Return argList(1).Divide(argList(0))
    End Function
End Class
#End Region

#Region "Functions dealing with objects defining rotation and translation matrices"

''' <summary>
''' Function which defines a vector
''' </summary>
''' <remarks></remarks>
Friend Class DefineVector
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' The result points from the first point to the second.
        Return argList(1).GetPoint - argList(0).GetPoint
    End Function
End Class

''' <summary>
''' Function which defines a line by two points
''' </summary>
''' <remarks></remarks>
Friend Class DefineLine
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Line(argList(0).GetPoint, argList(1).GetPoint)
    End Function
End Class


''' <summary>
''' Function which defines a line by a point and a vector
''' </summary>
''' <remarks></remarks>
Friend Class DefineLineVector
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Line(argList(0).GetPoint, argList(1).GetVector)
    End Function
End Class

''' <summary>
''' Function which defines a line as the line defined by the intersection of two planes
''' </summary>
''' <remarks></remarks>
Friend Class DefineLinePlane
    Inherits BaseFunction

    ''' <summary>
    ''' Any invalid point or normal makes the result Unknown, so no partial line is ever built.
    ''' </summary>
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        '
        ' The method for calculating is as follows:
        ' - The direction of the line is the cross product of the normal vectors of the two planes
        ' - Find the lines defined by the normal vectors and pointing in the same direction as the respective normals
        '   but passing through the origin
        ' - Find the points of intersection of these lines
        ' - Construct a vector between these two points (which will also be orthogonal to the line of intersection of these two planes)
        ' - The center of this vector is the point on the line of intersection
        '
        ' Finding the points of intersection of the line defined by the normal and the line defined by the two point intercepts
        '               A((d/a),0,(d/c)) + lamda1 * l_vect1
        '               A((d/b),(d/c),0) + lamda2 * l_vect2
        ' Requires the solution of lamda1 * l_vect1 + A = lamda2 * l_vect2 + B
        ' This is done by evaluting when each of the nine terms is zero
        '
        Dim A As Point = argList(0).GetPoint
        Dim B As Point = argList(1).GetPoint
        Dim l_vect1 As Vector = argList(0).GetVector
        Dim l_vect2 As Vector = argList(1).GetVector
        If A.IsValid AndAlso B.IsValid AndAlso l_vect1.IsValid AndAlso l_vect2.IsValid Then
            Dim d1, d2 As Double
            ' Each plane is taken as n·x + d = 0, so d is minus the dot product of the normal
            ' with the plane's point. Example: point (0,0,5) and normal (0,0,1) give d = -5.
            d1 = -A.Mult(l_vect1).GetValue
            d2 = -B.Mult(l_vect2).GetValue
            ' Normalizing makes the 1000 and 2000 factors below true lengths along the line,
            ' independent of the normals' sizes. Parallel planes give a zero cross product
            ' here.
            Dim l_vect As Vector = l_vect1.CrossProduct(l_vect2)
            l_vect.Normalize()
            ' Solves both plane equations with z = 0 by Cramer's rule, so a_12 is x and b_12
            ' is y where the line crosses the XY plane. The next pairs do the same with y = 0
            ' (a_13 is x, b_13 is z) and with x = 0 (a_23 is y, b_23 is z).
            Dim a_12 As Double = (d2 * l_vect1.Y - d1 * l_vect2.Y) / (l_vect1.X * l_vect2.Y - l_vect2.X * l_vect1.Y)
            Dim b_12 As Double = (d2 * l_vect1.X - d1 * l_vect2.X) / (l_vect2.X * l_vect1.Y - l_vect1.X * l_vect2.Y)
            Dim a_13 As Double = (d2 * l_vect1.Z - d1 * l_vect2.Z) / (l_vect1.X * l_vect2.Z - l_vect2.X * l_vect1.Z)
            Dim b_13 As Double = (d2 * l_vect1.X - d1 * l_vect2.X) / (l_vect2.X * l_vect1.Z - l_vect1.X * l_vect2.Z)
            Dim a_23 As Double = (d2 * l_vect1.Z - d1 * l_vect2.Z) / (l_vect1.Y * l_vect2.Z - l_vect2.Y * l_vect1.Z)
            Dim b_23 As Double = (d2 * l_vect1.Y - d1 * l_vect2.Y) / (l_vect2.Y * l_vect1.Z - l_vect1.Y * l_vect2.Z)
            ' Each sum is the squared distance from the origin of one crossing. A line nearly
            ' parallel to a coordinate plane has a near-zero denominator there and a far-away
            ' crossing, so the smallest sum picks the best-conditioned solution.
            Dim a_sum12 As Double = a_12 * a_12 + b_12 * b_12
            Dim a_sum13 As Double = a_13 * a_13 + b_13 * b_13
            Dim a_sum23 As Double = a_23 * a_23 + b_23 * b_23
            Dim p As Point 'The point on the two lines
            ' Comparisons are strict, so the XY crossing is used only when it is strictly
            ' nearest, and a tie between the other two goes to the x = 0 crossing.
            If a_sum12 < a_sum13 AndAlso a_sum12 < a_sum23 Then
                p = New Point(a_12, b_12, 0)
            ElseIf a_sum13 < a_sum23 Then
                p = New Point(a_13, 0, b_13)
            Else
                p = New Point(0, a_23, b_23)
            End If
            Dim line As New Line(p, l_vect)
            ' A and B are projected onto the line and their midpoint becomes the centre of the
            ' result. The result starts 1000 units back along the unit direction and spans
            ' 2000 units. Example: midpoint (0,0,0) and direction (0,0,1) give start
            ' (0,0,-1000) and end (0,0,1000).
            Return New Line(( _
             line.ProjectOntoMe(A).Plus(line.ProjectOntoMe(B)).Divide(2) _
            ).Minus(l_vect.Mult(1000)).GetPoint, l_vect.Mult(2000).GetVector)
        Else
            Return UnknownType.Unknown
        End If
    End Function
End Class

''' <summary>
''' Function which defines a plane by three points
''' </summary>
''' <remarks></remarks>
Friend Class DefinePlane
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Plane(argList(0).GetPoint, argList(1).GetPoint, argList(2).GetPoint)
    End Function
End Class

''' <summary>
''' Function which defines a plane by a point and a normal vector
''' </summary>
''' <remarks></remarks>
Friend Class DefinePlaneNormal
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Plane(argList(0).GetPoint, argList(1).GetVector)
    End Function
End Class

''' <summary>
''' Base class for functions which define segments
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class DefineSegment
    Inherits BaseFunction

    ''' <summary>
    ''' A plain DefineSegment yields Unknown; only subclasses build segments.
    ''' </summary>
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' True for every subclass, which marks their results as segments.
    ''' </summary>
    Public Overrides ReadOnly Property IsSegment() As Boolean
        Get
            Return True
        End Get
    End Property
End Class

''' <summary>
''' Defines a Segment in the XZ plane
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentXZ
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' The origin is the first argument, the first axis points toward the second and the
        ' second axis toward the third. The variants differ only in the segment-type flag.
        Return New Segment(argList(0).GetPoint, _
                           argList(1).Minus(argList(0)).GetVector, _
                           argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.XZ)
    End Function
End Class

''' <summary>
''' Defines a Segment in the XY plane
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentXY
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).Minus(argList(0)).GetVector, _
                           argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.XY)
    End Function

End Class

''' <summary>
''' Defines a Segment in the YZ plane
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentYZ
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).Minus(argList(0)).GetVector, _
                           argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.YZ)
    End Function
End Class

''' <summary>
''' Defines a Segment in the YX plane
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentYX
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).Minus(argList(0)).GetVector, _
                   argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.YX)
    End Function
End Class

''' <summary>
''' Defines a Segment in the ZX plane
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentZX
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).Minus(argList(0)).GetVector, _
                   argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.ZX)
    End Function
End Class

''' <summary>
''' Defines a Segment in the ZY plane
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentZY
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).Minus(argList(0)).GetVector, _
                   argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.ZY)
    End Function
End Class

#Region "Functions for defining segments"
''' <summary>
''' Defines a segment in the XZ plane using one point and two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentVecXZ
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' In the Vec variants the second and third arguments are already axis vectors, not
        ' points.
        Return New Segment(argList(0), _
                           argList(1).GetVector, _
                   argList(2).GetVector, Globals.ESegmentType.XZ)
    End Function
End Class

''' <summary>
''' Defines a segment in the XY plane using one point and two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentVecXY
    Inherits DefineSegment
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).GetVector, _
                   argList(2).GetVector, Globals.ESegmentType.XY)
    End Function

End Class

''' <summary>
''' Defines a segment in the YZ plane using one point and two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentVecYZ
    Inherits DefineSegment
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).GetVector, _
                   argList(2).GetVector, Globals.ESegmentType.YZ)
    End Function
End Class

''' <summary>
''' Defines a segment in the YX plane using one point and two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentVecYX
    Inherits DefineSegment
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).GetVector, _
                   argList(2).GetVector, Globals.ESegmentType.YX)
    End Function
End Class
''' <summary>
''' Defines a segment in the ZX plane using one point and two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentVecZX
    Inherits DefineSegment
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).GetVector, _
                   argList(2).GetVector, Globals.ESegmentType.ZX)
    End Function
End Class
''' <summary>
''' Defines a segment in the ZY plane using one point and two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentVecZY
    Inherits DefineSegment
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return New Segment(argList(0), _
                           argList(1).GetVector, _
                   argList(2).GetVector, Globals.ESegmentType.ZY)
    End Function
End Class

''' <summary>
''' Defines a progression frame in the XZ plane
''' The x-axis is defined to be aligned with the moving direction at the given point
''' </summary>
''' <remarks></remarks>
Friend Class DefineProgressionFrameX
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Dim v As Vector = argList(1).GetVector
        ' Picks the lab axis nearest the velocity in the XY plane. The four outcomes are the
        ' lab X/Y pair turned about Z by 0, 90, 180 or 270 degrees, so the frame's handedness
        ' never changes. Equal |X| and |Y|, including zero velocity, go to the Y branch.
        If Math.Abs(v.X) > Math.Abs(v.Y) Then
            'Hmm, moving mostly "horizontally" through the frame? Then use the plain y- and x-axes
            If v.X > 0 Then
                ' Axes are 100 units long; only their directions come from the lab axes.
                Return New Segment(argList(0), Globals.LabXAxis.Mult(100), Globals.LabYAxis.Mult(100), Globals.ESegmentType.XZ)
            Else
                Return New Segment(argList(0), Globals.LabXAxis.Mult(-100), Globals.LabYAxis.Mult(-100), Globals.ESegmentType.XZ)
            End If
        Else
            'Moving more vertically
            If v.Y > 0 Then
                Return New Segment(argList(0), Globals.LabYAxis.Mult(100), Globals.LabXAxis.Mult(-100), Globals.ESegmentType.XZ)
            Else
                Return New Segment(argList(0), Globals.LabYAxis.Mult(-100), Globals.LabXAxis.Mult(100), Globals.ESegmentType.XZ)
            End If
        End If
    End Function
End Class

''' <summary>
''' Defines a progression frame in the YZ plane
''' The y-axis is defined to be aligned with the moving direction at the given point
''' </summary>
''' <remarks></remarks>
Friend Class DefineProgressionFrameY
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Dim v As Vector = argList(1).GetVector
        ' Gives the same four turned frames as DefineProgressionFrameX. Here, equal |X| and
        ' |Y|, including zero velocity, go to the X branch.
        If Math.Abs(v.X) < Math.Abs(v.Y) Then
            'Hmm, moving mostly "horizontally" through the frame? Then use the plain y- and x-axes
            If v.Y > 0 Then
                Return New Segment(argList(0), Globals.LabYAxis.Mult(100), Globals.LabXAxis.Mult(-100), Globals.ESegmentType.YZ)
            Else
                Return New Segment(argList(0), Globals.LabYAxis.Mult(-100), Globals.LabXAxis.Mult(100), Globals.ESegmentType.YZ)
            End If
        Else
            'Moving more vertically
            If v.X > 0 Then
                Return New Segment(argList(0), Globals.LabXAxis.Mult(100), Globals.LabYAxis.Mult(100), Globals.ESegmentType.YZ)
            Else
                Return New Segment(argList(0), Globals.LabXAxis.Mult(-100), Globals.LabYAxis.Mult(-100), Globals.ESegmentType.YZ)
            End If
        End If
    End Function
End Class
#End Region

''' <summary>
''' Function which defines a local frame for a group of four defined points
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentLSQ
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' avg is the centroid of the four markers.
        Dim avg As BaseType = argList(0).Plus(argList(1)).Plus(argList(2)).Plus(argList(3)).Divide(4)
        Dim Cov(0 To 2, 0 To 2) As Double
        Dim Trans(0 To 2, 0 To 2) As Double
        Dim s(0 To 2) As Double
        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                Cov(i, j) = 0
                For k As Integer = 0 To 3
                    Cov(i, j) += (argList(k).GetComponent(i) - avg.GetComponent(i)) * (argList(k).GetComponent(j) - avg.GetComponent(j))
                Next
                ' Divides by 4, the marker count, giving the population covariance.
                Cov(i, j) /= 4.0
            Next
        Next
        ' Jacobi rotations turn Cov diagonal (ten sweeps are ample for 3 x 3). Trans gathers them,
        ' so its columns become the eigenvectors, and s the eigenvalues, the spread along each.
        For i As Integer = 0 To 2
            Trans(i, i) = 1
        Next
        For sweep As Integer = 1 To 10
            For p As Integer = 0 To 1
                For q As Integer = p + 1 To 2
                    If Cov(p, q) <> 0 Then
                        Dim theta As Double = 0.5 * Math.Atan2(2 * Cov(p, q), Cov(q, q) - Cov(p, p))
                        Dim c As Double = Math.Cos(theta), sn As Double = Math.Sin(theta)
                        For k As Integer = 0 To 2
                            Dim kp As Double = Cov(k, p), kq As Double = Cov(k, q)
                            Cov(k, p) = c * kp - sn * kq : Cov(k, q) = sn * kp + c * kq
                        Next
                        For k As Integer = 0 To 2
                            Dim pk As Double = Cov(p, k), qk As Double = Cov(q, k)
                            Cov(p, k) = c * pk - sn * qk : Cov(q, k) = sn * pk + c * qk
                            Dim tp As Double = Trans(k, p), tq As Double = Trans(k, q)
                            Trans(k, p) = c * tp - sn * tq : Trans(k, q) = sn * tp + c * tq
                        Next
                    End If
                Next
            Next
        Next
        For i As Integer = 0 To 2
            s(i) = Cov(i, i)
        Next
        ' The first axis is the eigenvector of the largest eigenvalue (the main direction of the
        ' points), the second that of the next largest.
        Dim order() As Integer = New Integer() {0, 1, 2}.OrderByDescending(Function(i) s(i)).ToArray()
        Dim Xx As New Vector(Trans(0, order(0)), Trans(1, order(0)), Trans(2, order(0)), avg)
        Dim Xy As New Vector(Trans(0, order(1)), Trans(1, order(1)), Trans(2, order(1)), avg)
        Dim AP As Vector = argList(1).Minus(argList(0)).GetVector  ' Align Principal Direction so as to 'safely' construct outward oriented axes
        ' Flips Xx when it points against the normal (B − A) × (C − A) of the first three
        ' markers.
        If AP.CrossProduct(argList(2).Minus(argList(0))).Mult(Xx).GetValue < 0 Then Xx = Xx.Negate(Globals.ENegateValues.NNN)
        ' Flips Xy so it has a non-negative component along B − A.
        If AP.Mult(Xy).GetValue < 0 Then Xy = Xy.Negate(Globals.ENegateValues.NNN)
        ' Axes are 250 units long from the centroid.
        Return New Segment(avg, Xx.Mult(250), Xy.Mult(250), Globals.ESegmentType.XY)
    End Function

End Class


''' <summary>
''' Base class which Defines a segment given a coordinate cluster
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class DefineSegmentCluster
    Inherits DefineSegment

    ''' <summary>
    ''' Returns an XZ segment at avg, with the longest vector as first axis and the next longest
    ''' as second. When v1 is as long as the longest, it comes first.
    ''' </summary>
    Protected Function DefineSegment(ByVal avg As Point, ByVal v1 As Vector, ByVal v2 As Vector, ByVal v3 As Vector) As BaseType
        'The segment will be defined using the two largest vectors
        'Determine which of v1, v2 and v3 is the largest and which is the smallest
        If (v1.Magnitude.MyDouble >= v2.Magnitude.MyDouble) AndAlso (v1.Magnitude.MyDouble >= v3.Magnitude.MyDouble) Then
            'v1 is largest
            If v2.Magnitude.MyDouble > v3.Magnitude.MyDouble Then
                'v1, v2
                Return New Segment(avg, v1, v2, Globals.ESegmentType.XZ)
            Else
                'v1, v3
                Return New Segment(avg, v1, v3, Globals.ESegmentType.XZ)
            End If
        Else
            If (v2.Magnitude.MyDouble > v1.Magnitude.MyDouble) AndAlso (v2.Magnitude.MyDouble > v3.Magnitude.MyDouble) Then
                'v2 is largest
                If v1.Magnitude.MyDouble > v3.Magnitude.MyDouble Then
                    'v2, v1
                    Return New Segment(avg, v2, v1, Globals.ESegmentType.XZ)
                Else
                    'v2, v3
                    Return New Segment(avg, v2, v3, Globals.ESegmentType.XZ)
                End If
            Else
                'v3 is largest
                If v1.Magnitude.MyDouble > v2.Magnitude.MyDouble Then
                    'v3, v1
                    Return New Segment(avg, v3, v1, Globals.ESegmentType.XZ)
                Else
                    'v3, v2
                    Return New Segment(avg, v3, v2, Globals.ESegmentType.XZ)
                End If
            End If
        End If
    End Function
End Class

''' <summary>
''' Defines a segment given a coordinate cluster defined using three points
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentCluster3
    Inherits DefineSegmentCluster

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Origin at A with axes toward B and C. The longest-vector selection of the base class
        ' is not used here.
        Return New Segment(argList(0).GetPoint, _
                           argList(1).Minus(argList(0)).GetVector, _
                           argList(2).Minus(argList(0)).GetVector, Globals.ESegmentType.XZ)
    End Function
End Class

''' <summary>
''' Defines a segment given a coordinate cluster defined using four points
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentCluster4
    Inherits DefineSegmentCluster

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        'The coordinate cluster is:
        'argList(0) = A, the local origin
        'argList(1) = B
        'argList(2) = C
        'argList(3) = D
        Dim avg As BaseType = argList(0).Plus(argList(1)).Plus(argList(2)).Plus(argList(3)).Divide(4)
        ' Each vector is the sum of one marker pair minus the sum of the other pair. The three
        ' lines cover the three ways to split four markers into two pairs. Example: A(0,0,0),
        ' B(1,0,0), C(0,1,0), D(1,1,0) give v1 = (0,-2,0), v2 = (-2,0,0) and v3 = 0, the
        ' diagonal pairing.
        Dim v1 As Vector = argList(0).Plus(argList(1)).Minus(argList(2).Plus(argList(3))).GetVector
        Dim v2 As Vector = argList(0).Plus(argList(2)).Minus(argList(1).Plus(argList(3))).GetVector
        Dim v3 As Vector = argList(0).Plus(argList(3)).Minus(argList(1).Plus(argList(2))).GetVector

        ' The two longest pairings become the axes, so in a square cluster the zero diagonal
        ' vector is dropped.
        Return DefineSegment(avg, v1, v2, v3)
    End Function

End Class

''' <summary>
''' Defines a segment using an offset
''' </summary>
''' <remarks></remarks>
Friend Class DefineSegmentOffset
    Inherits DefineSegment

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Same computation as RotateFromSegment. Deriving from DefineSegment makes IsSegment
        ' report True.
        Return argList(1).Divide(argList(0))
    End Function

End Class

#End Region


#Region "Simple mathematical relations"
''' <summary>
''' Function which adds two objects: either vectors or points
''' </summary>
''' <remarks></remarks>
Friend Class Add
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0) + argList(1)
    End Function
End Class

''' <summary>
''' Function which subtracts two objects: either vectors or points
''' </summary>
''' <remarks></remarks>
Friend Class Subtract
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0) - argList(1)
    End Function
End Class

''' <summary>
''' Function which multiplies two objects
''' </summary>
''' <remarks></remarks>
Friend Class Multiply
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType

        Return argList(0).Mult(argList(1))
    End Function
End Class

''' <summary>
''' Function which divides two objects
''' </summary>
''' <remarks></remarks>
Friend Class Divide
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType

        Return argList(0).Divide(argList(1))
    End Function
End Class

''' <summary>
''' Function which finds the maximum of two numbers
''' </summary>
''' <remarks></remarks>
Friend Class GetMaximum
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' An invalid argument is ignored rather than spreading; Unknown comes back only when
        ' both arguments are invalid.
        If argList(0).IsValid AndAlso argList(1).IsValid Then
            Return argList(0).ReturnLargestOrSmallest(argList(1), True)
        ElseIf argList(0).IsValid Then
            Return argList(0)
        ElseIf argList(1).IsValid Then
            Return argList(1)
        Else
            Return UnknownType.Unknown
        End If
    End Function
End Class

''' <summary>
''' Function which checks whether its first parameter is larger than its second one
''' It returns its 3rd argument if the first argument is larger, otherwise its 4th
''' </summary>
''' <remarks></remarks>
Friend Class GreaterThan
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Any exception from the comparison yields Unknown instead of propagating.
        Try
            ' The third or fourth argument object itself is returned.
            If argList(0).IsGreaterThan(argList(1)) Then
                Return argList(2)
            Else
                Return argList(3)
            End If
        Catch ex As Exception
            Return UnknownType.Unknown
        End Try
    End Function
End Class

''' <summary>
''' Calculates the percentage between two like objects.
''' </summary>
''' <remarks></remarks>
Friend Class GetPercentage
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Try
            ' Is compares unit objects by reference, so both values must carry the same unit
            ' instance, or the result is Unknown.
            If argList(0).GetUnit Is argList(1).GetUnit Then
                ' Both values are read in the unit's first unit string. A zero numerator
                ' returns 0 before the denominator is checked, so 0 over 0 gives 0 rather than
                ' Unknown.
                If argList(0).GetValue(argList(0).GetUnit.UnitStrings(0)) = 0 Then
                    Return New Percentage(0)
                ElseIf argList(1).GetValue(argList(1).GetUnit.UnitStrings(0)) = 0 Then
                    Return UnknownType.Unknown
                Else
                    ' Percentage receives the plain ratio: 5 over 20 passes 0.25.
                    Return New Percentage(argList(0).GetValue(argList(0).GetUnit.UnitStrings(0)) / argList(1).GetValue(argList(1).GetUnit.UnitStrings(0)))
                End If
            Else
                Return UnknownType.Unknown
            End If
        Catch ex As Exception
            Return UnknownType.Unknown
        End Try
    End Function
End Class

''' <summary>
''' Function which returns its third argument if its first two arguments are equal 
''' or its fourth argument if they are not.
''' </summary>
''' <remarks></remarks>
Friend Class EqualTo
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Any exception from the comparison yields Unknown, and the chosen argument object
        ' itself is returned.
        Try
            If argList(0).IsEqualTo(argList(1)) Then
                Return argList(2)
            Else
                Return argList(3)
            End If
        Catch ex As Exception
            Return UnknownType.Unknown
        End Try
    End Function
End Class

''' <summary>
''' Function which finds the minimum of two numbers
''' </summary>
''' <remarks></remarks>
Friend Class GetMinimum
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Invalid arguments are handled the same way as in GetMaximum.
        If argList(0).IsValid AndAlso argList(1).IsValid Then
            Return argList(0).ReturnLargestOrSmallest(argList(1), False)
        ElseIf argList(0).IsValid Then
            Return argList(0)
        ElseIf argList(1).IsValid Then
            Return argList(1)
        Else
            Return UnknownType.Unknown
        End If
    End Function
End Class

#End Region


#Region "Vector manipulations"
''' <summary>
''' Function which calculates the dot product of two vectors
''' </summary>
''' <remarks></remarks>
Friend Class DotProd
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0) * argList(1)
    End Function
End Class

''' <summary>
''' Function which calculates the cross product of two vectors
''' </summary>
''' <remarks></remarks>
Friend Class CrossProd
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0).GetVector.CrossProduct(argList(1).GetVector)
    End Function
End Class

''' <summary>
''' Function which calculates the magnitude of a vector
''' </summary>
''' <remarks></remarks>
Friend Class Magnitude
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType

        Dim v As Vector = argList(0).GetVector
        ' The result takes the vector's unit.
        Return v.GetUnit.Create1DType(Math.Sqrt(v.X * v.X + v.Y * v.Y + v.Z * v.Z))
    End Function
End Class

''' <summary>
''' Function which calculates the distance between the two points
''' </summary>
''' <remarks></remarks>
Friend Class DistBetween
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Dim p1 As Point = argList(0).GetPoint
        Dim p2 As Point = argList(1).GetPoint
        ' The result takes the first point's unit.
        Return p1.GetUnit.Create1DType(Math.Sqrt((p1.X - p2.X) * (p1.X - p2.X) + (p1.Y - p2.Y) * (p1.Y - p2.Y) + (p1.Z - p2.Z) * (p1.Z - p2.Z)))
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As System.Xml.Linq.XElement)
        Dim p1 As Point = argList(0).GetPoint
        Dim p2 As Point = argList(1).GetPoint
        ' Both directions are written, p1 − p2 and then p2 − p1, before the base XML.
        xe.Add((p1 - p2).ToXML)
        xe.Add((p2 - p1).ToXML)
        MyBase.AddXML(argList, res, xe)
    End Sub

End Class

#End Region

#Region "Moving average and Moving Stdev Functions"
''' <summary>
''' Function which calculates the moving average of a quantity
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class MovingWindowCalc
    Inherits BaseFunction

    ''' <summary>
    ''' Returns the average or std of a series of numbers
    ''' </summary>
    ''' <param name="avg">Sum of values in window</param>
    ''' <param name="std">Sum of squares of values in window</param>
    ''' <param name="cnt">Number of values used in average</param>
    ''' <returns>Average value: depends on implementation</returns>
    ''' <remarks></remarks>
    Friend MustOverride Function ReturnValue(ByVal avg As Double, ByVal std As Double, ByVal cnt As Integer) As Double

    Public Overrides Function FunctionType() As Functions.EFunctionType
        Return Functions.EFunctionType.MultiFrameParamValueInMilliseconds
    End Function

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Single-frame evaluation gives zero in the input's unit. The real value comes from
        ' CalcMultiFrame.
        Return New Number(0, argList(0).GetUnit)
    End Function

    Friend Overrides Function CalcMultiFrame(ByRef argList() As BaseType, ByVal frameOffset As Integer) As BaseType
        Dim avg As Double = 0 'Holds the sum of the values
        Dim std As Double = 0  'Holds the sum of the squares of the values

        ' Every value in the window counts equally, and frameOffset is not used. The window
        ' must hold at least one value, because argList(0) also supplies the result unit.
        For Each bt As BaseType In argList
            Dim d As Double = bt.GetValue
            avg += d
            std += d * d
        Next

        Return New Number(ReturnValue(avg, std, argList.Length), argList(0).GetUnit)
    End Function

End Class

''' <summary>
''' Calculates the average value of a quantity
''' </summary>
''' <remarks></remarks>
Friend Class MovingAverage
    Inherits MovingWindowCalc

    Friend Overrides Function ReturnValue(ByVal avg As Double, ByVal std As Double, ByVal cnt As Integer) As Double
        ' Plain mean: the sum divided by the count.
        Return avg / cnt
    End Function
End Class

''' <summary>
''' Calculates the standard deviation of a quantity
''' </summary>
''' <remarks></remarks>
Friend Class MovingStdev
    Inherits MovingWindowCalc

    Friend Overrides Function ReturnValue(ByVal avg As Double, ByVal std As Double, ByVal cnt As Integer) As Double
        ' Sample variance from running sums: (n·Σx² − (Σx)²) / (n(n−1)). Example: values 1, 2,
        ' 3 give (3·14 − 36) / 6 = 1. Math.Max drops small negative results caused by
        ' rounding. With a single value the division is 0/0, and NaN comes back.
        Return Math.Sqrt(Math.Max(0, (std * cnt - avg * avg) / (cnt * (cnt - 1))))
    End Function
End Class

#End Region

#Region "Point speed and acceleration calculations"

''' <summary>
''' Base class for derivative functions, only differing in the function used to calculate
''' the derivative and the unit given to the result.
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class DerivativeFunction
    Inherits BaseFunction

    ''' <summary>
    ''' Row r holds the weights for the derivative at window position r, and column i weights
    ''' argList(i). The table must be square with the window length, since one length drives
    ''' both indices.
    ''' </summary>
    Private MyFactors(0, 0) As Double
    Private MyUnit As BaseUnit = BaseUnit.Unknown

    Protected MustOverride Function GetDivisor() As BaseType

    Protected Sub New(ByRef Factors(,) As Double, ByRef Unit As BaseUnit)
        MyFactors = Factors
        MyUnit = Unit
    End Sub

    Friend Overrides Function CalcMultiFrame(ByRef argList() As BaseType, ByVal frameOffset As Integer) As BaseType
        ' frameOffset is the wanted frame relative to the window centre, valid from -(n\2) to
        ' n\2. Adding n\2 turns it into a row index: with three frames, offsets -1, 0 and 1
        ' select rows 0, 1 and 2. Any other offset gives Unknown.
        If (frameOffset >= -(MyFactors.GetLength(0) \ 2)) AndAlso (frameOffset <= MyFactors.GetLength(0) \ 2) Then
            'Nice, that's within the scope of this function
            frameOffset += MyFactors.GetLength(0) \ 2
            Dim rv As BaseType = argList(0).Mult(MyFactors(frameOffset, 0))
            For i As Integer = 1 To MyFactors.GetLength(0) - 1
                rv += argList(i).Mult(MyFactors(frameOffset, i))
            Next
            ' Dividing by the time-based divisor turns the weighted sum of frames into a rate
            ' per second.
            Return rv.Divide(GetDivisor)
        Else
            Return UnknownType.Unknown
        End If
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As System.Xml.Linq.XElement)
        Dim e As System.Xml.Linq.XElement = res.ToXML
        ' argList(2) needs at least three frames. It is the last frame of a three-frame window
        ' and the centre of a five-frame one.
        e.Add(argList(2).ToXML) ' Use this only to be able to redraw frame for specific frame numbers
        xe.Add(e)
        MyBase.AddXML(argList, res, xe)
    End Sub

    Public Overrides Function FunctionType() As Functions.EFunctionType
        Return Functions.EFunctionType.MultiFrameAskFunction
    End Function

    ''' <summary>
    ''' Exactly this many consecutive frames are needed: 3 or 5 with the tables below.
    ''' </summary>
    Public Overrides Function RequiredFrames() As Integer
        Return MyFactors.GetLength(0)
    End Function

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' Single-frame evaluation gives a zero vector in MyUnit. The real value comes from
        ' CalcMultiFrame.
        Return New Vector(0, 0, 0, MyUnit, UnknownType.Unknown)
    End Function

    Protected Function GetAngles(ByRef argList() As BaseType) As BaseType()
        ' Length-unit inputs are replaced by their angle to the first frame's value, so entry
        ' 0 is the angle to itself and the derivative runs on angles. Inputs in any other unit
        ' pass through unchanged. Is compares the unit objects by reference.
        If argList(0).GetUnit Is BaseUnit.Length Then
            Dim res(argList.Length - 1) As BaseType
            For i As Integer = 0 To argList.Length - 1
                res(i) = argList(i).AngleTo(argList(0))
            Next
            Return res
        Else
            Return argList
        End If
    End Function
End Class

''' <summary>
''' Calculates the point speed of a point: this apparently fast way to do that is 
''' a 3 frame estimate
''' </summary>
''' <remarks></remarks>
Friend Class PointSpeed
    Inherits DerivativeFunction

    Public Const Divisor As Double = 2
    ''' <summary>
    ''' The rows are the forward, central and backward differences for the first, middle and
    ''' last frame. Each row sums to zero, so a still point gives zero speed. Example at 100 Hz
    ''' with positions 0, 1, 2 and the centre row: (-0 + 2) / (2 * 0.01) = 100 units per second.
    ''' </summary>
    Public Shared Factors3(,) As Double = {{-3, 4, -1}, {-1, 0, 1}, {1, -4, 3}}

    Sub New(ByRef unit As BaseUnit)
        MyBase.New(Factors3, unit)
    End Sub

    Protected Overrides Function GetDivisor() As BaseType
        ' Divisor times the frame interval; 100 Hz gives 2 * 0.01 = 0.02 s.
        Return New Time(Divisor * (1 / Globals.VideoFrequency))
    End Function
End Class

''' <summary>
''' Calculates the point speed of a point: this calculation estimates from 5 frames
''' what the speed is
''' </summary>
''' <remarks></remarks>
Friend Class PointSpeed5
    Inherits DerivativeFunction

    Public Const Divisor As Double = 12
    ''' <summary>
    ''' Five-point weights: the middle row is central and the outer rows are one-sided for
    ''' frames at the window edges. Every row sums to zero.
    ''' </summary>
    Public Shared Factors5(,) As Double = {{-25, 48, -36, 16, -3}, _
                                           {-3, -10, 18, -6, 1}, _
                                           {1, -8, 0, 8, -1}, _
                                           {-1, 6, -18, 10, 3}, _
                                           {3, -16, 36, -48, 25}}

    Sub New(ByRef unit As BaseUnit)
        MyBase.New(Factors5, unit)
    End Sub

    Protected Overrides Function GetDivisor() As BaseType
        ' At 100 Hz this is 12 * 0.01 = 0.12 s.
        Return New Time(Divisor * (1 / Globals.VideoFrequency))
    End Function

End Class

''' <summary>
''' Calculates the angular speed of a vector: this apparently 
''' fast way to do that is a 3 frame estimate
''' </summary>
''' <remarks></remarks>
Friend Class AngularSpeed
    Inherits PointSpeed

    Sub New()
        MyBase.New(BaseUnit.AngularSpeed)
    End Sub

    Friend Overrides Function CalcMultiFrame(ByRef argList() As BaseType, ByVal frameOffset As Integer) As BaseType
        ' Angles are derived first, so the inherited table differentiates angles, not
        ' positions.
        Dim newlist() As BaseType = GetAngles(argList)
        Return MyBase.CalcMultiFrame(newlist, frameOffset)
    End Function
End Class

''' <summary>
''' Calculates the angular speed of a vector: this calculation estimates from 5 frames
''' what the speed is
''' </summary>
''' <remarks></remarks>
Friend Class AngularSpeed5
    Inherits PointSpeed5

    Sub New()
        MyBase.New(BaseUnit.AngularSpeed)
    End Sub

    Friend Overrides Function CalcMultiFrame(ByRef argList() As BaseType, ByVal frameOffset As Integer) As BaseType
        Dim newlist() As BaseType = GetAngles(argList)
        Return MyBase.CalcMultiFrame(newlist, frameOffset)
    End Function
End Class

''' <summary>
''' Calculates the acceleration of a point: this apparently fast way to do that is 
''' a 3 frame estimate
''' </summary>
''' <remarks>
''' Results as reported in "An Evaluation of Clinical Gait Analysis: Man-D-1 Force Plate Gait Analysis" Clin.Orthop. (1978) 131:270-278
''' constant velocity:          -1 16 -30 16 -1
''' constant acceleration:      -1  4   6 -20 11
''' A "good" filter result:     35 -104 114 -56 11
''' </remarks>
Friend Class PointAcceleration
    Inherits DerivativeFunction

    Public Const Divisor As Double = 1
    Public Shared Factors5(,) As Double = {{35, -104, 114, -56, 11}, _
                                           {11, -20, 6, 4, -1}, _
                                           {-1, 16, -30, 16, -1}, _
                                           {-1, 4, 6, -20, 11}, _
                                           {11, -56, 114, -104, 35}}
    ''' <summary>
    ''' All three rows are the same second difference, so every valid offset gives the
    ''' centre-frame value. Example: positions 0, 1, 4 at 100 Hz give (0 - 2 + 4) / 0.0001 =
    ''' 20000 units per second squared.
    ''' </summary>
    Public Shared Factors3(,) As Double = {{1, -2, 1}, _
                                           {1, -2, 1}, _
                                           {1, -2, 1}}


    Sub New(ByRef unit As BaseUnit)
        MyBase.New(Factors3, unit)
    End Sub

    Protected Overrides Function GetDivisor() As BaseType
        ' The divisor is built with the unit time squared, so the quotient gets an
        ' acceleration unit.
        Return (BaseUnit.Time.Mult(BaseUnit.Time)).Create1DType(Divisor * (1 / Globals.VideoFrequency) * (1 / Globals.VideoFrequency))
    End Function
End Class

''' <summary>
''' Calculates the angular acceleration of a point: this apparently fast way to do that is 
''' a 3 frame estimate
''' </summary>
''' <remarks>
''' Results as reported in "An Evaluation of Clinical Gait Analysis: Man-D-1 Force Plate Gait Analysis" Clin.Orthop. (1978) 131:270-278
''' constant velocity:          -1 16 -30 16 -1
''' constant acceleration:      -1  4   6 -20 11
''' A "good" filter result:     35 -104 114 -56 11
''' </remarks>
Friend Class AngularAcceleration
    Inherits PointAcceleration

    Sub New()
        MyBase.New(BaseUnit.AngularAcceleration)
    End Sub

    Friend Overrides Function CalcMultiFrame(ByRef argList() As BaseType, ByVal frameOffset As Integer) As BaseType
        ' As in AngularSpeed: the acceleration table is applied to angles.
        Dim newlist() As BaseType = GetAngles(argList)
        Return MyBase.CalcMultiFrame(newlist, frameOffset)
    End Function
End Class

#End Region

#Region "Angle calculations"

''' <summary>
''' Function which calculates an angle between two vectors
''' </summary>
''' <remarks></remarks>
Friend Class AngleBetween
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0).AngleTo(argList(1))
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As System.Xml.Linq.XElement)
        Dim e As New System.Xml.Linq.XElement(XName.Get("Angle"))
        ' Invariant culture keeps a dot as decimal separator on any locale. The value is given
        ' in the first angle unit string.
        e.Add(New XAttribute("Value", res.GetValue(BaseUnit.Angle.UnitStrings(0)).ToString(Globalization.NumberFormatInfo.InvariantInfo)))
        e.Add("")

        e.Add(argList(0).ToXML)
        e.Add(argList(1).ToXML)
        ' The cross product is the normal of the plane the two vectors span.
        e.Add(argList(0).GetVector.CrossProduct(argList(1)).ToXML)
        xe.Add(e)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

''' <summary>
''' Function which calculates an angle between two vectors in a plane
''' with a given normal
''' </summary>
''' <remarks></remarks>
Friend Class AngleBetweenAround
    Inherits BaseFunction

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return argList(0).AngleTo(argList(1), argList(2))
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As System.Xml.Linq.XElement)
        Dim e As New System.Xml.Linq.XElement(XName.Get("Angle"))
        e.Add(New XAttribute("Value", res.GetValue(BaseUnit.Angle.UnitStrings(0)).ToString(Globalization.NumberFormatInfo.InvariantInfo)))
        e.Add("")

        e.Add(argList(0).ToXML)
        e.Add(argList(1).ToXML)
        ' The third argument is the normal the angle is measured around.
        e.Add(argList(2).ToXML)
        xe.Add(e)
        MyBase.AddXML(argList, res, xe)
    End Sub
End Class

Friend Class EulerAngleFunction
    Inherits BaseFunction

    Private MySequence As Globals.EEulerSequence

    ''' <summary>
    ''' Protected, so only subclasses choose the sequence.
    ''' </summary>
    Protected Sub New(ByVal sequence As Globals.EEulerSequence)
        MySequence = sequence
    End Sub

    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        ' The result of AngleTo is decomposed into Euler angles in the sequence fixed by the
        ' subclass.
        Return argList(0).AngleTo(argList(1)).GetEulerAngle(MySequence)
    End Function

    Public Overrides Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As System.Xml.Linq.XElement)
        Dim ea As EulerAngle = TryCast(res, EulerAngle)
        ' Nothing is written unless the result is an EulerAngle, and this override never adds
        ' the base XML.
        If Not (ea Is Nothing) Then
            Dim e As New System.Xml.Linq.XElement(XName.Get("EulerAngle"))
            e.Add(New XAttribute("X", ea.X.ToString(Globalization.NumberFormatInfo.InvariantInfo)))
            e.Add(New XAttribute("Y", ea.Y.ToString(Globalization.NumberFormatInfo.InvariantInfo)))
            e.Add(New XAttribute("Z", ea.Z.ToString(Globalization.NumberFormatInfo.InvariantInfo)))
            ' The enum name, such as XYZ.
            e.Add(New XAttribute("Order", MySequence.ToString))

            e.Add(argList(0).ToXML)
            e.Add(argList(1).ToXML)
            xe.Add(e)
        End If
    End Sub
End Class

Friend Class EulerAngleXYZ
    Inherits EulerAngleFunction

    Public Sub New()
        MyBase.New(Globals.EEulerSequence.XYZ)
    End Sub

End Class

Friend Class EulerAngleXZY
    Inherits EulerAngleFunction

    Public Sub New()
        MyBase.New(Globals.EEulerSequence.XZY)
    End Sub

End Class

Friend Class EulerAngleYXZ
    Inherits EulerAngleFunction

    Public Sub New()
        MyBase.New(Globals.EEulerSequence.YXZ)
    End Sub

End Class

Friend Class EulerAngleYZX
    Inherits EulerAngleFunction

    Public Sub New()
        MyBase.New(Globals.EEulerSequence.YZX)
    End Sub

End Class

Friend Class EulerAngleZXY
    Inherits EulerAngleFunction

    Public Sub New()
        MyBase.New(Globals.EEulerSequence.ZXY)
    End Sub

End Class

#End Region
