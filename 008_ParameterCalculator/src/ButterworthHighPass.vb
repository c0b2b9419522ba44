''' <summary>
''' Returns UnknownType.Unknown for every call and ignores all its arguments.
''' </summary>
Class ButterworthHighPass : Inherits BaseFunction

   Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
      Return UnknownType.Unknown
   End Function
End Class
