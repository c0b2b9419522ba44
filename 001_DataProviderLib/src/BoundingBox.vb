' Tracks an axis-aligned box around 3D points. The constructor starts both corners at zero and
' marked invalid. Expand accepts loose coordinates, an array or a TrajectoryPoint; the first two
' forms build a valid TrajectoryPoint and pass it to the third.
Imports Point3D = C3DLibrary.C3DPoint

Public Class BoundingBox
    Public Min As TrajectoryPoint
    Public Max As TrajectoryPoint

    Public Sub New()
        Min.X = 0
        Min.Y = 0
        Min.Z = 0
        Max.X = 0
        Max.Y = 0
        Max.Z = 0
        Min.Valid = False
        Max.Valid = False
    End Sub

    Overloads Sub Expand(ByVal _x As Double, ByVal _y As Double, ByVal _z As Double)
        Expand(New Double() {_x, _y, _z})
    End Sub

    Overloads Sub Expand(ByVal _pt As Double())
        Expand(New TrajectoryPoint With {.X = _pt(0), .Y = _pt(1), .Z = _pt(2), .Valid = True})
    End Sub

    ''' <summary>
    ''' Points with Valid False are ignored. The first valid point becomes both corners; later ones
    ''' only widen each axis. For example, (1,5,2) then (3,0,4) gives Min (1,0,2) and Max (3,5,4).
    ''' </summary>
    Overloads Sub Expand(ByVal _pt As TrajectoryPoint)
        If _pt.Valid Then
            If Not Min.Valid Then
                Min = _pt
            Else
                If _pt.X < Min.X Then Min.X = _pt.X
                If _pt.Y < Min.Y Then Min.Y = _pt.Y
                If _pt.Z < Min.Z Then Min.Z = _pt.Z
            End If
            If Not Max.Valid Then
                Max = _pt
            Else
                If _pt.X > Max.X Then Max.X = _pt.X
                If _pt.Y > Max.Y Then Max.Y = _pt.Y
                If _pt.Z > Max.Z Then Max.Z = _pt.Z
            End If
        End If
    End Sub
End Class
