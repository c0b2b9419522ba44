' Defines a parameter scheme that is kept as an XML file in its own folder and fills the shared
' Globals.ParamList when read. Loading first clears that list. It then turns each
' CalculatedParameter element into a CalculatedParam and expands each other selected element into
' GroupParam and RatioParam entries, one set per selected component and per function. Saving
' rewrites only the CalculatedParameter elements of the stored XML from the current list and
' leaves the other elements in place.
Imports GlobalUtilities

Friend Class ParamScheme
	Inherits Schemes.EditableItemBaseClass

	Public Sub New(ByVal n As String)
		MyBase.New(n)
	End Sub

	Public Overrides Function Clone(ByVal n As String) As Object
		Return New ParamScheme(n)
	End Function

	Public Overrides Function GetExtension() As String
		Return ".ParamScheme"
	End Function

	Protected Overrides Function GetFolderName() As String
		Return "ParamSchemes"
	End Function

	Public Overrides Sub Initialize()
		'nothing to do
	End Sub

	Protected Overrides Function GetSchemeList() As Schemes.SchemeList
		Return Globals.ParamSchemeList
	End Function

	''' <summary>
	''' Clearing the shared list here makes entries read afterwards replace its previous contents
	''' instead of adding to them.
	''' </summary>
	Protected Overrides Sub PrepareToReadXMLFile()
		Globals.ParamList.Clear()
	End Sub

	''' <summary>
	''' bFromBaseScheme is copied onto every parameter created here, and SaveXMLFile later uses that
	''' flag to keep base-scheme entries out of the saved file.
	''' </summary>
	Protected Overrides Sub AddEntriesFromXML(ByRef xe As XElement, ByVal bFromBaseScheme As Boolean)
		For Each e As XElement In xe.Elements

			If e.Name.LocalName = "CalculatedParameter" Then
				'calculated parameter
				Dim p As New CalculatedParam
				p.ReadXML(e)
				p.FromBaseScheme = bFromBaseScheme
				Globals.ParamList.Add(p)
			Else
				'grouped parameters
				If GetBoolean(e.@Selected, True) Then

					' A group element marked unselected is skipped, since Selected defaults to
					' true. The variable names are the side identifier followed by the element
					' name, so a LeftIdentifier of L on an element named Angle looks up LAngle.
					Dim left As String = GetString(e.@LeftIdentifier, "")
					Dim right As String = GetString(e.@RightIdentifier, "")

					Dim pl As VariableBase = Globals.GetVariable(left + e.Name.LocalName, "Param scheme error: ")
					Dim pr As VariableBase = Globals.GetVariable(right + e.Name.LocalName, "Param scheme error: ")

					' The position i of a component among the Components children becomes its
					' EVectorComponents value, so their order in the XML must match the enum; a
					' component counts only when Selected is explicitly true.
					For i As Integer = 0 To e.Elements("Components").Elements.Count - 1
						Dim c As XElement = e.Elements("Components").Elements.ElementAt(i)
						If GetBoolean(c.@Selected, False) Then

							For Each f As XElement In e.Elements("Functions").Elements

								' A missing side attribute means Ipsi, which takes the event from
								' the output's own side; any other value takes it from the
								' opposite side, as the left and right branches below mirror.
								Dim eventASide As Globals.EnumThisOrOpposite = CType(GetEnum(f.@EventASide, GetType(Globals.EnumThisOrOpposite), Globals.EnumThisOrOpposite.Ipsi), Globals.EnumThisOrOpposite)
								Dim eventBSide As Globals.EnumThisOrOpposite = CType(GetEnum(f.@EventBSide, GetType(Globals.EnumThisOrOpposite), Globals.EnumThisOrOpposite.Ipsi), Globals.EnumThisOrOpposite)

								Dim eventA As String = GetString(f.@EventA, "")
								Dim eventB As String = GetString(f.@EventB, "")

								Dim outleft As GroupParam = Nothing
								Dim outright As GroupParam = Nothing
								'left output

								If e.Element("Output").Element(Globals.EnumSide.Left.ToString) IsNot Nothing Then
									outleft = New GroupParam
									If eventASide = Globals.EnumThisOrOpposite.Ipsi Then
										outleft.MyEvents(0) = Globals.GetEvent(Globals.EnumSide.Left, eventA)
									Else
										outleft.MyEvents(0) = Globals.GetEvent(Globals.EnumSide.Right, eventA)
									End If
									If eventBSide = Globals.EnumThisOrOpposite.Ipsi Then
										outleft.MyEvents(1) = Globals.GetEvent(Globals.EnumSide.Left, eventB)
									Else
										outleft.MyEvents(1) = Globals.GetEvent(Globals.EnumSide.Right, eventB)
									End If
									outleft.MyFunction = BaseParamFunction.GetFunction(GetString(f.@Name, ""))
									outleft.MyVariables(0) = pl
									outleft.MyComponents(0) = CType(i, Globals.EVectorComponents)
									outleft.MyStartEvent = UnknownEvent.Unknown
									outleft.MyEndEvent = UnknownEvent.Unknown
									outleft.OutputUnit = GetString(f.@Unit, "")
									' For a component element named X and a Token attribute T, the
									' label is Left_X_T.
									outleft.Label = String.Concat(Globals.EnumSide.Left.ToString, "_", c.Name.LocalName, "_", GetString(f.@Token, ""))
									outleft.FromBaseScheme = bFromBaseScheme
									Globals.ParamList.Add(outleft)
								End If

								'right output
								If e.Element("Output").Element(Globals.EnumSide.Right.ToString) IsNot Nothing Then
									outright = New GroupParam
									If eventASide = Globals.EnumThisOrOpposite.Ipsi Then
										outright.MyEvents(0) = Globals.GetEvent(Globals.EnumSide.Right, eventA)
									Else
										outright.MyEvents(0) = Globals.GetEvent(Globals.EnumSide.Left, eventA)
									End If
									If eventBSide = Globals.EnumThisOrOpposite.Ipsi Then
										outright.MyEvents(1) = Globals.GetEvent(Globals.EnumSide.Right, eventB)
									Else
										outright.MyEvents(1) = Globals.GetEvent(Globals.EnumSide.Left, eventB)
									End If
									outright.MyFunction = BaseParamFunction.GetFunction(GetString(f.@Name, ""))
									outright.MyVariables(0) = pr
									outright.MyComponents(0) = CType(i, Globals.EVectorComponents)
									outright.MyStartEvent = UnknownEvent.Unknown
									outright.MyEndEvent = UnknownEvent.Unknown
									outright.OutputUnit = GetString(f.@Unit, "")
									outright.Label = String.Concat(Globals.EnumSide.Right.ToString, "_", c.Name.LocalName, "_", GetString(f.@Token, ""))
									outright.FromBaseScheme = bFromBaseScheme
									Globals.ParamList.Add(outright)
								End If

								If e.Element("Output").Element(Globals.EnumSide.Ratio.ToString) IsNot Nothing Then
									' outleft or outright is still Nothing when that side's output
									' is not enabled, and it is passed to RatioParam as it is.
									Dim ratio As New RatioParam(outleft, outright)
									ratio.FromBaseScheme = bFromBaseScheme
									Globals.ParamList.Add(ratio)
								End If
							Next
						End If
					Next

				End If
			End If
		Next
	End Sub

	Protected Overrides Sub ReadXMLFile()
		'nothing to do
	End Sub

	Protected Overrides Function CreateXMLRoot() As XElement
		Dim x As New XElement("ParamScheme")
		x.Add("")
		Return x
	End Function

	''' <summary>
	''' Only CalculatedParameter elements are replaced; group definitions already in the root stay
	''' as they were loaded.
	''' </summary>
	Protected Overrides Sub SaveXMLFile()
		If xmlroot Is Nothing Then
			xmlroot = CreateXMLRoot()
		End If

		'remove all components (= CalculatedParameter)
		Dim l = From p In xmlroot.Descendants("CalculatedParameter")
				Select p
		' Removes from the last index down, because the query is re-evaluated on each access, and
		' removing from the end keeps the lower indices on the same elements.
		For i As Integer = l.Count - 1 To 0 Step -1
			l(i).Remove()
		Next

		'add all calculated parameters
		For Each e As BaseClassAllVariables In Globals.ParamList
			' Entries for which SaveXML returns Nothing, and those of the base scheme, are not written.
			Dim x = e.SaveXML(False, True)
			If x IsNot Nothing AndAlso Not e.FromBaseScheme Then
				xmlroot.Add(x)
			End If
		Next
	End Sub

End Class
