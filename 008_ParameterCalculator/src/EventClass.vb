' Models a timed event of a given type, with subclasses that fix the type and time for first and
' last valid frames, unknown and not-found events, and trial events. A shared list holds one
' instance per listed type for a drop-down and is filled once by Initialize. Events sort by time
' through CompareTo. Equality uses time within a tolerance, type and the displayed Label, or
' matches a string against that Label.
Imports System.ComponentModel
Imports DataProviderLib
Imports GlobalUtilities

<DebuggerDisplay("t = {MyTime}, type={MyType}")>
Friend Class EventClass
    Inherits BaseClassAllVariables
    Implements IComparable

#Region "Members"
    Protected MyType As EEventTypes = EEventTypes.Custom
    Protected MyTime As Single = 0
    ''' <summary>
    ''' Set here only by the TrialEvent constructor; other events keep False.
    ''' </summary>
    Friend MyIsInternal As Boolean = False
    ''' <summary>
    ''' Shared by all instances and empty until Initialize runs.
    ''' </summary>
    Public Shared EventsForDropDownList As New BindingList(Of EventClass)
#End Region
#Region "Init Function"
    Shared Sub Initialize()
        ' The count check makes repeated calls add nothing, so the list keeps exactly the 14
        ' entries below, in this order.
        If EventsForDropDownList.Count = 0 Then
            'Add All event types to drop down list
            EventsForDropDownList.Add(New EventClass(EEventTypes.BeginOfMovement))
            EventsForDropDownList.Add(New EventClass(EEventTypes.BeginOfMovingAway))
            EventsForDropDownList.Add(New EventClass(EEventTypes.BeginOfMovingClose))
            EventsForDropDownList.Add(New EventClass(EEventTypes.EndOfMovement))
            EventsForDropDownList.Add(New EventClass(EEventTypes.EndOfMovingAway))
            EventsForDropDownList.Add(New EventClass(EEventTypes.EndOfMovingClose))
            EventsForDropDownList.Add(New EventClass(EEventTypes.MaxDeviation))
            EventsForDropDownList.Add(New EventClass(EEventTypes.MaxSpeed))
            EventsForDropDownList.Add(New EventClass(EEventTypes.Custom))
            EventsForDropDownList.Add(New EventClass(EEventTypes.MovementTransition))
            EventsForDropDownList.Add(New EventClass(EEventTypes.MovingAwayTransition))
            EventsForDropDownList.Add(New EventClass(EEventTypes.MovingCloseTransition))
            EventsForDropDownList.Add(New EventClass(EEventTypes.FirstValidFrame))
            EventsForDropDownList.Add(New EventClass(EEventTypes.LastValidFrame))
        End If
    End Sub
#End Region
#Region "Public Attributes"
    Public Property Type As EEventTypes
        Get
            Return Me.MyType
        End Get
        Set(value As EEventTypes)
            Me.MyType = value
        End Set
    End Property

    Public Overrides Property Label As String
        Get
            Select Case MyType
                ' Only these types show a label set by the user (Label: an event known by its label, such
                ' as a left/right pair; Unknown: "?", which GetEvent reads back as no event); for every
                ' other type a stored label is kept but the standard event name is always shown.
                Case EEventTypes.BeginOfMovement, EEventTypes.EndOfMovingAway, EEventTypes.Custom, EEventTypes.Label, EEventTypes.Unknown
                    Return If(String.IsNullOrEmpty(Me.MyLabel), DataProviderFunctions.EventNames(MyType), Me.MyLabel)
                Case Else
                    Return DataProviderFunctions.EventNames(MyType)
            End Select
        End Get
        Set(value As String)
            Me.MyLabel = (value)
        End Set
    End Property
#End Region
#Region "Calculation"
    Sub New(ByVal type As EEventTypes)
        MyBase.New("")
        MyType = type
    End Sub

    Public Overridable Sub Calculate(ByRef inputEventList As List(Of BaseClassAllVariables), ByRef outputEventList As List(Of BaseClassAllVariables))

    End Sub

    Overrides Function IsValid() As Boolean
        Return True
    End Function
#End Region

#Region "Math Functions"

    Public Overrides Function ToString() As String
        Return Label
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is String Then
            ' ToString returns Label, so a Custom event with no stored label equals its standard
            ' event name as a string.
            Return CType(obj, String) = ToString()
        End If
        If Not TypeOf obj Is EventClass Then Return False
        Dim e As EventClass = CType(obj, EventClass)
        ' Times match when they differ by less than 0.00001 either way, so 1.000004 and 1.0 match.
        ' Label is the displayed one, so a stored label on a type that always shows its standard
        ' name does not affect equality.
        Return e.MyTime - MyTime < 0.00001 AndAlso e.MyTime - MyTime > -0.00001 AndAlso e.MyType = MyType AndAlso e.Label = Label
    End Function

    Public Overridable Function GetTime() As Single
        Return MyTime
    End Function

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        ' Any non-EventClass argument counts as equal in sort order.
        If Not TypeOf obj Is EventClass Then Return 0
        Dim e As EventClass = CType(obj, EventClass)
        ' Raw times are compared with no tolerance, so two events that Equals treats as the same
        ' can still sort as -1 or 1. Equal times give 0 whatever the type.
        If Me.MyTime < e.MyTime Then Return -1
        If Me.MyTime > e.MyTime Then Return 1
        Return 0
    End Function

    Public Overrides Function GetDefaultValue() As BaseType
        Return UnknownType.Unknown
    End Function
#End Region

End Class

Friend Class FirstFrameEvent
    Inherits EventClass

    ''' <summary>
    ''' The Double time is narrowed to Single by CSng, keeping only Single precision.
    ''' </summary>
    Sub New(ByVal time As Double)
        MyBase.New(EEventTypes.FirstValidFrame)
        Me.MyTime = CSng(time)
    End Sub
End Class

Friend Class LastFrameEvent
    Inherits EventClass

    Sub New(ByVal time As Double)
        MyBase.New(EEventTypes.LastValidFrame)
        Me.MyTime = CSng(time)
    End Sub
End Class

Friend Class UnknownEvent
    Inherits EventClass
    ''' <summary>
    ''' A single shared instance for use wherever no valid event exists.
    ''' </summary>
    Public Shared Unknown As New UnknownEvent
    Public Overrides Function IsValid() As Boolean
        Return False
    End Function

    Sub New()
        MyBase.New(EEventTypes.Unknown)
        ' Because the Unknown type shows its stored label, Label returns UnknownLabel for this
        ' event.
        MyLabel = UnknownLabel
    End Sub
End Class

Friend Class NotFoundEvent
    Inherits UnknownEvent
    ''' <summary>
    ''' The parameterless UnknownEvent constructor runs first, setting type Unknown and
    ''' UnknownLabel. That label is then replaced by the given one, and Label falls back to the
    ''' standard name if the given one is null or empty.
    ''' </summary>
    Sub New(ByVal Label As String)
        MyLabel = Label
    End Sub

    ''' <summary>
    ''' IsValid stays False from UnknownEvent, so callers can tell a not-found event from a plain
    ''' unknown one through this member.
    ''' </summary>
    Public Overrides Function NotFound() As Boolean
        Return True
    End Function

End Class

<DebuggerDisplay("t = {MyTime}, type={MyType}")>
Friend Class TrialEvent
    Inherits EventClass

    ''' <summary>
    ''' The label is stored for every type, but Label shows it only for the types listed there.
    ''' </summary>
    Sub New(ByVal time As Single, ByVal type As EEventTypes, ByVal label As String, ByVal isInternal As Boolean)
        MyBase.New(type)
        Me.MyTime = time
        Me.MyLabel = label
        Me.MyIsInternal = isInternal
    End Sub

End Class
