''' <summary>
''' Type that is valid but has not been initialized
''' </summary>
''' <remarks></remarks>
Public Class UninitializedType
	Inherits UnknownType
	''' <summary>
	''' Nothing operator
	''' </summary>
	''' <remarks></remarks>
	Public Shared Uninitialized As New UninitializedType

	''' <summary>
	''' Tests for initialization
	''' </summary>
	''' <returns>returns false if not initialized</returns>
	''' <remarks></remarks>
	Public Overrides Function IsInitialized() As Boolean
		' IsValid stays False, inherited from UnknownType. Callers tell this apart from Unknown
		' only through IsInitialized.
		Return False
	End Function

End Class
