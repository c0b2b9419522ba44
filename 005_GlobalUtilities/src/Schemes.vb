' Manages named schemes, each an editable item stored as one XML file in a folder chosen per item
' type. SchemeList uses a prototype item: it clones the prototype once per matching file, loads
' each clone and keeps the default scheme first. EditableItemBaseClass handles the file work. Load
' reads the XML and the BaseScheme attribute and then lets the subclass parse it. Save lets the
' subclass rebuild the XML and then writes it. GenerateVariablesFromXMLFile applies a base
' scheme's entries before the item's own entries, and HasChanged compares a freshly rebuilt tree
' with the one held.
Imports System.Windows.Forms

Public Module Schemes

    Public Class SchemeList
        Inherits ArrayList

        ''' <summary>
        ''' Copy of the prototype kept so that GetScheme can re-seed an empty list later.
        ''' </summary>
        Dim MyDefaultItem As EditableItemBaseClass

        Public Sub LoadSchemes(ByRef defaultItem As EditableItemBaseClass, Optional bForceDefaultAtTop As Boolean = True)

            MyDefaultItem = defaultItem.Clone(defaultItem.GetName())

            MyBase.Clear()

            Try
                Dim SchemeFolder As String = defaultItem.GetFolder()

                If Not System.IO.Directory.Exists(SchemeFolder) Then
                    System.IO.Directory.CreateDirectory(SchemeFolder)
                Else
                    ' Only an existing folder is scanned; a folder created just above is empty, so
                    ' the default is added below.
                    Dim SchemeFiles As String() = System.IO.Directory.GetFiles(SchemeFolder, "*" & defaultItem.GetExtension())

                    For Each SchemeFile As String In SchemeFiles
                        Dim SchemeName As String = System.IO.Path.GetFileNameWithoutExtension(SchemeFile)
                        Dim NewItem = defaultItem.Clone(SchemeName)
                        NewItem.Load()
                        ' With bForceDefaultAtTop, the file named like the default goes to index
                        ' 0; others keep directory order.
                        If SchemeName = MyDefaultItem.GetName() AndAlso bForceDefaultAtTop = True Then
                            MyBase.Insert(0, NewItem)
                        Else
                            MyBase.Add(NewItem)
                        End If
                    Next

                End If

            Catch ex As Exception
                ' Any exception ends the scan, and items already added stay in the list.
                MessageBox.Show(ex.Message)
            End Try

            ' ArrayList.IndexOf with a string relies on the overridden Equals, which matches an
            ' item's name. For example, a folder holding only "Dark" with default "Standard" gets
            ' the prototype itself inserted at 0.
            If MyBase.Count = 0 OrElse (bForceDefaultAtTop AndAlso MyBase.IndexOf(defaultItem.GetName()) < 0) Then
                MyBase.Insert(0, defaultItem)
            End If

            ' Runs on the prototype whatever was loaded.
            defaultItem.Initialize()
        End Sub

        Function GetNames() As String()
            Return Utils.GetNamesFromList(Me)
        End Function

        ''' <summary>
        ''' ToString returns the item name, so this is a lookup by name.
        ''' </summary>
        Function Contains(ByVal name As String) As Boolean
            For Each scheme In Me
                If scheme.ToString = name Then
                    Return True
                End If
            Next
            Return False
        End Function

        Function GetScheme(ByVal name As String) As EditableItemBaseClass
            If name Is Nothing Then msgbox("name")
            If MyDefaultItem Is Nothing Then msgbox("MyDefaultItem")
            ' Requires LoadSchemes to have run. An empty list gets a fresh default clone so that
            ' the default name can still be found.
            If MyBase.Count = 0 Then MyBase.Add(MyDefaultItem.Clone(MyDefaultItem.GetName()))
            For Each scheme In Me
                If scheme.ToString = name Then
                    Return scheme
                End If
            Next
            ' Nothing when no item has that name.
            Return Nothing

        End Function

        Sub AddScheme(ByRef scheme As EditableItemBaseClass)
            MyBase.Add(scheme)
        End Sub

        Sub RemoveScheme(ByRef scheme As EditableItemBaseClass)
            MyBase.Remove(scheme)
        End Sub

    End Class

    ''' <summary>
    ''' Template for a scheme: subclasses supply the folder, the extension and cloning, and they
    ''' convert between fields and XMLRoot.
    ''' </summary>
    Public MustInherit Class EditableItemBaseClass

        ''' <summary>
        ''' Name of another scheme whose entries are read before this one's; Load sets it from the
        ''' BaseScheme attribute.
        ''' </summary>
        Public MyBaseScheme As String = ""

        ' Protected members are not exposed outside of the derived classes 
        Protected Name As String
        ''' <summary>
        ''' Root of the last loaded file, or the tree built by SaveXMLFile.
        ''' </summary>
        Protected XMLRoot As XElement = Nothing


        ' Members that MUST be overloaded
        Public MustOverride Function GetExtension() As String
        Protected MustOverride Function GetFolderName() As String
        Public MustOverride Function Clone(ByVal n As String) As Object
        Public MustOverride Sub Initialize()
        Protected MustOverride Sub ReadXMLFile()
        Protected MustOverride Sub SaveXMLFile()
        Protected MustOverride Function GetSchemeList() As SchemeList


        Public Overridable Sub GenerateVariablesFromXMLFile()
            PrepareToReadXMLFile()

            If XMLRoot Is Nothing Then
                XMLRoot = CreateXMLRoot()
            End If

            ' The base scheme is used only when its name is among the current list's names.
            If Not String.IsNullOrEmpty(MyBaseScheme) AndAlso Array.IndexOf(GetSchemeList().GetNames(), MyBaseScheme) >= 0 Then
                GetSchemeList().GetScheme(MyBaseScheme).Load()

                ' Read the basescheme before the item itself
                Dim x As XElement = GetSchemeList().GetScheme(MyBaseScheme).GetXMLRoot()
                ' True marks these entries as coming from the base; the item's own entries are
                ' added after them.
                Me.AddEntriesFromXML(x, True)
            End If

            AddEntriesFromXML(XMLRoot, False)

            FinalizeVariableGeneration()
        End Sub

        ''' <summary>
        ''' Optional hooks, called in this order by GenerateVariablesFromXMLFile: prepare, create
        ''' root, add entries, finalize.
        ''' </summary>
        Protected Overridable Sub PrepareToReadXMLFile()

        End Sub

        Protected Overridable Function CreateXMLRoot() As XElement
            Return Nothing
        End Function

        Protected Overridable Sub AddEntriesFromXML(ByRef xe As XElement, bFromBaseScheme As Boolean)

        End Sub

        Protected Overridable Sub FinalizeVariableGeneration()

        End Sub

        ''' <summary>
        ''' Removes only the file; the item stays in any list holding it.
        ''' </summary>
        Public Overridable Sub Delete()
            Dim SchemeFilename As String = GetSchemeFileName()
            If My.Computer.FileSystem.FileExists(SchemeFilename) Then
                My.Computer.FileSystem.DeleteFile(SchemeFilename)
            End If
        End Sub

        Protected Sub New(ByVal n As String)
            Name = n
        End Sub

        Public Overrides Function toString() As String
            Return Name
        End Function

        Public Function GetName() As String
            Return Name
        End Function

        Function GetXMLRoot() As XElement
            Return XMLRoot
        End Function

        Function GetFolder() As String
            If UsePublicDataFoldersInsteadOfProgramData Then
                Return System.IO.Path.Combine(GetPublicDocumentsFolder(True), GetFolderName())
            Else
                Return System.IO.Path.Combine(GetProgramDataFolder(), GetFolderName())
            End If
        End Function

        Sub CopySchemesFromProgramDataToPublicFolders()
            Try
                If UsePublicDataFoldersInsteadOfProgramData Then
                    ' Files already in the public folder are left untouched, and any exception
                    ' ends the copy without notice.
                    Dim SchemeFiles As String() = System.IO.Directory.GetFiles(System.IO.Path.Combine(GetProgramDataFolder(), GetFolderName()), "*" & GetExtension())
                    For Each SchemeFile As String In SchemeFiles
                        Dim NewFile As String = System.IO.Path.Combine(GetPublicDocumentsFolder(True), GetFolderName())
                        NewFile = System.IO.Path.Combine(NewFile, System.IO.Path.GetFileName(SchemeFile))
                        If Not System.IO.File.Exists(NewFile) Then
                            My.Computer.FileSystem.CopyFile(SchemeFile, NewFile)
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub

        Function GetSchemeFileName() As String
            ' For example, folder plus "Dark" plus the extension gives the scheme's full path.
            Return System.IO.Path.Combine(GetFolder(), Name & GetExtension())
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' A string argument is compared with the name; any other object matches only by
            ' reference.
            If obj.GetType() Is GetType(String) Then
                Return Name = obj
            End If
            Return obj Is Me
        End Function

        Public Sub Load()
            Try
                Dim SchemeFilename As String = GetSchemeFileName()
                If My.Computer.FileSystem.FileExists(SchemeFilename) Then
                    Dim XMLDOC As XDocument = XDocument.Load(SchemeFilename)
                    XMLRoot = XMLDOC.Root
                    ' The attribute axis yields Nothing when BaseScheme is absent, which clears a
                    ' base scheme left by an earlier load.
                    If XMLRoot.@BaseScheme IsNot Nothing Then
                        MyBaseScheme = XMLRoot.@BaseScheme
                    Else
                        MyBaseScheme = ""
                    End If
                    ' The subclass parses XMLRoot only when the file exists; otherwise fields and
                    ' XMLRoot keep their values.
                    ReadXMLFile()
                End If
            Catch ex As Exception
                MsgBox(My.Resources.FailedToReadSchemeFile & " " & Name)
            End Try
        End Sub

        Public Sub Save()
            Try
                ' SaveXMLFile is expected to set XMLRoot to the tree to write before the attribute
                ' is stamped on it.
                SaveXMLFile()
                If Not String.IsNullOrEmpty(MyBaseScheme) Then
                    XMLRoot.@BaseScheme = MyBaseScheme
                Else
                    ' The attribute is always written, as empty when there is no base scheme.
                    XMLRoot.@BaseScheme = ""
                End If
                XMLRoot.Save(GetSchemeFileName())
            Catch ex As Exception
                MsgBox(My.Resources.FailedToSaveSchemeFile & " " & Name)
            End Try
        End Sub

        Public Function HasChanged() As Boolean

            ' XMLRoot is cleared so that SaveXmlFile builds a fresh tree from the current fields.
            ' The tree gets the same BaseScheme stamping as Save and is deep-compared with the
            ' held copy. If no tree is built, the method reports a change.
            Dim BackupXMLRoot As XElement = XMLRoot
            Dim bIsSame As Boolean = False
            XMLRoot = Nothing
            SaveXmlFile()
            If XMLRoot IsNot Nothing Then
                If Not String.IsNullOrEmpty(MyBaseScheme) Then
                    XMLRoot.@BaseScheme = MyBaseScheme
                Else
                    XMLRoot.@BaseScheme = ""
                End If
                bIsSame = XNode.DeepEquals(XMLRoot, BackupXMLRoot)
            End If
            ' Restores the held tree so that calling this leaves the item's XML unchanged.
            XMLRoot = BackupXMLRoot

            Return Not bIsSame

        End Function

    End Class

End Module
