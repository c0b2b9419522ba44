''' <summary>
''' Models physical units as one subclass per quantity, most with a shared instance. Each instance
''' fills itself from the element of XMLDefs.UnitXML named after its own type: the Desc attribute,
''' the comma-separated Unit strings and the matching comma-separated Conv factors to SI. GetUnit
''' only scans UnitFactory, which starts empty, so Initialize has to run before any lookup; GetUnit
''' returns the first registered unit whose IsUnit accepts the string, or Unknown otherwise.
''' ConvertFrom and ConvertTo move values between a unit string and SI. Mult and Div find the unit
''' of a product or quotient by joining the operands' display strings and looking the result up,
''' then fall back to each subclass's PrivMult or PrivDiv rules when nothing matches.
''' </summary>
Public MustInherit Class BaseUnit
    ''' <summary>
    ''' Every accepted spelling of this unit; the first entry is also the display name returned by
    ''' ToString and the piece Mult and Div use to build composite strings.
    ''' </summary>
    Public UnitStrings() As String
    ''' <summary>
    ''' Parallel to UnitStrings: the factor at index i turns a value given in UnitStrings(i) into SI
    ''' by multiplication. The constructor sizes this array to match UnitStrings, so both always
    ''' have the same length.
    ''' </summary>
    Protected UnitConversion() As Double    ' conversat from this unit to SI unit
    Private MyDesc As String = ""

    ''' <summary>
    ''' Registry that GetUnit searches in order, so the earlier entry wins when strings overlap; it
    ''' stays empty until Initialize fills it.
    ''' </summary>
    Public Shared UnitFactory As New System.ComponentModel.BindingList(Of BaseUnit)
    ''' <summary>
    ''' Fallback result of GetUnit and of failed unit arithmetic. It is not added to UnitFactory and
    ''' its IsUnit rejects every string, so a lookup never returns it by a match.
    ''' </summary>
    Public Shared Unknown As New UnknownUnit
    Public Shared Identity As New IdentityUnit

    ''' <summary>
    ''' These shared instances are built when the class's shared fields initialise, so
    ''' XMLDefs.UnitXML must already hold an element for each of these type names, UnknownUnit and
    ''' IdentityUnit included.
    ''' </summary>
    Public Shared Length As New LengthUnit
    Public Shared Weight As New WeightUnit
    Public Shared Angle As New AngleUnit
    Public Shared Percent As New PercentUnit
    Public Shared Time As New TimeUnit
    Public Shared Voltage As New VoltageUnit
    Public Shared Frequency As New FrequencyUnit
    Public Shared Speed As New SpeedUnit
    Public Shared Acceleration As New AccelerationUnit
    Public Shared AngularSpeed As New AngularSpeedUnit
    Public Shared AngularAcceleration As New AngularAccelerationUnit
    Public Shared Moment As New MomentUnit
    Public Shared Force As New ForceUnit
    Public Shared Power As New PowerUnit

    Public ReadOnly Property Description As String
        Get
            Return MyDesc
        End Get
    End Property

    ''' <summary>
    ''' Equality is by runtime type, not by reference, so a fresh TimeSquaredUnit equals the one in
    ''' UnitFactory. A Nothing operand throws from GetType. Elsewhere this class compares with Is,
    ''' which checks identity instead.
    ''' </summary>
    Public Shared Operator =(u1 As BaseUnit, u2 As BaseUnit) As Boolean
        Return u1.GetType Is u2.GetType
    End Operator

    Public Shared Operator <>(u1 As BaseUnit, u2 As BaseUnit) As Boolean
        Return Not (u1.GetType Is u2.GetType)
    End Operator

    Public Overrides Function ToString() As String
        Return UnitStrings(0)
    End Function

    ''' <summary>
    ''' Reads the element named after the concrete subclass. Conv must hold at least as many entries
    ''' as Unit, and any extra entries are ignored. The factors are parsed with the invariant
    ''' culture, so a decimal point works whatever the machine locale.
    ''' </summary>
    Protected Sub New()
        Dim node = XMLDefs.UnitXML.Element(Me.GetType.Name)
        MyDesc = node.@Desc
        UnitStrings = node.@Unit.Split(","c)
        ReDim UnitConversion(UnitStrings.Length - 1)
        Dim sconv = node.@Conv.Split(","c)
        For i = 0 To UnitConversion.Length - 1
            UnitConversion(i) = Double.Parse(sconv(i), Globalization.NumberFormatInfo.InvariantInfo)
        Next
    End Sub

    ''' <summary>
    ''' Turns a value given in UnitString into SI by multiplying it by that string's factor; e.g. a
    ''' string whose factor is 0.001 maps 250 to 0.25. A string this unit does not list leaves the
    ''' value unchanged and raises no error.
    ''' </summary>
    Public Function ConvertFrom(value As Double, UnitString As String) As Double
        Dim idx = Array.IndexOf(UnitStrings, UnitString)
        If idx >= 0 Then
            Return value * UnitConversion(idx)
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Inverse of ConvertFrom: divides by the factor, so 0.25 with a factor of 0.001 gives back
    ''' 250. Unlisted strings again pass the value through unchanged.
    ''' </summary>
    Public Function ConvertTo(value As Double, UnitString As String) As Double
        Dim idx = Array.IndexOf(UnitStrings, UnitString)
        If idx >= 0 Then
            Return value / UnitConversion(idx)
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match against UnitStrings. IdentityUnit overrides it to accept only
    ''' Nothing or an empty string, and UnknownUnit to accept nothing.
    ''' </summary>
    Public Overridable Function IsUnit(UnitString As String) As Boolean
        Dim idx = Array.IndexOf(UnitStrings, UnitString)
        Return idx >= 0
    End Function

    ''' <summary>
    ''' IdentityUnit and PercentUnit override this to return True; Mult uses it so that such a right
    ''' operand leaves the left unit unchanged.
    ''' </summary>
    Public Overridable Function Unitless() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' A unitless right operand returns Me at once. Otherwise both orders of the concatenated
    ''' display strings are looked up, and only when both give Unknown does the subclass rule in
    ''' PrivMult decide. For example, Time times Time reaches TimeUnit.PrivMult, which asks for
    ''' "s2", when neither concatenation is registered.
    ''' </summary>
    Public Function Mult(ByRef OtherUnit As BaseUnit) As BaseUnit
        If OtherUnit.Unitless Then
            Return Me
        End If
        Mult = GetUnit(Me.ToString & OtherUnit.ToString)
        If Mult Is Unknown Then
            Mult = GetUnit(OtherUnit.ToString & Me.ToString)
            If Mult Is Unknown Then
                Mult = PrivMult(OtherUnit)
            End If
        End If
    End Function

    ''' <summary>
    ''' Only IdentityUnit is skipped here, not every unitless unit, so dividing by Percent still
    ''' goes through the lookup. Two units of the same runtime type cancel to Identity, e.g. Length
    ''' over Length. Otherwise the string "a/b" built from the display names is looked up before
    ''' PrivDiv is asked.
    ''' </summary>
    Public Function Div(ByRef OtherUnit As BaseUnit) As BaseUnit
        If TypeOf OtherUnit Is IdentityUnit Then
            Return Me
        End If
        If OtherUnit.GetType Is Me.GetType Then
            Return Identity
        Else
            Div = GetUnit(Me.ToString & "/" & OtherUnit.ToString)
            If Div Is Unknown Then
                Div = PrivDiv(OtherUnit)
            End If
        End If
    End Function

    ''' <summary>
    ''' By default the value is wrapped in a Number tagged with this unit; subclasses with their own
    ''' value type override this.
    ''' </summary>
    Public Overridable Function Create1DType(value As Double) As BaseType
        Return New Number(value, Me)
    End Function

    ''' <summary>
    ''' Must run once before any GetUnit call, and a second call appends every unit again. Identity
    ''' goes first so that Nothing or empty strings resolve to it before any other unit is tried.
    ''' TimeSquaredUnit has no shared field and can only be reached through this list.
    ''' </summary>
    Public Shared Sub Initialize()
        ' this function is important to initialize the static elements
        UnitFactory.Add(Identity)
        UnitFactory.Add(Length)
        UnitFactory.Add(Weight)
        UnitFactory.Add(Force)
        UnitFactory.Add(Moment)
        UnitFactory.Add(Power)
        UnitFactory.Add(Angle)
        UnitFactory.Add(Voltage)
        UnitFactory.Add(Time)
        UnitFactory.Add(Percent)
        UnitFactory.Add(Frequency)
        UnitFactory.Add(Speed)
        UnitFactory.Add(Acceleration)
        UnitFactory.Add(AngularSpeed)
        UnitFactory.Add(AngularAcceleration)
        UnitFactory.Add(New TimeSquaredUnit)
    End Sub

    ''' <summary>
    ''' A linear scan that returns the first registered unit whose IsUnit accepts the string, so the
    ''' order set in Initialize decides overlaps. Unknown comes back when nothing matches or the
    ''' list is still empty.
    ''' </summary>
    Public Shared Function GetUnit(UnitString As String) As BaseUnit
        For Each u As BaseUnit In UnitFactory
            If u.IsUnit(UnitString) Then
                Return u
            End If
        Next
        Return Unknown
    End Function

    ''' <summary>
    ''' Fallback rules that Mult and Div use only after the string lookups fail; subclasses return
    ''' Unknown where they have no rule.
    ''' </summary>
    Protected MustOverride Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit

    Protected MustOverride Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit

End Class

''' <summary>
''' Placeholder for units that cannot be resolved: its IsUnit rejects every string and both
''' arithmetic hooks return Unknown.
''' </summary>
Public Class UnknownUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function IsUnit(UnitString As String) As Boolean
        Return False
    End Function

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

End Class

Public Class IdentityUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Matches only Nothing or an empty string; because Identity is first in UnitFactory, a missing
    ''' unit text resolves to Identity.
    ''' </summary>
    Public Overrides Function IsUnit(UnitString As String) As Boolean
        Return String.IsNullOrEmpty(UnitString)
    End Function

    Public Overrides Function Unitless() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Reached for one divided by a unit after the string lookups fail. A TimeUnit divisor maps to
    ''' the unit registered as "Hz"; any other divisor maps to the unit matching "1/" plus its
    ''' display name, or Unknown if none is registered.
    ''' </summary>
    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        If TypeOf OtherUnit Is TimeUnit Then
            Return GetUnit("Hz")
        Else
            Return GetUnit("1/" & OtherUnit.ToString)
        End If
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return OtherUnit
    End Function

    ''' <summary>
    ''' Values without a unit become a UnitlessNumber rather than a Number tagged with Identity.
    ''' </summary>
    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New UnitlessNumber(value)
    End Function

End Class

Public Class TimeUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        ' Compares by reference against the shared Time instance, so Time times Time asks for
        ' "s2"; any other partner gives Unknown.
        If OtherUnit Is Time Then
            Return GetUnit("s2")
        End If
        Return Unknown
    End Function

    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New Time(value)
    End Function

End Class

Public Class TimeSquaredUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Time squared over Time gives Time. Div has already handled equal types and the string lookup
    ''' before this runs.
    ''' </summary>
    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        If OtherUnit Is Time Then
            Return Time
        Else
            Return Unknown
        End If
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
End Class

Public Class PercentUnit
    Inherits BaseUnit

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Counting as unitless means that any unit multiplied by Percent keeps that unit; with Percent
    ''' on the left, PrivMult returns the other unit.
    ''' </summary>
    Public Overrides Function Unitless() As Boolean
        Return True
    End Function

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        ' Percent over a unit is looked up as the reciprocal of that unit.
        Return GetUnit("1/" & OtherUnit.ToString)
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return OtherUnit
    End Function

    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New Percentage(value)
    End Function

End Class

Public Class LengthUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Length and the units below it have no derived rules of their own. Apart from same-type
    ''' division, their products and quotients resolve only where a composite string is registered
    ''' in UnitFactory.
    ''' </summary>
    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New Length(value)
    End Function

End Class

Public Class WeightUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
End Class

Public Class ForceUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
End Class

Public Class MomentUnit
    Inherits BaseUnit
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
End Class

Public Class PowerUnit
    Inherits BaseUnit
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function
End Class

Public Class VoltageUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New Voltage(value)
    End Function

End Class

Public Class AngleUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New Angle(value)
    End Function

End Class

Public Class FrequencyUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Public Overrides Function Create1DType(value As Double) As BaseType
        Return New Frequency(value)
    End Function

End Class

Public Class SpeedUnit
    Inherits BaseUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
        Return Unknown
    End Function

    Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
        ' Speed times the shared Time instance yields Length; every other partner gives Unknown.
        If OtherUnit Is Time Then
            Return Length
        Else
            Return Unknown
        End If
    End Function

End Class
