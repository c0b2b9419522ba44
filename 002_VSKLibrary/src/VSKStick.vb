' Links a stick to two markers, found by name in an already-built marker list, so the markers must
' exist before any stick is made. The stick's position and direction are computed from the
' markers' global positions each time they are read. If a name has no match, that marker stays
' Nothing, and every property that uses it then fails.
Imports System.Windows.Media.Media3D
Imports System.Xml.Linq

Public Class VSKStick
    Inherits VSKElement

    Private MyMarker1 As VSKMarker
    Private MyMarker2 As VSKMarker

    Public ReadOnly Property Position() As Point3D
        Get
            Return MyMarker1.GlobalPosition
        End Get
    End Property

    Public ReadOnly Property Direction() As Vector3D
        Get
            ' Points from the first marker to the second, and its length is the distance between
            ' them.
            Return MyMarker2.GlobalPosition - MyMarker1.GlobalPosition
        End Get
    End Property

    Public ReadOnly Property Marker1() As String
        Get
            Return MyMarker1.Name
        End Get
    End Property

    Public ReadOnly Property Marker2() As String
        Get
            Return MyMarker2.Name
        End Get
    End Property

    Public Sub New(ByRef xstick As XElement, ByRef markers As List(Of VSKMarker))
        MyBase.New(xstick)

        Dim m1 As String = xstick.@MARKER1
        Dim m2 As String = xstick.@MARKER2

        ' Find returns the first marker whose name matches.
        MyMarker1 = markers.Find(Function(item As VSKMarker) item.Name = m1)
        MyMarker2 = markers.Find(Function(item As VSKMarker) item.Name = m2)
    End Sub
End Class
