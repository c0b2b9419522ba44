' Exposes a COM-visible calculator that a host drives in a fixed order. The constructor prepares
' shared state and loads the four scheme lists, ExportTrial builds the current trial from a data
' provider, and LoadSchemes or ProcessLastTrial fill Globals.CurrentVariablesList from input,
' variable, event and parameter schemes. Nearly all state lives in Globals and is reached through
' the type name, so every instance works on the same trial, variable list and log.
' ProcessLastTrial calculates a two-dimensional parameter table, can append it to an Excel
' workbook or a delimited text file, and writes it back to the data provider. GenerateVSK uses the
' loaded segment and marker variables to rewrite joint, marker and bounds attributes in a subject
' XML file, and InitDialog connects editing dialogs to events the host can handle.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports GlobalUtilities.Schemes

''' <summary>
''' ComClass generates COM interfaces for the public instance members, and the public constructor
''' without arguments is what a COM client uses to create the object.
''' </summary>
<ComClass()>
Public Class Calculator
#Region "Variables"
    ''' <summary>
    ''' The Excel objects exist only for one export in ProcessLastTrial. After the save, the
    ''' workbook is closed, Excel is quit and all three fields are set back to Nothing, so each
    ''' trial starts Excel again.
    ''' </summary>
    Private MyExcelApp As Excel.Application = Nothing
    ''' <summary>
    ''' Writer for the CSV or tab-separated export. It is opened for each trial and closed at the
    ''' end of that export, also when the export throws.
    ''' </summary>
    Private MyCurrentOutputFile As System.IO.StreamWriter = Nothing

    Private MyExcelWorkBook As Excel.Workbook = Nothing
    Private MyExcelWorkSheet As Excel.Worksheet = Nothing
    Private MyGUID As String = "{2331CB3C-9BE0-4BC5-B6CB-0B8EA2D69985}"
    Private MyProductID As Integer = 6 ' Product ID for ProCalc
    Private MyProductName As String = "proCalc"
    ''' <summary>
    ''' Passed unchanged to Trial.Calculate, and stays empty until SetProEMGFileName is called.
    ''' </summary>
    Private MyProEMGFileName As String = ""
    ''' <summary>
    ''' The dialog most recently passed to InitDialog. LabelClicked does nothing and IsEditing
    ''' returns False while it is Nothing.
    ''' </summary>
    Private MyCurrentDialog As DialogBaseClass = Nothing
    ''' <summary>
    ''' Chooses the export target in ProcessLastTrial. CSV and TAB share one code path that differs
    ''' only in extension, delimiter and file name.
    ''' </summary>
    Public Enum EExportType
        Excel
        CSV
        TAB
    End Enum
    ''' <summary>
    ''' The export settings are Shared, so they apply to every Calculator instance and are read
    ''' again on each ProcessLastTrial call.
    ''' </summary>
    Public Shared ExportType As EExportType = EExportType.Excel
    ''' <summary>
    ''' Each export type has its own target path. An empty Excel path means no workbook is opened
    ''' and nothing is written to Excel.
    ''' </summary>
    Public Shared ExportFilenameExcel As String = ""
    Public Shared ExportFilenameCSV As String = ""
    Public Shared ExportFilenameTAB As String = ""
    ''' <summary>
    ''' Master switch for the export in ProcessLastTrial. When it is False, the parameters still go
    ''' to the data provider.
    ''' </summary>
    Public Shared DoExportParameters As Boolean = False
#End Region

    'Events used in the command line throughout the dialogs
    Public Event UpdateSelection(ByVal selectedVariable As Object, ByRef type As Globals.VariableType)
    ''' <summary>
    ''' Both events are raised only from NewDialogSelection and UpdateSchemeListHandler, which relay
    ''' the events of the current dialog.
    ''' </summary>
    Public Event UpdateSchemeList(ByRef selectedScheme As String, ByVal type As Globals.SchemeType)
#Region "Initialize Calculator"
    ''' <summary>
    ''' EnableVisualStyles only affects controls created after it, so it runs before anything else.
    ''' The static helpers are initialised before the scheme lists are loaded.
    ''' </summary>
    Public Sub New()
        Application.EnableVisualStyles()
        Application.DoEvents()

        ' Initialize static variables
        BaseUnit.Initialize()
        BaseTypes.Initialize()
        Functions.Initialize()
        EventClass.Initialize()

        ' Set ahead of the scheme loading below.
        GlobalUtilities.Utils.SetRegistryKey(Globals.REG_KEY)

        ' LOAD Schemes. 
        Globals.InputSchemeList.LoadSchemes(New InputParamScheme(GlobalUtilities.Utils.DefaultName), True)
        ' Each list is loaded with a scheme built from the shared default name and the flag True.
        ' GetInputSchemeNames and its three siblings repeat the same call when a list is found
        ' empty.
        Globals.VariableSchemeList.LoadSchemes(New VariableScheme(GlobalUtilities.Utils.DefaultName), True)
        Globals.EventSchemeList.LoadSchemes(New EventScheme(GlobalUtilities.Utils.DefaultName), True)
        Globals.ParamSchemeList.LoadSchemes(New ParamScheme(GlobalUtilities.Utils.DefaultName), True)

    End Sub
#End Region
#Region "Properties"

    ''' <summary>
    ''' The RichTextBox is kept in Globals.SeparateLog. Once it is set, ProcessLastTrial no longer
    ''' shows the log window.
    ''' </summary>
    Public Sub SetLogWindow(ByRef log As RichTextBox)
        Globals.SeparateLog = log
    End Sub

    ''' <summary>
    ''' Switches logging to the console. With UseConsole set, ProcessLastTrial does not show the log
    ''' window either.
    ''' </summary>
    Public Sub SetCommandLine()
        Globals.Log.UseConsole = True
    End Sub

    ''' <summary>
    ''' Returns the same ';' that ProcessLastTrial and GenerateVSK split their Options string on, so
    ''' a host can build a string such as "Inputs;Vars;Events;Params" with it.
    ''' </summary>
    Public Function GetSeparationChar() As String
        Return ";"
    End Function

    ''' <summary>
    ''' True while Globals.CurrentTrial is set, that is, after a successful ExportTrial and before
    ''' ClearTrials.
    ''' </summary>
    Public Function HasData() As Boolean
        'Should return true if the Calculator has data, false if it does not.
        Return (Not (Globals.CurrentTrial Is Nothing))
    End Function

#End Region

#Region "Interface Functions"
    ''' <summary>
    ''' Needs a loaded trial. With Globals.CurrentTrial Nothing, the call throws a
    ''' NullReferenceException back to the caller.
    ''' </summary>
    Public Sub RenameTrajectory(ByVal OldName As String, ByVal NewName As String)
        Globals.CurrentTrial.RenameTrajectory(OldName, NewName)
    End Sub

    ''' <summary>
    ''' Replaces the current trial with one built from the data provider and copies its video and
    ''' analog rates into Globals. If the Trial constructor throws, the assignment never happens, so
    ''' the previous trial stays current and only the message is logged.
    ''' </summary>
    Public Sub ExportTrial(ByRef dp As DataProviderLib.DataProvider)
        Try
            Globals.CurrentTrial = New Trial(dp)

            ' Make sure the trial frequency properties are OK 
            Globals.VideoFrequency = dp.VideoRate
            Globals.AnalogFrequency = dp.AnalogRate
        Catch ex As Exception
            Globals.Log.Add(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Because of TryCast, a variable that is not Calculated reaches GetXMLVisual as Nothing.
    ''' </summary>
    Public Function GetVariableVisual(ByVal FrameIndex As Integer, ByRef variable As Object) As XElement
        Return VariableBase.GetXMLVisual(TryCast(variable, Calculated), FrameIndex)
    End Function

    ''' <summary>
    ''' Returns an empty array for anything that is not a CalculatedEvent. Otherwise the event is
    ''' calculated against Globals.CurrentEventList into a fresh list, and the time of each item
    ''' found is copied out in list order.
    ''' </summary>
    Public Function GetEventTimes(ByVal eventVariable As Object) As Single()
        Dim classEvent As CalculatedEvent = TryCast(eventVariable, CalculatedEvent)
        If (classEvent Is Nothing) Then Return {}
        Dim events As New List(Of BaseClassAllVariables)
        ' An exception during Calculate is logged, and the times of any events added before it are
        ' still returned.
        Try
            classEvent.Calculate(Globals.CurrentEventList, events)
        Catch ex As Exception
            Globals.Log.Add("Exception in GetEventTimes(): " + ex.Message)
        End Try

        ' With no events the bounds are 0 To -1, which declares an empty array instead of failing.
        Dim result(0 To events.Count - 1) As Single
        For i As Integer = 0 To events.Count - 1
            ' CType expects every item Calculate added to be an EventClass; an item of any other
            ' type throws here.
            result(i) = CType(events.Item(i), EventClass).GetTime
        Next

        Return result
    End Function

    Public Function GetEventType(ByVal eventVariable As Object) As DataProviderLib.EEventTypes
        Dim classEvent As EventClass = TryCast(eventVariable, EventClass)
        If (classEvent Is Nothing) Then Return DataProviderLib.EEventTypes.Custom
        Return classEvent.Type
    End Function

    ''' <summary>
    ''' Returns the values of a calculated variable from its first valid frame up to its stop frame,
    ''' and reports that range through the ByRef FirstFrame and LastFrame. Anything that is not
    ''' Calculated gives an empty array and leaves both frame arguments untouched.
    ''' </summary>
    Public Function GetVariableValues(ByVal variable As Object, ByRef FirstFrame As Integer, ByRef LastFrame As Integer) As BaseType()
        Dim calculatedClass As Calculated = TryCast(variable, Calculated)
        If (calculatedClass IsNot Nothing) Then
            FirstFrame = calculatedClass.GetStartFrame
            LastFrame = calculatedClass.GetStopFrame
            ' Cleared before any frame is read, so the reads below start from an empty cache.
            calculatedClass.ClearCache()

            ' Leading invalid frames are skipped, but trailing ones are kept. Example: start 10,
            ' stop 20, with frames 10 and 11 invalid, gives FirstFrame 12 and 9 values for frames
            ' 12 to 20. If no frame is valid, FirstFrame ends at LastFrame + 1 and the array is
            ' empty.
            While ((FirstFrame <= LastFrame) AndAlso  _
                (Not calculatedClass.GetValue(FirstFrame).IsValid))
                FirstFrame = FirstFrame + 1
            End While

            ' Index 0 holds the value of FirstFrame, so a caller adds FirstFrame to an index to
            ' get its frame number.
            Dim result(0 To LastFrame - FirstFrame) As BaseType
            For i As Integer = FirstFrame To LastFrame
                result(i - FirstFrame) = calculatedClass.GetValue(i)
            Next
            Return result
        Else
            Return {}
        End If
    End Function

    ''' <summary>
    ''' Formats one frame of any VariableBase using the first of its unit's strings. Anything that
    ''' is not a VariableBase gives an empty string.
    ''' </summary>
    Public Function GetVariableValue(ByVal FrameIndex As Integer,
                                     ByRef variable As Object) As String
        Dim classVariable As VariableBase = TryCast(variable, VariableBase)
        If (classVariable Is Nothing) Then Return ""
        Return classVariable.GetValue(FrameIndex, False).GetOutputString(classVariable.GetUnit.UnitStrings(0))
    End Function

    ''' <summary>
    ''' Drops the only trial and forces a garbage collection at once. HasData and GetTrialCount
    ''' report no data afterwards.
    ''' </summary>
    Public Sub ClearTrials()
        Globals.CurrentTrial = Nothing
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Only one trial is held at a time, so the count is always 0 or 1.
    ''' </summary>
    Public Function GetTrialCount() As Integer
        If (Not Globals.CurrentTrial Is Nothing) Then
            Return 1
        Else
            Return 0
        End If
    End Function

    Public Sub AddToLog(ByVal text As String, ByVal level As ELogLevel)
        Globals.Log.Add(text, level)
    End Sub

#End Region

#Region "Generate VSK"
    ''' <summary>
    ''' Builds a skeleton tree recursively from the segment variables in
    ''' Globals.CurrentVariablesList. Called with parent Nothing, it adds each root segment (one
    ''' with no ParentVariable) with a free joint to the world. Called with a segment, it adds that
    ''' segment's direct children with a ball joint placed at the child's origin, taken through the
    ''' parent. Markers, targets and sticks are collected into mXE, tXE and sXE, which the whole
    ''' recursion shares.
    ''' </summary>
    Private Function AddSkeletonNode(ByRef xe As XElement, ByVal parent As Calculated, ByVal FrameNumber As Integer, ByRef mXE As XElement, ByRef sXE As XElement, ByRef tXE As XElement)
        ' Create a new XElement skeletonEL
        Dim skeletonEl As XElement
        Dim temp As String = ""
        Dim ParentMarker As String = ""

        ' Every call walks the whole variable list, so each level of the tree costs one full pass.
        For i As Integer = 0 To Globals.CurrentVariablesList.Count - 1
            If (TypeOf Globals.CurrentVariablesList(i) Is Calculated) Then
                Dim cv As Calculated = CType(Globals.CurrentVariablesList(i), Calculated)
                If (cv.VariableFunction.IsSegment) Then
                    ' Segments without attached markers are skipped entirely, and so are their
                    ' children, because those are reached only through recursion on this segment.
                    If cv.AttachedMarkers.Length < 1 Then
                        Continue For ' Go to the next loop iteration
                    End If

                    ' Find Child Segments
                    If (String.IsNullOrEmpty(cv.ParentVariable) AndAlso (parent Is Nothing)) Then
                        ' Root segments get fixed default bounds and colour. UpdateVSK later
                        ' replaces the bounds.
                        skeletonEl = <Segment NAME=<%= cv.Label %> BOUNDS="-50 -50 -50 50 50 50" RGB="255 164 0"/>

                        ' A root labelled A gets the joint name World_A.
                        Dim name As String = "World" & "_" & cv.Label

                        Dim worldJoint As XElement = _
                            <JointFree NAME=<%= name %> PRE-ORIENTATION="0 0 0" PRE-POSITION="0 0 0" MEAN="0 0 0 0 0 0"
                                COVARIANCE="2.4649 0 0 0 0 0 0 2.4649 0 0 0 0 0 0 246.49 0 0 0 0 0 0 1000000 0 0 0 0 0 0 1000000 0 0 0 0 0 0 1000000">
                                <JointTemplate MEAN="0 0 0 0 0 0" COVARIANCE="2.4649 0 0 0 0 0 0 2.4649 0 0 0 0 0 0 246.49 0 0 0 0 0 0 1000000 0 0 0 0 0 0 1000000 0 0 0 0 0 0 1000000" PRE-ORIENTATION="0 0 0" PRE-POSITION="0 0 0"/>
                            </JointFree>
                        skeletonEl.Add(worldJoint)

                        ' Recursing before xe.Add builds the whole subtree inside skeletonEl
                        ' before it is attached. It also adds the children's markers to mXE ahead
                        ' of this segment's own markers.
                        AddSkeletonNode(skeletonEl, cv, FrameNumber, mXE, sXE, tXE)

                        ' Add the newly created XElement skeletonEl to the parent XElement xe
                        xe.Add(skeletonEl)

                    Else
                        ' Only direct children of the given parent pass. Every other segment is
                        ' left to the recursion level whose parent matches it.
                        If (Not parent Is Nothing) AndAlso _
                                (parent.Label = cv.ParentVariable) Then
                            ' Find the child segment that is the vector from the parent and child.
                            ' (an xyz point in the parent's local coordinate system)

                            parent.GetValue(FrameNumber).Mult(cv.GetValue(FrameNumber))

                            ' childVector is the child's position at FrameNumber taken through the
                            ' parent's pose. It becomes the PRE-POSITION of the ball joint and of
                            ' its template.
                            Dim childVector As BaseType = parent.GetValue(FrameNumber).Mult( _
                                                              cv.GetValue(FrameNumber).GetPosition(0))
                            ' Searches the parent's valid markers for the one whose transformed
                            ' position lies closest to childVector. Its label, kept in
                            ' ParentMarker, is used for a stick from that parent marker to each
                            ' marker of this child.
                            Dim closest As Double = Double.MaxValue
                            Dim foundMarker As VariableBase

                            For markerIndex As Integer = 0 To parent.AttachedMarkers.Length - 1
                                foundMarker = _
                                    Globals.GetVariable(parent.AttachedMarkers(markerIndex), temp)

                                ' Invalid markers are passed over, so if no marker is valid, this
                                ' search leaves ParentMarker unchanged.
                                If (foundMarker.IsValid) Then
                                    Dim distance As Double = _
                                        (parent.GetValue(FrameNumber).Mult( _
                                             foundMarker.GetValue(FrameNumber)) _
                                             - childVector).GetVector.Magnitude.GetValue

                                    If (distance < closest) Then
                                        closest = distance
                                        ParentMarker = foundMarker.Label
                                    End If

                                End If

                            Next

                            skeletonEl = <Segment NAME=<%= cv.Label %> BOUNDS="-50 -50 -50 50 50 50" RGB="255 164 0"/>

                            ' A child B of parent A gets the joint name A_B.
                            Dim jointName As String = parent.Label & "_" & cv.Label
                            Dim jointBall As XElement = _
                                    <JointBall NAME=<%= jointName %> PRE-ORIENTATION="0 0 0" PRE-POSITION=<%= childVector.GetValueString(False) %> MEAN="0 0 0" COVARIANCE="1.046 0 0 0 1.046 0 0 0 1.046">
                                        <JointTemplate MEAN="0 0 0" COVARIANCE="1.046 0 0 0 1.046 0 0 0 1.046" PRE-ORIENTATION="0 0 0" PRE-POSITION=<%= childVector.GetValueString(False) %>/>
                                    </JointBall>

                            skeletonEl.Add(jointBall)

                            AddSkeletonNode(skeletonEl, cv, FrameNumber, mXE, sXE, tXE)

                            ' Add the newly created XElement skeletonEl to the parent XElement xe
                            xe.Add(skeletonEl)

                        Else
                            ' Segments that are neither a top-level root nor a child of this
                            ' parent also skip the marker section below.
                            Continue For
                        End If
                    End If

                    ' Find all attached markers
                    For i1 As Integer = 0 To cv.AttachedMarkers.Length - 1

                        ' Each valid marker adds one Marker element and one target whose position
                        ' is taken through this segment. It also adds a stick from ParentMarker
                        ' when one was found, and sticks to the markers from this one to the end
                        ' of the list.
                        Dim markerName = cv.AttachedMarkers(i1)
                        Dim foundMarker As VariableBase = Globals.GetVariable(markerName, temp)

                        If (foundMarker.IsValid) Then

                            ' The colour comes from GetColourString, so markers starting with L
                            ' and R get different colours.
                            mXE.Add(<Marker NAME=<%= markerName %> RADIUS="12.5" RGB=<%= GetColourString(markerName) %> STATUS="required"/>)

                            Dim temppos As String = cv.GetValue(FrameNumber).Mult(foundMarker.GetValue(FrameNumber)).GetValueString(False)

                            tXE.Add(<TargetLocalPointToWorldPoint COVARIANCE="1 0 0 0 1 0 0 0 1" HIDDEN="0" MARKER=<%= markerName %> OPACITY="255" POSITION=<%= temppos %> RGB="93 93 93" SEGMENT=<%= cv.Label %> WEIGHT="1">
                                        <TargetLocalPointToWorldPointTemplate COVARIANCE="1 0 0 0 1 0 0 0 1"/>
                                    </TargetLocalPointToWorldPoint>)

                            If (ParentMarker.Length > 0) Then
                                sXE.Add(<Stick MARKER1=<%= ParentMarker %> MARKER2=<%= markerName %> RGB1=<%= GetColourString(ParentMarker) %> RGB2=<%= GetColourString(markerName) %>/>)
                            End If

                            For i2 As Integer = i1 To cv.AttachedMarkers.Length - 1
                                Dim name2 As String = cv.AttachedMarkers(i2)
                                foundMarker = Globals.GetVariable(name2, temp)

                                If (foundMarker.IsValid) Then
                                    sXE.Add(<Stick MARKER1=<%= markerName %> MARKER2=<%= name2 %> RGB1=<%= GetColourString(markerName) %> RGB2=<%= GetColourString(name2) %>/>)
                                End If

                            Next

                        Else
                            ' For a marker that is not valid, temp, as left by
                            ' Globals.GetVariable, is logged.
                            Globals.Log.Add(temp, ELogLevel.ERROR_Other, False)
                        End If

                    Next

                End If

            End If
        Next
    End Function

    ''' <summary>
    ''' Updates a loaded subject XML in place in three passes. First, marker STATUS values are
    ''' checked against the trial. Second, every segment's BOUNDS is reset to a 20-unit box. Third,
    ''' each calculated segment and each trajectory in Globals.CurrentVariablesList updates its
    ''' joint or target element for FrameNumber. A failure on any variable is logged with its label
    ''' and rethrown, which stops GenerateVSK before it saves.
    ''' </summary>
    Private Sub UpdateVSK(ByRef vskxe As XElement, ByVal parent As Calculated, ByVal FrameNumber As Integer)
        For Each markerelement In vskxe.Descendants("Marker")
            ' A marker counts as present only if a variable with the same label exists and is a
            ' Trajectory.
            Dim mVar As BaseClassAllVariables = Globals.CurrentVariablesList.Find(Function(item As BaseClassAllVariables) item.Label = markerelement.@NAME)


            If (Not (mVar Is Nothing) AndAlso (TypeOf mVar Is Trajectory)) Then

                ' For present markers, constraint becomes missing-constraint and every other
                ' status is kept.
                If (markerelement.@STATUS = "constraint") Then
                    markerelement.@STATUS = "missing-constraint"
                    ' Else leave markers as required
                End If
            Else
                ' For absent markers, optional becomes missing, required stops the update by
                ' throwing, and any other status is left unchanged.
                If (markerelement.@STATUS = "optional") Then
                    ' Make all optional markers ignored. 
                    Globals.Log.Add("Optional marker """ & markerelement.@NAME & """ not present, status set to ""missing""", ELogLevel.Info)
                    markerelement.@STATUS = "missing"

                ElseIf (markerelement.@STATUS = "required") Then
                    Globals.Log.Add("Required marker """ & markerelement.@NAME & """ was NOT found in the trial. Operation failed", ELogLevel.ERROR_VariableNotFound)
                    Throw New Exception

                Else
                    ' Leave missing markers as missing
                End If
            End If
        Next


        ' The bounds are reset before the trajectory pass, which only ever widens them, so each
        ' run starts again from -20..20 instead of growing a previous result.
        For Each segmentElement In vskxe.Descendants("Segment")
            segmentElement.@BOUNDS = "-20 -20 -20 20 20 20"
        Next

        For i As Integer = 0 To Globals.CurrentVariablesList.Count - 1
            If (TypeOf Globals.CurrentVariablesList(i) Is Calculated) Then
                Try
                    Dim cv As Calculated = CType(Globals.CurrentVariablesList(i), Calculated)

                    ' Only segment variables are mapped; other calculated variables pass through
                    ' without effect.
                    If (cv.VariableFunction.IsSegment) Then
                        ' Following function might seem silly due to previous required
                        ' definition of child variable. It still works in this case, even
                        ' though the definition is not required.
                        Dim el = From p In vskxe.Descendants("Segment")
                            Where p.@NAME = cv.Label
                            Select p

                        ' Exactly one Segment element with this label must exist. Both none and
                        ' duplicates are reported as not mapped.
                        If (el.Count = 1) Then
                            ' Element exists
                            Dim segment As XElement = el(0)
                            ' A Segment nested directly in another Segment is a child. Any other
                            ' parent element makes it a root, which the Else branch handles.
                            If (segment.Parent.Name.LocalName = "Segment") Then
                                ' Parent element is a <Segment></Segment> element
                                ' so there is ONE segment to 'connect to'

                                Dim parentName As String = segment.Parent.@NAME
                                Dim p As BaseClassAllVariables = Globals.CurrentVariablesList.Find(Function(item As BaseClassAllVariables) item.Label = parentName)

                                ' The enclosing XML segment must also be a calculated segment in
                                ' the calculator. Otherwise this child is left unchanged and no
                                ' message is logged.
                                If (Not (p Is Nothing)) AndAlso (TypeOf p Is Calculated) Then
                                    ' Parent segment has an equivalent segment in the 
                                    ' calculator
                                    Dim pSegment As Calculated = CType(p, Calculated)
                                    If (pSegment.VariableFunction.IsSegment) Then

                                        ' newLocation is the child's origin taken through the
                                        ' parent's pose, and newRotation is the child's pose
                                        ' combined with the parent's. Only a Rotation direction
                                        ' gives an axis-angle; otherwise newRotationAxisAngle
                                        ' keeps the value of a new Vector.
                                        Dim newLocation As BaseType = pSegment.GetValue(FrameNumber).Mult(cv.GetValue(FrameNumber).GetPosition(0))

                                        Dim newRotationAxisAngle As Vector = New Vector

                                        Dim newRotation As BaseType = pSegment.GetValue(FrameNumber).Mult(cv.GetValue(FrameNumber))

                                        Dim rotationCV As Rotation = TryCast(newRotation.GetDirection, Rotation)

                                        If (Not (rotationCV Is Nothing)) Then
                                            newRotationAxisAngle = rotationCV.GetAxisAngle
                                        End If

                                        ' The first JointTemplate in document order under this
                                        ' segment is taken as its own. In files built by
                                        ' AddSkeletonNode, the joint comes before any nested child
                                        ' segment. el2(0) throws if no template exists, and the
                                        ' Catch turns that into a logged failure.
                                        Dim el2 = From p1 In segment.Descendants("JointTemplate")
                                                  Select p1


                                        ' If ALL, set pre-orientation and pre-position of the root joint, the first joint.
                                        ' if GRAPH, or SIMPLE is selected. root is found

                                        Dim jointElement As XElement = el2(0)
                                        ' The template and its joint element both get the same
                                        ' PRE-POSITION and a zero PRE-ORIENTATION.
                                        Dim jointParentElement As XElement = jointElement.Parent

                                        ' Set the 'PRE-POSITION' and 'PRE-ORIENTATION'
                                        jointElement.Attribute("PRE-POSITION").SetValue(newLocation.GetValueString(False))
                                        jointElement.Attribute("PRE-ORIENTATION").SetValue("0 0 0")

                                        jointParentElement.Attribute("PRE-POSITION").SetValue(newLocation.GetValueString(False))
                                        jointParentElement.Attribute("PRE-ORIENTATION").SetValue("0 0 0")


                                        Globals.Log.Add("Found child segment """ & cv.Label & """ with parent segment """ & pSegment.Label & """ in the VSK file. Updating child segment's local position: " & newLocation.GetValueString(False), ELogLevel.Info)

                                        ' Update the transformation axis
                                        If (Not (jointElement.Attribute("TPOSE-MEAN") Is Nothing)) Then
                                            ' The number of space-separated values in TPOSE-MEAN
                                            ' decides what is written. One value gets the
                                            ' axis-angle magnitude, three get the axis-angle
                                            ' vector, and six get the axis-angle followed by the
                                            ' location. Any other count is left unchanged.
                                            Dim s As String = jointElement.Attribute("TPOSE-MEAN").Value
                                            Dim words As String() = s.Split(New Char() {" "c})

                                            If (words.Length = 1) Then
                                                ' Update the rotation centre
                                                jointElement.Attribute("TPOSE-MEAN").SetValue(newRotationAxisAngle.Magnitude.GetValueString(False))

                                                ' Give a warning to the user that the joint should
                                                ' be a ball joint instead of a hinge joint.
                                                If (Not (jointParentElement.Attribute("AXIS") Is Nothing)) Then
                                                    ' A single-value TPOSE-MEAN is treated as a hinge,
                                                    ' and its AXIS chooses the warning. The strictly
                                                    ' largest component names the axis, and ties fall to
                                                    ' Z. Example: "0 1 0" warns about Y, while "1 1 0"
                                                    ' warns about Z.
                                                    Dim words2 As String() = jointParentElement.Attribute("AXIS").Value.Split(New Char() {" "c})
                                                    ' Parsed with the invariant culture, so a decimal
                                                    ' point reads the same under any regional setting.
                                                    Dim i_x As Double = Double.Parse(words2(0), NumberStyles.Float, NumberFormatInfo.InvariantInfo)
                                                    Dim i_y As Double = Double.Parse(words2(1), NumberStyles.Float, NumberFormatInfo.InvariantInfo)
                                                    Dim i_z As Double = Double.Parse(words2(2), NumberStyles.Float, NumberFormatInfo.InvariantInfo)

                                                    If ((i_x > i_y) AndAlso (i_x > i_z)) Then
                                                        Globals.Log.Add("Hinge joint around X-axis found in the VST! Consider changing this joint to a ball joint in Nexus.", ELogLevel.Warning)
                                                    ElseIf ((i_y > i_x) AndAlso (i_y > i_z)) Then
                                                        Globals.Log.Add("Hinge joint around Y-axis found in the VST! Consider changing this joint to a ball joint in Nexus.", ELogLevel.Warning)
                                                    Else
                                                        Globals.Log.Add("Hinge joint around Z-axis found in the VST! Consider changing this joint to a ball joint in Nexus.", ELogLevel.Warning)
                                                    End If
                                                End If
                                            ElseIf (words.Length = 3) Then
                                                ' update the X,Y,Z rotation
                                                jointElement.Attribute("TPOSE-MEAN").SetValue(newRotationAxisAngle.GetValueString(False))
                                            ElseIf (words.Length = 6) Then
                                                ' update the X,Y,Z rotation of the pre-pose
                                                jointElement.Attribute("TPOSE-MEAN").SetValue(newRotationAxisAngle.GetValueString(False) + " " + newLocation.GetValueString(False))
                                            End If
                                        End If


                                    End If
                                End If

                            Else
                                ' segment.parent.name <> "Segment" 
                                ' Find position and rotation

                                Dim newLocation2 As Vector = New Vector
                                ' For a root segment the pose is taken through a newly constructed
                                ' Segment instead of a parent. The joint and the root get zero
                                ' PRE-POSITION and PRE-ORIENTATION, and the whole pose goes into
                                ' TPOSE-MEAN.
                                Dim defaultSegment As Segment = New Segment
                                Dim myLocation As BaseType = defaultSegment.Mult(cv.GetValue(FrameNumber).GetPosition(0))
                                Dim myrotationCV As Rotation = TryCast(defaultSegment.Mult(cv.GetValue(FrameNumber)).GetDirection, Rotation)
                                If (Not (myrotationCV Is Nothing)) Then
                                    newLocation2 = myrotationCV.GetAxisAngle
                                End If

                                Dim el2 = From p1 In segment.Descendants("JointTemplate")
                                          Select p1


                                ' If ALL, set pre-orientation and pre-position of the root joint, the first joint.
                                ' if GRAPH, or SIMPLE is selected. root is found

                                Dim jointElement As XElement = el2(0)

                                ' Set pre-orientation and pre-position of the joint
                                jointElement.Attribute("PRE-POSITION").SetValue("0 0 0")
                                jointElement.Attribute("PRE-ORIENTATION").SetValue("0 0 0")
                                ' Written as six values, axis-angle then location, whatever
                                ' TPOSE-MEAN held before.
                                jointElement.Attribute("TPOSE-MEAN").SetValue(newLocation2.GetValueString(False) + " " + myLocation.GetValueString(False))

                                ' Set pre-orientation and pre-position of the root segment
                                Dim jointElementParent As XElement = jointElement.Parent()
                                jointElementParent.Attribute("PRE-POSITION").SetValue("0 0 0")
                                jointElementParent.Attribute("PRE-ORIENTATION").SetValue("0 0 0")


                                Globals.Log.Add("Found root segment """ & cv.Label & """ in the VSK file. Updating root segment's neutral orientation: " & newLocation2.GetValueString(False), ELogLevel.Info)

                            End If


                        Else
                            ' Element does not exist
                            Globals.Log.Add("Segment """ & cv.Label & """ could NOT be mapped to a segment in the VSK file.", ELogLevel.Warning)
                        End If
                    End If

                Catch ex As Exception
                    ' The original message is logged here. The new exception carries only the
                    ' default message up to GenerateVSK.
                    Globals.Log.Add("Updating variable """ & Globals.CurrentVariablesList(i).Label & """ failed. Message: " & ex.Message, ELogLevel.ERROR_ExceptionThrown)
                    Throw New Exception
                End Try
            ElseIf (TypeOf Globals.CurrentVariablesList(i) Is Trajectory) Then
                Dim tv As Trajectory = CType(Globals.CurrentVariablesList(i), Trajectory)

                Try
                    ' Only the first target whose MARKER equals the trajectory label is updated.
                    Dim el = From p In vskxe.Descendants("TargetLocalPointToWorldPoint")
                             Where p.@MARKER = tv.Label
                             Select p

                    If (el.Count > 0) Then
                        Dim positionElement As XElement = el(0)

                        ' The target's SEGMENT must name a calculated segment; otherwise the
                        ' target keeps its old position.
                        Dim cp As BaseClassAllVariables = Globals.CurrentVariablesList.Find(Function(item As BaseClassAllVariables) item.Label = positionElement.@SEGMENT)


                        If (Not (cp Is Nothing)) AndAlso (TypeOf cp Is Calculated) Then
                            Dim myVariable As Calculated = CType(cp, Calculated)
                            If (myVariable.VariableFunction.IsSegment) Then
                                ' The marker position at FrameNumber, taken through the segment's
                                ' pose, replaces POSITION.
                                Dim newPosition As String = myVariable.GetValue(FrameNumber).Mult(tv.GetValue(FrameNumber)).GetValueString(False)

                                positionElement.Attribute("POSITION").SetValue(newPosition)

                                Globals.Log.Add("Found marker """ & tv.Label & """ attached to segment """ & myVariable.Label & """ in the VSK file. Updating marker's local position: " + newPosition, ELogLevel.Info)

                                ' Update the bounds of the model
                                Dim el2 = From p In vskxe.Descendants("Segment")
                                          Where p.@NAME = myVariable.Label
                                          Select p

                                If (el2.Count > 0) Then
                                    Dim boundsElement As XElement = el2(0)
                                    ' BOUNDS holds min x y z followed by max x y z, and each axis
                                    ' is widened to include the new position. Example: "-20 -20
                                    ' -20 20 20 20" with position "35 -5 10" becomes "-20 -20 -20
                                    ' 35 20 20".
                                    Dim s1() As String = boundsElement.@BOUNDS.Split(New Char() {" "c})
                                    Dim s2() As String = newPosition.Split(New Char() {" "c})

                                    For i2 As Integer = 0 To 2
                                        If (Double.Parse(s2(i2)) < Double.Parse(s1(i2))) Then
                                            s1(i2) = s2(i2)
                                        End If
                                    Next

                                    For i2 As Integer = 0 To 2
                                        If (Double.Parse(s2(i2)) > Double.Parse(s1(i2 + 3))) Then
                                            s1(i2 + 3) = s2(i2)
                                        End If
                                    Next

                                    boundsElement.@BOUNDS = String.Join(" ", s1)
                                End If

                            End If
                        End If
                    End If
                Catch ex As Exception
                    Globals.Log.Add("Updating variable """ & Globals.CurrentVariablesList(i).Label & """ failed. Message: " & ex.Message, ELogLevel.ERROR_ExceptionThrown)
                    Throw New Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks a colour from the first letter of the label, ignoring case. "LKNE" gives red "255 0
    ''' 0", "RKNE" gives green "0 255 0", and anything else, including an empty label, gives yellow
    ''' "255 255 0".
    ''' </summary>
    Private Function GetColourString(ByVal label As String) As String
        Dim ret As String = "255 255 0"
        If label.ToLower.StartsWith("l") Then
            ret = "255 0 0"
        End If
        If label.ToLower.StartsWith("r") Then
            ret = "0 255 0"
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Options must split on ';' into exactly two names, the input and variable schemes, such as
    ''' "Inputs;Vars". Any other count is logged and returns False. After LoadSchemes fills the
    ''' variable list from the current trial and both schemes, the subject file is loaded, updated
    ''' by UpdateVSK at FrameNumber, and saved.
    ''' </summary>
    Public Function GenerateVSK(ByVal Options As String, ByVal FrameNumber As Integer, ByVal SubjectPath As String) As Boolean

        Dim stringsplit = Options.Split(New Char() {";"c})
        If stringsplit.Length <> 2 Then
            Globals.Log.Add("INVALID OPTIONS STRING! Please set Options again.", ELogLevel.ERROR_Other)
            Return False
        End If

        Dim inSch As EditableItemBaseClass = Globals.InputSchemeList.GetScheme(stringsplit(0))
        Dim varSch As EditableItemBaseClass = Globals.VariableSchemeList.GetScheme(stringsplit(1))

        ' The event and parameter schemes are passed as Nothing. VB compares a Nothing string as
        ' equal to "", so LoadSchemes skips both.
        LoadSchemes(stringsplit(0), stringsplit(1), Nothing, Nothing)

        Try

            ' Load file from SubjectPath

            ' Modify Model Elements

            ' Save 

            Dim vskxe As XElement
            ' Load and update failures land in the Catch, which logs them. The function then ends
            ' without a Return, so the caller gets False.
            vskxe = XDocument.Load(SubjectPath).Root

            UpdateVSK(vskxe, Nothing, FrameNumber)

            ' Saved beside the source with the same base name and a .vsk extension. "Subject.vst"
            ' produces "Subject.vsk", and a .vsk source is overwritten.
            vskxe.Save(IO.Path.Combine(IO.Path.GetDirectoryName(SubjectPath), IO.Path.GetFileNameWithoutExtension(SubjectPath) + ".vsk"))
            Return True

        Catch ex As Exception
            Globals.Log.Add("Failed to update subject: """ & IO.Path.GetFileNameWithoutExtension(SubjectPath) & """. Message: " & ex.Message, ELogLevel.ERROR_ExceptionThrown)
        End Try

    End Function
#End Region

#Region "CalculateScheme/LoadSchemes"

    ''' <summary>
    ''' Runs the full calculation for the current trial. It checks the Options string, imports
    ''' stored parameters, looks up the four schemes by name, calculates, optionally exports the
    ''' parameter table, and writes it back to the data provider. The result is the trial's
    ''' StuffToSave flag. It is False when the options are invalid, Excel cannot be started, or any
    ''' exception escapes, including the one raised when no trial is loaded.
    ''' </summary>
    Public Function ProcessLastTrial(ByVal Options As String, ByVal ExportCycles As Boolean) As Boolean
        Try

            ' Reset everything
            If Globals.Log.IsDisposed Then Globals.Log = New LogWindow 'We closed the log window... 
            ' The log window is shown only when neither a separate RichTextBox nor the console has
            ' been set up.
            If Globals.SeparateLog Is Nothing AndAlso Not Globals.Log.UseConsole Then
                Globals.Log.Show()
            End If
            ' The error count starts again for each trial.
            Globals.Log.ResetLogErrorCount()

            ' At least four ';'-separated names are needed, in the order input, variable, event
            ' and parameter scheme, such as "Inputs;Vars;Events;Params". Any extra parts are
            ' ignored.
            Dim stringsplit = Options.Split(New Char() {";"c})
            If stringsplit.Length < 4 Then
                Globals.Log.Add("INVALID OPTIONS STRING! Please set Options again.", ELogLevel.ERROR_Other)
                Return False
            End If

            ' IMPORTS XMP Parameters and adds them to CurrentVariablesList 
            Globals.CurrentTrial.ImportXMP()

            ' Make sure the trial frequency properties are OK 
            Globals.VideoFrequency = Globals.CurrentTrial.VideoFrequency
            ' The rates come from the trial here and override those ExportTrial took from the data
            ' provider.
            Globals.AnalogFrequency = Globals.CurrentTrial.AnalogFrequency

            Globals.Log.Add("Processing trial: """ & Globals.CurrentTrial.Name & """", ELogLevel.Info)
            Globals.Log.Add("Input Parameters: """ & stringsplit(0) & """", ELogLevel.Info)
            Globals.Log.Add("Variable Scheme: """ & stringsplit(1) & """", ELogLevel.Info)
            Globals.Log.Add("Event Scheme: """ & stringsplit(2) & """", ELogLevel.Info)
            Globals.Log.Add("Parameter Scheme: """ & stringsplit(3) & """", ELogLevel.Info)

            ' Get the schemes
            Dim inSch As EditableItemBaseClass = Globals.InputSchemeList.GetScheme(stringsplit(0))
            Dim varSch As EditableItemBaseClass = Globals.VariableSchemeList.GetScheme(stringsplit(1))
            Dim eveSch As EditableItemBaseClass = Globals.EventSchemeList.GetScheme(stringsplit(2))
            Dim paraSch As EditableItemBaseClass = Globals.ParamSchemeList.GetScheme(stringsplit(3))

            ' A name that GetScheme does not find is replaced by a new scheme with an empty name,
            ' so calculation goes ahead instead of failing.
            If inSch Is Nothing Then inSch = New InputParamScheme("") 'Default scheme (no calculations at all)
            If varSch Is Nothing Then varSch = New VariableScheme("") 'Default scheme (no calculations at all)
            If eveSch Is Nothing Then eveSch = New EventScheme("") 'Default scheme (no calculations at all)
            If paraSch Is Nothing Then paraSch = New ParamScheme("") 'Default scheme (no calculations at all)

            ' Calculates and adds all variables to list
            Dim params(,) As Object = Globals.CurrentTrial.Calculate(inSch, varSch, eveSch, paraSch, MyProEMGFileName, ExportCycles)

            ' The export runs before the write-back below. An Excel failure returns False before
            ' the parameters reach the data provider; a CSV or TAB failure does not.
            If DoExportParameters Then
                ' Export parameters
                Select Case ExportType
                    Case EExportType.Excel

                        ' Excel is started only for a non-empty table, and only if no instance is
                        ' held from before.
                        If Not params Is Nothing AndAlso params.GetLength(0) > 0 AndAlso params.GetLength(1) > 0 Then


                            If MyExcelApp Is Nothing Then


                                Try
                                    'Start Excel and get Application object.
                                    MyExcelApp = Nothing

                                    ' With no Excel file name, MyExcelApp stays Nothing, no
                                    ' worksheet is picked and the write below is skipped.
                                    If Not String.IsNullOrEmpty(ExportFilenameExcel) Then
                                        MyExcelApp = New Excel.Application

                                        ' If file exists, don't re-create it
                                        Try
                                            ' Opening the existing workbook is tried first. If
                                            ' that fails, a new workbook is added, saved under the
                                            ' name, closed and opened again, so in both paths
                                            ' MyExcelWorkBook is a workbook opened from
                                            ' ExportFilenameExcel.
                                            MyExcelWorkBook = MyExcelApp.Workbooks.Open(ExportFilenameExcel)
                                        Catch ex2 As Exception
                                            Try
                                                MyExcelApp.Workbooks.Add()
                                                MyExcelApp.Workbooks.Item(1).SaveAs(ExportFilenameExcel)
                                                MyExcelApp.Workbooks.Item(1).Close()
                                                MyExcelWorkBook = MyExcelApp.Workbooks.Open(ExportFilenameExcel)
                                            Catch ex3 As Exception
                                                ' If creating the file fails, the new workbook is
                                                ' closed without saving before Excel quits.
                                                MyExcelApp.Workbooks.Item(1).Close(False)
                                                Globals.Log.Add(ex3.Message, ELogLevel.ERROR_ExceptionThrown)
                                                ' Excel is quit, so the next export starts it again.
                                                MyExcelApp.Quit()
                                                MyExcelApp = Nothing
                                                Return False
                                            End Try
                                        End Try
                                    End If

                                Catch ex As Exception
                                    'Show the error message. 
                                    If ex.Message.Contains("0x80028018") Then
                                        ' Message boxes appear only for the two codes tested.
                                        ' Every launch failure is logged and returns False with
                                        ' all three Excel fields cleared.
                                        MessageBox.Show("Failed to launch Excel. This is a KNOWN ISSUE when" & vbNewLine &
                                                   "your regional settings differ from the Excel language" & vbNewLine &
                                                   "setting (for example, you could have Excel in English" & vbNewLine &
                                                   "but your regional settings for your own country)." & vbNewLine &
                                                   "To fix this problem, please either install the" & vbNewLine &
                                                   "Multilingual user interface pack for Excel, or" & vbNewLine &
                                                   "change your Regional Setting to English.",
                                                   "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                                    ElseIf ex.Message.Contains("0x80040154") Then
                                        MessageBox.Show("Failed to launch Excel. Is Microsoft Office 2013 or later installed?",
                                                   "Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                                    End If

                                    Globals.Log.Add("Failed to launch Excel.", ELogLevel.Warning)
                                    MyExcelApp = Nothing
                                    MyExcelWorkBook = Nothing
                                    MyExcelWorkSheet = Nothing
                                    Return False
                                End Try


                                If Not MyExcelApp Is Nothing Then
                                    ' The first worksheet of the workbook receives the parameters.
                                    MyExcelWorkSheet = CType(MyExcelWorkBook.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)
                                End If
                            End If
                        End If

                        If (Not (params Is Nothing)) AndAlso (Not MyExcelWorkSheet Is Nothing) Then
                            Dim i2 As Integer = 1
                            ' Finds the first row whose cell in column A is empty; with rows 1 to
                            ' 5 filled, i2 becomes 6.
                            While (Not (MyExcelWorkSheet.Cells(i2, 1).Value Is Nothing))
                                i2 = i2 + 1
                            End While
                            ' An empty sheet gets the bold heading row first, so the data starts
                            ' in row 2.
                            If (i2 = 1) Then
                                Dim heading As Object() = {"SessionPath", "TrialName", "SubjectName",
                                                            "ParameterName", "RecordType", "Value", "Units"}
                                Dim heading_range As Microsoft.Office.Interop.Excel.Range = MyExcelWorkSheet.Range(MyExcelWorkSheet.Cells(1, 1).address, MyExcelWorkSheet.Cells(1, heading.GetLength(0)).address)

                                heading_range.Value = heading
                                heading_range.Font.Bold = True
                                heading_range.Columns.AutoFit()

                                i2 = i2 + 1
                            End If

                            If (params.GetLength(0) > 0) AndAlso (params.GetLength(1) > 0) Then
                                ' The whole table is written in one Range assignment: 3 rows by 7
                                ' columns at i2 = 6 fill A6 to G8. AutoFit then spans from row 1,
                                ' column 2 to the last written cell.
                                MyExcelWorkSheet.Range(MyExcelWorkSheet.Cells(i2, 1).address, MyExcelWorkSheet.Cells(i2 + params.GetLength(0) - 1, params.GetLength(1)).address).Value = params
                                MyExcelWorkSheet.Range(MyExcelWorkSheet.Cells(1, 2).address, MyExcelWorkSheet.Cells(i2 + params.GetLength(0) - 1, params.GetLength(1)).address).Columns.AutoFit()
                            End If

                            'Save the Workbook and quit Excel.
                            Globals.Log.Add("Writing parameters to Excel sheet """ + ExportFilenameExcel + """ (" + MyExcelWorkBook.Path + ")", ELogLevel.Info)

                            ' After each export, Excel is closed and quit and its fields are
                            ' cleared, so the next trial arrives at the MyExcelApp Is Nothing
                            ' check again.
                            MyExcelWorkBook.Save()
                            MyExcelWorkBook.Close()
                            MyExcelWorkSheet = Nothing
                            MyExcelWorkBook = Nothing
                            MyExcelApp.Quit()
                            MyExcelApp = Nothing
                        End If

                    Case EExportType.CSV, EExportType.TAB

                        If Not params Is Nothing AndAlso params.GetLength(0) > 0 AndAlso params.GetLength(1) > 0 Then
                            Try
                                ' CSV uses a comma and TAB uses a tab character. The extension is
                                ' used only in the branch that creates a file next to the trial.
                                Dim extension As String = If(ExportType = EExportType.CSV, ".CSV", ".TXT")
                                Dim delimiter As String = If(ExportType = EExportType.CSV, ",", vbTab)
                                Dim filename As String = If(ExportType = EExportType.CSV, ExportFilenameCSV, ExportFilenameTAB)

                                Dim writeHeading As Boolean = False

                                Dim strLine(0 To params.GetLength(1) - 1) As String
                                If DoExportParameters Then
                                    ' A heading is written when the file is new, empty, or has a
                                    ' first line that does not start with "Session". Appending to
                                    ' an existing export therefore adds rows without repeating the
                                    ' heading.
                                    If Not System.IO.File.Exists(filename) Then
                                        writeHeading = True
                                    Else
                                        Dim sr As System.IO.StreamReader = System.IO.File.OpenText(filename)
                                        Dim str As String = sr.ReadLine
                                        If str Is Nothing OrElse Not str.StartsWith("Session") Then writeHeading = True
                                        sr.Close()
                                    End If
                                    ' AppendText creates the file if it is missing and adds rows
                                    ' at its end.
                                    MyCurrentOutputFile = System.IO.File.AppendText(filename)
                                Else
                                    MyCurrentOutputFile = System.IO.File.CreateText(System.IO.Path.ChangeExtension(Globals.CurrentTrial.FilePath, extension))
                                End If

                                If writeHeading Then
                                    MyCurrentOutputFile.WriteLine(String.Join(delimiter, New String() {"SessionPath", "TrialName", "SubjectName",
                                                                "ParameterName", "RecordType", "Value", "Units"}))
                                End If

                                ' Nothing cells become empty fields, and a row whose cells are all
                                ' Nothing is left out. Example with commas: "S", "T", Nothing, "P"
                                ' becomes "S,T,,P".
                                For i As Integer = 0 To params.GetLength(0) - 1
                                    Dim foundValue As Boolean = False
                                    For j As Integer = 0 To params.GetLength(1) - 1
                                        If params(i, j) Is Nothing Then
                                            strLine(j) = ""
                                        Else
                                            strLine(j) = params(i, j).ToString
                                            foundValue = True
                                        End If
                                    Next
                                    If foundValue Then MyCurrentOutputFile.WriteLine(String.Join(delimiter, strLine))
                                Next

                                MyCurrentOutputFile.Close()

                            Catch ex As Exception
                                ' Export errors only show a message box. The method still goes on
                                ' to write the parameters to the data provider.
                                ' The file is closed all the same; should flushing it fail too, ex already tells why.
                                Try
                                    MyCurrentOutputFile.Close()
                                Catch
                                End Try
                                MessageBox.Show(ex.Message)
                            End Try

                        End If

                    Case Else
                End Select
            End If

            ' Save the paramters in the dataProvider (either a c3d file or XML file)
            If Not params Is Nothing Then
                ' Written back even when a CSV or TAB export failed, with ExportCycles passed on
                ' as given.
                Globals.CurrentTrial.WriteParamsToDP(params, ExportCycles)
            End If

            Return Globals.CurrentTrial.StuffToSave

        Catch ex As Exception
            Globals.Log.Add(ex.Message, ELogLevel.ERROR_ExceptionThrown)
            Return False
        End Try

    End Function

    Public Function OutputErrorsToLog() As Boolean
        Return Globals.Log.OutputErrorsToLog
    End Function

    ''' <summary>
    ''' Forwarded only while a dialog is set through InitDialog.
    ''' </summary>
    Public Sub LabelClicked(ByVal labelText As String)
        If (Not (MyCurrentDialog Is Nothing)) Then
            MyCurrentDialog.LabelClicked(labelText)
        End If
    End Sub

    ''' <summary>
    ''' Only the references are dropped here. Excel is not quit and the workbook is not closed.
    ''' </summary>
    Public Sub ReleaseExcel()
        If (Not (MyExcelApp Is Nothing)) Then
            MyExcelApp = Nothing
            MyExcelWorkBook = Nothing
            MyExcelWorkSheet = Nothing
        End If
    End Sub

    Public Sub SetProEMGFileName(filename As String)
        MyProEMGFileName = filename
    End Sub

    ''' <summary>
    ''' An empty list is reloaded exactly as in the constructor before the names are returned. The
    ''' other three scheme-name methods follow the same pattern.
    ''' </summary>
    Public Function GetInputSchemeNames() As String()
        If Globals.InputSchemeList.Count = 0 Then Globals.InputSchemeList.LoadSchemes(New InputParamScheme(GlobalUtilities.Utils.DefaultName), True)
        Return Globals.InputSchemeList.GetNames()
    End Function

    Public Function GetVariableSchemeNames() As String()
        If Globals.VariableSchemeList.Count = 0 Then Globals.VariableSchemeList.LoadSchemes(New VariableScheme(GlobalUtilities.Utils.DefaultName), True)
        Return Globals.VariableSchemeList.GetNames()
    End Function

    Public Function GetEventSchemeNames() As String()
        If Globals.EventSchemeList.Count = 0 Then Globals.EventSchemeList.LoadSchemes(New EventScheme(GlobalUtilities.Utils.DefaultName), True)
        Return Globals.EventSchemeList.GetNames()
    End Function

    Public Function GetParamSchemeNames() As String()
        If Globals.ParamSchemeList.Count = 0 Then Globals.ParamSchemeList.LoadSchemes(New ParamScheme(GlobalUtilities.Utils.DefaultName), True)
        Return Globals.ParamSchemeList.GetNames()
    End Function

    ''' <summary>
    ''' Relays a dialog's selection to the host through UpdateSelection first, then logs details for
    ''' two types. An input parameter logs its frame-0 value in its output unit. A calculated
    ''' parameter is recalculated, saved back with SaveXMP, and logs all its values. Event and
    ''' variable selections only raise the event. With no selection, the event is raised with
    ''' Nothing and the InputParameter type.
    ''' </summary>
    Private Sub NewDialogSelection(ByRef selectedVariable As BaseClassAllVariables)
        If (Not selectedVariable Is Nothing) Then
            ' Variable selected
            'RaiseEvent to update the launcher
            RaiseEvent UpdateSelection(selectedVariable, selectedVariable.VariableType)
            Select Case selectedVariable.VariableType
                Case Globals.VariableType.CalculatedEvent

                Case Globals.VariableType.CalculatedVariable

                Case Globals.VariableType.InputParameter
                    AddToLog(selectedVariable.Label & ": " & GlobalUtilities.Utils.GetString4(DirectCast(selectedVariable, InputParameter).GetValue(0).GetValue(selectedVariable.OutputUnit)), ELogLevel.Info)

                Case Globals.VariableType.CalculatedParameter
                    Dim msg As String = ""
                    Dim parameter As CalculatedParam = DirectCast(selectedVariable, CalculatedParam)

                    ' Re-calculate the parameter
                    parameter.Calculate(Nothing)

                    ' Save Parameter Variables in the XMP name
                    Globals.CurrentTrial.SaveXMP()

                    ' The values are joined with ", " and prefixed with the label and unit, giving
                    ' "Label (unit): v1, v2".
                    For Each value As BaseType In parameter.GetValues()
                        If (msg.Length > 0) Then
                            msg += ", "
                        End If
                        msg += value.GetOutputString(parameter.OutputUnit)
                    Next

                    msg = selectedVariable.Label & " (" & selectedVariable.OutputUnit & "): " & msg

                    AddToLog(msg, ELogLevel.Info)


            End Select
        Else
            ' No variable selected
            RaiseEvent UpdateSelection(Nothing, Globals.VariableType.InputParameter)
        End If
    End Sub

    ''' <summary>
    ''' The dialog's ByRef scheme name is passed straight on, so a value a handler assigns reaches
    ''' the dialog.
    ''' </summary>
    Private Sub UpdateSchemeListHandler(ByRef selectedScheme As String, ByVal type As Globals.SchemeType)
        RaiseEvent UpdateSchemeList(selectedScheme, type)
    End Sub

    ''' <summary>
    ''' Makes dlg the current dialog, sets its CurrentScheme to the scheme it edits, and loads only
    ''' the schemes its type needs. A ConstantDialog gets the input scheme, a VariableDialog input
    ''' and variable, an EventDialog the first three, and a ParameterDialog or any other dialog all
    ''' four. Passing Nothing just clears the current dialog.
    ''' </summary>
    Public Sub InitDialog(ByRef dlg As DialogBaseClass, ByVal inputScheme As String, ByVal variableScheme As String, ByVal eventScheme As String, ByVal paramScheme As String)
        MyCurrentDialog = dlg
        If (Not dlg Is Nothing) Then
            'Check the dialog type. 
            If TypeOf dlg Is ConstantDialog Then
                dlg.CurrentScheme = inputScheme
                LoadSchemes(inputScheme, "", "", "")
            ElseIf TypeOf dlg Is VariableDialog Then
                dlg.CurrentScheme = variableScheme
                LoadSchemes(inputScheme, variableScheme, "", "")
            ElseIf TypeOf dlg Is EventDialog Then
                dlg.CurrentScheme = eventScheme
                LoadSchemes(inputScheme, variableScheme, eventScheme, "")
            ElseIf TypeOf dlg Is ParameterDialog Then
                dlg.CurrentScheme = paramScheme
                LoadSchemes(inputScheme, variableScheme, eventScheme, paramScheme)
            Else
                LoadSchemes(inputScheme, variableScheme, eventScheme, paramScheme)
            End If
            ' Initialize runs only after LoadSchemes has filled Globals.CurrentVariablesList.
            dlg.Initialize()
            ' Handlers are removed before they are added, so calling InitDialog again with the
            ' same dialog does not subscribe twice. RemoveHandler does nothing when no handler is
            ' attached.
            RemoveHandler dlg.UpdateSelection, AddressOf NewDialogSelection
            RemoveHandler dlg.UpdateSchemeList, AddressOf UpdateSchemeListHandler

            AddHandler dlg.UpdateSelection, AddressOf NewDialogSelection
            AddHandler dlg.UpdateSchemeList, AddressOf UpdateSchemeListHandler
        End If
    End Sub

    ''' <summary>
    ''' Without a dialog nothing is being edited; otherwise the dialog's SW.IsEditing value is
    ''' returned.
    ''' </summary>
    Public Function IsEditing() As Boolean
        If (MyCurrentDialog Is Nothing) Then
            Return False
        Else
            Return MyCurrentDialog.SW.IsEditing
        End If
    End Function

    ''' <summary>
    ''' Rebuilds Globals.CurrentVariablesList from scratch. The list, template events and parameters
    ''' are cleared. If a trial is loaded, its events, variables and stored parameters are added.
    ''' Each named scheme that exists then adds its variables, in the order input, variable, event,
    ''' parameter; an empty or unknown name is skipped. ResolveCurrentVariableList runs once at the
    ''' end, after every scheme has added its variables.
    ''' </summary>
    Public Sub LoadSchemes(ByVal inputScheme As String, ByVal variableScheme As String, ByVal eventScheme As String, ByVal paramScheme As String)

        Globals.CurrentVariablesList.Clear()

        ' Clean up list of classes that might have been created
        Globals.ClearTemplateEvents()


        ' Clean up the parameters
        Globals.ParamList.Clear()

        If (Not Globals.CurrentTrial Is Nothing) Then

            ' ADD ALL EVENTS TO CurrentEventsList
            Globals.CurrentTrial.AddToCurrentEventsList()

            ' Imports all variables into CurrentVariablesList
            Globals.CurrentTrial.AddToCurrentVariablesList()
            Globals.CurrentTrial.ImportXMP()
        End If

        ' EventClass is initialised again, as in the constructor, after the trial's events are
        ' added and before any scheme adds its own.
        EventClass.Initialize()

        If inputScheme <> "" Then
            Dim i1 As EditableItemBaseClass = Globals.InputSchemeList.GetScheme(inputScheme)
            If (Not i1 Is Nothing) Then
                i1.GenerateVariablesFromXMLFile()
            End If
        End If

        If (variableScheme <> "") Then
            Dim i2 As EditableItemBaseClass = Globals.VariableSchemeList.GetScheme(variableScheme)
            If (Not i2 Is Nothing) Then
                i2.GenerateVariablesFromXMLFile()
            End If
        End If

        If (eventScheme <> "") Then
            Dim i3 As EditableItemBaseClass = Globals.EventSchemeList.GetScheme(eventScheme)
            If (Not i3 Is Nothing) Then
                i3.GenerateVariablesFromXMLFile()
            End If
        End If

        If paramScheme <> "" Then
            Dim i4 As EditableItemBaseClass = Globals.ParamSchemeList.GetScheme(paramScheme)
            If (Not i4 Is Nothing) Then
                i4.GenerateVariablesFromXMLFile()
            End If
        End If


        ' RUN CalculateScheme

        Globals.ResolveCurrentVariableList()


    End Sub

#End Region

End Class
