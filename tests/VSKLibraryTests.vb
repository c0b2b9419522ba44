Imports System.IO
Imports VSKLibrary

''' <summary>
''' Writes small VSK XML files to temporary paths, loads them with VSKFile, and checks the markers,
''' sticks and global positions computed through the segment chain. The tests cover parameter names
''' inside expressions, version 2.5 marker layout, comma-decimal cultures and signed exponents. Each
''' test deletes its file in Finally.
''' </summary>
Public Class VSKLibraryTests

    ''' <summary>
    ''' A GUID name keeps the files of concurrent tests apart, and the caller owns the returned file
    ''' and deletes it.
    ''' </summary>
    Private Shared Function WriteVsk(xml As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".vsk")
        File.WriteAllText(path, xml)
        Return path
    End Function

    <Fact>
    Public Sub ReadsMarkersSticksAndSegmentTransforms()
        ' Pelvis is moved by parameters; Thigh hangs below it, turned 90 degrees about Z.
        Dim path As String = WriteVsk(
            "<KinematicModel VERSION=""3.0""><Parameters>" &
            "<Parameter NAME=""Width"" VALUE=""200""/><Parameter NAME=""Height"" VALUE=""900""/></Parameters>" &
            "<Skeleton><Segment NAME=""Pelvis""><JointFree PRE-POSITION=""0 0 Height"" PRE-ORIENTATION=""0 0 0""/>" &
            "<Segment NAME=""Thigh""><JointBall PRE-POSITION=""0 0 -400"" PRE-ORIENTATION=""0 0 1.5707963267948966""/></Segment>" &
            "</Segment></Skeleton>" &
            "<MarkerSet><Markers><Marker NAME=""LASI"" RADIUS=""7""/><Marker NAME=""LKNE"" STATUS=""optional""/></Markers>" &
            "<Sticks><Stick MARKER1=""LASI"" MARKER2=""LKNE""/></Sticks></MarkerSet>" &
            "<TargetSet><Targets><TargetLocalPointToWorldPoint MARKER=""LASI"" SEGMENT=""Pelvis"" POSITION=""Width/2 0 0""/>" &
            "<TargetLocalPointToWorldPoint MARKER=""LKNE"" SEGMENT=""Thigh"" POSITION=""100 0 0""/></Targets></TargetSet>" &
            "</KinematicModel>")
        ' Pelvis sits at (0, 0, 900), so LASI at Width/2 = 100 along X lands at (100, 0, 900).
        Try
            Dim vsk As New VSKFile(path)
            Assert.Equal(2, vsk.GetSegmentCount())
            Assert.Equal(2, vsk.GetMarkerCount())
            Dim asis As VSKMarker = vsk.GetMarker("LASI")
            Assert.Equal(7.0, asis.Radius)
            ' LASI has no STATUS attribute, so it is expected to count as required.
            Assert.Equal(VSKMarker.MarkerStatus.MarkerRequired, asis.Status)
            Assert.Equal(100.0, asis.GlobalPosition.X, 6)
            Assert.Equal(900.0, asis.GlobalPosition.Z, 6)
            Dim knee As VSKMarker = vsk.GetMarker("LKNE")
            Assert.Equal(VSKMarker.MarkerStatus.MarkerOptional, knee.Status)
            ' 100 along the thigh's X, which the 90 degree turn about Z points along global Y.
            Assert.Equal(0.0, knee.GlobalPosition.X, 6)
            Assert.Equal(100.0, knee.GlobalPosition.Y, 6)
            ' The thigh's origin is 400 below the pelvis, which gives 900 - 400 = 500.
            Assert.Equal(500.0, knee.GlobalPosition.Z, 6)
            Dim stick As VSKStick = vsk.GetStick(0)
            Assert.Equal("LKNE", stick.Marker2)
            ' From LASI (100, 0, 900) to LKNE (0, 100, 500) the offset is (-100, 100, -400), whose
            ' length is sqrt(180000), about 424.26.
            Assert.Equal(Math.Sqrt(100 * 100 + 100 * 100 + 400 * 400), stick.Direction.Length, 6)
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ReadsVersion25MarkersUnderACommaDecimalCulture()
        ' Before version 3 the Marker element carries SEGMENT and POSITION itself.
        Dim path As String = WriteVsk(
            "<KinematicModel VERSION=""2.5""><Skeleton><Segment NAME=""Pelvis""/></Skeleton>" &
            "<MarkerSet><Markers><Marker NAME=""LASI"" SEGMENT=""Pelvis"" POSITION=""10 20 30""/></Markers></MarkerSet></KinematicModel>")
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' In de-DE the decimal separator is a comma, so parsing must not depend on the thread
            ' culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim vsk As New VSKFile(path)
            Assert.Equal(1, vsk.GetMarkerCount())
            Assert.Equal(20.0, vsk.GetMarker("LASI").GlobalPosition.Y, 6)
        Finally
            ' The culture is restored so that later tests on this thread are unaffected.
            Threading.Thread.CurrentThread.CurrentCulture = culture
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub ReadsSignedExponentsBesideParameters()
        Dim path As String = WriteVsk(
            "<KinematicModel VERSION=""3.0""><Parameters><Parameter NAME=""Width"" VALUE=""200""/></Parameters>" &
            "<Skeleton><Segment NAME=""Pelvis""/></Skeleton><MarkerSet><Markers><Marker NAME=""LASI""/></Markers></MarkerSet>" &
            "<TargetSet><Targets><TargetLocalPointToWorldPoint MARKER=""LASI"" SEGMENT=""Pelvis"" POSITION=""Width 1.5e+2 -2E-1""/></Targets></TargetSet>" &
            "</KinematicModel>")
        Try
            ' Width resolves to 200 while 1.5e+2 gives 150 and -2E-1 gives -0.2, so the '+' and
            ' '-' inside exponents must not be read as arithmetic on parameters.
            Dim p = New VSKFile(path).GetMarker("LASI").GlobalPosition
            Assert.Equal(200.0, p.X, 6)
            Assert.Equal(150.0, p.Y, 6)
            Assert.Equal(-0.2, p.Z, 6)
        Finally
            File.Delete(path)
        End Try
    End Sub

End Class
