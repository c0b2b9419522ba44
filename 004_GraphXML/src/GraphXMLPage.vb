' Wraps one XElement and edits it in place, so changes land in the tree that owns it. Graph
' children are counted, read by position into QuickViewItem objects, appended from GetXML output
' and removed by matching Name. Title and Hidden are stored as attributes on the wrapped element.
Option Strict On
Option Explicit On

Imports System.Xml.Linq
''' <summary>
''' Handle setting bindings and element enumeration from the XMLPage element of a GraphXML layout
''' </summary>
Public Class GraphXMLPage
    Private MyXML As XElement

    Public Sub New(ByRef xe As XElement)
        MyXML = xe
    End Sub

    Public Function GetXMLBinding(path As String) As System.Windows.Data.Binding
        Dim b As New System.Windows.Data.Binding(path)
        ' The binding reads from the wrapped element itself, so edits made through this class
        ' reach any bound target.
        b.Source = MyXML
        Return b
    End Function

    Public Function GraphCount() As Integer
        Return MyXML.Elements("Graph").Count
    End Function

    Public Function GetItem(index As Integer) As QuickViewItem
        ' The index is zero-based and counts only direct Graph children, the same set GraphCount
        ' counts.
        Dim s As XElement = MyXML.Elements("Graph")(index)
        Return New QuickViewItem(s)
    End Function

    Public Function GetName(index As Integer) As String
        Dim s As XElement = MyXML.Elements("Graph")(index)
        Return s.@Name
    End Function

    Public Function GetTitle() As String
        Return MyXML.@Title
    End Function

    Public Sub SetTitle(title As String)
        MyXML.@Title = title
    End Sub

    Public Sub AddItem(ByRef qvi As QuickViewItem)
        MyXML.Add(qvi.GetXML)
    End Sub

    Public Sub RemoveItem(ByRef qvi As QuickViewItem)
        Dim qviName As String = qvi.Name
        Dim qvix As IEnumerable(Of XElement)
        ' Descendants searches the whole subtree, unlike the Elements calls above. When several
        ' Graph elements share the name, only the first in document order is removed.
        qvix = From s In MyXML.Descendants("Graph")
                Where s.@Name = qviName
                Select s
        If qvix.Count > 0 Then
            qvix(0).Remove()
        End If
    End Sub

    Public Sub SetHidden(ByVal bHidden As Boolean)
        MyXML.@Hidden = CStr(bHidden)
    End Sub

    Public Function IsHidden() As Boolean
        ' A missing Hidden attribute reads as False. SetHidden writes CStr of a Boolean, which
        ' CBool reads back.
        Return (MyXML.@Hidden IsNot Nothing AndAlso CBool(MyXML.@Hidden))
    End Function

End Class
