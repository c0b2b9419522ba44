Partial Friend Class LogWindow
    Public Const StrLogError = "ERROR"
    Public Const StrLogWarning = "WARNING"
    Private LastMsg As String = ""
    ''' <summary>
    ''' Both arrays are indexed by ELogLevel value and sized from its member count, so the level
    ''' values must run from 0 without gaps.
    ''' </summary>
    Private MyLogMessageCount([Enum].GetValues(GetType(ELogLevel)).Length - 1) As Integer
    Private MyLogMessages([Enum].GetValues(GetType(ELogLevel)).Length - 1) As List(Of String)
    Public UseConsole As Boolean = False

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ResetLogErrorCount()
    End Sub

    ''' <summary>
    ''' Writes only the deferred messages of levels whose names start with "ERROR". It returns True
    ''' if such a level was counted, including immediate messages. Counts and stored messages are
    ''' not cleared here.
    ''' </summary>
    Public Function OutputErrorsToLog() As Boolean
        Dim bAnyErrors As Boolean = False
        For i = 0 To [Enum].GetNames(GetType(ELogLevel)).Length - 1
            If [Enum].GetNames(GetType(ELogLevel))(i).StartsWith(StrLogError) Then
                If MyLogMessageCount(i) > 0 Then
                    bAnyErrors = True
                End If
                For Each m In MyLogMessages(i)
                    WriteToLog(m, True)
                Next
            End If
        Next
        Return bAnyErrors
    End Function

    Private Sub WriteToLog(ByVal str As String, bNewLine As Boolean)
        If UseConsole Then
            If bNewLine Then
                System.Console.Out.WriteLine(str)
            Else
                System.Console.Out.Write(str)
            End If
            Return
        End If
        Dim destinationLog As RichTextBox = Log
        If (SeparateLog IsNot Nothing) Then
            destinationLog = SeparateLog
        End If

        'Do not add the same line twice
        If str = LastMsg Then
            Return
        End If
        LastMsg = str

        If bNewLine Then
            destinationLog.AppendText(str & vbCrLf)
        Else
            destinationLog.AppendText(str)
        End If


        ' Writing to this window's own log shows the window if it is hidden and not disposed.
        If SeparateLog Is Nothing AndAlso Not Me.Visible AndAlso Not IsDisposed Then
            Me.Show()
        End If
    End Sub

    Public Sub Add(ByRef str As String, _
                   Optional ByVal level As ELogLevel = ELogLevel.ERROR_ExceptionThrown, _
                   Optional ByVal bImmediateOutput As Boolean = True, _
                   Optional bNewLine As Boolean = True)
        ' The count rises even when a deferred message is a duplicate and is not stored again.
        MyLogMessageCount(level) += 1

        If [Enum].GetNames(GetType(ELogLevel))(level).StartsWith(StrLogError) Then
            ' str is ByRef, so the caller's string also receives the prefix. The prefixed text is
            ' what gets stored and compared.
            str = "ERROR: " & str
        ElseIf [Enum].GetNames(GetType(ELogLevel))(level).StartsWith(StrLogWarning) Then
            str = "WARNING: " & str
        End If

        'Cases
        'Showing log immediately:
        '   -Check if we should show immediately. For order reasons we may need not to.
        '   -Only show if log is not visible (don't want a lot of windows showing up)?? to be decided
        'Not immediate:
        '   -Show only once per object/warning/etc. in a time span.

        If bImmediateOutput Then
            WriteToLog(str, bNewLine)
        Else
            ' Deferred messages are kept once per level until ResetLogErrorCount.
            If Not MyLogMessages(level).Contains(str) Then
                MyLogMessages(level).Add(str)
            End If
        End If
    End Sub

    Public Sub ResetLogErrorCount()
        For i = 0 To MyLogMessageCount.Length - 1
            MyLogMessageCount(i) = 0
            MyLogMessages(i) = New List(Of String)
        Next
    End Sub

End Class
