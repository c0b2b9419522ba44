' Reads a capture session through a shared ObsaTra.ValnebexNexusClient and serves it through the
' DataProvider interface. The constructor connects and then calls Update, which fills the frame
' ranges, analog channels, events and trajectories of the active subject. The nested classes fetch
' trajectory samples, analog values and units lazily on first access. New events and trajectories
' stay in the local arrays until Save writes them back, events first and then model outputs. The
' client and rates are shared so the nested classes can reach them, which means every instance
' talks to the client created last.
Imports C3DLibrary

Public Class DataProviderNexus
    Inherits DataProviderLib.DataProvider

    ''' <summary>
    ''' Shared so the nested trajectory, channel and event classes can call it without a reference
    ''' to the provider; each constructor call replaces it for all instances.
    ''' </summary>
    Private Shared MyClient As ObsaTra.ValnebexNexusClient

    Private MyEvents(-1) As NexusEvent 'No Javascript interface for custom events
    Private MyTrajectories(-1) As NexusTrajectory
    Private MyAnalogChannels(-1) As NexusAnalogChannel

    ''' <summary>
    ''' Name of the single subject used for all subject-scoped reads and writes; it stays unset, so
    ''' SubjectCount is 0, until a refresh finds at least one subject name.
    ''' </summary>
    Private MySubject As String

    ''' <summary>
    ''' Evaluated once, when the type is first used: the first address listed for the local host
    ''' name, taken when the constructor gets no address.
    ''' </summary>
    Private Shared MyIPAddress As String = System.Net.Dns.GetHostByName(System.Net.Dns.GetHostName()).AddressList(0).ToString()

    ''' <summary>
    ''' Trial range in session frame numbers; the frame accessors further down take trajectory array
    ''' index 0 to be MyStartFrame. Both keep their last values when the client fails to report a
    ''' range.
    ''' </summary>
    Private MyStartFrame As Integer = 0
    Private MyEndFrame As Integer = 0

    Private MyStartFrameROI As Integer = 0
    Private MyEndFrameROI As Integer = 0

    ''' <summary>
    ''' Shared because NexusEvent converts between times and frame numbers with MyVideoRate.
    ''' </summary>
    Private Shared MyAnalogRate As Double = 0
    Private Shared MyVideoRate As Double = 0


    'Constructor
    Sub New(Optional _ipaddress As String = "")
        ' A new client replaces the shared one before connecting, so any earlier instance now uses
        ' this connection as well.
        MyClient = New ObsaTra.ValnebexNexusClient

        'Connect to Valnebex Nexus
        If String.IsNullOrEmpty(_ipaddress) Then _ipaddress = MyIPAddress
        ' Up to ten attempts 100 ms apart, leaving the loop as soon as the client reports a
        ' connection, so roughly one second of waiting before giving up.
        For c = 10 To 1 Step -1
            If MyClient.IsConnected Then Exit For
            MyClient.Connect(_ipaddress)
            System.Threading.Thread.Sleep(100)
        Next
        ' When every attempt fails, construction aborts here and Update is never reached.
        If Not MyClient.IsConnected Then Throw New Exception("Failed to connect to Valnebex Nexus.")

        Update()

    End Sub

    ''' <summary>
    ''' Rebuilds the whole view of the session. Each array is reset without Preserve, so events
    ''' added through AddEvent and trajectories from SetTrajectory that were not yet saved are
    ''' dropped; call Save first to keep them.
    ''' </summary>
    Public Sub Update()
        Dim D As Date = Date.Now

        ' The video rate is read before any event is built, since the fetching NexusEvent
        ' constructor needs it to turn frames into times.
        MyVideoRate = MyClient.GetFrameRate
        Dim OutputGetTrialRange = MyClient.GetTrialRange
        If OutputGetTrialRange.Result = ObsaTra.ResultCode.Success Then
            MyStartFrame = OutputGetTrialRange.StartFrame
            MyEndFrame = OutputGetTrialRange.EndFrame
        End If
        Dim OutputGetTrialRegionOfInterest = MyClient.GetTrialRegionOfInterest
        If OutputGetTrialRegionOfInterest.Result = ObsaTra.ResultCode.Success Then
            MyStartFrameROI = OutputGetTrialRegionOfInterest.StartFrame
            MyEndFrameROI = OutputGetTrialRegionOfInterest.EndFrame
        End If

        ' Initial capacities are 21 events, 51 trajectories and 21 channels; each fill loop grows
        ' its array by ten more slots when it is full, and the end of Update trims them.
        ReDim MyEvents(20)
        ReDim MyTrajectories(50)
        ReDim MyAnalogChannels(20)
        ' Each counter is both the next free slot and, at the end, the number of filled entries.
        Dim MyNextEventIndex As Integer = 0
        Dim MyNextTrajectoryIndex As Integer = 0
        Dim MyNextAnalogIndex As Integer = 0

        'Analog Channels from Devices in the session
        MyAnalogRate = 0
        ' Each device contributes one channel per channel ID of each of its outputs; a failed call
        ' for a device or an output skips just that device or output.
        Dim OutputGetDeviceIDs = MyClient.GetDeviceIDs
        If OutputGetDeviceIDs.Result = ObsaTra.ResultCode.Success Then
            For Each MyDeviceID In OutputGetDeviceIDs.IDs
                Dim OutputGetDeviceDetails = MyClient.GetDeviceDetails(MyDeviceID)
                If OutputGetDeviceDetails.Result = ObsaTra.ResultCode.Success Then
                    ' MyAnalogRate is shared and starts again from 0 on each update, so it holds
                    ' the highest device rate of the session last read.
                    If OutputGetDeviceDetails.Rate > MyAnalogRate Then MyAnalogRate = OutputGetDeviceDetails.Rate
                    Dim MyDeviceName As String = OutputGetDeviceDetails.Name
                    ' An unnamed device is named after its type and its 1-based position in the ID
                    ' list, so the second device of type "Analog" becomes "Analog2".
                    If String.IsNullOrEmpty(MyDeviceName) Then MyDeviceName = OutputGetDeviceDetails.Type & (1 + Array.IndexOf(OutputGetDeviceIDs.IDs, MyDeviceID)).ToString
                    For Each MyDeviceOutputID In OutputGetDeviceDetails.DeviceOutputIDs
                        Dim OutputGetDeviceOutputDetails = MyClient.GetDeviceOutputDetails(MyDeviceID, MyDeviceOutputID)
                        If OutputGetDeviceOutputDetails.Result = ObsaTra.ResultCode.Success Then
                            For Each MyChannelID In OutputGetDeviceOutputDetails.ChannelIDs
                                ' The name is looked up by the channel ID's position in
                                ' ChannelIDs, so ChannelIDs and ChannelNames must be parallel;
                                ' duplicated IDs would all take the first name.
                                Dim MyChannelName As String = OutputGetDeviceOutputDetails.ChannelNames(Array.IndexOf(OutputGetDeviceOutputDetails.ChannelIDs, MyChannelID))
                                MyChannelName = MyChannelName & " (" & MyDeviceName & ")"
                                ' All channels of one output share that output's UnitName; the
                                ' device, output and channel IDs are stored so the samples can be
                                ' fetched later, on demand.
                                MyAnalogChannels(MyNextAnalogIndex) = New NexusAnalogChannel(MyChannelName, OutputGetDeviceOutputDetails.UnitName, MyDeviceID, MyDeviceOutputID, MyChannelID)
                                MyNextAnalogIndex += 1
                                ' For example, after the 21st channel the index is 21, equal to
                                ' the length, so the array becomes 32 slots (indices 0 to 31).
                                If MyNextAnalogIndex >= MyAnalogChannels.Length Then ReDim Preserve MyAnalogChannels(MyNextAnalogIndex + 10)
                            Next
                        End If
                    Next
                End If
            Next
        End If

        'Events, Subject info, Trajectories and Model Outputs
        Dim OutputGetSubjectNames = MyClient.GetSubjectNames
        ' With no subjects the event and trajectory arrays end up empty, and MySubject keeps its
        ' earlier value.
        If OutputGetSubjectNames.Result = ObsaTra.ResultCode.Success AndAlso OutputGetSubjectNames.Names.Length > 0 Then
            Dim MyIndex As Integer = 0
            Dim ActiveIndex As Integer = 0
            ' Picks the first subject flagged Active; if none is flagged, ActiveIndex stays 0 and
            ' the first name is used.
            For Each Active In OutputGetSubjectNames.Active
                If Active Then
                    ActiveIndex = MyIndex
                    Exit For
                End If
                MyIndex += 1
            Next
            MySubject = OutputGetSubjectNames.Names(ActiveIndex)

            'Events attached to the subject
            For Each MyEventType In NexusEvents
                If Not String.IsNullOrEmpty(MyEventType.Context) AndAlso Not String.IsNullOrEmpty(MyEventType.Name) Then
                    Dim OutputGetEvents = MyClient.GetEvents(MySubject, MyEventType.Context, MyEventType.Name)
                    If OutputGetEvents.Result = ObsaTra.ResultCode.Success Then
                        For c = 0 To OutputGetEvents.FrameNumbers.Length - 1
                            MyEvents(MyNextEventIndex) = New NexusEvent(MySubject, MyEventType.Name, MyEventType.Context, OutputGetEvents.FrameNumbers(c), OutputGetEvents.FrameOffsets(c))
                            MyNextEventIndex += 1
                            If MyNextEventIndex >= MyEvents.Length Then ReDim Preserve MyEvents(MyNextEventIndex + 10)
                        Next
                    End If
                End If
            Next

            'Events in World context
            For Each MyEventType In NexusEvents
                If Not String.IsNullOrEmpty(MyEventType.Context) AndAlso Not String.IsNullOrEmpty(MyEventType.Name) Then
                    Dim OutputGetEvents = MyClient.GetEvents("", MyEventType.Context, MyEventType.Name)
                    If OutputGetEvents.Result = ObsaTra.ResultCode.Success Then
                        For c = 0 To OutputGetEvents.FrameNumbers.Length - 1
                            MyEvents(MyNextEventIndex) = New NexusEvent("", MyEventType.Name, MyEventType.Context, OutputGetEvents.FrameNumbers(c), OutputGetEvents.FrameOffsets(c))
                            MyNextEventIndex += 1
                            If MyNextEventIndex >= MyEvents.Length Then ReDim Preserve MyEvents(MyNextEventIndex + 10)
                        Next
                    End If
                End If
            Next


            'Markers
            For Each MarkerName In MyClient.GetMarkerNames(MySubject).Names
                ' Marker trajectories; their samples are read only when a point or a valid frame
                ' is first asked for.
                MyTrajectories(MyNextTrajectoryIndex) = New NexusTrajectory(MarkerName, MySubject, False)
                MyNextTrajectoryIndex += 1
                If MyNextTrajectoryIndex >= MyTrajectories.Length Then ReDim Preserve MyTrajectories(MyNextTrajectoryIndex + 10)
            Next

            'Model Outputs
            For Each ModelOutputName In MyClient.GetModelOutputNames(MySubject).Names
                ' Only model outputs with exactly three quantity types are listed; they are stored
                ' as trajectories flagged as model outputs, so reads go through GetModelOutput.
                Dim OutputGetModelOutputDetails = MyClient.GetModelOutputDetails(MySubject, ModelOutputName)
                If OutputGetModelOutputDetails.Result = ObsaTra.ResultCode.Success Then
                    If OutputGetModelOutputDetails.QuantityTypes.Length = 3 Then
                        MyTrajectories(MyNextTrajectoryIndex) = New NexusTrajectory(ModelOutputName, MySubject, True)
                        MyNextTrajectoryIndex += 1
                        If MyNextTrajectoryIndex >= MyTrajectories.Length Then ReDim Preserve MyTrajectories(MyNextTrajectoryIndex + 10)
                    End If
                End If
            Next
        End If

        'Reduce array size
        ReDim Preserve MyAnalogChannels(MyNextAnalogIndex - 1)
        ' Trims the three arrays to their filled counts; a count of 0 gives ReDim Preserve to -1,
        ' which is an empty array, so the Count properties return 0.
        ReDim Preserve MyEvents(MyNextEventIndex - 1)
        ReDim Preserve MyTrajectories(MyNextTrajectoryIndex - 1)

        Dim T = Date.Now - D
        Dim tm = T.Milliseconds
    End Sub

#Region " I/O "
    Private Class NexusSegment
        Public Name As String
        Public SubjectName As String

        Sub New(_name As String, _subjectName As String)

        End Sub
    End Class
    ''' <summary>
    ''' One marker or model output of the subject. Its X, Y, Z and validity arrays are indexed from
    ''' 0 at the trial's first frame, loaded on first need and then cached; edits mark it for
    ''' saving.
    ''' </summary>
    Private Class NexusTrajectory
        Public Name As String
        Public SubjectName As String
        Public IsModelOutput As Boolean = False

        'Local data
        Private X(-1) As Double
        Private Y(-1) As Double
        Private Z(-1) As Double
        Private IsValid(-1) As Boolean
        Private MyUnit As String
        Private HasReadData As Boolean = False
        Private HasReadUnit As Boolean = False
        ''' <summary>
        ''' 0 doubles as "not yet computed", so a trajectory whose first valid frame is 0, or that
        ''' has none at all, is scanned again on every call.
        ''' </summary>
        Private MyFirstValidFrame As Integer = 0
        Private MyLastValidFrame As Integer = 0

        'Nexus streams data from a session, never to a session. When NeedsSaving, SaveToNexus() will create the trajectory in Nexus
        Public ReadOnly Property NeedsSaving As Boolean
            Get
                Return MyNeedsSaving
            End Get
        End Property
        Private MyNeedsSaving As Boolean = False


        ''' <summary>
        ''' Session trajectory: only the names are stored here, and the unit and samples are fetched
        ''' later.
        ''' </summary>
        Public Sub New(_name As String, _subjectName As String, _isModelOutput As Boolean)
            Name = _name
            SubjectName = _subjectName
            IsModelOutput = _isModelOutput
        End Sub

        'New model outputs (will not exist in the session and need to be created in Nexus)
        Public Sub New(_name As String, _subjectName As String, _unit As String, _first As Integer, _X() As Single, _Y() As Single, _Z() As Single, _R() As Single)
            ' Unit and samples come from the caller, so both read flags are set and the session is
            ' never queried for this trajectory.
            Name = _name
            SubjectName = _subjectName

            MyUnit = _unit
            IsModelOutput = True
            MyNeedsSaving = True
            HasReadUnit = True
            HasReadData = True

            ' _X(0) belongs at index _first of the trial's frames; the frames before it stay invalid
            ' and those before the trial are dropped.
            ReDim X(_first + _X.Length - 1)
            ReDim Y(X.Length - 1)
            ReDim Z(X.Length - 1)
            ReDim IsValid(X.Length - 1)
            ' For example, _first 5 with 100 samples gives arrays of 105 frames, with 5 to 104
            ' filled and 0 to 4 left invalid; _first -3 gives 97 frames, where frame 0 takes
            ' _X(3).
            For c = Math.Max(0, _first) To X.Length - 1
                X(c) = _X(c - _first)
                Y(c) = _Y(c - _first)
                Z(c) = _Z(c - _first)
                ' A frame is valid only when X is a number and its residual is not -1; Y and Z are
                ' not checked.
                IsValid(c) = (Not Double.IsNaN(X(c)) AndAlso _R(c - _first) <> -1)
            Next
        End Sub
        ''' <summary>
        ''' Cached after the first call. The unit is "mm" for markers, and also for any model output
        ''' whose details cannot be read or whose first quantity type is not listed below.
        ''' </summary>
        Public ReadOnly Property Unit As String
            Get
                If Not HasReadUnit Then
                    MyUnit = "mm"
                    HasReadUnit = True
                    If IsModelOutput Then
                        Dim OutputGetModelOutputDetails = MyClient.GetModelOutputDetails(SubjectName, Name)
                        If OutputGetModelOutputDetails.Result = ObsaTra.ResultCode.Success AndAlso OutputGetModelOutputDetails.QuantityTypes.Length = 3 Then
                            ' Only the first quantity type decides the unit; SaveToNexus maps
                            ' these units back to the same quantity names.
                            Select Case OutputGetModelOutputDetails.QuantityTypes(0)
                                Case "Angle"
                                    MyUnit = "deg"
                                Case "Force"
                                    MyUnit = "N"
                                Case "ForceNormalized"
                                    MyUnit = "N/kg"
                                Case "Torque"
                                    MyUnit = "Nmm"
                                Case "TorqueNormalized"
                                    MyUnit = "Nmm/kg"
                                Case "PowerNormalized"
                                    MyUnit = "W/kg"
                                Case Else
                                    MyUnit = "mm"
                            End Select
                        End If
                    End If
                End If
                Return MyUnit
            End Get
        End Property

        ''' <summary>
        ''' Index of the first valid sample relative to the trial start, or 0 when no sample is
        ''' valid; callers add MyStartFrame to get a frame number.
        ''' </summary>
        Public ReadOnly Property FirstValidFrame As Integer
            Get
                If Not HasReadData Then ReadData()
                If MyFirstValidFrame = 0 Then
                    For c = 0 To IsValid.Length - 1
                        If IsValid(c) Then
                            MyFirstValidFrame = c
                            Exit For
                        End If
                    Next
                End If
                Return MyFirstValidFrame
            End Get
        End Property

        Public ReadOnly Property LastValidFrame As Integer
            Get
                If Not HasReadData Then ReadData()
                ' Scans backwards from the end of the arrays; 0 again means "not computed" and is
                ' also the result when nothing is valid.
                If MyLastValidFrame = 0 Then
                    For c = IsValid.Length - 1 To 0 Step -1
                        If IsValid(c) Then
                            MyLastValidFrame = c
                            Exit For
                        End If
                    Next
                End If
                Return MyLastValidFrame
            End Get
        End Property

        ''' <summary>
        ''' One read from the session per trajectory: model outputs arrive as three component arrays
        ''' plus existence flags, markers as X, Y, Z plus existence flags. A failed read still sets
        ''' HasReadData, so the arrays stay empty and every point then reads as invalid.
        ''' </summary>
        Private Sub ReadData()
            If Not HasReadData Then
                If IsModelOutput Then
                    Dim OutputGetModelOutput = MyClient.GetModelOutput(SubjectName, Name)
                    If OutputGetModelOutput.Result = ObsaTra.ResultCode.Success Then
                        X = OutputGetModelOutput.Data(0)
                        Y = OutputGetModelOutput.Data(1)
                        Z = OutputGetModelOutput.Data(2)
                        IsValid = OutputGetModelOutput.E
                    End If
                    HasReadData = True
                Else
                    Dim OutputGetTrajectory = MyClient.GetTrajectory(SubjectName, Name)
                    If OutputGetTrajectory.Result = ObsaTra.ResultCode.Success Then
                        X = OutputGetTrajectory.X
                        Y = OutputGetTrajectory.Y
                        Z = OutputGetTrajectory.Z
                        IsValid = OutputGetTrajectory.E
                    End If
                    HasReadData = True
                End If
            End If
        End Sub
        Default Public Property Point(_FrameIndex As Integer) As TrajectoryPoint
            Get
                If Not HasReadData Then ReadData()
                ' Frames at or past the end of the data return an invalid point; a negative index
                ' throws, and GetTrajectoryPoint turns that into an invalid point.
                If _FrameIndex < X.Length Then
                    Dim MyPoint As TrajectoryPoint
                    MyPoint.X = X(_FrameIndex)
                    MyPoint.Y = Y(_FrameIndex)
                    MyPoint.Z = Z(_FrameIndex)
                    MyPoint.Valid = IsValid(_FrameIndex)
                    Return MyPoint
                Else
                    Dim MyInvalidPoint As New TrajectoryPoint
                    MyInvalidPoint.Valid = False
                    Return MyInvalidPoint
                End If
            End Get
            Set(_value As TrajectoryPoint)
                ' Writes in place, so the frame must already lie within the loaded arrays; the
                ' change stays local until SaveToNexus.
                If Not HasReadData Then ReadData()
                X(_FrameIndex) = _value.X
                Y(_FrameIndex) = _value.Y
                Z(_FrameIndex) = _value.Z
                IsValid(_FrameIndex) = _value.Valid
                MyNeedsSaving = True
            End Set
        End Property

        ' SaveToNexus() will create the trajectory in Nexus if it is new/modified
        Public Sub SaveToNexus()
            ' Only model outputs are written back; a changed marker keeps its edits in memory
            ' only.
            If MyNeedsSaving AndAlso IsModelOutput Then
                ' An output not yet in the session is created first, with type and quantity chosen
                ' from Unit, and nothing is written if creation fails; an existing output is
                ' overwritten directly by SetModelOutput.
                If Array.IndexOf(MyClient.GetModelOutputNames(SubjectName).Names, Name) < 0 Then
                    ' Keeps any later ReadData from replacing the local samples with session data.
                    HasReadData = True
                    Dim MyQuantity As String = "Length"
                    Dim MyType As String = "Modeled Markers"
                    ' Any unit not listed, including "mm", keeps the defaults "Modeled Markers"
                    ' and "Length".
                    Select Case Unit
                        Case "deg"
                            MyType = "Angles"
                            MyQuantity = "Angle"
                        Case "N"
                            MyType = "Forces"
                            MyQuantity = "Force"
                        Case "N/kg"
                            MyType = "Forces"
                            MyQuantity = "ForceNormalized"
                        Case "Nmm"
                            MyType = "Moments"
                            MyQuantity = "Torque"
                        Case "Nmm/kg"
                            MyType = "Moments"
                            MyQuantity = "TorqueNormalized"
                        Case "W/kg"
                            MyType = "Powers"
                            MyQuantity = "PowerNormalized"
                    End Select
                    If MyClient.CreateModelOutput(SubjectName, Name, MyType, {"X", "Y", "Z"}, {MyQuantity, MyQuantity, MyQuantity}).Result <> ObsaTra.ResultCode.Success Then Exit Sub
                End If
                ' All three components are written together with the one validity array, one flag
                ' per frame.
                Dim Result = MyClient.SetModelOutput(SubjectName, Name, {X, Y, Z}, IsValid).Result
            End If
        End Sub

        ''' <summary>
        ''' A string argument is compared with Name, which lets Array.IndexOf search the trajectory
        ''' array by label, as SetTrajectory does; any other argument matches only this same
        ''' instance.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is String Then
                Return obj.ToString = Name
            Else
                Return obj Is Me
            End If
        End Function
    End Class

    ''' <summary>
    ''' One analog channel, identified by its device, output and channel IDs; its samples are
    ''' fetched on the first read of Values and then cached.
    ''' </summary>
    Private Class NexusAnalogChannel
        Public Name As String
        Public Unit As String
        Private HasReadData As Boolean = False
        Private MyValues(-1) As Double

        Private MyDeviceID, MyDeviceOutputID, MyChannelID As UInt32

        Public Property Values() As Double()
            Get
                If Not HasReadData Then
                    Dim OutputGetDeviceChannel = MyClient.GetDeviceChannel(MyDeviceID, MyDeviceOutputID, MyChannelID)
                    ' A failed fetch returns an empty array without caching, so the next read asks
                    ' the client again.
                    If OutputGetDeviceChannel.Result <> ObsaTra.ResultCode.Success Then Return New Double() {}
                    MyValues = OutputGetDeviceChannel.Data
                    HasReadData = True
                End If
                Return MyValues
            End Get
            Set(value() As Double)
                ' Assigned values replace any fetched data and stop later fetches.
                MyValues = value
                HasReadData = True
            End Set
        End Property

        Public Sub New(_name As String, _unit As String, _deviceID As UInt32, _deviceOutputID As UInt32, _channelID As UInt32)
            Name = _name
            Unit = _unit
            MyDeviceID = _deviceID
            MyDeviceOutputID = _deviceOutputID
            MyChannelID = _channelID
        End Sub
    End Class

    ''' <summary>
    ''' An event held as a time in seconds, with frame 1 of the session at time 0, together with its
    ''' subject, its EEventTypes value and a label used when the type has no fixed session name.
    ''' </summary>
    Private Class NexusEvent
        'Nexus events are defined by the feet, they cannot be just timing values. They are adapted from the NexusEvents enumeration.
        'We have to save their frame/frameoffset values but, to maintain the Update() / Save() scheme, we have to save the original time value in order to compute the frame/frameoffset coordinates
        'And the way we compute the frame/frameoffset coordinates sometimes gives values that seem wrong, so we're using the original time to avoid saving twice the same event with different time and context coordinates.
        Public SubjectName As String

        ''' <summary>
        ''' Used as an index into NexusEvents, so each value must point to that event's context and
        ''' name.
        ''' </summary>
        Public Type As EEventTypes

        Public Time As Single
        Public Label As String

        'Create from timing
        Public Sub New(_subjectName As String, _type As EEventTypes, _label As String, _time As Single)
            SubjectName = _subjectName
            Type = _type
            Time = _time
            Label = _label
        End Sub

        'Fetch from Nexus
        Public Sub New(_subjectName As String, _eventName As String, _eventContext As String, _frame As UInt32, _frameOffset As Double)
            SubjectName = _subjectName
            ' The type is the position of the matching context and name pair in NexusEvents, found
            ' through NexusEventName's own equality, or -1 when there is no match; fetched events
            ' get no label.
            Type = Array.IndexOf(NexusEvents, New NexusEventName(_eventContext, _eventName))
            ' For example, frame 101 with an offset of 0.002 s at 100 Hz gives 0.002 + 100 / 100 =
            ' 1.002 s.
            Time = _frameOffset + (_frame - 1) / MyVideoRate
        End Sub

        'Save to Nexus
        Public Sub CreateInNexus()
            ' Looks for an event of the same kind already in the session at this time, within
            ' 0.0001 s and using the fetching constructor's frame-to-time formula, and skips
            ' creation if one is found, so saving twice adds nothing.
            Dim OutputGetEvents = MyClient.GetEvents(SubjectName, NexusEvents(Type).Context, If(String.IsNullOrEmpty(NexusEvents(Type).Name), Label, NexusEvents(Type).Name))
            If OutputGetEvents.Result = ObsaTra.ResultCode.Success Then
                For c = 0 To OutputGetEvents.FrameNumbers.Length - 1
                    If (Math.Abs(OutputGetEvents.FrameOffsets(c) + ((OutputGetEvents.FrameNumbers(c) - 1) / MyVideoRate) - Time) < 0.0001) Then Exit Sub
                Next
            End If
            ' Converting back 1.002 s at 100 Hz gives 100.2 frames: the floor is 100 and the
            ' offset is 0.2 / 100 = 0.002 s.
            Dim MyFrame As UInt32 = Math.Floor(Time * MyVideoRate)
            Dim MyFrameOffset As Double = (Time * MyVideoRate - MyFrame) / MyVideoRate
            ' Session frames count from 1 while the floor counts from 0, so 100 becomes frame 101,
            ' the value the fetching constructor read.
            MyFrame += 1
            MyClient.CreateAnEvent(SubjectName, NexusEvents(Type).Context, If(String.IsNullOrEmpty(NexusEvents(Type).Name), Label, NexusEvents(Type).Name), MyFrame, MyFrameOffset)
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            If TypeOf obj Is NexusEvent Then
                Dim other As NexusEvent = CType(obj, NexusEvent)
                ' Events match when their types agree, their times agree within 0.0001 s, and
                ' either the subjects are equal or this event has no subject; so a world event
                ' compares equal to a subject event of the same type and time.
                Return ((other.SubjectName = SubjectName OrElse String.IsNullOrEmpty(SubjectName)) AndAlso other.Type = Type AndAlso Math.Abs(other.Time - Time) < 0.0001)
            Else
                Return False
            End If
        End Function
    End Class
#End Region

#Region " Properties "
    ''' <summary>
    ''' Adds a subject event unless an equal one is already held (see NexusEvent.Equals); the array
    ''' grows by one slot per new event, and the event reaches the session only on Save.
    ''' </summary>
    Public Overrides Sub AddEvent(_type As EEventTypes, _time As Single, _label As String)
        Dim NewEvent As New NexusEvent(MySubject, _type, _label, _time)
        If Array.IndexOf(MyEvents, NewEvent) < 0 Then
            ReDim Preserve MyEvents(MyEvents.Length)
            MyEvents(MyEvents.Length - 1) = NewEvent
        End If
    End Sub
    Public Overrides ReadOnly Property AnalogChannelCount As Integer
        Get
            Return MyAnalogChannels.Length
        End Get
    End Property
    Public Overrides ReadOnly Property AnalogRate As Double
        Get
            ' Never lower than the video rate: with no devices, or only slower ones, AnalogRate
            ' equals VideoRate.
            Return If(MyAnalogRate >= MyVideoRate, MyAnalogRate, MyVideoRate)
        End Get
    End Property
    Public Overrides ReadOnly Property AnalogToVideoRatio As Integer
        Get
            ' For example, 1000 Hz analog with 100 Hz video gives 10, and with no faster device
            ' the ratio is 1; CInt rounds a non-integer ratio to the nearest whole number.
            Return CInt(AnalogRate / VideoRate)
        End Get
    End Property
    Public Overrides ReadOnly Property EventCount As Integer
        Get
            Return MyEvents.Length
        End Get
    End Property
    Public Overrides ReadOnly Property FirstFrame As Integer
        Get
            Return MyStartFrame
        End Get
    End Property
    Public Overrides ReadOnly Property LastFrame As Integer
        Get
            Return MyEndFrame
        End Get
    End Property
    Public Overrides ReadOnly Property ForcePlateCount As Integer
        Get
        End Get
    End Property
    ''' <summary>
    ''' Index errors in these getters are caught and turned into an empty or neutral value instead
    ''' of an exception.
    ''' </summary>
    Public Overrides Function GetAnalogChannelName(_ChannelIndex As Integer) As String
        Try
            Return MyAnalogChannels(_ChannelIndex).Name
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Overrides Function GetAnalogChannelUnit(_ChannelIndex As Integer) As String
        Try
            Return MyAnalogChannels(_ChannelIndex).Unit
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Overrides Function GetAnalogData(_ChannelIndex As Integer, _analogFrameNumber As Integer) As Double
        Try
            ' The analog frame number indexes the channel's samples directly; an index outside
            ' them, or a failed fetch that yields an empty array, gives NaN.
            Return MyAnalogChannels(_ChannelIndex).Values(_analogFrameNumber)
        Catch ex As Exception
            Return Double.NaN
        End Try
    End Function
    Public Overrides Function GetEventTime(_index As Integer) As Single
        Try
            Return MyEvents(_index).Time
        Catch ex As Exception
            Return Single.NaN
        End Try
    End Function
    Public Overrides Function GetEventLabel(_index As Integer) As String
        Try
            Return MyEvents(_index).Label
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Overrides Function GetEventType(_index As Integer) As EEventTypes
        Try
            Return MyEvents(_index).Type
        Catch ex As Exception
            Return EEventTypes.None
        End Try
    End Function
    Public Overrides Function GetSubjectName(_SubjectIndex As Integer) As String
        Try
            ' Only one subject is held, so any index returns it.
            Return MySubject
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Overrides Function GetTrajectoryFirstFrame(_TrajectoryIndex As Integer) As Integer
        Try
            ' Valid-frame indexes are relative to the trial start; adding MyStartFrame turns them
            ' into session frame numbers.
            Return MyTrajectories(_TrajectoryIndex).FirstValidFrame + MyStartFrame
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Overrides Function GetTrajectoryLastFrame(_TrajectoryIndex As Integer) As Integer
        Try
            Return MyTrajectories(_TrajectoryIndex).LastValidFrame + MyStartFrame
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Overrides Function GetTrajectoryName(_TrajectoryIndex As Integer) As String
        Try
            Return MyTrajectories(_TrajectoryIndex).Name
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Overrides Function GetTrajectoryPoints(_TrajIndex As Integer) As TrajectoryPoint()
        ' Element 0 is MyStartFrame, as in DataProviderC3D; frames past the session data are invalid.
        Dim MyPoints(MyEndFrame - MyStartFrame) As TrajectoryPoint
        For c = 0 To MyPoints.Length - 1
            ' Each point is read through the trajectory's default property, with an index counted
            ' from MyStartFrame.
            MyPoints(c) = MyTrajectories(_TrajIndex)(c)
        Next
        Return MyPoints
    End Function
    Public Overrides Function GetTrajectoryPoint(_TrajIndex As Integer, _FrameNumber As Integer) As TrajectoryPoint
        Try
            ' Converts the session frame number into an index from the trial start; for example,
            ' frame 120 with MyStartFrame 100 reads index 20.
            Return MyTrajectories(_TrajIndex)(_FrameNumber - MyStartFrame)
        Catch ex As Exception
            Return GetInvalidPoint()
        End Try
    End Function
    Public Overrides Function GetBoundingBox() As BoundingBox
        Dim MyBox As New BoundingBox
        ' Covers every trajectory held, each over the whole trial range.
        For Each MyTrajectory In MyTrajectories
            ExpandBox(MyTrajectory, MyBox)
        Next
        Return MyBox
    End Function
    Public Overrides Sub ExpandBoundingBox(subject As String, trajectory As String, ByRef BB As BoundingBox)
        For Each MyTrajectory In MyTrajectories
            ' Filters on both subject and name; each matching trajectory expands the box.
            If MyTrajectory.SubjectName = subject AndAlso MyTrajectory.Name = trajectory Then ExpandBox(MyTrajectory, BB)
        Next
    End Sub
    ''' <summary>
    ''' Feeds each point of the trial range, indexes 0 to MyEndFrame - MyStartFrame, to the box.
    ''' </summary>
    Private Sub ExpandBox(_trajectory As NexusTrajectory, _box As BoundingBox)
        ' Invalid points are skipped by Expand.
        For c = 0 To MyEndFrame - MyStartFrame
            _box.Expand(_trajectory(c))
        Next
    End Sub
    Public Overrides Function GetTrajectoryUnit(_TrajectoryIndex As Integer) As String
        Try
            Return MyTrajectories(_TrajectoryIndex).Unit
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Overrides ReadOnly Property IsRealTime As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            ' Asked of the client on each read rather than cached by Update.
            Return MyClient.GetTrialName.Name
        End Get
    End Property
    Public Overrides ReadOnly Property Path As String
        Get
            Return MyClient.GetTrialName.Path
        End Get
    End Property
    Public Overrides Sub Quit()

    End Sub
    Public Overrides Function Save() As Boolean
        ' Events go first, skipping any already present at the same time, then each model output
        ' flagged for saving; the result is True whatever the client reports.
        For Each MyEvent In MyEvents
            MyEvent.CreateInNexus()
        Next
        For Each MyTrajectory In MyTrajectories
            MyTrajectory.SaveToNexus()
        Next
        Return True
    End Function
    Public Overrides Sub SetTrajectory(_TrajectoryLabel As String, _unit As String, _startFrame As Integer, ByRef _X() As Single, ByRef _Y() As Single, ByRef _Z() As Single, ByRef _R() As Single)
        Try
            ' Built before the list grows, so arrays it refuses leave no empty entry.
            Dim MyTrajectory As New NexusTrajectory(_TrajectoryLabel, MySubject, _unit, _startFrame - MyStartFrame, _X, _Y, _Z, _R)
            ' Matched by label through NexusTrajectory.Equals: an existing trajectory of that name
            ' is replaced, otherwise the array grows by one slot.
            Dim MyIndex As Integer = Array.IndexOf(MyTrajectories, _TrajectoryLabel)
            If MyIndex < 0 Then
                MyIndex = MyTrajectories.Length
                ReDim Preserve MyTrajectories(MyIndex)
            End If
            MyTrajectories(MyIndex) = MyTrajectory
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub SetTrajectoryName(_TrajectoryIndex As Integer, _name As String)
        Try
            MyTrajectories(_TrajectoryIndex).Name = _name
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides ReadOnly Property SubjectCount As Integer
        Get
            ' 0 or 1, because only the active subject is read.
            Return If(String.IsNullOrEmpty(MySubject), 0, 1)
        End Get
    End Property
    Public Overrides Function TrajectoryBelongsToSubject(_TrajectoryIndex As Integer, _SubjectIndex As Integer) As Boolean
        Try
            ' Every trajectory belongs to subject 0, the only subject held.
            Return (_SubjectIndex = 0)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Overrides ReadOnly Property TrajectoryCount As Integer
        Get
            Return MyTrajectories.Length
        End Get
    End Property
    Public Overrides ReadOnly Property VideoRate As Double
        Get
            Return MyVideoRate
        End Get
    End Property
    Public Overrides Function GetAnalysisParameter(subjectName As String, parameterName As String) As Single
        ' Passed straight to the client; the result is NaN when the call fails.
        Dim OutputGetAnalysisParam = MyClient.GetAnalysisParam(subjectName, parameterName)
        If OutputGetAnalysisParam.Result = ObsaTra.ResultCode.Success Then
            Return OutputGetAnalysisParam.Value
        Else
            Return Single.NaN
        End If
    End Function
    Public Overrides Function GetAnalysisParameterNames(SubjectName As String) As String()
        Dim OutputGetAnalysisParamNames = MyClient.GetAnalysisParamNames(SubjectName)
        If OutputGetAnalysisParamNames.Result = ObsaTra.ResultCode.Success Then
            Return OutputGetAnalysisParamNames.Names
        Else
            Return {}
        End If
    End Function
    Public Overrides Function GetAnalysisParameterUnit(subjectName As String, parameterName As String) As String
        Dim OutputGetAnalysisParamDetails = MyClient.GetAnalysisParamDetails(subjectName, parameterName)
        If OutputGetAnalysisParamDetails.Result = ObsaTra.ResultCode.Success Then
            Return OutputGetAnalysisParamDetails.Unit
        Else
            Return "?"
        End If
    End Function
    Public Overrides Sub SetAnalysisParameter(subjectName As String, parameterName As String, unit As String, value As Single)
        ' A missing parameter is created with the given unit and value; an existing one is set
        ' only when its stored unit equals unit, so a unit mismatch changes nothing.
        If Array.IndexOf(MyClient.GetAnalysisParamNames(subjectName).Names, parameterName) < 0 Then
            Dim Result = MyClient.CreateAnalysisParam(subjectName, parameterName, unit, value).Result
        Else
            If MyClient.GetAnalysisParamDetails(subjectName, parameterName).Unit = unit Then
                MyClient.SetAnalysisParam(subjectName, parameterName, value)
            End If
        End If
    End Sub

    Public Overrides ReadOnly Property FirstFrameInROI As Integer
        Get
            Return MyStartFrameROI
        End Get
    End Property
    Public Overrides ReadOnly Property LastFrameInROI As Integer
        Get
            Return MyEndFrameROI
        End Get
    End Property
    Public Overrides Function GetForceplate(index As Integer) As Forceplate
        Return Nothing
    End Function
    Public Overrides Function GetForcesAndMoments(index As Integer, frame As Integer) As Double()
        Return Nothing
    End Function

#End Region

End Class
