' Builds named, coloured elements from XML attributes and provides shared helpers that turn a
' space-separated "x y z" string into a 3D point. The constructor reads the name and a colour
' triple, which the R, G, B, RGB and ColourString members expose. GetPosition tries plain numbers
' first and falls back to ResolveParameterString, which looks up named VSKParameter values and
' applies one arithmetic offset per coordinate. Either helper swallows its errors, which show up
' as a zero point or an empty array.
Imports System.Globalization
Imports System.Windows.Media.Media3D

Public Class VSKElement
    Protected MyName As String
    ''' <summary>
    ''' Red, green and blue in that order; stays 0 0 0 unless the constructor parses a full triple.
    ''' </summary>
    Protected MyRGB() As Byte = New Byte(2) {}

    'Static functions (may be used to gather data by other classes)
    Protected Shared Function GetPosition(ByVal s As String, ByVal parameterList As List(Of VSKParameter)) As Point3D
        ' Stays (0,0,0) when the string lacks exactly three parts or cannot be resolved.
        Dim position As Point3D
        Try
            Dim s1 As String() = s.Split(" "c)
            If s1.Length = 3 Then
                Dim pX, pY, pZ As Double
                If Double.TryParse(s1(0), NumberStyles.Float, NumberFormatInfo.InvariantInfo, pX) AndAlso Double.TryParse(s1(1), NumberStyles.Float, NumberFormatInfo.InvariantInfo, pY) AndAlso Double.TryParse(s1(2), NumberStyles.Float, NumberFormatInfo.InvariantInfo, pZ) Then
                    position = New Point3D(pX, pY, pZ)
                Else
                    ' Only reached when at least one part is not a plain number; the result must
                    ' still hold three values, since an empty array signals failure.
                    Dim resolved() As Double = VSKElement.ResolveParameterString(s, parameterList)
                    If resolved.Length = 3 Then position = New Point3D(resolved(0), resolved(1), resolved(2))
                End If
            End If
        Catch ex As Exception
            'Ignore and keep default value
        End Try
        Return position
    End Function

    Protected Shared Function ResolveParameterString(ByVal s As String, ByVal parameterList As List(Of VSKParameter)) As Double()
        Try
            Dim XYZList As New List(Of String)
            Dim c As Integer = 0
            Dim buf As String = "" 'Don't use sb here as ToString is not needed
            Dim instr As Boolean = False
            While (c < s.Length)
                ' Single quotes toggle a quoted span so spaces inside it do not split; the quote
                ' characters are dropped, so "'Len'*2" becomes the token "Len*2".
                If s(c) = "'"c Then
                    instr = Not instr
                ElseIf (s(c) = " "c) AndAlso (Not instr) Then
                    ' An empty token, as from doubled spaces, is kept too; its buf(0) below then
                    ' throws, so the whole result becomes the empty array.
                    XYZList.Add(buf)
                    buf = ""
                Else
                    buf &= s(c)
                End If
                c += 1
            End While
            If (buf.Length > 0) Then XYZList.Add(buf)
            Dim XYZ(XYZList.Count - 1) As Double
            Dim plusmin() As Char = {"+"c, "-"c, "*"c, "/"c}
            For i As Integer = 0 To XYZList.Count - 1 Step 1
                buf = XYZList.Item(i)
                Dim operation As Integer = -1
                Dim o As String = "" 'Operand
                ' The search starts at index 1 so a leading minus counts as a sign, not an
                ' operator; only the first operator is used.
                Dim op As Integer = buf.IndexOfAny(plusmin, 1)
                If op >= 0 Then
                    'Yes it's an operation, split it into its components
                    operation = Array.IndexOf(Of Char)(plusmin, buf(op))
                    o = buf.Substring(op + 1)
                    buf = buf.Substring(0, op)
                    o = o.Trim
                    buf = buf.Trim
                End If
                ' A leading minus is stripped for the lookup and reapplied before the offset, e.g.
                ' "-W+1.5" with W = 2 gives -2 + 1.5 = -0.5.
                Dim p As VSKParameter = parameterList.Find(Function(item As VSKParameter) item.Name = If(buf(0) = "-"c, buf.Substring(1), buf))
                If Not p Is Nothing Then
                    XYZ(i) = p.Value
                    If buf(0) = "-"c Then
                        XYZ(i) = -XYZ(i)
                    End If
                Else
                    ' Not a parameter, so the full unsplit token is parsed as a number. Any
                    ' failure here also ends in the empty array. A sign found above is then an
                    ' exponent's, as in "1.5e-3", already in the number, so no operand is applied.
                    XYZ(i) = Double.Parse(XYZList.Item(i), NumberFormatInfo.InvariantInfo)
                    o = ""
                End If
                Dim offset As Double = 0
                ' With no operator, or an operand that does not parse, the value is left
                ' unchanged; dividing by zero gives infinity rather than an exception.
                If Double.TryParse(o, NumberStyles.Float, NumberFormatInfo.InvariantInfo, offset) Then
                    Select Case operation
                        Case 0
                            XYZ(i) += offset
                        Case 1
                            XYZ(i) -= offset
                        Case 2
                            XYZ(i) *= offset
                        Case 3
                            XYZ(i) /= offset
                    End Select
                End If
            Next
            Return XYZ
        Catch ex As Exception
            Return New Double() {}
        End Try
    End Function

    'Public properties and functions
    Public ReadOnly Property Name As String
        Get
            Return Me.MyName
        End Get
    End Property

    Public ReadOnly Property R As Byte
        Get
            Return Me.MyRGB(0)
        End Get
    End Property
    Public ReadOnly Property G As Byte
        Get
            Return Me.MyRGB(1)
        End Get
    End Property
    Public ReadOnly Property B As Byte
        Get
            Return Me.MyRGB(2)
        End Get
    End Property
    Public ReadOnly Property RGB As Byte()
        Get
            ' Returns the internal array itself, so writes through it change this element's
            ' colour.
            Return Me.MyRGB
        End Get
    End Property

    Public ReadOnly Property ColourString As String
        Get
            ' Same space-separated form the constructor reads from the colour attribute.
            Return Me.MyRGB(0).ToString & " " & Me.MyRGB(1).ToString & " " & Me.MyRGB(2).ToString
        End Get
    End Property

    'Construction and ToString
    Public Sub New(ByRef xe As System.Xml.Linq.XElement)
        Try
            ' A missing NAME attribute gives Nothing, which the concatenation turns into an empty
            ' string.
            Me.MyName = xe.@NAME & ""
            Dim sRGB As String = "255 255 255"
            ' RGB takes precedence over RGB1, then RGB2; with none present the default string
            ' yields white.
            If xe.@RGB IsNot Nothing Then
                sRGB = xe.@RGB
            ElseIf xe.@RGB1 IsNot Nothing Then
                sRGB = xe.@RGB1
            ElseIf xe.@RGB2 IsNot Nothing Then
                sRGB = xe.@RGB2
            End If
            Dim RGB() As String = sRGB.Split(" "c)
            If RGB.Length = 3 Then
                ' If a Byte.Parse fails partway, earlier components keep their new values and
                ' later ones stay 0.
                Me.MyRGB(0) = Byte.Parse(RGB(0))
                Me.MyRGB(1) = Byte.Parse(RGB(1))
                Me.MyRGB(2) = Byte.Parse(RGB(2))
            End If
        Catch ex As Exception
            'Keep defaults
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Return Me.MyName
    End Function
End Class
