''' <summary>
''' Returns the first argument when it is valid; otherwise returns the third argument's Divide with
''' the second, the same result TransGlobal computes.
''' </summary>
Class DefineIfExistsOtherwiseTransGlobal : Inherits BaseFunction

   Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
      If argList(0).IsValid Then
         Return argList(0)
      Else
         Return argList(2).Divide(argList(1))
      End If
   End Function
End Class
