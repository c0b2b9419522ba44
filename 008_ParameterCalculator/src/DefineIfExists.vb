''' <summary>
''' Returns the first argument when it reports IsValid, and otherwise returns the second argument
''' unchanged.
''' </summary>
Class DefineIfExists : Inherits BaseFunction

   Protected Overrides Function DoCalculate(ByRef argList() As BaseType) As BaseType
      If argList(0).IsValid Then
         Return argList(0)
      Else
         Return argList(1)
      End If
   End Function
End Class
