''' <summary>
''' Stores a force plate's data matrix, its corner values and the unit names for points, forces and
''' moments, exactly as passed to the constructor.
''' </summary>
Friend Class ForcePlate
    Private MyPointUnit As String
    Private MyForceUnit As String
    Private MyMomentUnit As String

    Private MyData(,) As Double
    Private MyCorners() As Double

    Public Sub New(ByRef data(,) As Double, ByRef corners() As Double, ByVal PointUnit As String, ByVal ForceUnit As String, ByVal MomentUnit As String)
        MyData = data
        MyCorners = corners
        MyPointUnit = PointUnit
        MyForceUnit = ForceUnit
        MyMomentUnit = MomentUnit
    End Sub

End Class
