''' <summary>
''' Angular speed unit whose division and multiplication by any other unit both return
''' BaseUnit.Unknown.
''' </summary>
Public Class AngularSpeedUnit
  Inherits BaseUnit


  Protected Overrides Function PrivDiv(ByRef OtherUnit As BaseUnit) As BaseUnit
    Return BaseUnit.Unknown
  End Function

  Protected Overrides Function PrivMult(ByRef OtherUnit As BaseUnit) As BaseUnit
    Return BaseUnit.Unknown
  End Function
End Class
