Imports SchemeWidget

''' <summary>
''' Hosts SchemeWidgetClass on a shown Form and checks that its button image list loads and that an
''' empty list recovers after a cancelled naming. Each test builds a fresh widget, so no state is
''' shared between tests.
''' </summary>
Public Class SchemeWidgetTests

    <Fact>
    Public Sub OpensWithItsButtonImages()
        Using form As New Form()
            Dim widget As New SchemeWidgetClass()
            form.Controls.Add(widget)
            form.Show()
            ' DoEvents lets the widget's load-time setup run before its images are read.
            Application.DoEvents()
            ' The widget's first child control is expected to be a Button that carries the shared
            ' ImageList.
            Dim buttonImages = CType(widget.Controls(0), Button).ImageList
            Assert.Equal(5, buttonImages.Images.Count)
        End Using
    End Sub

    <Fact>
    Public Sub EscapeWhileNamingInAnEmptyListReturnsToTheList()
        ' The list is empty once its last scheme has been deleted.
        Using form As New Form()
            Dim widget As New SchemeWidgetClass()
            form.Controls.Add(widget)
            form.Show()
            widget.Initialize(New GlobalUtilities.Schemes.SchemeList(), Nothing, -1)
            ' Clicking New starts naming a scheme in a list that has none.
            CType(widget.Controls.Find("NewBtn", True)(0), Button).PerformClick()
            widget.HandleKeyDownPress(New KeyEventArgs(Keys.Escape))
            ' Pressing Escape must cancel the naming, leaving nothing selected (-1) and New usable
            ' again.
            Assert.Equal(-1, widget.SelectedIndex)
            Assert.True(CType(widget.Controls.Find("NewBtn", True)(0), Button).Enabled)
        End Using
    End Sub

End Class
