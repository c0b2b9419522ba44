Class EulerAngleZYX

   Inherits EulerAngleFunction

   'Euler Angle is based on a vector of angles (q1, q2, q3) rotated 
   'around the ZYX axis (Yaw, Pitch, Roll)
   '-----------------------------------------------------------------
   '  c(q2)c(q3)                 s(q1)s(q2)c(q3)-c(q1)s(q3)              c(q1)s(q2)c(q3)+s(q1)s(q3)
   '  c(q2)s(q3)                 s(q1)s(q2)s(q3)+c(q1)c(q3)              c(q1)s(q2)s(q3)-s(q1)c(q3)
   ' -s(q2)                      s(q1)c(q2)                              c(q1)c(q2)

   Public Sub New()
      ' Only fixes the rotation sequence. All angle computation is inherited from
      ' EulerAngleFunction.
      MyBase.New(Globals.EEulerSequence.ZYX)
   End Sub

End Class
