' Holds an orientation as a 3x3 matrix whose rows are the normalised axes of a frame, and applies
' it to points, vectors and other rotations. Mult multiplies the matrix by a point or vector and
' Divide multiplies its transpose, so for an orthonormal matrix Divide undoes Mult. Between two
' rotations, Mult and AngleTo give this matrix times the other's transpose, while Divide gives
' this matrix times the other. The matrix can be read out as axis-angle, quaternion, Euler angles,
' a single row, text or XML, and is replaced in place by SetQuaternion, ExtractValueFromString and
' AddToAverage. AddToAverage keeps a running count so that successive calls blend samples in with
' slerp.
Imports GlobalUtilities
Imports MatrixLibrary
Imports System.Windows.Media.Media3D

''' <summary>
''' Carries no physical unit: GetUnit reports Identity, Clone returns Unknown and SetValue throws.
''' </summary>
Class Rotation
    Inherits BaseType

    Private MyRotationMatrix As Matrix
    ''' <summary>
    ''' Counts how many rotations AddToAverage has blended in; at 0 the first sample replaces the
    ''' current orientation.
    ''' </summary>
    Private MyAverageCnt As Integer = 0

    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        Return UnknownType.Unknown
    End Function

    Public Overrides Sub SetValue(ByRef values() As Double, UnitString As String)
        Throw New Exception("NOT YET IMPLEMENTED")
    End Sub

    Public Overrides Function Copy() As BaseType
        Return New Rotation(MyRotationMatrix)
    End Function

    Public Overrides Function ToXML() As XElement
        ' Flattens the matrix row by row into one space-separated Value attribute, formatted with
        ' the invariant culture so the decimal point does not depend on locale.
        Dim objects(MyRotationMatrix.NoRows * MyRotationMatrix.NoCols - 1) As String
        Dim cnt As Integer = 0
        For i = 0 To MyRotationMatrix.NoRows - 1
            For j = 0 To MyRotationMatrix.NoCols - 1
                objects(cnt) = MyRotationMatrix(i, j).ToString(System.Globalization.NumberFormatInfo.InvariantInfo)
                cnt += 1
            Next
        Next
        Dim node As XElement = <Rotation Value=<%= String.Join(" ", objects) %>></Rotation>
        Return node
    End Function

    Public Sub New()
        ' A new rotation starts as the identity, which leaves points and vectors unchanged.
        MyRotationMatrix = New Matrix(Matrix.Identity(3))
    End Sub

    Public Sub New(mat As Matrix)
        MyRotationMatrix = New Matrix(mat.toArray)
    End Sub

    Public Sub New(rotMat As Double(,))
        MyRotationMatrix = New Matrix(rotMat)
    End Sub

    Public Sub New(quat As Quaternion)

    End Sub

    Public Overrides Function GetUnit() As BaseUnit
        Return BaseUnit.Identity
    End Function

    ''' <summary>
    ''' The first letter of type picks which row mainAxis becomes: main for X, secondary for Y,
    ''' third for Z. The other two rows come from cross products, so secondaryAxis only fixes a
    ''' plane, and the rows are mutually perpendicular whenever those cross products are non-zero.
    ''' All three are normalised and become the matrix rows in main, secondary, third order.
    ''' </summary>
    Public Sub New(mainAxis As Vector, secondaryAxis As Vector, type As Globals.ESegmentType)
        Dim mainVector As Vector, secondaryVector As Vector, thirdVector As Vector

        Select Case type
            Case Globals.ESegmentType.XY
                mainVector = mainAxis.Copy
                secondaryVector = mainVector.CrossProduct(secondaryAxis)
                thirdVector = mainVector.CrossProduct(secondaryVector)
            Case Globals.ESegmentType.XZ
                mainVector = mainAxis.Copy
                thirdVector = mainVector.CrossProduct(secondaryAxis)
                secondaryVector = thirdVector.CrossProduct(mainVector)
            Case Globals.ESegmentType.YX
                secondaryVector = mainAxis.Copy
                mainVector = secondaryVector.CrossProduct(secondaryAxis)
                thirdVector = mainVector.CrossProduct(secondaryVector)
            Case Globals.ESegmentType.YZ
                secondaryVector = mainAxis.Copy
                thirdVector = secondaryVector.CrossProduct(secondaryAxis)
                mainVector = secondaryVector.CrossProduct(thirdVector)
            Case Globals.ESegmentType.ZX
                thirdVector = mainAxis.Copy
                mainVector = thirdVector.CrossProduct(secondaryAxis)
                secondaryVector = thirdVector.CrossProduct(mainVector)
            Case Globals.ESegmentType.ZY
                thirdVector = mainAxis.Copy
                secondaryVector = thirdVector.CrossProduct(secondaryAxis)
                mainVector = secondaryVector.CrossProduct(thirdVector)
            Case Else
                mainVector = New Vector
                secondaryVector = New Vector
                thirdVector = New Vector
        End Select
        mainVector.Normalize()
        secondaryVector.Normalize()
        thirdVector.Normalize()

        Dim rotation(,) As Double = {{mainVector.X, mainVector.Y, mainVector.Z},
                                     {secondaryVector.X, secondaryVector.Y, secondaryVector.Z},
                                     {thirdVector.X, thirdVector.Y, thirdVector.Z}}
        MyRotationMatrix = New Matrix(rotation)
    End Sub

    ''' <summary>
    ''' For a point or vector the result is M times (x,y,z). Because the rows are frame axes, each
    ''' component is the dot product with one axis, and Clone keeps the input's kind. For example,
    ''' rows (0,-1,0),(1,0,0),(0,0,1) turn (1,0,0) into (0,1,0). Two rotations combine as this
    ''' matrix times the other's transpose.
    ''' </summary>
    Public Overrides Function Mult(Other As BaseType) As BaseType
        If TypeOf Other Is Point OrElse TypeOf Other Is Vector Then
            Dim otherVector As Base3D = DirectCast(Other, Base3D)
            Return otherVector.Clone(MyRotationMatrix(0, 0) * otherVector.X + MyRotationMatrix(0, 1) * otherVector.Y + MyRotationMatrix(0, 2) * otherVector.Z,
                                     MyRotationMatrix(1, 0) * otherVector.X + MyRotationMatrix(1, 1) * otherVector.Y + MyRotationMatrix(1, 2) * otherVector.Z,
                                     MyRotationMatrix(2, 0) * otherVector.X + MyRotationMatrix(2, 1) * otherVector.Y + MyRotationMatrix(2, 2) * otherVector.Z)
        End If
        If TypeOf Other Is Rotation Then
            Return New Rotation(Matrix.Multiply(MyRotationMatrix, Matrix.Transpose(DirectCast(Other, Rotation).MyRotationMatrix)))
        End If
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Uses the transpose, so with the rows from the Mult example, (0,1,0) goes back to (1,0,0).
    ''' Two rotations combine as this matrix times the other, with no transpose.
    ''' </summary>
    Public Overrides Function Divide(Other As BaseType) As BaseType
        If TypeOf Other Is Point OrElse TypeOf Other Is Vector Then
            Dim otherVector As Base3D = DirectCast(Other, Base3D)
            Return otherVector.Clone(MyRotationMatrix(0, 0) * otherVector.X + MyRotationMatrix(1, 0) * otherVector.Y + MyRotationMatrix(2, 0) * otherVector.Z,
                                     MyRotationMatrix(0, 1) * otherVector.X + MyRotationMatrix(1, 1) * otherVector.Y + MyRotationMatrix(2, 1) * otherVector.Z,
                                     MyRotationMatrix(0, 2) * otherVector.X + MyRotationMatrix(1, 2) * otherVector.Y + MyRotationMatrix(2, 2) * otherVector.Z)
        End If
        If TypeOf Other Is Rotation Then
            Return New Rotation(Matrix.Multiply(MyRotationMatrix, DirectCast(Other, Rotation).MyRotationMatrix))
        End If
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Same product as Mult between two rotations: the orientation relative to Other, which is the
    ''' identity when both orthonormal matrices are equal.
    ''' </summary>
    Public Overrides Function AngleTo(Other As BaseType) As BaseType
        If TypeOf Other Is Rotation Then
            Return New Rotation(Matrix.Multiply(MyRotationMatrix, Matrix.Transpose(DirectCast(Other, Rotation).MyRotationMatrix)))
        End If
        Return UnknownType.Unknown
    End Function

    Public Overrides Function GetEulerAngle(sequence As Globals.EEulerSequence) As BaseType
        Return New EulerAngle(MyRotationMatrix, sequence)
    End Function

    ''' <summary>
    ''' Return the axis-angle as a vector with the angle in [rad] and the axis as direction of the vector
    ''' </summary>
    Public Function GetAxisAngle() As Vector
        ' The trace equals 1 + 2cos(angle). The identity (trace 3) gives 0, and any quarter turn
        ' (trace 1) gives pi/2. Rounding can push the cosine just past 1 or -1, so it is kept within.
        Dim angle As Double = Math.Acos(Math.Max(-1.0, Math.Min(1.0, (MyRotationMatrix(0, 0) + MyRotationMatrix(1, 1) + MyRotationMatrix(2, 2) - 1) / 2)))
        ' The antisymmetric part of the matrix gives the axis scaled by twice the sine of the
        ' angle. Normalising keeps only the direction, which is then scaled by the angle. With
        ' rows (0,-1,0),(1,0,0),(0,0,1): trace 1 gives pi/2, v3 = 1-(-1) = 2, and the result is
        ' (0,0,pi/2). At angles 0 and pi the differences vanish, so a zero vector is returned,
        ' even for a half turn.
        Dim v1 As Double = MyRotationMatrix(2, 1) - MyRotationMatrix(1, 2)
        Dim v2 As Double = MyRotationMatrix(0, 2) - MyRotationMatrix(2, 0)
        Dim v3 As Double = MyRotationMatrix(1, 0) - MyRotationMatrix(0, 1)
        Dim vnorm As Double = Math.Sqrt(v1 * v1 + v2 * v2 + v3 * v3)
        If vnorm > 0 Then
            Dim x As Double = angle * v1 / vnorm
            Dim y As Double = angle * v2 / vnorm
            Dim z As Double = angle * v3 / vnorm
            Return New Vector(x, y, z, New Point(0, 0, 0))
        Else
            Return New Vector(0, 0, 0, New Point(0, 0, 0))
        End If
    End Function

    Public Function GetQuaternion() As Quaternion
        ' The library call puts the scalar part first, while the Quaternion constructor takes x,
        ' y, z and then w, so Res(0) moves to the last argument.
        Dim Res As Double() = Matrix.MatrixToQuaternionWXYZ(MyRotationMatrix)
        Return New Quaternion(Res(1), Res(2), Res(3), Res(0))
    End Function

    Public Sub SetQuaternion(quat As Quaternion)
        ' Rotating an identity Matrix3D by the quaternion yields its rotation matrix. Each entry
        ' is copied transposed, so entry (i,j) takes Matrix3D's row j+1, column i+1; this turns
        ' WPF's row-vector layout into the matrix-times-vector form that Mult uses.
        Dim mat3D As Matrix3D = Matrix3D.Identity
        mat3D.Rotate(quat)
        MyRotationMatrix = New Matrix(3, 3)
        MyRotationMatrix(0, 0) = mat3D.M11
        MyRotationMatrix(0, 1) = mat3D.M21
        MyRotationMatrix(0, 2) = mat3D.M31
        MyRotationMatrix(1, 0) = mat3D.M12
        MyRotationMatrix(1, 1) = mat3D.M22
        MyRotationMatrix(1, 2) = mat3D.M32
        MyRotationMatrix(2, 0) = mat3D.M13
        MyRotationMatrix(2, 1) = mat3D.M23
        MyRotationMatrix(2, 2) = mat3D.M33
    End Sub

    ''' <summary>
    ''' Returns one row of the matrix, i.e. one axis of the frame, as a unitless vector; any value
    ''' outside X, Y and Z returns this rotation itself.
    ''' </summary>
    Public Overrides Function ProjectPlaneOrAxis(Optional PlaneOrAxis As Object = 0) As BaseType
        Select Case PlaneOrAxis
            Case Globals.ERotationProjection.X
                Return New Vector(MyRotationMatrix(0, 0), MyRotationMatrix(0, 1), MyRotationMatrix(0, 2), BaseUnit.Identity, UnknownType.Unknown)
            Case Globals.ERotationProjection.Y
                Return New Vector(MyRotationMatrix(1, 0), MyRotationMatrix(1, 1), MyRotationMatrix(1, 2), BaseUnit.Identity, UnknownType.Unknown)
            Case Globals.ERotationProjection.Z
                Return New Vector(MyRotationMatrix(2, 0), MyRotationMatrix(2, 1), MyRotationMatrix(2, 2), BaseUnit.Identity, UnknownType.Unknown)
            Case Else
                Return Me
        End Select
    End Function

    ''' <summary>
    ''' The X row, i.e. the frame's first axis.
    ''' </summary>
    Public Overrides Function GetVector() As Vector
        Return ProjectPlaneOrAxis(Globals.ERotationProjection.X)
    End Function

    Public Overrides Function GetProjectionEnum() As Type
        Return GetType(Globals.ERotationProjection)
    End Function

    ''' <summary>
    ''' Writes the matrix as three brace groups "{a b c}{d e f}{g h i}" with no separator between
    ''' the groups; bDisplay switches to Utils.GetString4 for output. ExtractValueFromString expects
    ''' this same layout.
    ''' </summary>
    Private Function GetValueStringPrivate(bDisplay As Boolean) As String
        Dim str As String = ""
        For i As Integer = 0 To 2
            str += "{"
            For j = 0 To 2
                If bDisplay = False Then
                    str += Utils.GetString(MyRotationMatrix(i, j))
                Else
                    str += Utils.GetString4(MyRotationMatrix(i, j))
                End If
                If j < 2 Then
                    str += " "
                End If
            Next
            str += "}"
        Next
        Return str
    End Function

    ''' <summary>
    ''' bIncludeUnit has no effect here because a rotation carries no unit.
    ''' </summary>
    Public Overrides Function GetValueString(Optional bIncludeUnit As Boolean = True) As String                 ' this function is returning this object as a string, where each components is separated by a space
        Return GetValueStringPrivate(False)
    End Function

    Public Overrides Function GetOutputString(unit As String) As String
        Return "Rotation = " & GetValueStringPrivate(True)
    End Function

    ''' <summary>
    ''' Reads three brace groups of three numbers each, row by row, in the layout
    ''' GetValueStringPrivate writes. Any exception while reading resets the whole matrix to the
    ''' identity, dropping the values already read.
    ''' </summary>
    Public Overrides Sub ExtractValueFromString(ByRef s As String)           ' this function is extracting the elements with spaces in between (inside the brackets) and puts  in the corresponding components of this object
        Try
            For i As Integer = 0 To 2
                Dim MyValues As String = Utils.ExtractStringInside(s, "{}")
                For j = 0 To 2
                    MyRotationMatrix(i, j) = Utils.ExtractDouble(MyValues, " "c)
                Next
            Next
        Catch ex As Exception
            MyRotationMatrix = New Matrix(Matrix.Identity(3))
        End Try
    End Sub

    Public Overrides Sub AddToAverage(Other As BaseType)
        If TypeOf Other Is Rotation Then
            ' Slerps from the new sample toward the current average by n/(n+1). At n=0 the weight
            ' is 0, so the sample is taken as is; at n=1 the result lies halfway; at n=2 it lies
            ' two thirds of the way toward the previous average, giving each sample a roughly
            ' equal share. Other types are ignored.
            SetQuaternion(Quaternion.Slerp(DirectCast(Other, Rotation).GetQuaternion, GetQuaternion, CDbl(MyAverageCnt) / (MyAverageCnt + 1)))
            MyAverageCnt += 1
        End If
    End Sub

End Class
