' Abstract root of every variable, holding a numeric ID, a label and free-text annotations, with
' overridable defaults that subclasses replace. The ID comes from GetNextID when the object is
' built, though the ID setter can overwrite it. XML flows through a pair of methods. The public
' SaveXML(bIncludeID, bIncludeAnnotations) wraps the protected overridable SaveXML and adds the ID
' and annotations to it. ReadXML restores the label and annotations. Description drives Group, and
' GetDefaultValue drives OutputUnit and TypeString.
Imports System.Xml, System.Xml.Linq, GlobalUtilities.Utils, GlobalUtilities

Public MustInherit Class BaseClassAllVariables
  Protected MyID As Integer
  Protected MyLabel As String
  Protected MyAnnotations As String = ""
  Public MustOverride Function GetDefaultValue() As BaseType
  Protected Sub New(label As String)
    MyLabel = label
    MyID = GetNextID()
  End Sub
  Public Property ID As Integer
    Get
      Return MyID
    End Get
    Set (value As Integer)
      MyID = value
    End Set
  End Property

  Public Overridable Property Label As String
    Get
      Return MyLabel
    End Get
    Set(value As String)
      MyLabel = value
    End Set
  End Property
  Public Property Annotations As String
    Get
      Return MyAnnotations
    End Get
    Set(value As String)
      MyAnnotations = value
    End Set
  End Property

  Public Overridable ReadOnly Property VariableType As VariableType
    Get
      Return ParameterCalculator.VariableType.UnknownDataType
    End Get
  End Property
  Private MyFromBaseScheme As Boolean = False
  Public Property FromBaseScheme As Boolean
    Set (value As Boolean)
      MyFromBaseScheme = value
    End Set
    Get 
      Return MyFromBaseScheme 
    End Get
  End Property
  Public Overridable ReadOnly Property Description As String
    Get
      Return "?"
    End Get
  End Property
  ''' <summary>
  ''' Group is the part of Description before the first colon, or before the first space if there is
  ''' no colon. For "Hip: left" it gives "Hip", and for "Knee angle" it gives "Knee". A separator at
  ''' index 0, or none at all, returns the whole text, so ":x" stays ":x".
  ''' </summary>
  Public Overridable ReadOnly Property Group As String
    Get
      Dim result As String
      Dim s As String = Description
      Dim n As Integer = s.IndexOf(":"c)
      If n < 0 Then n = s.IndexOf(" "c)
      If n > 0 Then
        result = s.Substring(0, n)
      Else
        result = s
      End If
      Return result
    End Get
  End Property
  ''' <summary>
  ''' The getter reports the unit of the default value. The setter discards its value here, and
  ''' InputParameter overrides it to keep the unit.
  ''' </summary>
  Public Overridable Property OutputUnit As String
    Get
      Return GetDefaultValue().GetUnit().ToString
    End Get
    Set(sNewUnit As String)
    End Set
  End Property
  Public Overridable ReadOnly Property VariableString As String
    Get
      Return "?"
    End Get
  End Property
  Public Overridable ReadOnly Property NormalizationString As String
    Get
      Return "?"
    End Get
  End Property
  Public Overridable ReadOnly Property TypeString As String
    Get
      Return GetDefaultValue().GetType().Name
    End Get
  End Property
  Public Overridable Function ResolveXML(ByRef varList As List(Of BaseClassAllVariables)) As Boolean
    Return True
  End Function
  Protected Overridable Function SaveXML() As XElement
    Return Nothing
  End Function
  Public Overridable Sub ReadXML(ByRef XERoot As XElement)
    ' The current label is passed as the fallback for a missing Label attribute. A missing
    ' Annotations attribute becomes "" through If(...).
    MyLabel = GetString(XERoot.@Label, MyLabel)
    MyAnnotations = If(XERoot.@Annotations, "")
  End Sub
  Public Overridable Function DependsOn(ByRef v As BaseClassAllVariables) As Boolean
    Return False
  End Function
  Public Function SaveXML(bIncludeID As Boolean, bIncludeAnnotations As Boolean ) As XElement
    ' A subclass returning Nothing here means nothing is written, and the ID and Annotations
    ' attributes are then skipped as well.
    Dim x As XElement = SaveXML()
    If x IsNot Nothing Then
      If bIncludeID Then x.@ID = MyID
      If bIncludeAnnotations Then x.@Annotations = MyAnnotations
    End If
    Return x
  End Function
  Public Overridable Function IsValid() As Boolean
    Return false
  End Function
  Public Overridable Function IsXMP() As Boolean
    Return False
  End Function
  ''' <summary>
  ''' The comparison is valid only when both sides are valid, and it then calls e1.Equals with e2's
  ''' string form. For VariableBase this compares labels, because ToString returns the label. If
  ''' either side is invalid, = gives False and &lt;&gt; gives True.
  ''' </summary>
  Public Shared Operator =(ByVal e1 As BaseClassAllVariables, ByVal e2 As BaseClassAllVariables) As Boolean
    If e1.IsValid AndAlso e2.IsValid Then Return e1.Equals(e2.ToString)
    Return False
  End Operator
  Public Shared Operator <>(ByVal e1 As BaseClassAllVariables, ByVal e2 As BaseClassAllVariables) As Boolean
    If e1.IsValid AndAlso e2.IsValid Then Return Not e1.Equals(e2.ToString)
    Return True
  End Operator
  Public Overridable Sub Mirror()
  End Sub
  Public Overridable Function NotFound() As Boolean
    Return False
  End Function
  ''' <summary>
  ''' The default returns Nothing rather than an empty array.
  ''' </summary>
  Public Overridable Function CheckForCircularReference(variables() As BaseClassAllVariables) As BaseClassAllVariables()
    Return Nothing
  End Function
End Class
