''' <summary>
''' Placeholder variable whose every GetValue returns UnknownType.Unknown, whose Count is 0 and
''' whose IsValid is False, so = with it is always False. NotFoundVariable extends it: NotFound
''' returns True and SaveXML returns the XElement given at construction. Its label becomes "&lt;?:
''' label&gt;" unless it already starts that way, and it becomes empty if it contains
''' DefaultVariableName.
''' </summary>
Friend Class NoVariable
  Inherits VariableBase
  Public Sub New()
    MyBase.New()
  End Sub
  Public Overrides Function GetValue(ByVal videoFrameNumber As Integer, Optional ByVal allowCache As Boolean = True) As BaseType
    Return UnknownType.Unknown
  End Function
  Public Overrides Function GetValue(ByRef ev As EventClass, Optional ByVal allowCache As Boolean = True) As BaseType
    Return UnknownType.Unknown
  End Function
  Public Overrides Function Count() As Integer
    Return 0
  End Function

  Public Overrides Function IsValid() As Boolean
    Return False
  End Function
End Class
' ****************************************************************************************************************
Friend Class NotFoundVariable
  Inherits NoVariable
  Public Sub New(ByVal Label As String, ByVal xe As XElement)
    If Label.StartsWith("<?: ") Then MyLabel = Label Else MyLabel = "<?: " & Label & ">"
    If Label.Contains(Globals.DefaultVariableName) Then MyLabel = ""
    MyXE = xe
  End Sub
  Dim MyXE As XElement
  Public Overrides Function NotFound() As Boolean
    Return True
  End Function
  Protected Overrides Function SaveXML() As XElement
    Return MyXE
  End Function
End Class
