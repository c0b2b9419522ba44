' Reads named numeric parameters and skeleton segments from XML elements, and builds for each
' segment a 3D transform that starts from its parent's matrix. A segment takes the parameter list
' so that its bounds and joint strings can be resolved against parameter values. Parents must be
' built before their children, because a child copies the parent's finished matrix.
Imports System.Globalization
Imports System.Windows.Media.Media3D
Imports System.Xml.Linq

<Diagnostics.DebuggerDisplay("Name = {MyName}, Value = {MyValue}")>
Public Class VSKParameter
    Inherits VSKElement

    Private MyValue As Double

    Public ReadOnly Property Value() As Double
        Get
            Return MyValue
        End Get
    End Property

    Public Sub New(ByRef xe As XElement)
        MyBase.New(xe)
        Try
            ' A missing VALUE gives NaN, and so does text that fails to parse. Parsing uses the
            ' invariant culture, so '.' is the decimal separator.
            MyValue = If(xe.@VALUE IsNot Nothing, Double.Parse(xe.@VALUE, NumberFormatInfo.InvariantInfo), Double.NaN)
        Catch ex As Exception
            MyValue = Double.NaN
        End Try
    End Sub
End Class

Public Class VSKSegment
    Inherits VSKElement

    Private MyParent As VSKSegment
    Private MyBoundingBox(1) As Point3D
    Private MyMatrix As Matrix3D

    Public ReadOnly Property Matrix() As Matrix3D
        Get
            Return MyMatrix
        End Get
    End Property

    Public Sub New(ByRef xe As XElement, ByRef parentSegment As VSKSegment, ByRef parameterList As List(Of VSKParameter))
        MyBase.New(xe)

        MyParent = parentSegment
        If parentSegment Is Nothing Then
            MyMatrix = System.Windows.Media.Media3D.Matrix3D.Identity
        Else
            ' Matrix3D is a structure, so this is a copy, and the changes made below never alter
            ' the parent.
            MyMatrix = MyParent.Matrix
        End If

        Try
            Dim Bounds As Double() = ResolveParameterString(xe.@BOUNDS, parameterList)
            ' Any count other than exactly six numbers leaves both corners at the origin.
            If Bounds.Length = 6 Then
                MyBoundingBox(0) = New Point3D(Bounds(0), Bounds(1), Bounds(2))
                MyBoundingBox(1) = New Point3D(Bounds(3), Bounds(4), Bounds(5))
            End If


            Dim children = xe.Elements().Where(Function(p) p.Name.LocalName.StartsWith("Joint"))
            'This section deals with the weird unknown part of child joint type and position methods
            If children.Count = 1 Then
                Try
                    ' A missing attribute throws here, before any change is made, so the inner
                    ' catch leaves the matrix as it was copied.
                    Dim L As Point3D = GetPosition(children(0).Attribute("PRE-POSITION").Value, parameterList)
                    Dim R As Point3D = GetPosition(children(0).Attribute("PRE-ORIENTATION").Value, parameterList)

                    'Translate
                    L = Vector3D.Multiply(L, MyMatrix)
                    ' Appends the position, carried into the inherited frame by the matrix's
                    ' linear part, as a translation of the parent's origin.
                    MyMatrix.Translate(New Vector3D(L.X, L.Y, L.Z))
                    Dim R3D As Vector3D = Vector3D.Multiply(New Vector3D(R.X, R.Y, R.Z), MyMatrix)
                    If R3D.Length > 0 Then
                        ' The length of the orientation vector is taken as radians and converted
                        ' to degrees; for example, a length of π/2 gives 90 degrees about the
                        ' vector's direction.
                        Dim Q As Quaternion = New Windows.Media.Media3D.Quaternion(R3D, 180 * R3D.Length / Math.PI)
                        ' Rotating about the current offset turns the frame in place without
                        ' moving its new origin.
                        MyMatrix.RotateAt(Q, New Point3D(MyMatrix.OffsetX, MyMatrix.OffsetY, MyMatrix.OffsetZ))
                    End If

                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class 'VSKSegment
