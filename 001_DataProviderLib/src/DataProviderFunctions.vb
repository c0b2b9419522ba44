' Holds the library's shared helpers: event-name tables, a factory that picks a provider for a
' path, and converters into TrajectoryPoint. EventNames and NexusEvents are parallel tables
' pairing each event kind with a display name and with a context/name pair. CreateDataProvider
' sends an empty path to the real-time Nexus provider and an existing .c3d file to the C3D
' provider, turning any construction failure into Nothing. The point helpers set the Valid flag
' that BoundingBox.Expand uses to decide whether a point counts.
Imports C3DLibrary

Public Module DataProviderFunctions
    Public Const DP_LeftString As String = "Left"
    Public Const DP_RightString As String = "Right"
    Public Const DP_GeneralString As String = "General"
    Public Const DP_FootStrikeString As String = "Foot Strike"
    Public Const DP_FootOffString As String = "Foot Off"
    Public Const DP_GeneralEventString As String = "Event"
    ''' <summary>
    ''' One name per EEventTypes value. The first fifteen line up position by position with
    ''' NexusEvents below; change both arrays together.
    ''' </summary>
    Public EventNames() As String = New String() {"Left Custom Event", "Left Foot Strike", "Left Foot Off", "Left Foot General", _
                                                  "Right Custom Event", "Right Foot Strike", "Right Foot Off", "Right Foot General", _
                                                  "General Custom Event", "General Foot Strike", "General Foot Off", "General General", _
                                                  "First Valid Frame", "Last Valid Frame", "None", _
                                                  "Custom Event", "Calculated Event", "Unknown", "Label", _
                                                  "Begin of Movement", "Begin of Moving Away", "Begin of Moving Close", _
                                                  "End of Movement", "End of Moving Away", "End of Moving Close", "Max Deviation", "Max Speed", _
                                                  "Movement Transition", "Moving Away Transition", "Moving Close Transition", _
                                                  "Min Between", "Max Between", "Minimum", "Maximum", _
                                                  "Continuous", "First", "Last", "Previous", "Following"}
    ''' <summary>
    ''' Context/name pair describing how an event kind is labelled. Both fields are plain strings
    ''' compared by value in Equals.
    ''' </summary>
    Public Structure NexusEventName
        Public Context As String
        Public Name As String

        Public Sub New(_context As String, _name As String)
            Me.Context = _context
            Me.Name = _name
        End Sub

        ''' <summary>
        ''' Two entries are equal only when both Context and Name match. Anything that is not a
        ''' NexusEventName, including Nothing, compares unequal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is NexusEventName Then
                Return (CType(obj, NexusEventName).Context = Me.Context) AndAlso (CType(obj, NexusEventName).Name = Me.Name)
            Else : Return False
            End If
        End Function
    End Structure

    ''' <summary>
    ''' The entries opposite the valid-frame and "None" names are all empty and so equal one
    ''' another. The calculator's kinds after them are General events named by their label.
    ''' </summary>
    Public NexusEvents() As NexusEventName = New NexusEventName() {New NexusEventName("Left", ""), _
                                                                   New NexusEventName("Left", "Foot Strike"), _
                                                                   New NexusEventName("Left", "Foot Off"), _
                                                                   New NexusEventName("Left", "Event"), _
                                                                   New NexusEventName("Right", ""), _
                                                                   New NexusEventName("Right", "Foot Strike"), _
                                                                   New NexusEventName("Right", "Foot Off"), _
                                                                   New NexusEventName("Right", "Event"), _
                                                                   New NexusEventName("General", ""), _
                                                                   New NexusEventName("General", "Foot Strike"), _
                                                                   New NexusEventName("General", "Foot Off"), _
                                                                   New NexusEventName("General", "Event"), _
                                                                   New NexusEventName("", ""), _
                                                                   New NexusEventName("", ""), _
                                                                   New NexusEventName("", "")}.Concat(
                                              Enumerable.Repeat(New NexusEventName("General", ""), EventNames.Length - EEventTypes.Custom)).ToArray()

    ''' <summary>
    ''' Zero coordinates with Valid False. BoundingBox.Expand skips such a point, so it never
    ''' affects a box.
    ''' </summary>
    Friend Function GetInvalidPoint() As TrajectoryPoint
        Dim tmp As New TrajectoryPoint
        tmp.X = 0
        tmp.Y = 0
        tmp.Z = 0
        tmp.Valid = False
        Return tmp
    End Function

    ''' <summary>
    ''' Creates the appropriate dataprovider for the given filePath
    ''' </summary>
    ''' <param name="filePath">path to eclipse folder; or an empty string to create a real-time data provider</param>
    Public Function CreateDataProvider(ByVal filePath As String) As DataProvider
        ' Null and "" both select the real-time provider. If its constructor throws, the caller
        ' gets Nothing rather than an exception.
        If String.IsNullOrEmpty(filePath) Then
            Try
                Return New DataProviderNexus("")
            Catch ex As Exception
                Return Nothing
            End Try
        ElseIf IO.File.Exists(IO.Path.ChangeExtension(filePath, ".c3d")) Then
            ' The path is taken with a .c3d extension, so "trial.xyz" and the trial folder
            ' "trial" both load "trial.c3d".
            Return CreateDataProviderC3D(IO.Path.ChangeExtension(filePath, ".c3d"))
        Else
            ' With no matching .c3d on disk, no provider is created, so callers must check for
            ' Nothing.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Exceptions from reading the C3D file or from building the provider both end up as Nothing.
    ''' </summary>
    Private Function CreateDataProviderC3D(ByVal filePath As String) As DataProvider
        Try
            Return New DataProviderC3D(New C3DFile(filePath))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies the three coordinates and maps IsValid onto Valid, so C3D gaps stay invalid and are
    ''' ignored by bounding-box expansion.
    ''' </summary>
    Friend Function GetTrajectoryPointFromC3DPoint(ByVal c3dPt As C3DLibrary.C3DPoint) As TrajectoryPoint
        Dim pt As New TrajectoryPoint
        pt.X = c3dPt.X
        pt.Y = c3dPt.Y
        pt.Z = c3dPt.Z
        pt.Valid = c3dPt.IsValid
        Return pt
    End Function
End Module
