' Builds a numeric parameter from an XML element: each ParameterValue child becomes a Number in
' the element's unit, added in document order without timing, and the label joins the parent's and
' its own Name. Any failure is logged rather than thrown.
Imports System.Globalization
Imports GlobalUtilities

Friend Class ProEMGParam
    Inherits ParamClass
    Public Sub New(ByRef xparam As XElement)
        Try
            MyOutputUnitString = Utils.GetString(xparam.@Unit, "")
            Dim OutputUnit = BaseUnit.GetUnit(MyOutputUnitString)
            ' An unrecognised unit string falls back to Identity, so the values still parse.
            If OutputUnit Is BaseUnit.Unknown Then
                OutputUnit = BaseUnit.Identity
            End If
            For Each xValue In From p In xparam.Elements("ParameterValue")
                ' Invariant culture makes "1.5" parse the same under any Windows locale. A
                ' malformed value throws, which skips the remaining values and the label, and is
                ' logged.
                Dim tmpnum As BaseType = New Number(Double.Parse(xValue.@Value, NumberFormatInfo.InvariantInfo), OutputUnit)
                AddValueWithoutTiming(tmpnum)
            Next
            MyLabel = Utils.GetString(xparam.Parent.@Name, "") & Utils.GetString(xparam.@Name, "")

        Catch ex As Exception
            Globals.Log.Add("Reading ProEMG parameter """ & Utils.GetString(xparam.@Name, "") & """ failed. Message: " & ex.Message, ELogLevel.ERROR_ExceptionThrown)
        End Try
    End Sub
    Public Overrides Function GetDefaultValue() As BaseType
        ' The unit is looked up again here without the Identity fallback, so an unknown unit
        ' string yields BaseUnit.Unknown.
        Return New Number(0, BaseUnit.GetUnit(MyOutputUnitString))
    End Function

    Public Overrides ReadOnly Property ExportExcel As Boolean
        Get
            Return True
        End Get
    End Property
End Class
