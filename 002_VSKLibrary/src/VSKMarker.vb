Imports System.Globalization
Imports System.Windows.Media.Media3D
Imports System.Xml.Linq

Public Class VSKMarker
    Inherits VSKElement

#Region "Enumerators"
    Public Enum MarkerStatus
        MarkerRequired
        MarkerOptional
        MarkerConstraint
        MarkerMissing
        MarkerMissingConstraint
        Unknown
    End Enum
#End Region

    ''' <summary>
    ''' Shared across all markers, so it holds the lowest point of the most recently loaded file. It
    ''' starts at the origin, so it only moves for markers below Z = 0.
    ''' </summary>
    Private Shared MarkerWithLowestZCoordinate As New Point3D(0, 0, 0)

    ''' <summary>
    ''' Order must match MarkerStatus, because the index found here is cast straight to that enum.
    ''' </summary>
    Private MarkerStatusStrings As String() = {"required", "optional", "constraint", "missing", "missing-constraint", "unknown"}

    Private MySegment As VSKSegment
    Private MyRadius As Double
    Private MyLocalXYZ As Point3D
    Private MyMarkerStatus As MarkerStatus

    Public Shared Sub Reset()
        MarkerWithLowestZCoordinate = New Point3D(0, 0, 0)
    End Sub

    Public ReadOnly Property LocalPosition() As Point3D
        Get
            Return MyLocalXYZ
        End Get
    End Property

    Public ReadOnly Property GlobalPosition() As Point3D
        Get
            If MySegment IsNot Nothing Then
                ' Without a segment, the local position is returned as the world position.
                Return MySegment.Matrix.Transform(MyLocalXYZ)
            Else
                Return MyLocalXYZ
            End If
        End Get
    End Property

    Public ReadOnly Property GlobalPositionWithZOffset() As Point3D
        Get

            ' All three axes are shifted, not only Z. Example: lowest marker at (10, 5, -30) and
            ' this marker at (0, 0, 100) gives (-10, -5, 130).
            Return GlobalPosition - MarkerWithLowestZCoordinate
        End Get
    End Property

    Public ReadOnly Property Radius() As Double
        Get
            Return MyRadius
        End Get
    End Property

    Public ReadOnly Property Status() As MarkerStatus
        Get
            Return MyMarkerStatus
        End Get
    End Property

    ''' <summary>
    ''' targetXE supplies SEGMENT and POSITION. markerXE supplies the name, RADIUS and STATUS.
    ''' </summary>
    Public Sub New(ByRef targetXE As XElement, ByRef markerXE As XElement, ByRef segments As List(Of VSKSegment), parameterlist As List(Of VSKParameter))
        MyBase.New(markerXE)
        ' Any failure is swallowed, and fields not yet set keep their defaults, such as Status
        ' MarkerRequired.
        Try
            ' There is an anomoly between the order of Marker and Target.  Marker includes TYPE and RADIUS attributes
            ' Target includes SEGMENT and POSITION
            ' Hence to combine the data, data needs to be taken from both.

            Dim sSegmentAttribute As String = If(targetXE.@SEGMENT, "")
            ' Find the marker's parent segment:
            MySegment = segments.Find(Function(item As VSKSegment) item.Name = sSegmentAttribute)

            'Radius only comes from Marker.  Use the marker's radius if it exists, otherwise the default radius is 12.5mm.
            ' A radius that is not a number also gives the default, so position and status are still read.
            If Not Double.TryParse(If(markerXE.@RADIUS, "12.5"), NumberStyles.Float Or NumberStyles.AllowThousands, NumberFormatInfo.InvariantInfo, MyRadius) Then MyRadius = 12.5

            ' This bit (getting the position from the marker template if it exists) could just as easily be in the xml data after pre-processing.

            ' Read the local XYZ position:
            Dim sPosition As String = (If(targetXE.@POSITION, "0 0 0")).Trim()
            ' Only the exact trimmed text "0 0 0" triggers the fallback; "0.0 0 0" does not. The
            ' fallback reads POSITION from a child named after the target plus "Template".
            If sPosition = "0 0 0" Then
                Dim sTemplateName As String = targetXE.Name.LocalName & "Template"
                If targetXE.Element(sTemplateName) IsNot Nothing Then
                    sPosition = If(targetXE.Element(sTemplateName).@POSITION, "0 0 0")
                End If
            End If

            MyLocalXYZ = GetPosition(sPosition, parameterlist)

            'Get marker status from the Marker.
            Dim statusIndex As Integer = Array.IndexOf(MarkerStatusStrings, If(markerXE.@STATUS, MarkerStatusStrings(0)))
            ' A missing STATUS counts as required. Unrecognised text becomes Unknown.
            If statusIndex >= 0 Then
                MyMarkerStatus = CType(statusIndex, MarkerStatus)
            Else
                MyMarkerStatus = MarkerStatus.Unknown
            End If

            ' Only markers attached to a segment can lower the shared minimum.
            If MySegment IsNot Nothing Then
                Dim p As Point3D = GlobalPosition

                If p.Z < MarkerWithLowestZCoordinate.Z Then
                    MarkerWithLowestZCoordinate = p
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
