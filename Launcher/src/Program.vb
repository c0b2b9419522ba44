Imports DataProviderLib
Imports ParameterCalculator

''' <summary>
''' The launcher: with two or more arguments it processes one trial from the command line, otherwise it
''' opens the main window on the trial named by the first argument, or on the live trial.
''' </summary>
Public Module Program

    <STAThread>
    Public Function Main(ByVal args As String()) As Integer
        If args.Length >= 2 Then Return RunCommandLine(args)
        Application.EnableVisualStyles()
        Application.Run(New MainWindow(If(args.Length = 1, args(0), "")))
        Return 0
    End Function

    ''' <summary>
    ''' trial.c3d|live "input;variable;event;parameter" [--csv F] [--tab F] [--excel F] [--cycles]
    ''' [--proemg F] [--vsk FRAME F]. Returns 0 when processing logged no error.
    ''' </summary>
    Public Function RunCommandLine(ByVal args As String()) As Integer
        Dim calc As New Calculator()
        calc.SetCommandLine()
        Dim schemes As String() = args(1).Split(calc.GetSeparationChar()(0))
        If schemes.Length <> 4 Then
            Console.Error.WriteLine("Give four scheme names: ""input;variable;event;parameter"".")
            Return 2
        End If
        Dim known As String()() = {calc.GetInputSchemeNames(), calc.GetVariableSchemeNames(), calc.GetEventSchemeNames(), calc.GetParamSchemeNames()}
        For i As Integer = 0 To 3
            If schemes(i) <> "" AndAlso Not known(i).Contains(schemes(i)) Then
                Console.Error.WriteLine("Unknown scheme: """ & schemes(i) & """.")
                Return 2
            End If
        Next

        Dim exportCycles As Boolean = False
        Dim vskFrame As Integer = 0
        Dim vskFile As String = ""
        Dim a As Integer = 2
        Try
            While a < args.Length
                Select Case args(a).ToLowerInvariant()
                    Case "--csv", "--tab", "--excel"
                        ' The option names the export type: "--csv" is EExportType.CSV.
                        SetExportFile([Enum].Parse(GetType(Calculator.EExportType), args(a).Substring(2), True), args(a + 1))
                        Calculator.DoExportParameters = True
                        a += 1
                    Case "--cycles"
                        exportCycles = True
                    Case "--proemg"
                        calc.SetProEMGFileName(args(a + 1))
                        a += 1
                    Case "--vsk"
                        vskFrame = Integer.Parse(args(a + 1))
                        vskFile = args(a + 2)
                        a += 2
                    Case Else
                        Throw New ArgumentException(args(a))
                End Select
                a += 1
            End While
        Catch ex As Exception
            Console.Error.WriteLine("Bad option near: " & args(a))
            Return 2
        End Try

        Dim dp As DataProvider = DataProviderFunctions.CreateDataProvider(If(args(0).ToLowerInvariant() = "live", "", args(0)))
        If dp Is Nothing Then
            Console.Error.WriteLine("Cannot open the trial: " & args(0))
            Return 3
        End If
        calc.ExportTrial(dp)
        If calc.ProcessLastTrial(args(1), exportCycles) Then dp.Save()
        If vskFile <> "" Then calc.GenerateVSK(schemes(0) & calc.GetSeparationChar() & schemes(1), vskFrame, vskFile)
        Dim anyErrors As Boolean = calc.OutputErrorsToLog()
        calc.ReleaseExcel()
        dp.Quit()
        Return If(anyErrors, 1, 0)
    End Function

    ''' <summary>Exports the parameters as type, to file; each type keeps its own file.</summary>
    Public Sub SetExportFile(ByVal type As Calculator.EExportType, ByVal file As String)
        Calculator.ExportType = type
        Select Case type
            Case Calculator.EExportType.Excel : Calculator.ExportFilenameExcel = file
            Case Calculator.EExportType.CSV : Calculator.ExportFilenameCSV = file
            Case Else : Calculator.ExportFilenameTAB = file
        End Select
    End Sub

End Module
