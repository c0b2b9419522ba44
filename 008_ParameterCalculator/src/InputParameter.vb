' Constant-valued variables, each returning the same stored value for every frame and event.
' InputParameter pairs its value with a parameter type and an output unit. ReadXML maps the Type
' and BaseType attributes to a parameter type, then replaces the value with an empty one of the
' matching kind, then parses the Value attribute into it. SaveXML writes the type as its enum
' name, which ReadXML reads back when there is no BaseType attribute. DefaultParameter writes
' nothing when saved. XMPParameter keeps a running mean of the values added to it, and IsXMP
' reports True for it.
#Region " Imports "
Imports System.Xml, System.Xml.Linq

Imports GlobalUtilities, GlobalUtilities.Utils

#End Region

Friend Class InputParameter
  Inherits VariableBase
  Private MyData As BaseType = New UnitlessNumber(0)
  Private MyParamType As Globals.EParameterType = ParameterCalculator.EParameterType.ConstantParameter
  ''' <summary>
  ''' An empty output unit is the default, and it is passed as is to GetValue and GetOutputString.
  ''' </summary>
  Private MyOutputUnit As String = ""
  Public Sub New(ByVal Label As String, ByVal type As EParameterType, ByRef value As BaseType)
    MyBase.New()
    MyLabel = Label
    MyParamType = type
    MyData = value
  End Sub
  ''' <summary>
  ''' The copy takes the label, type, value and unit of other. Its ID is new, because the base
  ''' constructor draws a fresh one.
  ''' </summary>
  Public Sub New(ByRef other As InputParameter)
    MyBase.New()
    MyLabel = other.MyLabel
    MyParamType = other.MyParamType
    MyData = other.MyData
    MyOutputUnit = other.MyOutputUnit
  End Sub
  Public Property ParameterType() As Globals.EParameterType
    Get
      Return MyParamType
    End Get
    Set(ByVal nType As Globals.EParameterType)
      MyParamType = nType
    End Set
  End Property
  Public Overrides ReadOnly Property VariableType As VariableType
    Get
      Return ParameterCalculator.VariableType.InputParameter
    End Get
  End Property
  Public Overrides ReadOnly Property TypeString As String
    Get
      ' The display name is the text of the InputParamTypeXML child whose local name equals the
      ' enum name, or "?" when there is no such child.
      Dim matches As IEnumerable(Of XElement) = From p In XMLDefs.InputParamTypeXML.Elements
                                                Where p.Name.LocalName = ParameterType.ToString
                                                Select p
      If matches.Count >= 1 Then Return matches(0).Value
      Return "?"
    End Get
  End Property

  Public Property Value As BaseType
    Get
      Return MyData
    End Get
    Set(ByVal newpt As BaseType)
      MyData = newpt
    End Set
  End Property
  Public ReadOnly Property OutputValue As String
    Get
      Return MyData.GetValue(MyOutputUnit)
    End Get
  End Property

  Public Overrides Property OutputUnit As String
    Get
      Return MyOutputUnit
    End Get
    Set(ByVal sNewUnit As String)
      MyOutputUnit = sNewUnit
    End Set
  End Property
  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides Sub Mirror()
    MyLabel = Globals.GetMirrorString(MyLabel)
  End Sub

  ''' <summary>
  ''' The frame number and allowCache are ignored, since the value does not vary over time.
  ''' </summary>
  Public Overrides Function GetValue(ByVal videoFrameNumber As Integer, Optional ByVal allowCache As Boolean = True) As BaseType
    Return MyData
  End Function
  Public Overrides Function GetValue(ByRef ev As EventClass, Optional ByVal allowCache As Boolean = True) As BaseType
    Return MyData
  End Function
  Public Overrides Function GetDefaultValue() As BaseType
    Return MyData
  End Function
  ''' <summary>
  ''' A valid value counts as one sample and an invalid one as none.
  ''' </summary>
  Public Overrides Function Count() As Integer
    If MyData.IsValid Then Return 1
    Return 0
  End Function
  Public Overrides ReadOnly Property Description As String
    Get
      Return MyData.GetOutputString(MyOutputUnit)
    End Get
  End Property
  Public Overrides Sub ReadXML(ByRef XERoot As XElement)
    MyBase.ReadXML(XERoot)
    MyOutputUnit = GetString(XERoot.@Unit, "")
    Dim sParamType As String = GetString(XERoot.@Type, "")
    Dim sBaseType As String = GetString(XERoot.@BaseType, "")

    ' When both attributes are present, known pairs are mapped, for example Type="Constant" with
    ' BaseType="Vector" giving ConstantVector. An unknown pair leaves MyParamType at its previous
    ' value. Otherwise Type is read as an enum name, falling back to ConstantParameter.
    If sParamType.Length > 0 AndAlso sBaseType.Length > 0 Then
      Select Case sParamType
        Case "Constant"
          If sBaseType = "Number" Then MyParamType = ParameterCalculator.EParameterType.ConstantParameter
          If sBaseType = "Vector" Then MyParamType = ParameterCalculator.EParameterType.ConstantVector
          If sBaseType = "Point" Then MyParamType = ParameterCalculator.EParameterType.ConstantPoint
          If sBaseType = "EulerAngle" Then MyParamType = ParameterCalculator.EParameterType.ConstantEulerAngle
        Case "Subject"
          If sBaseType = "Number" Then MyParamType = ParameterCalculator.EParameterType.SubjectParameter
        Case "Calculated"
          If sBaseType = "Number" Then MyParamType = ParameterCalculator.EParameterType.StaticParameter
      End Select
    Else
      MyParamType = [GetEnum](XERoot.@Type, GetType(ParameterCalculator.EParameterType), ParameterCalculator.EParameterType.ConstantParameter)
    End If

    ' The value is replaced before parsing so that the Value text is read into the right kind. For
    ' numeric types, the unit named by the Unit attribute chooses the 1D type through
    ' Create1DType. Any other parameter type keeps the current MyData.
    Select Case MyParamType
      Case ParameterCalculator.EParameterType.ConstantEulerAngle
        MyData = New EulerAngle
      Case ParameterCalculator.EParameterType.ConstantPoint
        MyData = New Point
      Case ParameterCalculator.EParameterType.ConstantVector
        MyData = New Vector
      Case ParameterCalculator.EParameterType.ConstantParameter, ParameterCalculator.EParameterType.StaticParameter, ParameterCalculator.EParameterType.SubjectParameter
        MyData = BaseUnit.GetUnit(MyOutputUnit).Create1DType(0.0)
    End Select
    MyData.ExtractValueFromString(GetString(XERoot.@Value, ""))
  End Sub
  Protected Overrides Function SaveXML() As XElement
    ' This writes no BaseType attribute, so a reload takes the GetEnum branch using the enum name
    ' stored in Type.
    Return <InputParameter Label=<%= MyLabel %> Type=<%= MyParamType.ToString %> Value=<%= MyData.GetValueString(True) %> Unit=<%= MyOutputUnit %>></InputParameter>
  End Function
End Class
''' <summary>
''' Behaves like InputParameter, but its protected SaveXML returns Nothing, so the public SaveXML
''' emits no element for it.
''' </summary>
Friend Class DefaultParameter
  Inherits InputParameter

  Public Sub New(ByVal Label As String, ByVal type As EParameterType, ByRef value As BaseType)
    MyBase.New(Label, type, value)
  End Sub
  Protected Overrides Function SaveXML() As XElement
    Return Nothing
  End Function
End Class
Friend Class XMPParameter
  Inherits VariableBase
  Private MyData As BaseType = UnknownType.Unknown
  ''' <summary>
  ''' This is the number of values averaged into MyData. It is used as the weight of the current
  ''' mean in AddValue.
  ''' </summary>
  Private MyCount As Integer = 1
  Public Sub New(ByVal Label As String, ByRef value As BaseType)
    MyBase.New()
    MyLabel = Label
    MyData = value
    MyCount = 1
  End Sub
  ''' <summary>
  ''' The copy starts a new average with the copied value as its only sample.
  ''' </summary>
  Public Sub New(ByRef other As XMPParameter)
    MyBase.New()
    MyLabel = other.MyLabel
    MyData = other.MyData
    MyCount = 1
  End Sub
  Public Overrides ReadOnly Property VariableType As VariableType
    Get
      Return ParameterCalculator.VariableType.XMPParameter
    End Get
  End Property
  Public Overrides ReadOnly Property TypeString As String
    Get
      Return MyData.GetType.Name
    End Get
  End Property

  Public Property Value As BaseType
    Get
      Return MyData
    End Get
    Set(ByVal newpt As BaseType)
      MyData = newpt
      ' Setting a value discards the old average and restarts the count.
      MyCount = 1
    End Set
  End Property
  Public Sub AddValue(val As BaseType)
    ' The running mean is (mean × n + val) / (n + 1). Starting from 2 with n = 1, adding 4 gives
    ' (2 + 4) / 2 = 3 with n = 2. Adding 6 then gives (6 + 6) / 3 = 4.
    MyData = MyData.Mult(MyCount).Plus(val).Divide(MyCount + 1)
    MyCount += 1
  End Sub

  Public Sub New()
    MyBase.New()
  End Sub

  Public Overrides Function GetValue(ByVal videoFrameNumber As Integer, Optional ByVal allowCache As Boolean = True) As BaseType
    Return MyData
  End Function
  Public Overrides Function GetValue(ByRef ev As EventClass, Optional ByVal allowCache As Boolean = True) As BaseType
    Return MyData
  End Function
  Public Overrides Function GetDefaultValue() As BaseType
    Return MyData
  End Function
  Public Overrides Function Count() As Integer
    If MyData.IsValid Then Return 1
    Return 0
  End Function
  Public Overrides Function IsXMP() As Boolean
    Return True
  End Function
  Public Overrides ReadOnly Property Description As String
    Get
      ' The unit comes from VariableBase.GetUnit, which is the unit of MyData, and the first of
      ' its unit strings is used.
      Return MyData.GetOutputString(GetUnit().UnitStrings(0))
    End Get
  End Property
  Public Overrides Sub ReadXML(ByRef XERoot As XElement)
    MyBase.ReadXML(XERoot)
    ' The Type attribute holds the value's class name as written by TypeString. It creates an
    ' empty value, and Value is then parsed into it.
    MyData = BaseTypes.CreateBaseType(GetString(XERoot.@Type, ""))
    MyData.ExtractValueFromString(GetString(XERoot.@Value, ""))
  End Sub
  Protected Overrides Function SaveXML() As XElement
    ' Neither a unit nor MyCount is written, so a reloaded parameter restarts its average at a
    ' count of 1.
    Return <XMPParameter Label=<%= MyLabel %> Type=<%= TypeString %> Value=<%= MyData.GetValueString(True) %>></XMPParameter>
  End Function



End Class
