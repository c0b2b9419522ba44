Imports System.ComponentModel
Imports System.IO
Imports DataProviderLib

Imports GlobalUtilities
Imports SchemeWidget
Imports System.Xml.Linq
Imports MatrixLibrary


Public Class DialogBaseClass

    ''' <summary>
    ''' The numeric order must match GroupGetterDelegates. AddColumns maps a GroupFilter name to its
    ''' position in this enum and uses that position as the array index.
    ''' </summary>
    Protected Enum EDelegates
        FirstLetterWithoutContext = 0
        Group = 1
        VariableStringWithoutContext = 2
        DefaultValueType = 3
        TypeString = 4
    End Enum

    Private InitiallySelectedScheme As String = ""
    Protected MyList As List(Of BaseClassAllVariables)
    Private MyCurrentScheme As GlobalUtilities.Schemes.EditableItemBaseClass = Nothing

    'This is used to avoid calls to GUI update when we update the listviewitem...
    Protected MyUpdatingGUIElements As Boolean = False

    'Undo is done by storing an XElement snapshot and then just built a new variable object as the old
    Private MyUndoList As New List(Of XElement)
    Private MyRedoList As New List(Of XElement)

    Protected GroupGetterDelegates() As BrightIdeasSoftware.GroupKeyGetterDelegate = {
        New BrightIdeasSoftware.GroupKeyGetterDelegate(AddressOf FirstLetterWithoutContextGetter),
        New BrightIdeasSoftware.GroupKeyGetterDelegate(AddressOf GroupGetter),
        New BrightIdeasSoftware.GroupKeyGetterDelegate(AddressOf VariableStringWithoutContextGetter),
        New BrightIdeasSoftware.GroupKeyGetterDelegate(AddressOf DefaultValueTypeGetter),
        New BrightIdeasSoftware.GroupKeyGetterDelegate(AddressOf TypeStringGetter)}

    '==================================================================================
    'Events we can raise to the outside world
    '==================================================================================
    'This event occurs when we change something in the variable lists, either a change to the current variable
    'or adding a returning function or similar changes to the type of lists in schemes
    Friend Event UpdateSelection(ByRef selectedVariable As BaseClassAllVariables)
    Friend Event UpdateSchemeList(ByRef currentSelection As String, type As Globals.SchemeType)


    '==================================================================================

    Protected Overridable Sub DoUpdateGUIElements(ByRef SelectedObject As BaseClassAllVariables)

    End Sub

    Protected Overridable Function GetSchemeType() As Globals.SchemeType
        ' This value is passed with UpdateSchemeList unless overridden.
        Return Globals.SchemeType.Unknown
    End Function
    Public Property CurrentScheme As String
        Get
            ' The getter reports the loaded scheme, but the setter only records a name that
            ' MyBaseLoad applies later. Setting it after load has no effect until MyBaseLoad runs
            ' again.
            If MyCurrentScheme Is Nothing Then
                Return ""
            Else
                Return MyCurrentScheme.ToString()
            End If
        End Get
        Set(value As String)
            InitiallySelectedScheme = value
        End Set
    End Property


    ''' <summary>
    ''' This function needs to be overridden in order to get setup configured. It returns a pointer to the 
    ''' list of Schemes which is needed
    ''' </summary>
    Protected Overridable Function GetSchemeList() As GlobalUtilities.Schemes.SchemeList
        ' SW_NewScheme dereferences this result, so a derived class must override it.
        Return Nothing
    End Function

    Public Overridable Sub Initialize()
    End Sub

    Protected Function FirstLetterWithoutContextGetter(ByVal GroupKey As Object) As String
        Dim s As String = CType(GroupKey, BaseClassAllVariables).Label
        s = If(String.IsNullOrEmpty(s), "?", s)
        Dim ns As String = Globals.GetNameWithoutContext(s)
        ' Leading underscores and dashes are skipped. For example, "_-speed" groups under "S". If
        ' nothing is left, the first letter of the full label is used, and an empty label groups
        ' under "?".
        While Not String.IsNullOrEmpty(ns) AndAlso (ns(0) = "_"c Or ns(0) = "-"c)
            ns = ns.Substring(1)
        End While
        If Not String.IsNullOrEmpty(ns) Then
            Return ns.Substring(0, 1).ToUpper()
        End If
        Return s.Substring(0, 1).ToUpper
    End Function

    Protected Function GroupGetter(ByVal GroupKey As Object) As String
        Return CType(GroupKey, BaseClassAllVariables).Group
    End Function

    Protected Function DefaultValueTypeGetter(ByVal GroupKey As Object) As String
        ' Casts to Calculated, so this grouping fails for any other item type.
        Return (CType(GroupKey, Calculated)).GetDefaultValue.GetType.Name
    End Function

    Protected Function VariableStringWithoutContextGetter(ByVal GroupKey As Object) As String
        Dim s As String = CType(GroupKey, BaseClassAllVariables).VariableString
        Dim ns As String = Globals.GetNameWithoutContext(s)
        ' Drops everything from the first "(" onward, so "Angle(Left)" groups as "Angle". A "(" at
        ' position 0 keeps the whole string.
        Dim i As Integer = ns.IndexOf("("c)
        If i > 0 Then
            Return ns.Substring(0, i)
        Else
            Return ns
        End If
    End Function

    Protected Function TypeStringGetter(ByVal GroupKey As Object) As String
        Return CType(GroupKey, BaseClassAllVariables).TypeString
    End Function

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddColumns()

    End Sub

    Public Overridable Sub LabelClicked(ByVal labelText As String)

    End Sub


    '========================================================================================================
    'Override functions, must set this up in the derived class
    '========================================================================================================

    ''' <summary>
    ''' This function needs to be overridden or else the core stuff will not work
    ''' </summary>
    Protected Overridable Function AddObjectToList(ByRef obj As BaseClassAllVariables, IncludeAll As Boolean) As Boolean
        ' The base returns False, so without an override every list and export is empty.
        Return False
    End Function

    ''' <summary>
    ''' This function is used in order to save/and retrieve the columns used (and their widths) in this list
    ''' </summary>
    Protected Overridable Function GetListStateRegKey() As String
        Return Nothing
    End Function

    Protected Overridable Function CreateNewItem(ByVal bCopy As Boolean) As BaseClassAllVariables
        ' Also used by GetSelectedObject and by undo to rebuild removed items.
        Return Nothing
    End Function

    Protected Overridable Function GetLabelTextBox() As TextBox
        ' Returning Nothing skips focusing a label after Add.
        Return Nothing
    End Function

    Protected Overridable Sub SetEnabledStatus()
        AddBtn.Enabled = SW.IsEditing
        RemoveBtn.Enabled = IsSelectionEditable()
        CopyBtn.Enabled = HasSelection()
        MirrorBtn.Enabled = HasSelection()
        BaseSchemeCombo.Enabled = SW.IsEditing
        ' The scheme selector is locked while editing, so the scheme cannot be switched in the
        ' middle of an edit.
        SW.Enabled = Not SW.IsEditing
        AnnotationsTB.Enabled = SW.IsEditing
    End Sub

    Protected Sub UpdateGUIElements(ByRef SelectedObject As BaseClassAllVariables)
        'Only change enablestatus if this is changed in configuration
        If SelectedObject.FromBaseScheme Then
            SetEnabledStatus()
        End If
        ' Setting the flag suppresses undo recording and list refreshes triggered by the control
        ' changes below. Setting AnnotationsTB.Text also fires its TextChanged handler, which
        ' writes the same text back to the item.
        MyUpdatingGUIElements = True
        DoUpdateGUIElements(SelectedObject)
        AnnotationsTB.Text = SelectedObject.Annotations
        MyUpdatingGUIElements = False
    End Sub


    Protected Sub AddColumns()

        Me.SuspendLayout()

        'Now it is time to check the file to see if there is and info stored 
        Dim xeDefn As XElement = XMLDefs.ConfigDialogDefinitionXML.Element(Me.GetType.Name)

        If xeDefn IsNot Nothing Then
            If xeDefn.Elements("Columns").Elements().Count > 0 Then
                'Create the array which we will use for the addition to the MyListView Columns
                Dim vColumns(xeDefn.Elements("Columns").Elements().Count - 1) As ColumnHeader

                For i As Integer = 0 To xeDefn.Elements("Columns").Elements().Count - 1
                    'Create a new column obj
                    Dim xeC As XElement = xeDefn.Elements("Columns").Elements().ElementAt(i)
                    Dim newC As BrightIdeasSoftware.OLVColumn = New BrightIdeasSoftware.OLVColumn()

                    'Add it in our list of columns we will add
                    vColumns(i) = newC

                    'Also add it in the list of all columns
                    MyListView.AllColumns.Add(newC)

                    'The AspectName needs to be equal to the Name of the element - we use this for sorting
                    newC.AspectName = xeC.Name.LocalName

                    'The column text - default just ? if not given
                    newC.Text = Utils.GetString(xeC.@Text, "?")

                    'Default width
                    newC.Width = Utils.GetInteger(xeC.@Width, 100)

                    'Last column should most commonly fill the space...
                    newC.FillsFreeSpace = Utils.GetBoolean(xeC.@FillsSpace, False)

                    'Set Groupable to true if not declared otherwise
                    newC.Groupable = Utils.GetBoolean(xeC.@Groupable, True)

                    'Set Max and Min widths
                    newC.MaximumWidth = newC.Width * 2
                    ' With Width 100 the column can range from 50 to 200. CInt rounds half to
                    ' even, so Width 101 gives a minimum of 50.
                    newC.MinimumWidth = CInt(newC.Width / 2)

                    'Find out if the column needs own group filter
                    Dim ValidValues() As String = [Enum].GetNames(GetType(EDelegates))
                    ' GroupFilter is matched to an enum name case-sensitively. A missing or
                    ' unknown name gives -1, and the column keeps the list's default grouping.
                    Dim index As Integer = Array.IndexOf(ValidValues, Utils.GetString(xeC.@GroupFilter, ""))
                    If index >= 0 Then
                        newC.GroupKeyGetter = GroupGetterDelegates(index)
                    End If


                Next

                'And now add the new columns
                MyListView.Columns.AddRange(vColumns)
            End If
        End If
        Me.ResumeLayout(True)

    End Sub


    '=============================================================================================================================
    'Base class functionality, this is used to set up the lists and schemes, orverriding functions needs to be called in teh derived class
    '=============================================================================================================================

    Protected Sub MyBaseLoad(ByRef list As List(Of BaseClassAllVariables), ByRef SchemeList As GlobalUtilities.Schemes.SchemeList, ByRef DefaultScheme As GlobalUtilities.Schemes.EditableItemBaseClass)
        MyList = list
        SW.Initialize(SchemeList, DefaultScheme, "")
        If Not String.IsNullOrEmpty(InitiallySelectedScheme) Then
            'If there is a passed scheme name, then use that
            SW.SelectedItem = InitiallySelectedScheme
        Else
            'Else use the default scheme selected
            SW.SelectedItem = DefaultScheme.GetName
        End If

    End Sub

    Private Sub AddBtn_Click(sender As Object, e As EventArgs) Handles AddBtn.Click
        AddNewItem(False)
    End Sub
    Private Sub AddNewItem(ByVal bCopy As Boolean)
        Dim obj As BaseClassAllVariables = GetSelectedObject()

        Dim newObj As BaseClassAllVariables = CreateNewItem(bCopy)
        MyList.Add(newObj)
        MyListView.AddObject(newObj)
        MyListView.SelectedObject = newObj
        MyListView.EnsureModelVisible(newObj)

        ' The "Empty" half records the item that was selected before the add. Undoing the add
        ' removes the new item and reselects that one.
        Me.MyUndoList.Add(New XElement("Empty", New XAttribute("ID", If(obj Is Nothing, 0, obj.ID))))
        Me.MyUndoList.Add(newObj.SaveXML(True, True))
        Me.MyRedoList.Clear()
        UndoBtn.Enabled = True
        RedoBtn.Enabled = False
        Dim lbl As TextBox = GetLabelTextBox()
        If lbl IsNot Nothing Then
            lbl.SelectAll()
            lbl.Focus()
        End If


    End Sub

    Private Sub RemoveBtn_Click(sender As Object, e As EventArgs) Handles RemoveBtn.Click
        Dim obj As BaseClassAllVariables = GetSelectedObject()
        'Do the dependency check
        Dim sDepends As String = ""
        ' Removal is refused while any other item depends on this one, so references are never
        ' left dangling.
        For i As Integer = 0 To MyList.Count - 1
            If Not MyList(i) Is obj Then
                If MyList(i).DependsOn(obj) Then
                    sDepends &= "- " + MyList(i).Label + vbCrLf
                End If
            End If
        Next
        If Not String.IsNullOrEmpty(sDepends) Then
            sDepends = "These depend on " + obj.Label + ":" + vbCrLf + sDepends
            sDepends &= vbCrLf + "Please remove dependent items first"
            MessageBox.Show(sDepends, "Cannot remove", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MyListView.RemoveObject(obj)
            For i As Integer = 0 To MyList.Count - 1
                ' Matches by reference, not by equality, so only this exact object is removed.
                If MyList(i) Is obj Then
                    MyList.RemoveAt(i)
                    Exit For
                End If

            Next
            'update undo list
            Me.MyUndoList.Add(obj.SaveXML(True, True))
            ' This "Empty" has no ID, so redoing a removal leaves nothing selected. Undoing it
            ' recreates the item from the snapshot above.
            Me.MyUndoList.Add(New XElement("Empty"))
            Me.MyRedoList.Clear()
            UndoBtn.Enabled = True
            RedoBtn.Enabled = False

        End If

    End Sub

    Private Sub CopyBtn_Click(sender As Object, e As EventArgs) Handles CopyBtn.Click
        AddNewItem(True)
    End Sub

    Private Sub MirrorBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MirrorBtn.Click
        Dim s As BaseClassAllVariables = Me.GetSelectedObject
        s.Mirror()
        ' Clearing and then resetting the selection forces SelectedIndexChanged, so the detail
        ' controls reload the mirrored values.
        MyListView.SelectedObject = Nothing
        MyListView.SelectedObject = s
        MyListView.RefreshSelectedObjects()
    End Sub

    Protected Function HasSelection() As Boolean
        ' And evaluates both sides, so SelectedObject is read even when not editing.
        Return SW.IsEditing And MyListView.SelectedObject IsNot Nothing
    End Function

    Protected Function IsSelectionEditable() As Boolean
        If (Not SW.IsEditing) OrElse (MyListView.SelectedObject Is Nothing) Then
            Return False
        Else
            'Only return true if config does not say otherwise
            Return Not CType(MyListView.SelectedObject, BaseClassAllVariables).FromBaseScheme
        End If
    End Function


    Protected Function GetSelectedObject() As BaseClassAllVariables
        ' When there is not exactly one selection, this returns a fresh item from CreateNewItem
        ' that is not in MyList.
        If MyListView.SelectedIndices.Count = 1 Then
            Return CType(MyListView.SelectedObject, BaseClassAllVariables)
        Else
            Return CreateNewItem(False)
        End If
    End Function

    Private Sub SW_UpdateGUI(sender As Object, e As EventArgs) Handles SW.UpdateGUI
        RaiseEvent UpdateSchemeList(SW.SelectedItem, GetSchemeType())
        SetEnabledStatus()
    End Sub

    Private Sub ClearUndoRedo()
        Me.MyUndoList.Clear()
        Me.MyRedoList.Clear()
        UndoBtn.Enabled = False
        RedoBtn.Enabled = False
    End Sub

    Private Sub SW_NewScheme(sender As Object, e As NewSchemeEventArgs) Handles SW.NewScheme
        ' The scheme must be loaded and its variables generated before the list is rebuilt,
        ' because UpdateListView reads MyList.
        MyCurrentScheme = GetSchemeList.GetScheme(SW.SelectedItem)
        MyCurrentScheme.Load()
        MyCurrentScheme.GenerateVariablesFromXMLFile()
        SetEnabledStatus()
        UpdateListView()
        UpdateListViewSelection()
        ' Existing snapshots belong to the previous scheme's items, so they are discarded.
        ClearUndoRedo()
        'Reset base scheme combo
        BaseSchemeCombo.Items.Clear()
        ' The empty entry stands for "no base scheme". The current scheme is left out so it cannot
        ' use itself as a base.
        BaseSchemeCombo.Items.Add("")
        For Each Item As String In SW.GetNonselectedSchemes()
            BaseSchemeCombo.Items.Add(Item)
        Next
        ' Setting the index fires SelectedIndexChanged. That handler finds the name unchanged and
        ' skips regenerating. A base name not in the list gives -1, which means no selection.
        BaseSchemeCombo.SelectedIndex = BaseSchemeCombo.Items.IndexOf(MyCurrentScheme.MyBaseScheme)
    End Sub

    Protected Sub UpdateListView()
        Dim TmpModel As Object = MyListView.SelectedObject
        MyListView.ClearObjects()
        Dim l As New List(Of BaseClassAllVariables)
        For Each o As BaseClassAllVariables In MyList
            ' Only items the derived class accepts with IncludeAll False are shown. The export
            ' uses True.
            If AddObjectToList(o, False) Then
                l.Add(o)
            End If
        Next
        MyListView.AddObjects(l)
        ' The previously selected model is restored so a rebuild does not lose the user's place.
        If TmpModel IsNot Nothing Then
            MyListView.SelectedObject = TmpModel
        End If

    End Sub

    Protected Sub SortListView()
        MyListView.Sort()
    End Sub

    Protected Sub RefreshListView(bUpdateSelection As Boolean)
        ' Refreshes requested while UpdateGUIElements is filling controls are ignored.
        If MyUpdatingGUIElements Then Exit Sub
        Try
            If MyListView.SelectedObject Is Nothing Then Exit Sub
            MyListView.RefreshSelectedObjects()
            If bUpdateSelection Then
                'Selection functions should set the name of the Default Value used in the condition to be
                'used if ever a refresh should happen, the lines below will then check if this has happened
                'and sort the listview so that the current item goes on top.
                'We need to check that the name of the Default Value of the parent is not the same as the the
                'Default Value used if a refresh should happen (set in the Static Field!!)

                Static ReferenceTag As String = ""
                ' ReferenceTag is a Static local, so it keeps its value between calls for this
                ' instance. The list is re-sorted only when the selected item's default value name
                ' differs from the last one seen.
                If CType(MyListView.SelectedObject, BaseClassAllVariables).GetDefaultValue.Name <> ReferenceTag Then
                    'OK, we found the item
                    'Update status
                    ReferenceTag = CType(MyListView.SelectedObject, BaseClassAllVariables).GetDefaultValue.Name
                    'Sort the list
                    MyListView.Sort()
                End If
                RaiseEvent UpdateSelection(MyListView.SelectedObject)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    Private Sub MyListView_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MyListView.SelectedIndexChanged
        UpdateListViewSelection()
    End Sub
    Private Sub UpdateListViewSelection()
        SetEnabledStatus()

        If MyListView.SelectedObject IsNot Nothing Then
            'Get the object corresponding to the selected item, update gui, and raise event
            Dim obj As BaseClassAllVariables = GetSelectedObject()
            UpdateGUIElements(obj)
            RaiseEvent UpdateSelection(MyListView.SelectedObject)
        Else
            RaiseEvent UpdateSelection(Nothing)
        End If

    End Sub

    Private Sub MyListView_AfterSorting(sender As Object, e As BrightIdeasSoftware.AfterSortingEventArgs) Handles MyListView.AfterSorting
        If MyListView.SelectedObject IsNot Nothing Then
            MyListView.EnsureModelVisible(MyListView.SelectedObject)
        End If
    End Sub

    Private Sub ExportBtn_Click(sender As Object, e As EventArgs) Handles ExportBtn.Click

        Try
            ' start excel and get application object 
            Dim ExcelApp As New Microsoft.Office.Interop.Excel.Application
            ' add a new workbook and refer to its first sheet 
            Dim mySheet As Microsoft.Office.Interop.Excel.Worksheet =
                CType(ExcelApp.Workbooks.Add.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)


            'This is first iteration to get the number of items in the list
            Dim nrItems As Integer = 0
            For Each o As BaseClassAllVariables In Me.MyList
                If Me.AddObjectToList(o, True) Then
                    'Nr variables +1 for heading
                    nrItems += 1
                End If
            Next

            Dim row As Integer = 0
            Dim excelArray(,) As Object = Nothing
            For Each o As BaseClassAllVariables In Me.MyList
                If Me.AddObjectToList(o, True) Then
                    If excelArray Is Nothing Then
                        ' The array is (nrItems + 1) x 4, indices 0..nrItems and 0..3. For
                        ' example, 10 items give an 11 x 4 block written to A1:D11. It is
                        ' allocated only when at least one item qualifies, so an empty scheme
                        ' opens a blank sheet.
                        ReDim excelArray(nrItems, 3)
                    End If
                    ' row is passed ByRef so the override can advance it as it fills rows.
                    ExportSchemeToExcel(row, o, excelArray)
                End If
            Next
            If excelArray IsNot Nothing Then
                'Finally, fill the data
                mySheet.Range(mySheet.Cells(1, 1).address(),
                              mySheet.Cells(excelArray.GetLength(0), excelArray.GetLength(1)).address()).Value = excelArray

            End If
            mySheet.Columns.AutoFit()
            ' Gives control of the new workbook to the user, so Excel stays open after this method
            ' returns.
            ExcelApp.UserControl = True
            ExcelApp.Visible = True

        Catch ex As Exception
            ' 0x80040154 is the COM "class not registered" error, raised when the Excel
            ' application object cannot be created.
            If ex.Message.Contains("0x80040154") Then
                MessageBox.Show("Failed to launch Excel. Is Microsoft Office 2013 or later installed?", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show("Error: " & ex.Message, "Export Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try


    End Sub

    Protected Overridable Sub ExportSchemeToExcel(ByRef row As Integer, ByRef p As BaseClassAllVariables, ByRef excelArray As Object(,))

    End Sub

    Private Sub MyListView_FormatRow(sender As Object, e As BrightIdeasSoftware.FormatRowEventArgs) Handles MyListView.FormatRow
        With CType(e.Model, BaseClassAllVariables)
            ' NotFound takes precedence, so an inherited item that is not found is still shown in
            ' red.
            If .NotFound Then
                'Color item in red
                e.Item.ForeColor = Color.Red
            ElseIf .FromBaseScheme Then
                'Color it gray if it is not from this scheme, but from the base scheme
                e.Item.ForeColor = Color.DarkGray
            End If
        End With

    End Sub

    Private Sub BaseSchemeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BaseSchemeCombo.SelectedIndexChanged
        Dim s As String = TryCast(BaseSchemeCombo.SelectedItem, String)
        If s Is Nothing Then Exit Sub
        ' Regenerating is costly and resets the list, so it runs only on a real change of base
        ' scheme.
        If Not (MyCurrentScheme.MyBaseScheme = s) Then
            MyCurrentScheme.MyBaseScheme = CType(BaseSchemeCombo.SelectedItem, String)
            MyCurrentScheme.GenerateVariablesFromXMLFile()
            UpdateListView()
        End If
    End Sub

    Private Sub SelectObject(ID As Integer)
        For Each v As BaseClassAllVariables In MyList
            If v.ID = ID Then
                ' As in Mirror, clearing first forces a selection change event even when v is
                ' already selected.
                MyListView.SelectedObject = Nothing
                MyListView.SelectedObject = v
                MyListView.RefreshSelectedObjects()
                MyListView.EnsureModelVisible(v)
                Exit For
            End If
        Next
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
        ' Calls the handlers directly, so the shortcuts work regardless of the buttons' Enabled
        ' state. The handlers check the list counts themselves.
        If e.Control AndAlso e.KeyCode = Keys.Z Then
            UndoBtn_Click(Nothing, Nothing)
        ElseIf e.Control AndAlso e.KeyCode = Keys.Y Then
            RedoBtn_Click(Nothing, Nothing)

        End If
        MyBase.OnPreviewKeyDown(e)
    End Sub

    ''' <summary>
    ''' Applies one undo or redo step. If the source side is "Empty", the item is rebuilt from the
    ''' target snapshot. If the target side is "Empty", the item with the source ID is removed, and
    ''' the item named by the target ID, if any, is reselected. Otherwise the existing item with the
    ''' target ID is reloaded in place.
    ''' </summary>
    Private Sub ActivateXE(ByRef fromXE As XElement, ByRef toXE As XElement)
        If fromXE.Name.LocalName = "Empty" Then
            'It was empty on that side, so we must initiate something
            Dim obj As BaseClassAllVariables = CreateNewItem(False)

            ' The ID is taken from the snapshot so that older undo pairs that refer to this item
            ' still find it after it is recreated.
            obj.ID = toXE.@ID
            obj.ReadXML(toXE)
            obj.ResolveXML(Globals.CurrentVariablesList)
            MyList.Add(obj)
            MyListView.AddObject(obj)
            SelectObject(obj.ID)
            Exit Sub
        ElseIf toXE.Name.LocalName = "Empty" Then
            'Remove item here
            For Each obj In Me.MyList
                If obj.ID = Utils.GetInteger(fromXE.@ID, 0) Then
                    ' Exit For right after Remove is required, because continuing a For Each over
                    ' a list that has just changed throws.
                    Me.MyList.Remove(obj)
                    Me.MyListView.RemoveObject(obj)
                    Exit For
                End If
            Next
            If toXE.@ID IsNot Nothing Then
                SelectObject(CType(toXE.@ID, Integer))
            End If
        Else
            'We have a proper object, find it and activate it
            For Each o As BaseClassAllVariables In MyList
                If o.ID = Utils.GetInteger(toXE.@ID, 0) Then
                    o.ReadXML(toXE)
                    o.ResolveXML(Globals.CurrentVariablesList)
                    UpdateListView()
                    SelectObject(o.ID)
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Compares attributes in both directions and child elements by position, recursively. Element
    ''' names and text content are not compared, so &lt;A x="1"/&gt; and &lt;B x="1"/&gt; count as
    ''' equal, while reordered children do not.
    ''' </summary>
    Private Function XElementsAreEqual(ByVal xe1 As XElement, ByVal xe2 As XElement) As Boolean
        For Each xa In xe1.Attributes
            If xe2.Attribute(xa.Name) Is Nothing OrElse xa.Value <> CType(xe2.Attribute(xa.Name), String) Then
                Return False
            End If
        Next
        For Each xa In xe2.Attributes
            If xe1.Attribute(xa.Name) Is Nothing Then
                Return False
            End If
        Next
        If xe1.Elements.Count = xe2.Elements.Count Then
            For i As Integer = 0 To xe1.Elements.Count - 1
                If Not XElementsAreEqual(xe1.Elements.ElementAt(i), xe2.Elements.ElementAt(i)) Then
                    Return False
                End If
            Next
            Return True
        End If

        Return False
    End Function

    Protected Sub UpdateUndo(ByVal prevXE As XElement, ByVal currXE As XElement)
        ' Skipped while controls are being filled from the selected item, so that loading an item
        ' never creates an undo step.
        If MyUpdatingGUIElements Then Exit Sub
        'Update undo/redo list if new content
        If Not XElementsAreEqual(prevXE, currXE) Then
            'Push new in undolist
            Me.MyUndoList.Add(prevXE)
            Me.MyUndoList.Add(currXE)
            Me.MyRedoList.Clear()
            UndoBtn.Enabled = Me.MyUndoList.Count > 0
            RedoBtn.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Undo entries are always pushed in pairs (before, after), so a non-empty list holds at least
    ''' two items. Undo replays the pair backwards by activating "before" over "after". An "Empty"
    ''' element on either side means the item did not exist in that state.
    ''' </summary>
    Private Sub UndoBtn_Click(sender As Object, e As EventArgs) Handles UndoBtn.Click
        'Take the two last items in the undo list, put them in the redo list
        If Me.MyUndoList.Count > 0 Then
            Dim BeforeElement As XElement = MyUndoList.Item(MyUndoList.Count - 2)
            Dim AfterElement As XElement = MyUndoList.Item(MyUndoList.Count - 1)
            Me.MyUndoList.Remove(AfterElement)
            Me.MyUndoList.Remove(BeforeElement)
            Me.MyRedoList.Add(BeforeElement)
            Me.MyRedoList.Add(AfterElement)
            UndoBtn.Enabled = Me.MyUndoList.Count <> 0
            RedoBtn.Enabled = Me.MyRedoList.Count <> 0
            ActivateXE(AfterElement, BeforeElement)
        End If

    End Sub

    Private Sub RedoBtn_Click(sender As Object, e As EventArgs) Handles RedoBtn.Click
        'Take the two last items in the redo list, put them in the undo list
        If Me.MyRedoList.Count > 0 Then
            Dim BeforeElement As XElement = MyRedoList.Item(MyRedoList.Count - 2)
            Dim AfterElement As XElement = MyRedoList.Item(MyRedoList.Count - 1)
            Me.MyRedoList.Remove(AfterElement)
            Me.MyRedoList.Remove(BeforeElement)
            Me.MyUndoList.Add(BeforeElement)
            Me.MyUndoList.Add(AfterElement)
            UndoBtn.Enabled = Me.MyUndoList.Count <> 0
            RedoBtn.Enabled = Me.MyRedoList.Count <> 0
            ActivateXE(BeforeElement, AfterElement)
        End If
    End Sub

    Private Sub CommentsTB_TextChanged(sender As Object, e As EventArgs) Handles AnnotationsTB.TextChanged
        Dim v As BaseClassAllVariables = TryCast(MyListView.SelectedObject, BaseClassAllVariables)
        If v Is Nothing Then Exit Sub
        v.Annotations = AnnotationsTB.Text
    End Sub

    Private Sub MyListView_CellToolTipShowing(sender As Object, e As BrightIdeasSoftware.ToolTipShowingEventArgs) Handles MyListView.CellToolTipShowing
        Dim v As BaseClassAllVariables = TryCast(e.Model, BaseClassAllVariables)
        If v Is Nothing Then Exit Sub
        e.Title = v.Label
        ' Annotations, when present, replace the description in the tooltip.
        e.Text = If(String.IsNullOrEmpty(v.Annotations), v.Description, v.Annotations)
    End Sub
End Class
