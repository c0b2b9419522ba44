''' <summary>
''' Abstract force plate description: corner coordinates, origin, plate type and its analog channel
''' indices.
''' </summary>
Public MustInherit Class Forceplate

    Public MustOverride ReadOnly Property Corners() As Single(,)
    Public MustOverride ReadOnly Property Origin() As Single()
    Public MustOverride ReadOnly Property PlateType() As Integer
    Public MustOverride ReadOnly Property AnalogChannelIndices() As Short()
End Class
