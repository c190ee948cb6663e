Imports System.Linq
Imports System.Windows.Forms
Imports MeasurementViewer

Public Class MainFormTests

    Private Shared Function Sample(file As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "samples", file)
    End Function

    ' The start opens each sample into the view that fits it, as the command line does.
    <Theory>
    <InlineData("cable.smcaa", GetType(ZalreRo.SMCAAView))>
    <InlineData("spectrum.fmspa", GetType(PrireVel.IXREMEXView))>
    Public Sub OpensTheFileIntoItsView(file As String, view As Type)
        Using form As New MainForm()
            form.Show()
            Assert.True(form.OpenFile(Sample(file)))
            Assert.IsType(view, form.CurrentView)
            Assert.Equal(Sample(file), CObj(form.CurrentView).CurrentFileName)
            Assert.EndsWith(file, form.Text)
        End Using
    End Sub

    ' A file dropped on the spectrum view is handed to the start, which opens it.
    <Fact>
    Public Sub OpensAFileDroppedOnTheSpectrumView()
        Dim dropped As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".fmspa")
        IO.File.Copy(Sample("spectrum.fmspa"), dropped)
        Using form As New MainForm()
            form.Show()
            form.OpenFile(Sample("spectrum.fmspa"))
            GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form.CurrentView,
                {New DragEventArgs(New DataObject(DataFormats.FileDrop, {dropped}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
            Assert.Equal(dropped, CObj(form.CurrentView).CurrentFileName)
        End Using
        IO.File.Delete(dropped)
    End Sub

    ' A sample whose checksum no longer fits is refused with a message, and the start keeps no
    ' view of it.
    <Theory>
    <InlineData("cable.smcaa")>
    <InlineData("spectrum.fmspa")>
    Public Sub KeepsNoViewOfARefusedFile(file As String)
        Dim bad As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & IO.Path.GetExtension(file))
        IO.File.WriteAllText(bad, IO.File.ReadAllText(Sample(file)).Replace("<TimeStamp ", "<TimeStamp edited=""1"" "))
        Dim messages As Integer = 0
        Using form As New MainForm(), closer As New Timer With {.Interval = 200}
            AddHandler closer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                            messages += 1
                                            box.Close()
                                        Next
                                    End Sub
            form.Show()
            closer.Start()
            Assert.False(form.OpenFile(bad))
            Assert.Null(form.CurrentView)
            Assert.Equal(1, messages)
        End Using
        IO.File.Delete(bad)
    End Sub

    ' The Marker menu runs the shown view's peak and valley searches on marker 1, which lands on
    ' the sample's highest and lowest point (MHz). The spectrum sample's marker 2, a delta marker
    ' on marker 1, keeps its table row at the new difference.
    <Theory>
    <InlineData("cable.smcaa", 2200.0, 1865.0)>
    <InlineData("spectrum.fmspa", 998.0, 1046.0)>
    Public Sub MarkerMenuMovesMarkerToPeakAndValley(file As String, peak As Double, valley As Double)
        Using form As New MainForm()
            form.Show()
            form.OpenFile(Sample(file))
            Dim view As Object = form.CurrentView
            Dim marker As MenuItem = form.Menu.MenuItems(1)
            marker.MenuItems(0).MenuItems(0).PerformClick()
            Assert.Equal(peak, CDbl(view.SetMarker(1)), 3)
            If TypeOf view Is PrireVel.IXREMEXView Then
                Dim rows As List(Of PrireVel.IXREMEX.MarkerInfo) = view.GetType().GetField("markerTableModel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(view)
                Assert.Equal(1020.0 - peak, rows(1).XValue, 3)
            End If
            marker.MenuItems(2).MenuItems(0).PerformClick()
            Assert.Equal(valley, CDbl(view.SetMarker(1)), 3)
        End Using
    End Sub

End Class
