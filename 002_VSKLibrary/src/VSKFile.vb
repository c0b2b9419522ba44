Imports System.Xml
Imports System.Xml.Linq

Public Class VSKFile

    Private MyVSKFile As String
    Private MyMarkers As New List(Of VSKMarker)
    Private MySticks As New List(Of VSKStick)
    Private MyParameters As New List(Of VSKParameter)
    Private MySegments As New List(Of VSKSegment)

    Public Sub New(VSKFilePath As String)
        Try

            ' The lowest-marker point is Shared across all markers, so it is cleared before every
            ' load. Otherwise a previously loaded file would still set this file's Z offset.
            VSKMarker.Reset()
           
            ' A missing file is not reported: the object stays empty and every count is zero.
            If System.IO.File.Exists(VSKFilePath) Then

                'Read the settings from the xml file
                Dim xmlDoc As XDocument
                ' DTDs are ignored and there is no resolver, so no external DTD or entity is
                ' fetched while parsing.
                Dim readerSettings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing}
                Using reader As XmlReader = XmlReader.Create(VSKFilePath, readerSettings)
                    xmlDoc = XDocument.Load(reader)
                End Using

                Dim xRoot As XElement = xmlDoc.Root
                Dim VskVersion As Double = 0
                ' A missing or unparsable VERSION is treated as 2.5, which sends the file down the
                ' pre-3 marker path below. The version is read with '.' as the decimal separator,
                ' whatever the machine culture.
                If Double.TryParse(xRoot.@VERSION, Globalization.NumberStyles.Float, Globalization.NumberFormatInfo.InvariantInfo, VskVersion) = False Then VskVersion = 2.5

                ' Any child of Parameters whose element name contains "Parameter" is read as a
                ' parameter.
                Dim xParameterList = From p In xRoot.Descendants("Parameters").Elements Where p.Name.ToString.Contains("Parameter")
                For param As Integer = 0 To xParameterList.Count - 1
                    MyParameters.Add(New VSKParameter(xParameterList(param)))
                Next

                ' Only the first Segment directly under Skeleton becomes the root. Other top-level
                ' segments and their subtrees are not read.
                Dim xSegmentList = From p In xRoot.Descendants("Skeleton").Elements("Segment")
                If xSegmentList.Count >= 1 Then
                    ReadSkeleton(xSegmentList(0), Nothing)
                End If

                ' From version 3 on, markers come from TargetSet entries. Each entry is paired by
                ' its MARKER name with a MarkerSet Marker, which supplies radius and status.
                If VskVersion >= 3 Then
                    Dim xTargets = From p In xRoot.Descendants("TargetSet").Elements("Targets").Elements("TargetLocalPointToWorldPoint")

                    ' Creates a new target Marker for each target segment where the target name field is identical.
                    ' If more than one target is found within a segment, that suggests there are redundant targets
                    ' and as a temporary fix, one of the targets must be chosen.  This saves the use of % in wand settings
                    ' screen.  It is possible that this function should be able to support multiple targets per segment
                    ' in which case the CustomName would need to be allowed to support multiple attributes, and the code
                    ' that converts CustomName into Target Name would need to be added the code that copies name information
                    ' to the affected markers.
                    For indexToCheck As Integer = 0 To xTargets.Count - 1
                        ' A target with no matching Marker throws on the (0) index and is skipped
                        ' without notice. With duplicate names, the first Marker wins.
                        Try
                            Dim xTargetMarkers = From p In xRoot.Descendants("MarkerSet").Elements("Markers").Elements("Marker") _
                        Where p.@NAME = xTargets(indexToCheck).@MARKER

                            ' Segments must already be built here, because each marker looks up
                            ' its segment and matrix.
                            MyMarkers.Add(New VSKMarker(xTargets(indexToCheck), xTargetMarkers(0), MySegments, MyParameters))
                        Catch ex As Exception

                        End Try
                    Next
                Else
                    Dim xTargetMarkers = From p In xRoot.Descendants("MarkerSet").Elements("Markers").Elements("Marker")
                    For indexToCheck As Integer = 0 To xTargetMarkers.Count - 1
                        ' Before version 3 the Marker element is both target and marker, so
                        ' SEGMENT and POSITION are read from it too.
                        MyMarkers.Add(New VSKMarker(xTargetMarkers(indexToCheck), xTargetMarkers(indexToCheck), MySegments, MyParameters))
                    Next
                End If

                Dim xStickList = From p In xRoot.Descendants("MarkerSet").Elements("Sticks").Elements("Stick")
                For stick As Integer = 0 To xStickList.Count - 1
                    ' Sticks come after markers because they resolve their marker names against
                    ' MyMarkers.
                    MySticks.Add(New VSKStick(xStickList(stick), MyMarkers))
                Next
            End If

        Catch ex As Exception
            ' Failures are shown in a message box rather than thrown. Anything read before the
            ' failure is kept.
            MsgBox("Failed to read VSK file: " & VSKFilePath & vbCrLf & vbCrLf & "Error message: " & ex.Message, MsgBoxStyle.Critical, "ERROR")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first, with each parent added before its children. A child copies its parent's
    ''' finished matrix, and MySegments lists every parent ahead of its descendants.
    ''' </summary>
    Private Sub ReadSkeleton(ByRef xe As XElement, ByRef parentSegment As VSKSegment)
        Dim newsegment As New VSKSegment(xe, parentSegment, MyParameters)
        MySegments.Add(newsegment)
        For Each segment In xe.Elements("Segment")
            ReadSkeleton(segment, newsegment)
        Next
    End Sub

    Public Function GetSegmentCount() As Integer
        Return MySegments.Count
    End Function

    Public Function GetSegment(index As Integer) As VSKSegment
        Return MySegments(index)
    End Function

    Public Function GetMarkerCount() As Integer
        Return MyMarkers.Count
    End Function

    Public Function GetMarker(index As Integer) As VSKMarker
        Return MyMarkers(index)
    End Function

    Public Function GetMarker(name As String) As VSKMarker
        ' Returns Nothing when no marker has this name. With duplicate names, the first match
        ' wins.
        Return MyMarkers.Find(Function(item As VSKMarker) item.Name = name)
    End Function

    Public Function GetStickCount() As Integer
        Return MySticks.Count
    End Function

    Public Function GetStick(index As Integer) As VSKStick
        Return MySticks(index)
    End Function

End Class
