' Persists the calculated template events as a scheme file, using the shared
' Globals.TemplateEventList as its working store. Reading clears that list, adds one
' CalculatedEvent per CalculatedEvent element, and only afterwards resolves references between
' events, so an event may refer to one defined later in the file. Saving writes back only the
' events that are not marked as coming from a base scheme.
Imports System.Xml.Linq
Imports GlobalUtilities.Schemes

Friend Class EventScheme
    Inherits EditableItemBaseClass
    Public Sub New(ByVal n As String)
        MyBase.New(n)
    End Sub
    Public Overrides Function Clone(ByVal n As String) As Object
        Return New EventScheme(n)
    End Function
    Public Overrides Function GetExtension() As String
        Return ".EventScheme"
    End Function

    Protected Overrides Function GetFolderName() As String
        Return "EventSchemes"
    End Function
    Public Overrides Sub Initialize()
    End Sub

    Protected Overrides Function GetSchemeList() As SchemeList
        Return Globals.EventSchemeList
    End Function
    Protected Overrides Sub PrepareToReadXMLFile()
        Globals.ClearTemplateEvents()
    End Sub
    Protected Overrides Sub AddEntriesFromXML(ByRef xe As XElement, ByVal bFromBaseScheme As Boolean)
        'This function adds the template events present in this file
        Dim CalcEvents = From entry As XElement In xe.Descendants("CalculatedEvent") Select entry

        For Each CalcEvent As XElement In CalcEvents
            Dim calcEv As New CalculatedEvent(DataProviderLib.EEventTypes.Calculated)
            calcEv.ReadXML(CalcEvent)
            ' This flag decides whether SaveXMLFile writes the event back into this scheme.
            calcEv.FromBaseScheme = bFromBaseScheme
            Globals.TemplateEventList.Add(calcEv)
        Next

    End Sub
    Protected Overrides Sub FinalizeVariableGeneration()
        'Handle any references to other objects in the xml
        For Each ev In Globals.TemplateEventList
            ' Runs after every event is in the list, so each reference can be resolved against the
            ' complete set.
            ev.ResolveXML(Globals.TemplateEventList)
        Next
    End Sub
    Protected Overrides Sub ReadXMLFile()
    End Sub
    Protected Overrides Function CreateXMLRoot() As XElement
        Dim xe As New XElement("EventScheme")
        xe.Add("")
        Return xe
    End Function

    Protected Overrides Sub SaveXMLFile()
        XMLRoot = CreateXMLRoot()
        For Each ev In Globals.TemplateEventList
            If ev.FromBaseScheme Then Continue For
            Dim xe = ev.SaveXML(False, True)
            If xe IsNot Nothing Then XMLRoot.Add(xe)
        Next

    End Sub

End Class
