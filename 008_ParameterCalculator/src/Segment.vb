''' <summary>
''' Represents a coordinate frame made of an origin Point, a Rotation for its axes and a Length
''' scale that defaults to 250 mm. Mult maps a point into the frame by subtracting the origin and
''' applying the rotation, and Divide maps it back with the inverse rotation plus the origin, so for
''' an orthonormal rotation a point survives the round trip. Vectors are only rotated. Components,
''' unit and position all come from the origin. The scale matters only when an axis becomes a
''' drawable vector and when two segments are combined, where the larger one is kept.
''' </summary>
Class Segment
    Inherits BaseType

    Private MyRotation As Rotation
    Private MyOrigin As Point
    ''' <summary>
    ''' This initializer matters for the axes constructor, which sets no scale and so leaves it at
    ''' 250 mm.
    ''' </summary>
    Private MyScale As Length = New Length(250, "mm")

    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        Return UnknownType.Unknown
    End Function

    Public ReadOnly Property Rotation As Rotation
        Get
            Return MyRotation
        End Get
    End Property

    Public Overrides Sub SetValue(ByRef values() As Double, UnitString As String)
        Throw New Exception("NOT YET IMPLEMENTED")
    End Sub

    Public Overrides Function Copy() As BaseType
        ' Goes through the three-argument constructor, which calls Copy on each part.
        Return New Segment(MyOrigin, MyScale, MyRotation)
    End Function

    Public Overrides Function GetComponentEnum() As System.Type
        Return GetType(Globals.ESegmentComponents)
    End Function
    ''' <summary>
    ''' Every component is read from the origin point; values other than X, Y, Z and XYZ give NaN.
    ''' </summary>
    Public Overrides Function GetComponent(comp As Object) As Double
        Select Case DirectCast(comp, Globals.ESegmentComponents)
            Case Globals.ESegmentComponents.XYZ
                Return MyOrigin.GetComponent(Globals.EVectorComponents.XYZ)
            Case Globals.ESegmentComponents.X
                Return MyOrigin.GetComponent(Globals.EVectorComponents.X)
            Case Globals.ESegmentComponents.Y
                Return MyOrigin.GetComponent(Globals.EVectorComponents.Y)
            Case Globals.ESegmentComponents.Z
                Return MyOrigin.GetComponent(Globals.EVectorComponents.Z)
            Case Else
                Return Double.NaN
        End Select
    End Function

    ''' <summary>
    ''' Child order is rotation, then origin, then scale.
    ''' </summary>
    Public Overrides Function ToXML() As XElement
        Dim node As XElement = <Segment></Segment>
        With node
            .Add(MyRotation.ToXML)
            .Add(MyOrigin.ToXML)
            .Add(MyScale.ToXML)
        End With
        Return node
    End Function

    Public Sub New()
        MyOrigin = New Point(0, 0, 0, "mm")         ' we need to default the origin here otherwise error
        MyScale = New Length(250, "mm")
        MyRotation = New Rotation
    End Sub

    Public Overrides Function GetUnit() As BaseUnit
        Return MyOrigin.GetUnit
    End Function

    ''' <summary>
    ''' The origin is copied from a Point or taken from another Segment's origin; for any other type
    ''' it stays unset.
    ''' </summary>
    Public Sub New(origin As BaseType, mainAxis As Vector, secondaryAxis As Vector, type As Globals.ESegmentType)
        If TypeOf origin Is Point Then
            MyOrigin = DirectCast(origin.Copy, Point)
        ElseIf TypeOf origin Is Segment Then
            MyOrigin = DirectCast(DirectCast(origin, Segment).MyOrigin.Copy, Point)
        End If
        MyRotation = New Rotation(mainAxis, secondaryAxis, type)
    End Sub

    Public Sub New(Origin As Point, Scale As Length, Rotation As Rotation)
        MyOrigin = Origin.Copy
        MyScale = Scale.Copy
        MyRotation = Rotation.Copy
    End Sub

    Public Overrides Function GetPosition(Optional PlaneOrAxis As Object = 0) As BaseType
        Return MyOrigin.GetPosition(PlaneOrAxis)
    End Function

    Public Overrides Function GetDirection() As BaseType
        Return MyRotation
    End Function

    ''' <summary>
    ''' Picks one axis of the rotation, multiplies it by MyScale so its length follows the scale,
    ''' and anchors it at the origin. Requests that yield no vector return this segment itself.
    ''' </summary>
    Public Overrides Function ProjectPlaneOrAxis(Optional PlaneOrAxis As Object = 0) As BaseType
        Dim v As BaseType = MyRotation.ProjectPlaneOrAxis(PlaneOrAxis)
        If TypeOf v Is Vector Then
            Dim vec As Vector = DirectCast(v, Vector)
            vec = vec * MyScale
            Return New Vector(vec.X, vec.Y, vec.Z, vec.GetUnit, MyOrigin)
        Else
            Return Me
        End If
    End Function

    ''' <summary>
    ''' Averages the origin and the rotation separately; other types are ignored.
    ''' </summary>
    Public Overrides Sub AddToAverage(Other As BaseType)
        If TypeOf Other Is Segment Then
            MyOrigin.AddToAverage(DirectCast(Other, Segment).MyOrigin)
            MyRotation.AddToAverage(DirectCast(Other, Segment).MyRotation)
        End If
    End Sub

    ''' <summary>
    ''' A point has the rotation applied to its offset from the origin, giving its coordinates in
    ''' this frame. A vector is only rotated, since a direction has no position. For a segment,
    ''' .Mult inside the With block is Other's, so the new origin is this origin expressed in
    ''' Other's frame; the larger scale wins and the rotations combine through Rotation.Mult.
    ''' </summary>
    Public Overrides Function Mult(Other As BaseType) As BaseType
        If TypeOf Other Is Point Then
            Dim v As Vector = DirectCast(MyRotation.Mult(Other - MyOrigin), Vector)
            Return New Point(v.X, v.Y, v.Z)
        ElseIf TypeOf Other Is Vector Then
            Return MyRotation.Mult(Other)
        ElseIf TypeOf Other Is Segment Then
            With DirectCast(Other, Segment)
                Return New Segment(DirectCast(.Mult(MyOrigin), Point),
                                   If(MyScale.GetValue > .MyScale.GetValue, MyScale, .MyScale),
                                   DirectCast(MyRotation.Mult(.MyRotation), Rotation))
            End With
        End If
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' For points this inverts Mult: the inverse rotation of the coordinates plus the origin. For a
    ''' Segment, the new origin is Other's origin plus this origin under Other's inverse rotation.
    ''' Everything else goes to Rotation.Divide, which returns Unknown for anything but a vector or
    ''' rotation.
    ''' </summary>
    Public Overrides Function Divide(Other As BaseType) As BaseType
        If TypeOf Other Is Point Then
            Dim pt As Point = DirectCast(Other, Point)
            Return MyOrigin + MyRotation.Divide(New Vector(pt.X, pt.Y, pt.Z, MyOrigin))
        ElseIf TypeOf Other Is Segment Then
            With DirectCast(Other, Segment)
                Return New Segment(.MyOrigin.Plus(.MyRotation.Divide(MyOrigin)),
                                   If(MyScale.GetValue > .MyScale.GetValue, MyScale, .MyScale),
                                   DirectCast(MyRotation.Divide(.MyRotation), Rotation))
            End With
        Else
            Return MyRotation.Divide(Other)
        End If
    End Function

    ''' <summary>
    ''' Only the orientations are compared; the origins do not affect the result.
    ''' </summary>
    Public Overrides Function AngleTo(Other As BaseType) As BaseType
        If TypeOf Other Is Segment Then
            Return MyRotation.AngleTo(DirectCast(Other, Segment).MyRotation)
        End If
        Return UnknownType.Unknown
    End Function

    Public Overrides Function GetProjectionEnum() As Type
        Return GetType(Globals.ERotationProjection)
    End Function


    ''' <summary>
    ''' The rotation's brace groups are followed directly by the origin's text;
    ''' ExtractValueFromString reads them back in the same order from the same string.
    ''' </summary>
    Public Overrides Function GetValueString(Optional bIncludeUnit As Boolean = True) As String                 ' this function is returning this object as a string, where each components is separated by a space
        Return MyRotation.GetValueString(bIncludeUnit) + MyOrigin.GetValueString(bIncludeUnit)
    End Function

    Public Overrides Function GetOutputString(unit As String) As String
        Return MyRotation.GetOutputString(unit) & ", Origin = " & MyOrigin.GetOutputString(unit)
    End Function
    Public Overrides Sub ExtractValueFromString(ByRef s As String)           ' this function is extracting the elements with spaces in between (inside the brackets) and puts  in the corresponding components of this object
        MyRotation.ExtractValueFromString(s)
        MyOrigin.ExtractValueFromString(s)
    End Sub

    ''' <summary>
    ''' Returns the origin object itself, so changes made through it alter this segment.
    ''' </summary>
    Public Overrides Function GetPoint() As Point
        Return MyOrigin
    End Function

    ''' <summary>
    ''' The scaled first axis, anchored at the origin.
    ''' </summary>
    Public Overrides Function GetVector() As Vector
        Return ProjectPlaneOrAxis(Globals.ERotationProjection.X)
    End Function

End Class
