''' <summary>
''' Shared placeholder parameter whose IsValid always returns false.
''' </summary>
Class UnknownParam
    Inherits ParamClass

    Public Shared Unknown As New UnknownParam

    Public Overrides Function IsValid() As Boolean
        Return False
    End Function
End Class
