Option Explicit On
Imports System.IO
Imports GlobalUtilities.Schemes

Public Class SchemeWidgetClass

#Region "EventHandler"
    'Define a new UserControl event that must be implemented
    ' by users of this compound control

    Public Event UpdateGUI(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Public Event NewScheme(ByVal sender As System.Object, ByVal e As NewSchemeEventArgs)
    Public Event SaveScheme(ByVal sender As System.Object, ByVal e As System.EventArgs)

#End Region

#Region "MemberVariables"

    Private MySchemeList As SchemeList
    Private DefaultItem As EditableItemBaseClass
    Private LastChosenItem As EditableItemBaseClass
#End Region

#Region "Methods"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Only the drop-down, New and Delete follow this flag. Edit and Save keep their own state, and
    ''' the getter reports the drop-down alone.
    ''' </summary>
    Public Property Enabled As Boolean
        Get
            Return DropDown.Enabled
        End Get
        Set(ByVal value As Boolean)
            DropDown.Enabled = value
            NewBtn.Enabled = value
            DeleteBtn.Enabled = value

        End Set
    End Property

    ''' <summary>
    ''' Returns true if widget is being edited
    ''' </summary>
    Public ReadOnly Property IsEditing() As Boolean
        Get
            ' Editing is defined by Save being enabled. Naming a new scheme disables Save, so
            ' typing a name does not count as editing.
            Return SaveBtn.Enabled

        End Get
    End Property

    Public Property SelectedItem As String
        Get
            If DropDown.SelectedIndex >= 0 Then
                Return CStr(DropDown.SelectedItem)
            Else
                Return ""
            End If
        End Get
        Set     'One way to set item, be aware as it is a public function but variables come through as strings
            ' An unknown name falls back to the first entry, and an empty list clears the
            ' selection, so the setter never throws on a bad name.
            If DropDown.Items.IndexOf(value) >= 0 Then
                DropDown.SelectedItem = value
            ElseIf (DropDown.Items.Count > 0) Then
                DropDown.SelectedIndex = 0
            Else
                DropDown.SelectedIndex = -1
            End If

        End Set
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return DropDown.SelectedIndex

        End Get
        Set(ByVal value As Integer)
            ' An out-of-range index clears the selection instead of throwing.
            If (value < 0 OrElse value >= DropDown.Items.Count) Then
                DropDown.SelectedIndex = -1
            Else
                DropDown.SelectedIndex = value
            End If

        End Set
    End Property

    Public Sub Initialize(ByRef list As SchemeList, ByRef defItem As EditableItemBaseClass, ByVal InitialSelection As String)
        ' A name not in the list gives -1, which clears the selection after the list is filled.
        Initialize(list, defItem, Array.IndexOf(Of String)(list.GetNames, InitialSelection))

    End Sub

    Public Sub Initialize(ByRef list As SchemeList, ByRef defItem As EditableItemBaseClass, ByVal InitialSelectionIndex As Integer)
        'Populate drop down and select the default

        MySchemeList = list
        DefaultItem = defItem
        UpdateDropDown()

        ' An index beyond the list leaves the selection as UpdateDropDown set it.
        If DropDown.Items.Count > InitialSelectionIndex Then
            DropDown.SelectedIndex = InitialSelectionIndex
        End If
    End Sub

    Public Function GetNonselectedSchemes() As List(Of String)
        Dim aNames() As String = MySchemeList.GetNames()
        Dim aList As New List(Of String)

        For Each aItem As String In aNames
            ' Requires a scheme to have been selected, because LastChosenItem is only set on
            ' selection.
            If (Not aItem = LastChosenItem.GetName) Then
                aList.Add(aItem)
            End If
        Next aItem

        GetNonselectedSchemes = aList
    End Function

    Private Sub NewBtn_Click(sender As Object, e As EventArgs) Handles NewBtn.Click
        NewFunction()

    End Sub

    Private Sub NewFunction()
        ' The editable DropDown style marks naming mode. Leave and key handling test for this
        ' style.
        DropDown.DropDownStyle = ComboBoxStyle.DropDown
        DropDown.Text = My.Resources.TypeNameAndEnter
        DropDown.Focus()

        'Disable buttons
        NewBtn.Enabled = False
        ' The Cancel image with Save disabled tells EditBtn_Click that a name is being typed, not
        ' a scheme edited.
        EditBtn.ImageKey = "Cancel.png"
        SaveBtn.Enabled = False

        RaiseEvent UpdateGUI(Me, Nothing)
    End Sub

    Private Sub EditBtn_Click(sender As Object, e As EventArgs) Handles EditBtn.Click
        ' There are three states here. Editing asks about changes and leaves edit mode. Naming
        ' abandons the typed name by rebuilding the list. Otherwise editing starts.
        If IsEditing Then
            CheckIfSchemeShouldBeSaved()
            RaiseEvent UpdateGUI(Me, Nothing)
        ElseIf (EditBtn.ImageKey = "Cancel.png") Then
            UpdateDropDown()
        Else
            Edit()
        End If
    End Sub

    Public Sub EnterEditMode()
        If Not IsEditing Then
            Edit()
        End If
    End Sub

    Private Sub Edit()
        EditBtn.ImageKey = "Cancel.png"
        SaveBtn.Enabled = True
        RaiseEvent UpdateGUI(Me, Nothing)
    End Sub

    Private Sub SaveBtn_Click(sender As Object, e As EventArgs) Handles SaveBtn.Click
        Save()

    End Sub

    Private Sub Save()
        Dim aScheme As EditableItemBaseClass
        aScheme = MySchemeList.GetScheme(CStr(DropDown.SelectedItem))
        ' The scheme is written before SaveScheme is raised, and UpdateGUI comes last.
        aScheme.Save()

        'Update GUI on save
        EditBtn.ImageKey = "Modify.png"
        SaveBtn.Enabled = False
        RaiseEvent SaveScheme(Me, Nothing)
        RaiseEvent UpdateGUI(Me, Nothing)
    End Sub

    Private Sub DeleteBtn_Click(sender As Object, e As EventArgs) Handles DeleteBtn.Click
        DeleteScheme()

    End Sub

    ''' <summary>
    ''' The prompt only appears for an edited, changed scheme. Answering No reloads it, dropping the
    ''' changes. Edit mode is left in every case.
    ''' </summary>
    Sub CheckIfSchemeShouldBeSaved()
        'If current scheme has been edited
        If IsEditing AndAlso (LastChosenItem IsNot Nothing) AndAlso (LastChosenItem.HasChanged) Then
            'Ask user if need to save
            If MsgBox(My.Resources.SaveChangesScheme, MsgBoxStyle.YesNo, "Save?") = MsgBoxResult.Yes Then
                'Save
                LastChosenItem.Save()
            Else
                'Cancel
                LastChosenItem.Load()
            End If
        End If

        'Update GUI on save
        EditBtn.ImageKey = "Modify.png"
        SaveBtn.Enabled = False

    End Sub

    Private Sub DropDown_SelectedIndexChanged(sender As Object,
                                              e As EventArgs) Handles DropDown.SelectedIndexChanged
        ' This runs before LastChosenItem is replaced, so the prompt refers to the scheme being
        ' left.
        CheckIfSchemeShouldBeSaved()

        'Start of the scheme choosing
        If (DropDown.SelectedIndex >= 0) Then
            LastChosenItem = MySchemeList.GetScheme(CStr(DropDown.SelectedItem))
            RaiseEvent NewScheme(Me, New NewSchemeEventArgs(LastChosenItem))
        Else
            LastChosenItem = Nothing
        End If

        'Listen to widget while making it change things (raise NewScheme)
        DropDown.DropDownStyle = ComboBoxStyle.DropDownList

        NewBtn.Enabled = True
        EditBtn.ImageKey = "Modify.png"
        SaveBtn.Enabled = False

        RaiseEvent UpdateGUI(Me, Nothing)

    End Sub

    Private Sub CreateNewScheme(bCheckForErrors As Boolean)
        'Used by DropDown_Leave and DropDown_KeyDown 'ENTER'

        Dim sName As String
        Dim aChar As Char

        Dim bFound As Boolean = False

        For Each item As Object In DropDown.Items
            If (DropDown.Text = item) Then
                ' When checking, an error reopens naming mode with the prompt text. When called
                ' from Leave, duplicate or illegal names are dropped without a message.
                If (bCheckForErrors) Then
                    MsgBox(My.Resources.NameAlreadyInUse, MsgBoxStyle.Exclamation, "Error")
                    NewBtn_Click(Nothing, Nothing)
                    Exit Sub
                Else
                    bFound = True
                End If
            End If
        Next

        sName = DropDown.Text
        'Now deal with invalid characters - we never want these for a filename, and may well be
        'restricted in what we can use on the serial link.

        For Each aChar In Path.GetInvalidFileNameChars
            If (sName.Contains(aChar)) Then
                If (bCheckForErrors) Then
                    MsgBox(My.Resources.ContainsIllegalChars, MsgBoxStyle.Exclamation, "Error")
                    NewBtn_Click(Nothing, Nothing)
                    Exit Sub
                Else
                    bFound = True
                End If
            End If
        Next

        ' List mode is restored before the early exit, so rejected text never stays in the box.
        DropDown.DropDownStyle = ComboBoxStyle.DropDownList
        If (bFound) Then
            Exit Sub
        End If

        ' A new scheme is a clone of DefaultItem under the typed name. It is then selected and put
        ' into edit mode so it can be saved.
        MySchemeList.AddScheme(DirectCast(DefaultItem.Clone(sName), EditableItemBaseClass))
        UpdateDropDown(sName)

        'Initial items will always be 'default' written from GUI
        Edit()

    End Sub

    Public Sub HandleKeyDownPress(ByVal e As KeyEventArgs)
        ' Enter and Escape only act while a name is being typed. Delete only acts in list mode, so
        ' Delete while typing edits the text.
        If (DropDown.DropDownStyle = ComboBoxStyle.DropDown) And (e.KeyValue = Keys.Enter) Then
            CreateNewScheme(True)
            e.Handled = True
        ElseIf (DropDown.DropDownStyle = ComboBoxStyle.DropDown) And (e.KeyValue = Keys.Escape) Then
            'If we allow 'Text mode' on the combo drop down, trap to ESC to quit combo and return to valid option
            DropDown.DropDownStyle = ComboBoxStyle.DropDownList
            ' Escape returns to the first entry, not to the one selected before naming started.
            ' With no entry, the widget is left as a cleared selection leaves it.
            If DropDown.Items.Count > 0 Then
                DropDown.SelectedIndex = 0
            Else
                DropDown_SelectedIndexChanged(DropDown, EventArgs.Empty)
            End If
            e.Handled = True
        ElseIf (DropDown.DropDownStyle = ComboBoxStyle.DropDownList) And (e.KeyValue = Keys.Delete) Then
            DeleteScheme()
            e.Handled = True
        End If
    End Sub

    Sub DeleteScheme()
        Dim sName As String
        Dim aScheme As EditableItemBaseClass
        If DropDown.SelectedIndex >= 0 Then
            If MsgBox(My.Resources.ConfirmDeleteScheme + " " + DropDown.SelectedItem, MsgBoxStyle.OkCancel, "Confirm delete") = MsgBoxResult.Ok Then
                'Get scheme to delete
                sName = CStr(DropDown.SelectedItem)
                aScheme = MySchemeList.GetScheme(sName)

                'Delete it: file and internal list record
                aScheme.Delete()
                MySchemeList.RemoveScheme(aScheme)
                ' No longer the chosen scheme, so the list change below cannot prompt to save it
                ' and write its file again.
                LastChosenItem = Nothing

                ' The default item's name is selected next. If no scheme has that name, the first
                ' entry or no entry is selected.
                UpdateDropDown(DefaultItem.GetName)

                RaiseEvent UpdateGUI(Me, Nothing)
            End If
        End If
    End Sub


    Public Sub UpdateDropDown(Optional ByVal SelectThis As String = "")
        Dim idx As Integer
        ' The index is read before Clear resets it. With no SelectThis it is restored, or cleared
        ' if the list has shrunk past it: index 4 in a list now holding 4 names gives -1.
        idx = DropDown.SelectedIndex
        DropDown.Items.Clear()

        Dim bNotEmpty As Boolean
        For Each aTempItem As String In MySchemeList.GetNames()
            DropDown.Items.Add(aTempItem)
        Next
        bNotEmpty = DropDown.Items.Count <> 0

        ' Edit is only usable when there is at least one scheme.
        EditBtn.Enabled = bNotEmpty

        'Set index etc
        If (Not String.IsNullOrEmpty(SelectThis)) Then
            SelectedItem = SelectThis 'set by item
        Else
            SelectedIndex = idx 'set by previous item idx
        End If

    End Sub

    Private Sub DropDown_Leave(sender As Object, e As EventArgs) Handles DropDown.Leave
        'Use the styledropdown to mean we've gone into text mode (edit mode) so save any changes
        If DropDown.DropDownStyle = ComboBoxStyle.DropDown AndAlso DropDown.Text <> My.Resources.TypeNameAndEnter Then
            ' Leaving the box while naming commits the name without error messages. The untouched
            ' prompt is no name, so Cancel (which takes the focus first) leaves no scheme behind.
            CreateNewScheme(False)
        End If

    End Sub

    Private Sub DropDown_KeyDown(sender As Object, e As KeyEventArgs) Handles DropDown.KeyDown
        Me.HandleKeyDownPress(e)
    End Sub

#End Region
End Class

''' <summary>
''' Carries the scheme that has just been selected.
''' </summary>
Public Class NewSchemeEventArgs
    Inherits System.EventArgs

    Public SelectedScheme As EditableItemBaseClass

    Public Sub New(ByRef s As EditableItemBaseClass)
        SelectedScheme = s
    End Sub
End Class
