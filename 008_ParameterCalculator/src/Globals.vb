' Shared state and helpers for the whole program: constants, enums whose member order matches the
' display-string arrays below, the scheme lists, the log, the open trial and the lists of
' variables and events. Lookups match labels: GetVariable searches CurrentVariablesList, and
' GetEvent searches TemplateEventList, which starts empty and is filled with templates by
' ClearTemplateEvents. ResolveCurrentVariableList removes same-named entries before each remaining
' item resolves its XML against the list. GetNameWithoutContext and GetMirrorString treat the
' words Left and Right, or their first letters, as side prefixes, and GetMirrorString uses
' GetVariable to check that a mirrored label exists.
Imports System.Globalization
Imports System.Xml.Linq
Imports GlobalUtilities.Schemes
Imports DataProviderLib

Public Module Globals
   Friend Const REG_KEY As String = "HKEY_CURRENT_USER\Software\dornevo\proCalc"
   Friend Const InputParamListViewState As String = "InputParamListViewState"
   Friend Const VariableListViewState As String = "VariableListViewState"
   Friend Const ParamListViewState As String = "ParamListViewState"
   Friend Const EventListViewState As String = "EventListViewState"

   'Additional wrapper around Valnebex Nexus double, to allow for error in the sample frequency
   Friend Const SampleErrorTolerance As Double = 0.001 'Valnebex always delivers sample frequency with 3-digit precision

   'Separation char used by CheckList 
   Friend Const SeparationChar As Char = ";"c

   'Default labels for unvalid parameters and constant parameters
   Friend Const UnknownLabel As String = "?"
   ''' <summary>
   ''' Used as whole-word side prefixes, and their first letters ("L", "R") as short prefixes, by
   ''' GetNameWithoutContext, GetMirrorString and GetEvent.
   ''' </summary>
   Friend Const LeftString As String = "Left"
   Friend Const RightString As String = "Right"
   Friend Const DefaultVariableName As String = "<ENTER NAME>"

   Friend Enum EnumThisOrOpposite
      Ipsi
      Contra
   End Enum

   Friend Enum EnumSide
      Left
      Right
      Ratio
   End Enum

   Friend Enum EParameterType
      SubjectParameter
      ConstantParameter
      ConstantVector
      ConstantPoint
      ConstantEulerAngle
      StaticParameter
      Inputs
   End Enum

   Friend Enum EComparisonOperator
      GreaterThan
      LessThan
      GreaterThanEqual
      LessThanEqual
      Equal
      NotEqual
   End Enum

   Friend Enum EnumThresholdType
      Absolute
      RelativeCycleRange
      RelativeCycleMax
      RelativeCycleMin
      RelativeTrialRange
      RelativeTrialMax
      RelativeTrialMin
   End Enum

   Friend Enum EDefaultComponent
      NA
   End Enum

   Public Enum EEulerSequence
      XYZ
      XZY
      YXZ
      YZX
      ZXY
      ZYX
   End Enum

   Public Enum ELogLevel
      Info
      WARNING
      ERROR_VariableNotFound
      ERROR_UnknownType
      ERROR_ExceptionThrown
      ERROR_Other
   End Enum

   Friend Enum EnumEventDefinition
      ThresholdUp
      ThresholdDown
      MaximumValue
      MinimumValue
   End Enum

   Friend Enum ELineRotation
      X
   End Enum

   Friend Enum ELineProjection
      XYZ
      XY
      XZ
      YZ
   End Enum

   ''' <summary>
   ''' Each of the three letters gives one sign, P for plus and N for minus; member order matches
   ''' NegateStrings index for index, e.g. PNP pairs with "+/-/+".
   ''' </summary>
   Public Enum ENegateValues
      PPP
      PPN
      PNP
      PNN
      NPP
      NPN
      NNP
      NNN
   End Enum

   Friend Enum ENotDefined
      NONE
   End Enum

   Friend Enum EParameterCombination
      EachA_EachB
      AverageA_EachB
      EachA_AverageB
      AverageA_AverageB
      A_LessThan_B
      A_LessThanEqual_B
      A_Equal_B
      A_GreaterThan_B
      A_GreaterThanEqual_B
      A_Intersects_B
   End Enum

   Friend Enum ERotationProjection
      XYZ
      X
      Y
      Z
   End Enum

   Friend Enum ESegmentComponents
      XYZ
      X
      Y
      Z
   End Enum

   Public Enum ESegmentType
      XZ
      XY
      YZ
      YX
      ZX
      ZY
   End Enum

   Friend Enum ETimeOptions
      Continuous
      FirstValidFrame
      LastValidFrame
      Maximum
      Minimum
      Previous
      Following
      First
      Last
      MaxBetween
      MinBetween
   End Enum

   Friend Enum EVectorComponents
      X
      Y
      Z
      XYZ
   End Enum

   Friend Enum EVectorProjection
      XYZ
      XY
      XZ
      YZ
      X
      Y
      Z
   End Enum

   Public Enum SchemeType
      InputVariableScheme
      VariableScheme
      EventScheme
      ParameterScheme
      Unknown
   End Enum

   Public Enum VariableParamType
      None
      Number
      Segment
   End Enum

   Public Enum VariableType
      InputParameter
      CalculatedVariable
      CalculatedEvent
      CalculatedParameter
      UnknownDataType
      XMPParameter
   End Enum

   ''' <summary>
   ''' The lab frame: a zero origin and unit vectors along X, Y and Z, all anchored at that origin.
   ''' </summary>
   Friend LabOrigin As New Point(0, 0, 0)
   Friend LabXAxis As New Vector(1, 0, 0, LabOrigin)
   Friend LabYAxis As New Vector(0, 1, 0, LabOrigin)
   Friend LabZAxis As New Vector(0, 0, 1, LabOrigin)

   Friend NegateStrings As String() = New String() {"+/+/+", "+/+/-", "+/-/+", "+/-/-",
                                                    "-/+/+", "-/+/-", "-/-/+", "-/-/-"}

   ''' <summary>
   ''' Index order matches EParameterCombination, e.g. index 1 is AverageA_EachB and index 9 is
   ''' A_Intersects_B.
   ''' </summary>
   Friend CombineStrings As String() = New String() {"each(A) <-> each(B)", "average(A) <-> each(B)",
                                                     "each(A) <-> average(B)", "average(A) <-> average(B)",
                                                     "time(A) < time(B)", "time(A) <= time(B)",
                                                     "time(A) = time(B)",
                                                     "time(A) > time(B)", "time(A) >= time(B)",
                                                     "timespan(A) intersects timespan(B)"}

   ''' <summary>
   ''' Index order matches EComparisonOperator, from GreaterThan ("&gt;") to NotEqual ("&lt;&gt;").
   ''' </summary>
   Friend ComparisonOperatorStrings As String() = New String() {">", "<", ">=", "<=", "=", "<>"}

   Friend VideoFrequency As Double = 0.0
   Friend AnalogFrequency As Double = 0.0

   Friend InputSchemeList As New SchemeList
   Friend EventSchemeList As New SchemeList
   Friend VariableSchemeList As New SchemeList
   Friend ParamSchemeList As New SchemeList

   Friend Log As New LogWindow
   Friend SeparateLog As RichTextBox

   'The one an only open trial
   Friend CurrentTrial As Trial = Nothing


   'Lists of variables
   Friend CurrentVariablesList As New List(Of BaseClassAllVariables)
   ''' <summary>
   ''' The list GetEvent searches; ClearTemplateEvents refills it with one template per event type.
   ''' </summary>
   Friend TemplateEventList As New List(Of BaseClassAllVariables)
   Friend CurrentEventList As New List(Of BaseClassAllVariables)
   Friend ParamList As New List(Of BaseClassAllVariables)

   ''' <summary>
   ''' Replaces every earlier entry with eleven fresh EventClass templates. GetEvent returns the
   ''' first label match, so this insertion order decides which template wins if two labels collide.
   ''' </summary>
   Friend Sub ClearTemplateEvents()
      TemplateEventList.Clear()

      TemplateEventList.Add(New EventClass(EEventTypes.MinBetween))
      TemplateEventList.Add(New EventClass(EEventTypes.MaxBetween))
      TemplateEventList.Add(New EventClass(EEventTypes.Minimum))
      TemplateEventList.Add(New EventClass(EEventTypes.Maximum))
      TemplateEventList.Add(New EventClass(EEventTypes.FirstValidFrame))
      TemplateEventList.Add(New EventClass(EEventTypes.LastValidFrame))
      TemplateEventList.Add(New EventClass(EEventTypes.Continuous))
      TemplateEventList.Add(New EventClass(EEventTypes.First))
      TemplateEventList.Add(New EventClass(EEventTypes.Last))
      TemplateEventList.Add(New EventClass(EEventTypes.Previous))
      TemplateEventList.Add(New EventClass(EEventTypes.Following))
   End Sub

   ''' <summary>
   ''' The Static counter keeps its value across all calls for the program's lifetime, so the first
   ''' call returns 1001, the next 1002, and so on. Nothing resets it.
   ''' </summary>
   Friend Function GetNextID() As Integer
      Static ID As Integer = 1000

      ID += 1

      Return ID
   End Function

   ''' <summary>
   ''' Compares labels case-insensitively against every entry except currSel itself. That entry is
   ''' skipped by reference, so keeping an item's own name passes. The first clash colours the box,
   ''' logs and returns False. With no clash, including an empty list, the box colour is restored
   ''' and the result is True.
   ''' </summary>
   Friend Function EnsureUniqueVariableName(currSel As BaseClassAllVariables, list As List(Of BaseClassAllVariables), tb As TextBox) As Boolean
      For Each bav As BaseClassAllVariables In list

         If Not currSel Is bav Then
            If bav.Label.ToLower = tb.Text.ToLower Then
               tb.BackColor = Color.LightPink
               Log.Add("Name: """ & tb.Text & """ already in use!", ELogLevel.Info, True, True)
               Return False
            End If
         End If
      Next

      tb.BackColor = SystemColors.Window
      Return True
   End Function

   ''' <summary>
   ''' Empty, Nothing or "?" gives a NoVariable. Otherwise the first exact, case-sensitive label
   ''' match is returned. A miss returns a NotFoundVariable and logs only when logError is
   ''' non-empty, with logError as a prefix. GetMirrorString passes "" to probe silently.
   ''' </summary>
   Friend Function GetVariable(Label As String, logError As String) As VariableBase
      If Not String.IsNullOrEmpty(Label) AndAlso Not Label = UnknownLabel Then
         For Each elem As BaseClassAllVariables In CurrentVariablesList
            If elem.Label = Label Then
               Return elem
            End If
         Next

         If Not String.IsNullOrEmpty(logError) Then
            Log.Add(logError & "Variable """ & Label & """ not found.", ELogLevel.ERROR_VariableNotFound, False, True)
         End If

         Return New NotFoundVariable(Label, New XElement("Variable"))
      Else
         Return New NoVariable()
      End If
   End Function

   Friend Sub ResolveCurrentVariableList()
      Dim DuplicatesToRemove As New List(Of BaseClassAllVariables)
      For Each var As BaseClassAllVariables In CurrentVariablesList

         'If we have the same name twice, we delete the one that was replaced by a Calculated 
         Dim sameNamed As List(Of BaseClassAllVariables) = CurrentVariablesList.FindAll(Function(item) item.Equals(var.Label))
         ' Of the other same-named entries, the first Calculated one is kept; any later Calculated
         ' one and every non-Calculated one is queued. Example: input A, Calculated C1 and C2 all
         ' sharing a name. Across the outer passes, A and C2 are queued and only C1 survives.
         If sameNamed.Count > 1 Then

            Dim calcFound As Boolean = False
            For Each elem As BaseClassAllVariables In sameNamed
               If elem IsNot var Then
                  If TypeOf elem Is Calculated Then
                     If calcFound Then
                        If Not DuplicatesToRemove.Contains(elem) Then
                           DuplicatesToRemove.Add(elem)
                        End If
                     Else
                        calcFound = True
                     End If
                  Else
                     If Not DuplicatesToRemove.Contains(elem) Then
                        DuplicatesToRemove.Add(elem)
                     End If
                  End If
               End If
            Next

         End If
      Next

      ' Removal happens only after the scan, because removing from CurrentVariablesList inside its
      ' For Each would end the enumeration with an exception.
      For Each bav As BaseClassAllVariables In DuplicatesToRemove
         CurrentVariablesList.Remove(bav)
      Next

      ' Runs after deduplication, so each item resolves its XML against the pruned list.
      For Each bav As BaseClassAllVariables In CurrentVariablesList
         bav.ResolveXML(CurrentVariablesList)
      Next
   End Sub

   ''' <summary>
   ''' A template matches either the full side name plus Label (Left and "Max" gives "LeftMax") or
   ''' its first letter plus Label ("LMax"). Ratio and Right share the initial "R", so their short
   ''' forms look up the same label. A miss returns UnknownEvent.Unknown and nothing is logged.
   ''' </summary>
   Friend Function GetEvent(side As EnumSide, Label As String) As EventClass

      'find variable
      For Each bav As BaseClassAllVariables In TemplateEventList
         If side.ToString & Label = bav.Label Then
            Return CType(bav, EventClass)

         ElseIf side.ToString.Substring(0, 1) & Label = bav.Label Then
            Return CType(bav, EventClass)
         End If
      Next

      Return UnknownEvent.Unknown
   End Function

   ''' <summary>
   ''' Works like GetVariable, but over TemplateEventList. The label "None" suppresses the log
   ''' entry, yet a miss still returns a NotFoundEvent. An empty label or "?" gives
   ''' UnknownEvent.Unknown.
   ''' </summary>
   Friend Function GetEvent(Label As String) As EventClass
      If Not String.IsNullOrEmpty(Label) AndAlso Not Label = UnknownLabel Then

         For Each elem As BaseClassAllVariables In TemplateEventList
            If elem.Label = Label Then
               Return CType(elem, EventClass)
            End If
         Next

         If Not Label = "None" Then
            Log.Add("Event """ & Label & """ not found.", ELogLevel.ERROR_VariableNotFound, False, True)
         End If

         Return New NotFoundEvent(Label)
      Else
         Return UnknownEvent.Unknown
      End If
   End Function

   ''' <summary>
   ''' s must not be Nothing. A full "Left"/"Right" prefix is cut off and the rest is trimmed. A
   ''' single "L"/"R" is dropped only when the next character is unchanged by ToUpper, so "LKnee"
   ''' becomes "Knee" while "Leg" stays "Leg". That one-letter branch does not trim.
   ''' </summary>
   Friend Function GetNameWithoutContext(s As String) As String
      If s.StartsWith(LeftString) Then
         Return s.Substring(LeftString.Length).Trim

      ElseIf s.StartsWith(RightString) Then
         Return s.Substring(RightString.Length).Trim
      ElseIf (s.StartsWith(RightString(0)) OrElse s.StartsWith(LeftString(0))) AndAlso s.Length > 1 Then
         If s.Substring(1, 1).ToUpper = s.Substring(1, 1) Then
            Return (s.Substring(1))
         End If
      End If
      Return s
   End Function

   ''' <summary>
   ''' Returns s with its side context swapped. Contained variable labels, the words Left and Right,
   ''' and a leading one-letter side prefix are each exchanged for the opposite side. Each found
   ''' piece is parked behind a placeholder until the end, so that one swap is not undone by a later
   ''' one.
   ''' </summary>
   Friend Function GetMirrorString(s As String) As String
      If String.IsNullOrEmpty(s) Then
         Return ""
      Else
         ' One slot for every variable label that s may contain, and one each for "Left" and "Right".
         Dim code(CurrentVariablesList.Count + 1) As String
         Dim orgstring(CurrentVariablesList.Count + 1) As String
         For c As Integer = 0 To code.Length - 1
            code(c) = "@@@" & c & "@@@"
         Next

         Dim i As Integer = 0

         ' Example: with variables "LeftKnee" and "RightKnee", s = "LeftKnee - 2" becomes "@@@0@@@
         ' - 2" and slot 0 stores "RightKnee". A label whose placeholder text has already replaced
         ' it cannot match a later label. The recursion always receives a strictly shorter label
         ' than s, because a label is skipped when it equals s and otherwise must be contained in
         ' it, so it ends.
         For Each tB As BaseClassAllVariables In CurrentVariablesList    'starting with every param's label replace with code -> remember param+code
            If s <> tB.Label Then

               'a param is contained inside another param e.g. Pelvis_XV contains Pelvis_X
               'in this case another label would be needed for replacing 
               If (s.Contains(tB.Label)) Then

                  Dim tempstring As String = GetMirrorString(tB.Label)

                  If tempstring <> tB.Label Then
                     If GetVariable(tempstring, "").IsValid Then
                        ' The placeholder shields the already-mirrored part from the Left/Right
                        ' passes below. Slot i pairs with orgstring(i).
                        s = s.Replace(tB.Label, code(i))

                        orgstring(i) = tempstring
                        i += 1
                     End If
                  End If
               End If
            End If
         Next

         ' Both words are parked before anything is restored, so "LeftRight" turns into
         ' "RightLeft" instead of collapsing to one side.
         If s.Contains(LeftString) Then 'if word "Left" is contained inside string, replace with code -> remember "Left" + code
            s = s.Replace(LeftString, code(i))

            orgstring(i) = RightString
            i += 1
         End If

         If s.Contains(RightString) Then 'if word "Right" is contained inside string, replace with code -> remember "Right" + code
            s = s.Replace(RightString, code(i))

            orgstring(i) = LeftString
            i += 1
         End If

         'swapping end's of the strings with the above code in mind
         If (s(0) = LeftString(0)) AndAlso s.Length > 1 AndAlso (Char.IsUpper(s(1)) Or Char.IsPunctuation(s(1))) Then
            ' A leading "L" followed by an uppercase or punctuation character counts as a side
            ' prefix: "LKnee" becomes "RKnee". Placeholders start with '@', which is punctuation,
            ' so an "L" directly before a parked label flips as well.
            s = RightString(0) & s.Substring(1)
         ElseIf (s(0) = RightString(0)) AndAlso s.Length > 1 AndAlso (Char.IsUpper(s(1)) Or Char.IsPunctuation(s(1))) Then
            s = LeftString(0) & s.Substring(1)
         End If

         ' Only slots 0 to i-1 were filled. The closing "@@@" keeps "@@@1@@@" from matching inside
         ' "@@@10@@@".
         For c As Integer = 0 To (i - 1)     'put back together
            s = s.Replace(code(c), orgstring(c))
         Next
         Return s
      End If
   End Function

   ''' <summary>
   ''' If the current culture's decimal separator differs from ".", any text containing it is
   ''' refused. Otherwise "1,5" under a comma culture would parse, with the invariant thousands
   ''' separator, as 15. Every failure colours the box pink and returns 1.
   ''' </summary>
   Friend Function GetDoubleFromTB(ByRef tb As TextBox) As Double
      Dim value As Double

      If NumberFormatInfo.CurrentInfo.NumberDecimalSeparator <> NumberFormatInfo.InvariantInfo.NumberDecimalSeparator Then
         If tb.Text.Contains(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) Then
            tb.BackColor = Color.LightPink
            Return 1
         End If
      End If

      ' Uses the invariant culture with NumberStyles.Any, so "." is the decimal point and signs,
      ' exponents and surrounding whitespace are accepted.
      If Double.TryParse(tb.Text, NumberStyles.Any, NumberFormatInfo.InvariantInfo, value) Then
         tb.BackColor = Color.FromKnownColor(System.Drawing.KnownColor.Window)
         Return value
      Else
         tb.BackColor = Color.LightPink
         Return 1
      End If
   End Function

   ''' <summary>
   ''' For the relative types, value is a percentage: the Cycle types use localMin/localMax and the
   ''' Trial types use min/max. Example: RelativeCycleRange with localMin 10, localMax 50 and value
   ''' 25 gives 10 + 40*25/100 = 20. RelativeCycleMax with localMax 50 and value 80 gives 40.
   ''' Absolute returns value unchanged.
   ''' </summary>
   Friend Function FindThresholdValue(type As EnumThresholdType, value As Double,
                                      localMin As Double, localMax As Double,
                                      min As Double, max As Double) As Double
      Select Case type
         Case EnumThresholdType.RelativeCycleMax
            Return localMax * value / 100

         Case EnumThresholdType.RelativeCycleMin
            Return localMin * value / 100

         Case EnumThresholdType.RelativeCycleRange
            Return localMin + (localMax - localMin) * value / 100

         Case EnumThresholdType.RelativeTrialMax
            Return max * value / 100

         Case EnumThresholdType.RelativeTrialMin
            Return min * value / 100

         Case EnumThresholdType.RelativeTrialRange
            Return min + (max - min) * value / 100

         Case Else
            Return value
      End Select
   End Function
End Module
