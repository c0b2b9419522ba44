Imports System.IO
Imports ParameterCalculator

''' <summary>The Calculator's parts on the trial of CalcFixture: points, lines and rotations, labels, and the export.</summary>
<Collection("Calculator")>
Public Class CalculatorPartsTests
    ' Points, lines and rotations

    <Fact>
    Public Sub IntersectsAnUprightPlaneAndProjectsOnALineFlattenedToXY()
        Dim options = SaveSchemes({Calc("BC", "DefineLine", Arg("B"), Arg("C")), Calc("BD", "DefineVector", Arg("B"), Arg("D")),
                                   Calc("Wall", "DefinePlaneNormal", Arg("O"), Arg("BD", "Calculated")),
                                   Calc("Hit", "DefinePointPlaneLineIntersection", Arg("Wall", "Calculated"), Arg("BC", "Calculated")),
                                   Calc("Foot", "PointProject", Arg("O"), Arg("BC", "Calculated", "Projection=""XY"""))}, "", "")
        Dim engine = NewCalculator()
        engine.ExportTrial(Trial())
        engine.ProcessLastTrial(options, False)
        ' The plane x = y (normal B to D) meets the line from B (0, 100, 0) to C (300, 0, 0) a quarter of the way along.
        Assert.Equal("75.00 75.00 0.00", At("Hit", 1))
        ' The foot of the perpendicular from O on the line BC.
        Assert.Equal("30.00 90.00 0.00", At("Foot", 1))
    End Sub

    <Fact>
    Public Sub FitsASegmentToTheMainAxesOfAFourMarkerCluster()
        NewCalculator()
        ' A 200 by 100 rectangle turned 30 degrees about Z, centred on (10, 20, 30).
        Dim c = Math.Cos(Math.PI / 6), s = Math.Sin(Math.PI / 6)
        Dim corner = Function(x As Double, y As Double) CType(New Point(10 + x * c - y * s, 20 + x * s + y * c, 30), BaseType)
        Dim fit = New DefineSegmentLSQ().Calculate({corner(-100, -50), corner(100, -50), corner(100, 50), corner(-100, 50)}, Nothing)
        ' Local X lies along the long side and local Z along the short one, so each corner is 100 and 50 away.
        Dim local = CType(fit.Mult(corner(100, 50)), Point)
        Assert.Equal({100.0, 0.0, 50.0}, {Math.Round(Math.Abs(local.X), 6), Math.Round(Math.Abs(local.Y), 6), Math.Round(Math.Abs(local.Z), 6)})
    End Sub

    ' Labels

    <Fact>
    Public Sub MirrorsALabelThatIsOnlyTheSideLetter()
        NewCalculator().ExportTrial(Trial())
        Assert.Equal({"L", "R", "RKnee"}, {"L", "R", "LKnee"}.Select(AddressOf GetMirrorString))
    End Sub

    ' VSK and export

    <Fact>
    Public Sub ExportsToExcelAgainAfterAWorkbookCouldNotBeCreated()
        Dim options = SaveSchemes({Calc("Dist", "DistBetween", Arg("A"), Arg("B"))}, "", Param("MaxDist", "MaximumValue", "Variable=""Dist"" Unit=""mm"""))
        Dim engine = NewCalculator()
        Dim file = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".xls")
        Calculator.ExportType = Calculator.EExportType.Excel
        Calculator.DoExportParameters = True
        Try
            engine.ExportTrial(Trial())
            Calculator.ExportFilenameExcel = Path.Combine(Folder, "missing", "book.xls")
            Assert.False(engine.ProcessLastTrial(options, False))
            Calculator.ExportFilenameExcel = file
            engine.ProcessLastTrial(options, False)
        Finally
            Calculator.DoExportParameters = False
        End Try
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(file).Worksheets(1)
        Assert.Equal("MaxDist", sheet.Cells(2, 4).Value)
    End Sub
End Class
