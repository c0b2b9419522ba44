''' <summary>
''' Keeps a registry of one prototype instance per base value type, filled by Initialize, which must
''' run before any lookup or every search falls through to UnknownType.Unknown. GetBaseType and
''' CreateBaseType both match the exact runtime class name and return the prototype's Copy, so
''' callers get their own instance rather than the registered one. GetTypeFromUnit instead asks each
''' prototype's unit whether it recognizes the string and returns the registered prototype itself;
''' the first match in registration order wins, and a miss is logged as a warning.
''' </summary>
Module BaseTypes

    Public TypeFactory As New List(Of BaseType)
    Public Sub Initialize()
        ' Invoke all base types and add to factory
        TypeFactory.Add(New Number)
        TypeFactory.Add(New Angle)
        TypeFactory.Add(New Voltage)
        TypeFactory.Add(New Length)
        TypeFactory.Add(New Time)
        TypeFactory.Add(New Percentage)
        TypeFactory.Add(New Frequency)
        TypeFactory.Add(New Point)
        TypeFactory.Add(New Vector)
        TypeFactory.Add(New EulerAngle)
        TypeFactory.Add(New Moment)
        TypeFactory.Add(New Force)
        TypeFactory.Add(New Power)
        TypeFactory.Add(New Line)
        TypeFactory.Add(New Plane)
        TypeFactory.Add(New Rotation)
        TypeFactory.Add(New Segment)
    End Sub
    Public Function GetBaseType(ByVal TypeName As String) As BaseType
        For Each tp As BaseType In TypeFactory
            If tp.GetType.Name = TypeName Then
                Return tp.Copy
            End If
        Next
        Return UnknownType.Unknown
    End Function
    Public Function GetTypeFromUnit(ByVal unitString As String) As BaseType
        For Each tp As BaseType In TypeFactory
            If tp.GetUnit().IsUnit(unitString) Then Return tp
        Next
        Globals.Log.Add("Unit """ & unitString & """ not recognized!", ELogLevel.WARNING, False, True)
        Return UnknownType.Unknown
    End Function
    Public Function CreateBaseType(ByVal typeAsString As String) As BaseType
        For Each tp As BaseType In TypeFactory
            If tp.GetType.Name = typeAsString Then
                Return tp.Copy
            End If
        Next
        Return UnknownType.Unknown
    End Function
End Module
