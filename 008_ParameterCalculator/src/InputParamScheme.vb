''' <summary>
''' Loads and saves the user's input parameters as an editable scheme that shares the global
''' CurrentVariablesList. Before reading, every InputParameter is dropped from that list and fixed
''' lab defaults are added (origin, axes, coordinate system, floor plane and a 1 mm length). Each
''' XML child then becomes an InputParameter marked with whether it came from the base scheme.
''' Saving rebuilds the root and writes back only the input parameters that did not come from the
''' base scheme. After variable generation, the current trial's subject measurements are added when
''' a trial is loaded.
''' </summary>
Class InputParamScheme
    Inherits GlobalUtilities.Schemes.EditableItemBaseClass

    Public Sub New(ByVal n As String)
        MyBase.New(n)
    End Sub

    Public Overrides Function Clone(ByVal n As String) As Object
        Return New InputParamScheme(n)
    End Function

    Public Overrides Function GetExtension() As String
        Return ".InputParamScheme"
    End Function

    Protected Overrides Function GetFolderName() As String
        Return "InputParamSchemes"
    End Function

    Public Overrides Sub Initialize()
    End Sub

    Protected Overrides Function GetSchemeList() As GlobalUtilities.Schemes.SchemeList
        Return InputSchemeList
    End Function

    Protected Overrides Sub PrepareToReadXMLFile()
        ' Matches are collected first and removed in a second loop, so the list is never changed
        ' while its own For Each is running over it.
        Dim oldInputParams As New List(Of VariableBase)
        For Each p In CurrentVariablesList
            If TypeOf p Is InputParameter Then
                oldInputParams.Add(p)
            End If
        Next
        For Each v In oldInputParams
            CurrentVariablesList.Remove(v)
        Next

        CurrentVariablesList.Add(New DefaultParameter("Lab Origin", EParameterType.Inputs, LabOrigin))
        CurrentVariablesList.Add(New DefaultParameter("Lab X-Axis", EParameterType.Inputs, LabXAxis))
        CurrentVariablesList.Add(New DefaultParameter("Lab Y-Axis", EParameterType.Inputs, LabYAxis))
        CurrentVariablesList.Add(New DefaultParameter("Lab Z-Axis", EParameterType.Inputs, LabZAxis))
        ' The lab coordinate system is built from the same origin and X/Y axes as the entries
        ' above, as an XZ segment.
        CurrentVariablesList.Add(New DefaultParameter("Lab Coordinate System", EParameterType.Inputs, New Segment(LabOrigin, LabXAxis, LabYAxis, ESegmentType.XZ)))

        CurrentVariablesList.Add(New DefaultParameter("Floor Plane", EParameterType.Inputs, New Plane(LabOrigin, LabZAxis)))

        CurrentVariablesList.Add(New DefaultParameter("1mm", EParameterType.Inputs, New Length(1, "mm")))
    End Sub

    Protected Overrides Sub AddEntriesFromXML(ByRef xe As XElement, _
                                              ByVal bFromBaseScheme As Boolean)
        For Each al In xe.Elements
            Dim p = New InputParameter()
            p.ReadXML(al)
            ' This flag is what makes SaveXMLFile skip the entry, so base-scheme parameters are
            ' not copied into this scheme's own file.
            p.FromBaseScheme = bFromBaseScheme
            CurrentVariablesList.Add(p)
        Next
    End Sub

    Protected Overrides Sub ReadXMLFile()
    End Sub

    Protected Overrides Sub FinalizeVariableGeneration()
        If CurrentTrial IsNot Nothing Then
            CurrentTrial.AddCurrentSubjectMeasurementsToCurrentVariables()
        End If
    End Sub

    Protected Overrides Function CreateXMLRoot() As XElement
        Dim newRoot As XElement
        newRoot = New XElement("InputScheme")
        ' Adding an empty string gives the element text content, so it is written with separate
        ' start and end tags even when no parameters follow.
        newRoot.Add("")
        Return newRoot
    End Function

    Protected Overrides Sub SaveXMLFile()
        XMLRoot = CreateXMLRoot()
        For Each v In CurrentVariablesList
            If TypeOf v Is InputParameter AndAlso _
                    Not v.FromBaseScheme Then
                Dim al = v.SaveXML(False, True)
                If al IsNot Nothing Then
                    XMLRoot.Add(al)
                End If
            End If
        Next
    End Sub

End Class
