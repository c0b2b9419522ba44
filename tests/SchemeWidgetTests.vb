Imports SchemeWidget

Public Class SchemeWidgetTests

    <Fact>
    Public Sub OpensWithItsButtonImages()
        Using form As New Form()
            Dim widget As New SchemeWidgetClass()
            form.Controls.Add(widget)
            form.Show()
            Application.DoEvents()
            Dim buttonImages = CType(widget.Controls(0), Button).ImageList
            Assert.Equal(5, buttonImages.Images.Count)
        End Using
    End Sub

End Class
