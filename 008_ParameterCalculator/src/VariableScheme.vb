Imports System.Xml.Linq
Imports GlobalUtilities.Schemes

Friend Class VariableScheme
    Inherits EditableItemBaseClass

    Sub New(n As String)
        MyBase.New(n)
    End Sub

    Public Overrides Function Clone(n As String) As Object
        Return New VariableScheme(n)
    End Function

    Public Overrides Function GetExtension() As String
        Return ".VarScheme"
    End Function

    Protected Overrides Function GetFolderName() As String
        Return "VariableSchemes"
    End Function

    Public Overrides Sub Initialize()
    End Sub

    Protected Overrides Function GetSchemeList() As SchemeList
        Return Globals.VariableSchemeList
    End Function

    ''' <summary>
    ''' Every Calculated element at any depth under xe becomes a new Calculated entry appended to
    ''' CurrentVariablesList, tagged with bFromBaseScheme so that SaveXMLFile can later leave
    ''' base-scheme entries out; no duplicate check is made here.
    ''' </summary>
    Protected Overrides Sub AddEntriesFromXML(ByRef xe As XElement, bFromBaseScheme As Boolean)
        For Each p In From c In xe.Descendants("Calculated")
            Dim x As Calculated = New Calculated
            x.ReadXML(p)
            x.FromBaseScheme = bFromBaseScheme
            CurrentVariablesList.Add(x)
        Next

    End Sub

    ''' <summary>
    ''' Runs ResolveCurrentVariableList once the XML entries have been added to
    ''' CurrentVariablesList.
    ''' </summary>
    Protected Overrides Sub FinalizeVariableGeneration()
        ResolveCurrentVariableList()
    End Sub

    Protected Overrides Sub PrepareToReadXMLFile()
        ' Calculated entries are gathered into a separate list first, because removing them inside
        ' the loop over CurrentVariablesList would change the collection while it is being
        ' enumerated.
        Dim li As List(Of VariableBase) = New List(Of VariableBase)
        For Each x In CurrentVariablesList
            If TypeOf (x) Is Calculated Then
                li.Add(x)
            End If
        Next
        For Each y In li
            CurrentVariablesList.Remove(y)
        Next
    End Sub

    Protected Overrides Sub ReadXMLFile()

    End Sub

    Protected Overrides Function CreateXMLRoot() As XElement
        Dim xe As XElement = New XElement("VariableScheme")
        xe.Add("")
        Return xe
    End Function

    Protected Overrides Sub SaveXMLFile()
        XMLRoot = CreateXMLRoot()
        ' Only this scheme's own Calculated entries are written, so entries read from a base
        ' scheme are not copied into this file, and a Nothing result from SaveXML is skipped.
        For Each x In CurrentVariablesList
            If TypeOf (x) Is Calculated AndAlso x.FromBaseScheme = False Then
                Dim xx As XElement = x.SaveXML(False, True)
                If (Not xx Is Nothing) Then
                    XMLRoot.Add(xx)
                End If
            End If
        Next
    End Sub

End Class
