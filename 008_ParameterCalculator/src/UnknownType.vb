''' <summary>
''' Unknown Type - For example, Invalid operations (EX: vector/vector)
''' </summary>
''' <remarks> any other types derived from this derived from it's object properties are also invalid
''' UnknownTypes return the same type</remarks>
<DebuggerDisplay("Unknown Type")> Public Class UnknownType
    Inherits BaseType
#Region "variables"

    ''' <summary>
    ''' used as a constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Unknown As New UnknownType

    ''' <summary>
    ''' Used when an unknowntype is returned as a number of parameters (passed into a component)
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared UnknownArray() As BaseType = {}

#End Region

#Region "constructors"

    ''' <summary>
    ''' Default Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

#End Region

#Region "Primary operations"

    ''' <summary>
    ''' Does nothing.
    ''' </summary>
    ''' <param name="xval">x value</param>
    ''' <param name="yval">y value</param>
    ''' <param name="zval">z value</param>
    ''' <returns>returns "unknown" - this object</returns>
    ''' <remarks></remarks>
    Public Overrides Function Clone(xval As Double, yval As Double, zval As Double) As BaseType
        ' The arguments are ignored and the shared instance is returned, so Unknown never takes on
        ' values.
        Return Unknown
    End Function

    ''' <summary>
    ''' This is left empty on purpose. Unknown is a shared instance, and writing values into it
    ''' would change every holder of it.
    ''' </summary>
    Public Overrides Sub SetValue(ByRef values() As Double, ByVal UnitString As String)
        'do nothing
    End Sub

    ''' <summary>
    ''' Returns false
    ''' </summary>
    ''' <returns>false for unknowntypes</returns>
    ''' <remarks>Overrides the base class to make unknowntypes never valid</remarks>
    Public Overrides Function IsValid() As Boolean
        ' This is the check callers use to detect a failed operation. Subclasses such as
        ' UninitializedType inherit it.
        Return False
    End Function

    ''' <summary>
    ''' Copies an unknowntype
    ''' </summary>
    ''' <returns>returns itself (unknowntypes ar static classes)</returns>
    ''' <remarks></remarks>
    Public Overrides Function Copy() As BaseType
        ' The shared instance is returned rather than a new one, so reference comparison with
        ' Unknown still holds after copying.
        Return Unknown
    End Function

    ''' <summary>
    ''' Writes nothing to XML
    ''' </summary>
    ''' <returns>an xml containing nothing</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToXML() As XElement
        Return New XElement("Unknown")
    End Function

#End Region

End Class
