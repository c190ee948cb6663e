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

    ' The Marker menu runs the shown view's peak and valley searches on marker 1.
    <Theory>
    <InlineData("cable.smcaa")>
    <InlineData("spectrum.fmspa")>
    Public Sub MarkerMenuMovesMarkerToPeakAndValley(file As String)
        Using form As New MainForm()
            form.Show()
            form.OpenFile(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", file))
            Dim view As Object = form.CurrentView
            Dim marker As Windows.Forms.MenuItem = form.Menu.MenuItems(1)
            marker.MenuItems(0).MenuItems(0).PerformClick()
            Dim peak As Single = view.SetMarker(1)
            marker.MenuItems(2).MenuItems(0).PerformClick()
            Dim valley As Single = view.SetMarker(1)
            Assert.NotEqual(peak, valley)
        End Using
    End Sub

End Class
