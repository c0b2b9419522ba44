Imports System.Runtime.InteropServices
Public Module Utils

    'file extensions======================================================================================================
    Public Const HTMLExt = ".HTM"
    Public Const DataFileExtension As String = ".RAW"
    ''' <summary>
    ''' ProcSchemeExt and EMGFileExt use the same extension, so these files cannot be told apart by
    ''' extension alone.
    ''' </summary>
    Public Const ConfigFileExtension As String = ".EMG"
    Public Const EMGFileExt As String = ".EMG"
    Public Const TrialTypeExtension As String = ".TYP"
    Public Const C3DFileExtension As String = ".C3D"
    Public Const VSKFileExtension As String = ".VSK"
    Public Const CSVFileExtension As String = ".CSV"
    Public Const AVIFileExtension As String = ".AVI"
    Public Const ENFFileExtension As String = ".ENF"
    Public Const ExtraDataFileExtension As String = ".PPX"

    'scheme extensions=====================================================================================================
    Public Const ProcSchemeExt As String = ".EMG"
    Public Const EventSchemeExt As String = ".EGS"
    Public Const ParamSchemeExt As String = ".PGS"
    Public Const AutoProcSchemeExt As String = ".APS"
    Public Const GraphPrefsSchemeExt As String = ".GraphPreference" 'graph preferences is different from other scheme types (more suited to fixed form than free form)

    Public Const VSTExtension As String = ".VST"    'visual 3d static trial file, used to export to visual 3D (not officially part of polygon anymore)

    'foldernames===========================================================================================================
    Public Const ProEMGFolder As String = "ProEMG"
    Public Const EclipseFolder As String = "Eclipse"
    Public Const ProcSchemeFolder As String = "ProcessingSchemes"
    Public Const EventSchemeFolder As String = "EventGenerationSchemes"
    Public Const ParamSchemeFolder As String = "ParameterGenerationSchemes"

    Public Const AutoProcSchemeFolder As String = "AutomaticProcessingSchemes"
    Public Const GraphPrefsSchemeFolder As String = "GraphPreferences"

    '====================================================================================
    Public Const TimeNormalizationSchemesFolder As String = "TimeNormalizationSchemes"
    Public Const WordTemplateFolder = "WordTemplates"
    Public Const TrialTypesFolder = "TrialTypes"

    Public Const DataFilesFolder As String = "DataFiles"

    Public Const ExampleDataFolder As String = "ExampleData"
    Public Const ExampleSessionFolder As String = "WalkingExampleData_Proc"

    '====================================================================================
    'June 2008: Now installing applications to the usual Program Files directory - no longer to a specific Windows directory

    <DllImport("shell32.dll")>
    Private Function SHGetKnownFolderPath(<MarshalAs(UnmanagedType.LPStruct)> ByVal rfid As Guid, ByVal dwFlags As UInteger, ByVal hToken As IntPtr, ByRef pszPath As String) As Integer
    End Function

    Public Declare Function SHGetKnownFolderPath Lib "shell32" (ByRef knownFolder As Guid, ByVal flags As UInteger, ByVal htoken As IntPtr, ByRef path As IntPtr) As Integer

    Public ManufacturerDirectory As String = "dornevo"
    'Windows user directory (applies to Vista and later, and in practice to XP too)
    Public ApplicationDirectory As String = ""
    Public UsePublicDataFoldersInsteadOfProgramData As Boolean = False

    'holds the complete list of strings (corresponding to the labels columns and events)
    Public ContextsLabels() As String = {My.Resources.ContextLeft, My.Resources.ContextRight, My.Resources.ContextGeneral}
    Public EventLabels() As String = {My.Resources.EventContact, My.Resources.EventOff, My.Resources.EventGeneral}

    Public ChannelIdentifier As String = My.Resources.ChannelString
    Public DefaultName As String = My.Resources.DefaultString
    Public DefaultSubjectName As String = My.Resources.SubjectString

    'for registry entries
    Friend MyRegistryKey As String = ""

    Private GUID_PublicDocuments As Guid = New Guid("ED4824AF-DCE4-45A8-81E2-FC7965083634")

    Public Const DornevoDirectory = "dornevo"

    Public Const ValnebexFolder As String = "Valnebex"
    Public Const NexusFolder As String = "Nexus"
    Public Const NexusExecutable As String = "Nexus.exe"
    Public Const PolygonFolder As String = "Polygon"
    Public Const Polygon4Folder As String = "Polygon4"

    Public Const PolygonExecutable As String = "PAT.exe" 'polygon 4.0 executable
    Public Const PolygonProcessName As String = "PAT"

    Public Const ModelTemplatesFolder As String = "ModelTemplates"

    Public Const Nexus2xFolder = "Nexus2.x"

    'character used to divide scheme names and codes
    ', is used to allow the splitting of labels
    '' is used when the two elements that have been concatenated may also contain commas (in which case you don't want your labels to split in a way that goes against this)

    'used to divide label provider strings for schemes with multiple components
    Public Const CRCR As String = vbCrLf & vbCrLf
    Public Const SPACE As Char = " "
    Public Const COMMA As Char = ","

    Public Const COMMASPACE As String = ", "

    Public Const NORMAL_BRACKETS As String = "()"
    Public Const ANGLE_BRACKETS As String = "<>"
    Public Const CURLY_BRACKETS As String = "{}"
    Public Const SQUARE_BRACKETS As String = "[]"

    Public Sub SetRegistryKey(ByVal key As String)
        MyRegistryKey = key
    End Sub

    Public Function GetRegistryKey() As String
        If String.IsNullOrEmpty(MyRegistryKey) Then
            ' The trailing backslash lets callers append a subkey directly.
            Return "HKEY_CURRENT_USER\Software\dornevo\"
        Else
            Return MyRegistryKey
        End If
    End Function

    Function GetPublicDocumentsFolder(Optional ByVal bIncludeApplicationDirectory As Boolean = True) As String
        Static sPPFolder As String = ""
        Static sPrPubDocFolder As String = "" 'includes hidden files
        Try
            ' Both paths are cached in Static locals after the first call. Later changes to
            ' ManufacturerDirectory or ApplicationDirectory are therefore not seen.
            If Not String.IsNullOrEmpty(sPrPubDocFolder) Then
                Return If(bIncludeApplicationDirectory, sPrPubDocFolder, sPPFolder)
            End If
            Dim ptr As IntPtr
            If SHGetKnownFolderPath(GUID_PublicDocuments, 0, IntPtr.Zero, ptr) = 0 Then
                sPrPubDocFolder = Marshal.PtrToStringUni(ptr)
                ' The shell allocates the returned path with the COM task allocator, so it must be
                ' freed here once it has been copied into a managed string.
                Marshal.FreeCoTaskMem(ptr)
            End If
            If Not IO.Directory.Exists(sPrPubDocFolder) Then Throw New Exception("Could not locate the Public Documents folder!")
            sPrPubDocFolder = IO.Path.Combine(sPrPubDocFolder, ManufacturerDirectory)
            If Not IO.Directory.Exists(sPrPubDocFolder) Then IO.Directory.CreateDirectory(sPrPubDocFolder)
            ' This must be captured before ApplicationDirectory is appended, because it is the
            ' value returned when bIncludeApplicationDirectory is False.
            sPPFolder = sPrPubDocFolder
            sPrPubDocFolder = IO.Path.Combine(sPrPubDocFolder, ApplicationDirectory)
            If Not IO.Directory.Exists(sPrPubDocFolder) Then IO.Directory.CreateDirectory(sPrPubDocFolder)
            Return If(bIncludeApplicationDirectory, sPrPubDocFolder, sPPFolder)
        Catch ex As Exception
            MessageBox.Show("Could not access the Public Documents. Error message: " & ex.Message)
            Return ""
        End Try
    End Function
    Public Function GetProgramDataFolder() As String
        Return GetFolder(ManufacturerDirectory, ApplicationDirectory)
    End Function

    Private Function GetFolder(ByVal manufacturerString As String, ByVal productString As String) As String
        'lots of other global stuff comes up with just working with this ONE folder...
        'Create Manufacturer Program Data folder
        'Create Product Program Data folder

        Try
            Dim folder As String

            ' If productString is empty, Combine returns the manufacturer folder itself.
            folder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            folder = IO.Path.Combine(folder, manufacturerString)
            If Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)
            folder = IO.Path.Combine(folder, productString)
            If Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)

            Return folder

        Catch ex As Exception
            ' On any failure the user is shown the message and callers receive "".
            MessageBox.Show(ex.Message)
        End Try

        Return ""

    End Function


    Public Function FindValnebexFolder() As String
        Dim dir As String

        dir = My.Computer.FileSystem.SpecialDirectories.ProgramFiles
        dir = IO.Path.Combine(dir, ValnebexFolder)
        If My.Computer.FileSystem.DirectoryExists(dir) Then
            Return dir
        Else
            ' Callers must handle an empty return when the folder is missing.
            MsgBox(My.Resources.PPValnebexFolderNotFound)
            Return ""
        End If

    End Function

    Public Function GetEventString(ByVal context As Integer, ByVal type As Integer)
        Return ContextsLabels(context) & " " & EventLabels(type)
    End Function

    Public Function GetEventString(ByVal index As Integer) As String

        ' The index is context * 3 + type. For example, 5 gives context 1 and type 2. This relies
        ' on EventLabels having exactly three entries, and only indices 0 to 8 are valid.
        Return ContextsLabels((index - index Mod 3) / 3) & " " & EventLabels(index Mod 3)

    End Function

    Public Function GetInterpolatedColour(ByRef colorList() As Color, ByVal minPercent As Integer, ByVal maxPercent As Integer, ByVal normalizedValue As Double) As Color
        Dim i As Double

        ' Maps the percentage onto a fractional position in colorList. For example, with min 0,
        ' max 100, five colours and normalizedValue 0.3, i = 30 / 100 * 4 = 1.2.
        i = (normalizedValue * 100 - minPercent) / (maxPercent - minPercent) * (colorList.Length - 1)
        ' Clamping keeps Floor and Ceiling inside the array, so values outside the min to max
        ' range take the end colours.
        If i < 0 Then
            i = 0
        End If
        If i > colorList.Length - 1 Then
            i = colorList.Length - 1
        End If
        Dim c1 As Color = colorList(Math.Floor(i))
        Dim c2 As Color = colorList(Math.Ceiling(i))

        'interpolate based on the ifractional part of i
        i -= Math.Floor(i)

        ' Continuing the example, the result is 80% of colour 1 plus 20% of colour 2. Each channel
        ' is a weighted average, so it stays within 0 to 255. Alpha is not carried over, so the
        ' result is opaque.
        Return Color.FromArgb(i * c2.R + (1 - i) * c1.R, i * c2.G + (1 - i) * c1.G, i * c2.B + (1 - i) * c1.B)

    End Function

    '================================================================================================================================
    'ParameterGeneration process


    Public Function GetNamesFromList(ByRef list As ArrayList) As String()
        ' An empty list gives names(-1), which is a zero-length array, so the loop does not run.
        Dim names(list.Count - 1) As String
        Dim i As Integer
        For i = 0 To names.Length - 1
            names(i) = list.Item(i).ToString
        Next
        Return names
    End Function

    '=================================================================================================================
    ' Text Conversion Routines
    ' Which take strings extracted from a header file and turn them back into values


    Function GetDouble(ByRef s As String) As Double
        'Extract string known to be double value
        Return Double.Parse(s, System.Globalization.NumberFormatInfo.InvariantInfo)

    End Function

    Public Function ExtractDouble(ByRef s As String, ByVal sepchar As Char) As Double
        'finds first instance of sepchar
        'returns left side as a double
        'returns right side in s
        Dim ii As Integer
        Dim dd As Double = Double.NaN

        ii = s.IndexOf(sepchar)
        If ii > 0 Then
            dd = Double.Parse(s.Substring(0, ii).Trim, System.Globalization.NumberFormatInfo.InvariantInfo)
            ' Each call consumes one leading value. For example, "1.5, 2.5" returns 1.5 and leaves
            ' "2.5" in s.
            s = s.Substring(ii + 1).Trim
        Else
            ' With no separator, the whole remainder is parsed and s is emptied, so the last value
            ' of a list is still read. Non-numeric text throws.
            dd = Double.Parse(s.Trim, System.Globalization.NumberFormatInfo.InvariantInfo)
            s = ""
        End If
        Return dd

    End Function
    Public Function ExtractString(ByRef s As String, ByVal sepchar As Char) As String
        'finds first instance of sepchar
        'returns left side as a string
        'returns right side in s
        Dim ii As Integer
        Dim rr As String = ""

        ii = s.IndexOf(sepchar)
        If ii >= 0 Then
            rr = s.Substring(0, ii).Trim
            ' For example, "Left,Right" with "," returns "Left" and leaves "Right" in s. An empty
            ' s returns "".
            s = s.Substring(ii + 1).Trim
        Else
            rr = s.Trim
            s = ""
        End If
        Return rr

    End Function

    'added Oct 21st, 2009
    Public Function ExtractStringInside(ByRef s As String, ByVal brackets As String) As String
        'Returns string inside first instance of brackets.
        'If closing bracket is not found, then returns empty string.

        Dim ii As Integer

        Dim jj As Integer

        Dim rr As String = ""

        ' brackets must hold at least the opening and closing characters, as in NORMAL_BRACKETS.
        ' The first closing character is used, so nested brackets are not matched.
        ii = s.IndexOf(brackets(0))
        jj = s.IndexOf(brackets(1))

        If ii >= 0 AndAlso jj > ii Then
            rr = s.Substring(ii + 1, jj - ii - 1).Trim
            ' For example, "Name (mm) x" returns "mm" and leaves "Name x". If the closing bracket
            ' comes before the opening one, s is left unchanged.
            s = s.Substring(0, ii) & s.Substring(jj + 1).Trim
        End If

        Return rr

    End Function
    Public Function GetString2(ByRef d As Double) As String
        'FORMAT
        '       If |d| >= 10            s = F0
        '       If |d| >= 1             s = F1
        '       If |d| >= 0.1           s = F2
        '       If |d| >= 0.01          s = F3
        '       If |d| >= 0.001         s = F4
        '       If |d| >= 0.0001        s = F5
        '       If |d| >= 0.00001       s = F6
        '       Else                    s = E3

        Dim s As String
        Dim v As Double
        Dim digFrac As Integer

        ' Whole values skip the precision table entirely. For example, 3.0 is written as "3".
        If Math.Round(d) = d Then          ' if d is an integer then format as an integer
            s = d.ToString
        Else
            v = Math.Abs(d)
            ' Each later test overwrites digFrac, so the smallest matching threshold wins. The
            ' order of these lines matters. For example, 0.05 gives F3, which is "0.050".
            If v >= 10 Then digFrac = 0
            If v < 10 Then digFrac = 1
            If v < 1 Then digFrac = 2
            If v < 0.1 Then digFrac = 3
            If v < 0.01 Then digFrac = 4
            If v < 0.001 Then digFrac = 5
            If v < 0.0001 Then digFrac = 6
            ' Below 0.00001 the fixed format would show only zeros, so scientific notation with
            ' three decimals is used instead.
            If v >= 0.00001 Then
                s = d.ToString("F" & digFrac, System.Globalization.NumberFormatInfo.InvariantInfo)
            Else
                s = d.ToString("E3", System.Globalization.NumberFormatInfo.InvariantInfo)
            End If
        End If
        Return s
    End Function
    Public Function GetString3(ByRef d As Double) As String
        'FORMAT
        '       If |d| >= 100           s = F0
        '       If |d| >= 10            s = F1
        '       If |d| >= 1             s = F2
        '       If |d| >= 0.1           s = F3
        '       If |d| >= 0.01          s = F4
        '       If |d| >= 0.001         s = F5
        '       If |d| >= 0.0001        s = F6
        '       If |d| >= 0.00001       s = F7
        '       Else                    s = E3

        Dim s As String
        Dim v As Double
        Dim digFrac As Integer


        If Math.Round(d) = d Then          ' if d is an integer then format as an integer
            s = d.ToString
        Else
            v = Math.Abs(d)
            If v >= 100 Then digFrac = 0
            If v < 100 Then digFrac = 1
            If v < 10 Then digFrac = 2
            If v < 1 Then digFrac = 3
            If v < 0.1 Then digFrac = 4
            If v < 0.01 Then digFrac = 5
            If v < 0.001 Then digFrac = 6
            If v < 0.0001 Then digFrac = 7
            If v >= 0.00001 Then
                s = d.ToString("F" & digFrac, System.Globalization.NumberFormatInfo.InvariantInfo)
            Else
                s = d.ToString("E3", System.Globalization.NumberFormatInfo.InvariantInfo)
            End If
        End If
        Return s
    End Function

    Public Function GetString4(ByRef d As Double) As String
        'FORMAT
        '       If |d| >= 1000          s = F2
        '       If |d| >= 100           s = F3
        '       If |d| >= 10            s = F4
        '       If |d| >= 1             s = F5
        '       If |d| >= 0.1           s = F6
        '       If |d| >= 0.01          s = F7
        '       If |d| >= 0.001         s = F8
        '       If |d| >= 0.0001        s = F9
        '       Else                    s = E3

        Dim s As String
        Dim v As Double
        Dim digFrac As Integer


        If Math.Round(d) = d Then          ' if d is an integer then format as an integer
            s = d.ToString
        Else
            v = Math.Abs(d)
            If v >= 1000 Then digFrac = 2
            If v < 1000 Then digFrac = 3
            If v < 100 Then digFrac = 4
            If v < 10 Then digFrac = 5
            If v < 1 Then digFrac = 6
            If v < 0.1 Then digFrac = 7
            If v < 0.01 Then digFrac = 8
            If v < 0.001 Then digFrac = 9
            ' Unlike GetString2 and GetString3, the switch to E3 happens below 0.0001.
            If v >= 0.0001 Then
                s = d.ToString("F" & digFrac, System.Globalization.NumberFormatInfo.InvariantInfo)
            Else
                s = d.ToString("E3", System.Globalization.NumberFormatInfo.InvariantInfo)
            End If
        End If
        Return s
    End Function

    Public Function GetString(ByRef d As Double) As String
        'Create string representation of d
        Return d.ToString("F", System.Globalization.NumberFormatInfo.InvariantInfo)

    End Function

    Public Function GetBoolean(ByRef s As String, ByRef d As Boolean) As Boolean
        'Extract true/false value. If null, uses default.
        If Not (s Is Nothing) Then
            ' Only Nothing falls back to the default. An empty string or any text other than
            ' "True" or "False" throws.
            Return Convert.ToBoolean(s)
        Else
            Return d
        End If

    End Function

    Public Function GetDouble(ByRef s As String, ByRef d As Double) As Double
        'Extract double value. If null, uses default.
        If Not (s Is Nothing) Then
            Return GetDouble(s)
        Else
            Return d
        End If

    End Function

    Public Function GetSingle(ByRef s As String, ByRef d As Single) As Single
        'Extract single value. If null, uses default.

        If Not (s Is Nothing) Then
            ' The value is parsed as Double and then narrowed, so digits beyond Single precision
            ' are lost.
            Return CType(GetDouble(s), Single)
        Else
            Return d
        End If

    End Function

    Public Function GetString(ByRef s As String, ByRef d As String) As String
        'Extract tstring. If null, uses default.

        If Not (s Is Nothing) Then
            Return s
        Else
            Return d
        End If
    End Function

    Public Function GetEnum(ByRef s As String, ByRef t As Type, ByRef d As Object) As Object
        'Extract value from an enumeration. If null, uses default.
        Dim i As Integer

        ' Unlike the other getters, an empty string also returns the default.
        If Not (t Is Nothing) AndAlso Not (s Is Nothing) AndAlso s <> "" Then
            Try
                ' The name match is case-sensitive. GetNames and GetValues return their entries in
                ' the same order, so the name index selects the matching value.
                i = Array.IndexOf(System.Enum.GetNames(t), s)
                If i >= 0 Then
                    Return System.Enum.GetValues(t)(i)
                Else
                    Return d
                End If
            Catch ex As Exception
                Return d
            End Try
        Else
            Return d
        End If

    End Function

    Public Function GetColour(ByRef s As String, ByRef d As Color) As Color
        'Extract colour as an ARGB 32-bit word. If null, uses default.

        If Not (s Is Nothing) Then
            ' s is the signed decimal ARGB value. For example, -16777216 is opaque black.
            Return Color.FromArgb(Convert.ToInt32(s))
        Else
            Return d
        End If

    End Function

    Public Function GetColourFromRGBString(ByRef s As String, ByRef d As Color) As Color
        'Extract colour as an R, G, B
        Try
            ' Values must be separated by single spaces, as in "255 128 0". Extra spaces, a wrong
            ' count, values over 255 or a Nothing s all return the default.
            Dim a As String() = s.Split(" ")
            If a.Length = 3 Then
                Return Color.FromArgb(Byte.Parse(a(0)), Byte.Parse(a(1)), Byte.Parse(a(2)))
            Else
                Return d
            End If
        Catch ex As Exception
            Return d
        End Try

    End Function

    Public Function GetInteger(ByRef s As String, ByRef d As Integer) As Integer
        'Extract integer value. If null, uses default.

        If Not (s Is Nothing) Then
            ' Text with a fractional part, such as "1.5", throws rather than rounding.
            Return Convert.ToInt32(s)
        Else
            Return d
        End If

    End Function

    Public Function GetDate(ByRef s As String, ByRef d As DateTime) As DateTime
        'Extract date value. If null, uses default.

        If Not (s Is Nothing) Then
            Return Convert.ToDateTime(s)
        Else
            Return d
        End If

    End Function

    Public Function GetStringList(ByRef lb As ListBox) As String
        'Create list of all selected items, separated by commas
        Dim s As String = ""

        For Each o As Object In lb.SelectedItems
            If s = "" Then
                s = o.ToString
            Else
                ' Items that contain commas cannot be told apart once the list is split back on
                ' commas. With nothing selected, the result is "".
                s += "," + o.ToString
            End If
        Next

        Return s

    End Function
End Module
