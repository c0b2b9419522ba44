Friend MustInherit Class TimeBasedVariable
  Inherits VariableBase
  ''' <summary>
  ''' Label and type are assigned after the base constructor, replacing its placeholder name.
  ''' </summary>
  Protected Sub New(ByVal label As String, ByRef type As BaseType)
    MyBase.New()
    MyLabel = label
    MyType = type
  End Sub
  Public Overrides Function IsTimeBased() As Boolean
    Return True
  End Function
End Class
