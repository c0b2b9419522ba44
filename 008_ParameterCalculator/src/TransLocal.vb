''' <summary>
''' Returns the second argument's Mult called with the first argument.
''' </summary>
Class TransLocal : Inherits BaseFunction

   Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
      Return argList(1).Mult(argList(0))
   End Function
End Class
