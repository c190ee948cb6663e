Imports MeasurementViewer

Public Class MainFormTests

    ' The start opens each sample into the view that fits it, as the command line does.
    <Theory>
    <InlineData("cable.smcaa", GetType(ZalreRo.SMCAAView))>
    <InlineData("spectrum.fmspa", GetType(PrireVel.IXREMEXView))>
    Public Sub OpensTheFileIntoItsView(file As String, view As Type)
        Using form As New MainForm()
            form.Show()
            Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", file)
            Assert.True(form.OpenFile(path))
            Assert.IsType(view, form.CurrentView)
            Assert.Equal(path, CObj(form.CurrentView).CurrentFileName)
            Assert.EndsWith(file, form.Text)
        End Using
    End Sub

End Class
