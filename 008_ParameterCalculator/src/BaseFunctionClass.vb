' Provides the common base for parameter-calculation functions. Each concrete subclass supplies
' only DoCalculate. Its label, unit, parameter type, group and allowed argument types come from
' the element named after the subclass in XMLDefs.FunctionDefinitionXML, which the constructor
' reads once. Calculate is the entry point: it rejects invalid arguments in used slots, calls
' DoCalculate and, for a valid result, lets AddXML append output. There are up to four argument
' slots, tied by index to the tokens AAA to DDD in the description text, and UnknownFunction
' serves as the fallback when a lookup finds no match.
Imports System.Xml.Linq

Friend MustInherit Class BaseFunction
    Private MyAllArgumentsMustBeValid As Boolean = True
    Private MyDesc As String = ""
    Private MyParamLabel As String = ""
    Private MyParamUnit As String = ""
    Private MyParamType As Globals.VariableParamType = Globals.VariableParamType.None
    Private MyGroupKey As String = ""
    ''' <summary>
    ''' Index i in TokenStrings, DisplayStrings and MyTypes describes the same argument slot, so
    ''' these arrays must stay the same length and in the same order.
    ''' </summary>
    Private TokenStrings() As String = {"AAA", "BBB", "CCC", "DDD"}
    Private DisplayStrings() As String = {"A", "B", "C", "D"}
    ''' <summary>
    ''' MyTypes(i) lists the types accepted in slot i; an empty list marks a slot the function does
    ''' not use, and Calculate then skips that slot.
    ''' </summary>
    Private MyTypes() As List(Of BaseType) = {New List(Of BaseType), New List(Of BaseType), New List(Of BaseType), New List(Of BaseType)}

    Protected MustOverride Function DoCalculate(ByRef argList() As BaseType) As BaseType

    Public Overridable ReadOnly Property IsSegment As Boolean
        Get
            Return False
        End Get
    End Property


    Public Overrides Function ToString() As String
        Return Me.GetType().Name
    End Function

    Public Overridable Function FunctionType() As EFunctionType
        Return EFunctionType.SingleFrameCalculation
    End Function

    Public Overridable Function RequiredFrames() As Integer
        Return 1
    End Function
    Public ReadOnly Property AllArgumentsMustBeValid As Boolean
        Get
            Return MyAllArgumentsMustBeValid
        End Get
    End Property

    ''' <summary>
    ''' The default output is just the result's XML; overrides add extra elements first and then
    ''' call this base version.
    ''' </summary>
    Public Overridable Sub AddXML(ByRef argList() As BaseType, ByRef res As BaseType, ByRef xe As XElement)

        xe.Add(res.ToXML)
    End Sub

    Public ReadOnly Property Description As String
        Get
            ' Replaces each token with its display letter, so a Desc of "Angle AAA to BBB" becomes
            ' "Angle A to B".
            Dim d As String = MyDesc
            For i = 0 To TokenStrings.Length - 1
                d = d.Replace(TokenStrings(i), DisplayStrings(i))
            Next
            Return d
        End Get
    End Property
    Public ReadOnly Property ParamLabel As String
        Get
            Return MyParamLabel
        End Get
    End Property
    Public ReadOnly Property ParamUnit As String
        Get
            Return MyParamUnit
        End Get
    End Property
    Public ReadOnly Property ParamType As Globals.VariableParamType
        Get
            Return MyParamType
        End Get
    End Property
    Public ReadOnly Property GroupKey As String
        Get
            Return MyGroupKey
        End Get
    End Property

    ''' <summary>
    ''' Indexes all five arrays at 0 to 3, so each must hold at least four entries even when the
    ''' function uses fewer slots.
    ''' </summary>
    Friend Function GetDescWithVariableNames(ByRef argList() As VariableBase, ByRef CompList() As Object,
                                         ByRef Factors() As Double, ByRef TimeOptions() As Globals.ETimeOptions,
                                         ByRef Events() As String) As String
        Dim d As String = MyDesc
        'Create a  string with the variables in place
        For i = 0 To TokenStrings.Length - 1
            Dim s As String = argList(i).ToString
            If CompList(i) <> Globals.EDefaultComponent.NA Then
                s = s & "(" & CompList(i).ToString & ")"
            End If
            ' A factor of 2 on an argument shown as "Knee" gives "Knee*2"; a factor of exactly 1
            ' adds nothing.
            If Factors(i) <> 1 Then
                s = s & "*" & Factors(i).ToString
            End If
            ' Relies on the order of ETimeOptions. Options after LastValidFrame also
            ' show the event name. Options between Continuous and it show only the option.
            If TimeOptions(i) > Globals.ETimeOptions.LastValidFrame Then
                s = s & " @ " & TimeOptions(i).ToString & " " & Events(i)
            ElseIf TimeOptions(i) > Globals.ETimeOptions.Continuous Then
                s = s & " @ " & TimeOptions(i).ToString
            End If
            d = d.Replace(TokenStrings(i), s)
        Next
        Return d
    End Function
    ''' <summary>
    ''' Scans every group element of the definition XML for a child named after the runtime type,
    ''' and the matching group's name becomes GroupKey; a type found in no group keeps the field
    ''' defaults and GroupKey "UNKNOWN".
    ''' </summary>
    Friend Sub New()
        Try
            '<FunctionDefinitions>
            '           <Get>
            '               <GetYSpeed AllArgumentsValid="false" Desc="Get YSpeed XX.XC" PARAM="m/sec" PARAMTYPE="Value" AAA="Progression X" BBB="XX" CCC="C"/>

            'Obtain the correct xml string
            MyGroupKey = "UNKNOWN"
            For Each xeGroup In XMLDefs.FunctionDefinitionXML.Elements
                Dim xe = xeGroup.Element(Me.GetType().Name)
                If xe Is Nothing Then Continue For
                ' A missing attribute means true; any text other than true or false makes
                ' Boolean.Parse throw, which lands in the Catch below.
                MyAllArgumentsMustBeValid = If(xe.@AllArgumentsValid Is Nothing, True, Boolean.Parse(xe.@AllArgumentsValid))
                MyDesc = CStr(xe.Attribute("Desc"))
                MyParamLabel = If(xe.@PARAM, "")
                MyParamUnit = If(xe.@PARAMUNIT, "")
                ' A PARAMTYPE name that is not in VariableParamType makes Enum.Parse throw, so the
                ' remaining setup, including the argument types, is skipped and the error is only
                ' logged.
                MyParamType = If([Enum].Parse(GetType(Globals.VariableParamType), If(xe.@PARAMTYPE, "None")), Globals.VariableParamType.None)
                MyGroupKey = xeGroup.Name.LocalName
                For i = 0 To TokenStrings.Length - 1
                    Dim att As XAttribute = xe.Attribute(TokenStrings(i))
                    If att IsNot Nothing Then
                        'This param is required.  Check if it is valid.
                        For Each s In att.Value.Split(","c)
                            ' An attribute value of "Base1D,Base3D" accepts both families, because
                            ' each of these two names expands to every matching instance in
                            ' BaseTypes.TypeFactory.
                            If GetType(Base1D).Name = s Then
                                'All Base1D types should be added
                                For Each bt In BaseTypes.TypeFactory
                                    If TypeOf bt Is Base1D Then
                                        MyTypes(i).Add(bt)
                                    End If
                                Next
                            ElseIf GetType(Base3D).Name = s Then
                                'All Base3D types should be added
                                For Each bt In BaseTypes.TypeFactory
                                    If TypeOf bt Is Base3D Then
                                        MyTypes(i).Add(bt)
                                    End If
                                Next
                            Else
                                Dim bt As BaseType = BaseTypes.GetBaseType(s)
                                ' Names that resolve to an invalid type are logged and not added,
                                ' so a slot whose names are all unknown stays empty and is treated
                                ' as unused.
                                If bt.IsValid Then MyTypes(i).Add(bt) Else Globals.Log.Add("Unknown type " & s & " found!", ELogLevel.ERROR_UnknownType, False, True)
                            End If
                        Next
                    End If
                Next
            Next

        Catch ex As Exception
            Globals.Log.Add("BaseFunction.New(): " & ex.Message, ELogLevel.ERROR_ExceptionThrown, False, True)
        End Try
    End Sub

    ''' <summary>
    ''' Equality is decided by runtime type name, against either a name string or another function;
    ''' GetFunction relies on the string form to find a function by name.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is String Then
            If CStr(obj) = Me.GetType.Name Then Return True
        ElseIf TypeOf obj Is BaseFunction Then
            If obj.GetType.Name = Me.GetType.Name Then Return True
        End If
        Return False
    End Function
    Public Function GetFunctionArgumentTypes(ByVal index As Integer) As List(Of BaseType)
        Return MyTypes(index)
    End Function
    ''' <summary>
    ''' Multi-frame functions override these; the base versions return UnknownType.Unknown.
    ''' </summary>
    Friend Overridable Function CalcMultiFrame(ByRef argList() As BaseType, ByVal frameOffset As Integer) As BaseType
        Return UnknownType.Unknown
    End Function

    Friend Overridable Function CalcAllFrames(ByRef argList() As BaseType) As BaseType
        Return UnknownType.Unknown
    End Function

    ''' <summary>
    ''' Returns UnknownType.Unknown without calling DoCalculate when validation is on and any used
    ''' slot holds an invalid argument; pass Nothing for xe to skip XML output.
    ''' </summary>
    Friend Function Calculate(ByRef argList() As BaseType, ByRef xe As XElement) As BaseType

        If MyAllArgumentsMustBeValid Then
            'This function is going to perform a calculation upon the argList arguments
            'First check to make sure all arguments are valid
            For i = 0 To MyTypes.Length - 1
                If MyTypes(i).Count > 0 Then
                    If Not argList(i).IsValid Then
                        Return UnknownType.Unknown
                    End If
                End If
            Next
        End If
        Dim res = DoCalculate(argList)
        ' Invalid results never reach AddXML, so overrides may assume the result is usable.
        If res.IsValid AndAlso xe IsNot Nothing Then
            AddXML(argList, res, xe)
        End If
        Return res
    End Function

End Class

Friend Class UnknownFunction
    Inherits BaseFunction
    Public Shared Unknown As New UnknownFunction

    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
        Return UnknownType.Unknown
    End Function
End Class
