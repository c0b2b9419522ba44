' Holds one graph entry's settings (name, token, component, line thickness and colour) and
' converts them to and from a Graph XElement. The XElement constructor supplies defaults for
' missing attributes, and GetXML writes every persisted field under the same attribute names. The
' copy constructor duplicates those persisted fields. IsSelected is kept only in memory and is
' neither copied nor written.
Option Strict On
Option Explicit On

Imports System.Windows
Imports System.Xml.Linq
Public Class QuickViewItem
    Private MyName As String
    Private MyC3DToken As String, MyComponent As Integer
    Private MyColour As Media.Color
    Private MyLineThickness As Double
    Private MyIsSelected As Boolean

    Public ReadOnly Property Myself As QuickViewItem
        Get
            Return Me
        End Get
    End Property

    Public Property Name As String
        Get
            Return MyName
        End Get
        Set(value As String)
            MyName = value
        End Set
    End Property

    Public Property C3DToken As String
        Get
            Return MyC3DToken
        End Get
        Set(value As String)
            MyC3DToken = value
        End Set
    End Property

    Public Property Component As Integer
        Get
            Return MyComponent
        End Get
        Set(value As Integer)
            MyComponent = value
        End Set
    End Property

    Public Property LineThickness As Double
        Get
            Return MyLineThickness
        End Get
        Set(value As Double)
            MyLineThickness = value
        End Set
    End Property

    Public Property Colour As System.Windows.Media.Color
        Get
            Return MyColour
        End Get
        Set(value As System.Windows.Media.Color)
            MyColour = value
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return MyIsSelected
        End Get
        Set(value As Boolean)
            MyIsSelected = value
        End Set
    End Property

    Public Sub New()
    End Sub
    Public Sub New(ByRef xe As XElement)
        Name = If(xe.@Name, "")
        C3DToken = If(xe.@Token, "")
        ' Component defaults to 1 when the attribute is absent. CInt on non-numeric text throws.
        Component = CInt(If(xe.@Component, "1"))
        ' Invariant culture makes "1.5" parse the same on any machine locale, and GetXML writes
        ' with the same culture.
        LineThickness = Double.Parse(If(xe.@LineThickness, "1.0"), Globalization.NumberFormatInfo.InvariantInfo)
        ' Colour is three space-separated byte values. For example, "255 128 0" gives R=255,
        ' G=128, B=0. Any other count of parts leaves Colour at its all-zero default, and a part
        ' above 255 makes Byte.Parse throw.
        Dim x As String() = If(xe.@Colour, "0 0 0").Split(" "c)
        If x.Length = 3 Then
            Colour = Media.Color.FromRgb(Byte.Parse(x(0)), Byte.Parse(x(1)), Byte.Parse(x(2)))
        End If
    End Sub
    ''' <summary>
    ''' IsSelected is not copied, so the new item starts unselected.
    ''' </summary>
    Public Sub New(other As QuickViewItem)
        Name = other.Name
        C3DToken = other.C3DToken
        Component = other.Component
        LineThickness = other.LineThickness
        Colour = other.Colour
    End Sub
    Public Function GetXML() As XElement
        ' Alpha is not written, and FromRgb sets it to 255 when the element is read back.
        Dim xe As XElement = <Graph
                                 Name=<%= Name %>
                                 Token=<%= C3DToken %>
                                 Component=<%= Component %>
                                 LineThickness=<%= LineThickness.ToString(Globalization.NumberFormatInfo.InvariantInfo) %>
                                 Colour=<%= Colour.R.ToString & " " & Colour.G.ToString & " " & Colour.B.ToString %>/>
        Return xe
    End Function
End Class
