''' <summary>
''' Holds one X, Y, Z position; a default instance sits at the origin with Valid False.
''' </summary>
Public Structure TrajectoryPoint
    Public X As Double
    Public Y As Double
    Public Z As Double
    Public Valid As Boolean
End Structure
