''' <summary>
''' Returns the second argument's Divide called with the first argument.
''' </summary>
Class TransGlobal : Inherits BaseFunction

   Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
      Return argList(1).Divide(argList(0))
   End Function
End Class
