' Defines the abstract contract for data sources, whether fed in real time or loaded from disk. It
' covers frame range and rates, subjects, trajectories, analog channels, events and force plates,
' plus methods that write trajectories, events and analysis parameters back, then Save and Quit.
' Derived classes supply the data and call RaiseNewDataEvent to fire NewDataAvailable for
' subscribers. The few concrete members are built on the abstract ones, and a Windows shell call
' finds the shared public documents folder that holds the session registry file.
Imports System.Runtime.InteropServices

Public MustInherit Class DataProvider

    Private MyErrMsg As String = ""

    Public Event NewDataAvailable()

    ''' <summary>
    ''' A VB event can only be raised inside its declaring class, so derived providers go through
    ''' this protected wrapper to signal NewDataAvailable.
    ''' </summary>
    Protected Sub RaiseNewDataEvent()
        RaiseEvent NewDataAvailable()
    End Sub
 
    ''' <summary>
    ''' Short Name
    ''' </summary>
    Public MustOverride ReadOnly Property Name() As String

    ''' <summary>
    ''' Full Path
    ''' </summary>
    Public MustOverride ReadOnly Property Path() As String

    ''' <summary>
    ''' True: current data is from Nexus (sent straight from Capture / Reconstruction)
    ''' False: data was loaded from disk
    ''' </summary>
    Public MustOverride ReadOnly Property IsRealTime() As Boolean

    ''' <summary>
    ''' First frame of data
    ''' (usually this is going to be 0 since the provider_c3d shifts all trajectory events down to match first frame = 0
    ''' this is important here since we are pooling all the source files into one series of trajectories files)
    ''' </summary>
    Public MustOverride ReadOnly Property FirstFrame() As Integer

    ''' <summary>
    ''' Last frame of data
    ''' </summary>
    Public MustOverride ReadOnly Property LastFrame() As Integer

    Public MustOverride ReadOnly Property FirstFrameInROI() As Integer
    Public MustOverride ReadOnly Property LastFrameInROI() As Integer

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return MyErrMsg
        End Get
    End Property

    Public MustOverride ReadOnly Property SubjectCount() As Integer
    Public MustOverride ReadOnly Property ForcePlateCount() As Integer
    Public MustOverride ReadOnly Property VideoRate() As Double
    Public MustOverride ReadOnly Property AnalogRate() As Double
    Public MustOverride ReadOnly Property AnalogToVideoRatio() As Integer
    Public MustOverride ReadOnly Property EventCount() As Integer
    Public MustOverride ReadOnly Property TrajectoryCount() As Integer
    Public MustOverride ReadOnly Property AnalogChannelCount() As Integer

    ''' <summary>
    ''' Defaults to the full Path; derived providers may override it to return something else.
    ''' </summary>
    Public Overridable ReadOnly Property PathFolder() As String
        Get
            Return Path
        End Get
    End Property

    ''' <summary>
    ''' Linear scan over subjects 0 to SubjectCount - 1 using VB string "=", so case handling
    ''' follows the project's Option Compare setting. With duplicate names the first index wins. It
    ''' returns -1 when nothing matches, including when SubjectCount is 0.
    ''' </summary>
    Public Function GetSubjectIndex(ByVal name As String) As Integer
        For i As Integer = 0 To SubjectCount - 1
            If GetSubjectName(i) = name Then Return i
        Next
        Return -1
    End Function

    Public MustOverride Function GetSubjectName(ByVal SubjectIndex As Integer) As String
    Public MustOverride Function GetAnalogChannelName(ByVal ChannelIndex As Integer) As String
    Public MustOverride Function GetAnalogChannelUnit(ByVal ChannelIndex As Integer) As String
    Public MustOverride Function GetTrajectoryName(ByVal TrajectoryIndex As Integer) As String
    Public MustOverride Function GetTrajectoryUnit(ByVal TrajectoryIndex As Integer) As String
    Public MustOverride Function TrajectoryBelongsToSubject(ByVal TrajectoryIndex As Integer, ByVal SubjectIndex As Integer) As Boolean
    Public MustOverride Function GetTrajectoryFirstFrame(ByVal TrajectoryIndex As Integer) As Integer
    Public MustOverride Function GetTrajectoryLastFrame(ByVal TrajectoryIndex As Integer) As Integer
    Public MustOverride Sub SetTrajectoryName(ByVal TrajectoryIndex As Integer, ByVal name As String)

    Public MustOverride Function GetTrajectoryPoints(ByVal TrajIndex As Integer) As TrajectoryPoint()
    Public MustOverride Function GetTrajectoryPoint(ByVal TrajIndex As Integer, ByVal FrameNumber As Integer) As TrajectoryPoint

    ''' <summary>
    ''' Return the value of the analog data at the current specified frame.
    ''' </summary>
    ''' <param name="analogFrameNumber">frame number referenced by Analog rate.</param>
    ''' <returns>The analog value at the current specified frame.</returns>
    ''' <remarks>Not trivial when Trajectory Rate is different than the Analog rate.</remarks>
    Public MustOverride Function GetAnalogData(ByVal ChannelIndex As Integer, ByVal analogFrameNumber As Integer) As Double

    ''' <summary>
    ''' Returns the bounding box of all trajectory data.
    ''' </summary>
    ''' <returns>A 2 point boundingBox: Min & Max.</returns>
    Public MustOverride Function GetBoundingBox() As BoundingBox
    ''' <summary>
    ''' The box is passed ByRef, so an implementation may widen the caller's box in place or hand
    ''' back a different instance.
    ''' </summary>
    Public MustOverride Sub ExpandBoundingBox(ByVal subject As String, ByVal trajectory As String, ByRef bb As BoundingBox)

    Public MustOverride Function GetEventTime(ByVal index As Integer) As Single
    Public MustOverride Function GetEventType(ByVal index As Integer) As EEventTypes
    Public MustOverride Function GetEventLabel(ByVal index As Integer) As String

    Public MustOverride Function GetForceplate(ByVal index As Integer) As Forceplate

    Public MustOverride Function GetForcesAndMoments(ByVal index As Integer, ByVal frame As Integer) As Double()

    Public MustOverride Sub SetAnalysisParameter(ByVal subjectName As String, ByVal parameterName As String, ByVal unit As String, ByVal value As Single)
    Public MustOverride Function GetAnalysisParameter(ByVal subjectName As String, ByVal parameterName As String) As Single
    Public MustOverride Function GetAnalysisParameterUnit(ByVal subjectName As String, ByVal parameterName As String) As String
    Public MustOverride Function GetAnalysisParameterNames(ByVal SubjectName As String) As String()

    Public MustOverride Sub AddEvent(ByVal type As EEventTypes, ByVal time As Single, ByVal label As String)
    Public MustOverride Sub SetTrajectory(ByVal TrajectoryLabel As String, ByVal Unit As String, ByVal startFrame As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Z() As Single, ByRef R() As Single)

    Public MustOverride Function Save() As Boolean

    Public MustOverride Sub Quit()

#Region " Public Documents Folder "
    ''' <summary>
    ''' The shell function returns an HRESULT, with 0 meaning success. It writes a pointer to a wide
    ''' string allocated with the COM task allocator, so the caller reads it as Unicode and frees it
    ''' with FreeCoTaskMem. ExactSpelling makes the runtime bind to this exact entry name.
    ''' </summary>
    <DllImport("shell32", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True, EntryPoint:="SHGetKnownFolderPath")> _
    Private Shared Function SHGetKnownFolderPath(ByRef knownFolder As Guid, ByVal flags As UInt32, ByVal htoken As IntPtr, ByRef path As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Instance field passed ByRef as the known-folder ID to SHGetKnownFolderPath.
    ''' </summary>
    Private GUID_PublicDocuments As New Guid("ED4824AF-DCE4-45A8-81E2-FC7965083634")

    ''' <summary>
    ''' Builds the public documents path with two subfolders appended. Once the full path has been
    ''' returned, it stays in a Static local (one per instance), and later calls return it without
    ''' calling the API or rechecking the disk. Only the base folder is tested for existence; the
    ''' subfolders are not.
    ''' </summary>
    Protected Function GetEclipsePublicDocumentsFolder() As String
        Static PublicDocumentsFolder As String = ""

        Try
            If Not String.IsNullOrEmpty(PublicDocumentsFolder) Then Return PublicDocumentsFolder

            Dim pv As IntPtr
            If SHGetKnownFolderPath(GUID_PublicDocuments, 0, IntPtr.Zero, pv) = 0 Then
                PublicDocumentsFolder = Marshal.PtrToStringUni(pv)
                Marshal.FreeCoTaskMem(pv)
            End If

            ' Directory.Exists is False for an empty string, so a failed shell call, which leaves
            ' the path empty, also ends up throwing here.
            If Not IO.Directory.Exists(PublicDocumentsFolder) Then
                Throw New Exception("Could not locate the Public Documents folder!")
            End If
            PublicDocumentsFolder = IO.Path.Combine(PublicDocumentsFolder, "Valnebex")
            PublicDocumentsFolder = IO.Path.Combine(PublicDocumentsFolder, "Eclipse")
            Return PublicDocumentsFolder

        Catch ex As Exception
            ' Every failure, including the thrown "not found" exception, becomes an empty string
            ' instead of propagating.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Loads RegisteredEclipseDatabases.xml from the folder above and returns its root's
    ''' CurrentFolder attribute. The XML attribute axis yields Nothing when that attribute is
    ''' absent. A missing or malformed file gives "". If the folder lookup returned "", Combine
    ''' leaves just the file name, which is resolved against the current directory.
    ''' </summary>
    Protected Function GetCurrentSessionFromEclipse() As String
        Try
            Return XDocument.Load(IO.Path.Combine(GetEclipsePublicDocumentsFolder, "RegisteredEclipseDatabases.xml")).Root.@CurrentFolder
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

End Class
