Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The view's menu commands, dialogs, exports and value queries on a loaded view. Modal dialogs
''' (node editor, display options, file dialogs, input boxes) are answered by a timer that runs inside
''' their message loop.
''' </summary>
Public Class IXREMEXViewCommandTests

    Private Shared Sub Click(v As IXREMEXView, menu As String)
        CType(Member(v, menu), MenuItem).PerformClick()
    End Sub

    ''' <summary>Answers the next open form that isIt accepts.</summary>
    Private Shared Sub Answer(isIt As Func(Of Form, Boolean), answer As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim dlg As Form = Application.OpenForms.OfType(Of Form)().LastOrDefault(isIt)
                               If dlg Is Nothing Then Return
                               t.Dispose()
                               answer(dlg)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Types the path into the next file dialog and presses its OK button.</summary>
    Private Shared Sub AnswerFile(path As String)
        Answer(Function(f) f.AcceptButton IsNot Nothing,
               Sub(dlg)
                   dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                   CType(dlg.AcceptButton, Button).PerformClick()
               End Sub)
    End Sub

    ' The node picked is edited in frmNodeEdit; the limit builder saves it with the file.
    <Fact>
    Public Sub EditedLimitNodeIsSavedWithTheFile()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim v = Load(file)
        v.ActiveLine = 0
        v.ActiveNode = 1
        Answer(Function(f) TypeOf f Is frmNodeEdit,
               Sub(dlg)
                   dlg.Controls("txtPower").Text = "-35"
                   CType(dlg.Controls("bttnOk"), Button).PerformClick()
               End Sub)
        Click(v, "menuEditNode")
        Assert.Equal(-35.0F, v.LimitLines(0, 1, 1))
        Assert.True(v.SaveFile(file))
        Dim w = Load(file)
        Assert.Equal(-35.0F, w.LimitLines(0, 1, 1))
        Assert.Equal(1050.0F, w.LimitLines(0, 0, 1))
        ' With no line picked a node menu does nothing; an added third node is saved too.
        w.ActiveLine = -1
        Click(w, "menuHorzRight")
        w.ActiveLine = 0
        w.ActiveNode = 0
        Click(w, "menuAddNode")
        Assert.True(w.SaveFile(file))
        Dim x = Load(file)
        Assert.Equal(3, x.LimitNodeCount(0))
        Assert.Equal(-35.0F, x.LimitLines(0, 1, 2))
        ' An MS20x0A file holding one limit entry gets a second for the lower line.
        Dim one = Samples.WriteMS20x0A(Samples.TempFile("fmspa"))
        IO.File.WriteAllText(one, IO.File.ReadAllText(one).Replace("<Limit state=""OFF""><Lower><Data/></Lower></Limit>", ""))
        Checksum.Tools.ResetChecksum(one, Checksum.ChecksumCalculator.PrivateKey)
        Assert.True(Load(one).SaveFile(one))
        Assert.Equal(2, Load(one).LimitNodeCount(0))
        IO.File.Delete(file) : IO.File.Delete(one)
    End Sub

    ' A drag in zoom mode narrows the scale and Undo Zoom restores it; the display
    ' options dialog turns the amplitude unit to dBuV (+107 dB at 50 ohm).
    <Fact>
    Public Sub ZoomUndoAndAmplitudeUnits()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim v = Load(file)
        Click(v, "menuMouseZoom")
        Assert.Equal(IXREMEXView.MouseModes.Zoom, v.MouseMode)
        Raise(v, "MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 150, 150, 0))
        ' A release raises MouseClick before MouseUp, as Windows Forms does.
        For Each ev In {"MouseClick", "MouseUp"}
            Raise(v, ev, New MouseEventArgs(MouseButtons.Left, 1, 300, 300, 0))
        Next
        Dim minX As Double = Member(v, "MinX")
        Assert.True(minX > 900, minX.ToString())
        Click(v, "menuUndoZoom")
        Assert.Equal(900.0, CDbl(Member(v, "MinX")), 6)
        ' A lone sign in the span box is taken; OK with an empty box keeps the dialog open.
        Dim keptOpen As Boolean
        Answer(Function(f) TypeOf f Is PlotSetup,
               Sub(dlg)
                   Dim span As Control = dlg.Controls.Find("txtSpan", True)(0), ampMax As Control = dlg.Controls.Find("txtAmpMax", True)(0)
                   Dim typed As String() = {span.Text, ampMax.Text}
                   span.Text = "-"
                   ampMax.Text = ""
                   CType(dlg.Controls.Find("bttnOk", True)(0), Button).PerformClick()
                   keptOpen = dlg.Visible
                   span.Text = typed(0) : ampMax.Text = typed(1)
                   CType(dlg.Controls.Find("cmboScaleMode", True)(0), ComboBox).SelectedIndex = 3
                   CType(dlg.Controls.Find("bttnOk", True)(0), Button).PerformClick()
               End Sub)
        Click(v, "menuDisplayOptions")
        Assert.True(keptOpen)
        Assert.Equal(-60.5 + 107, v.TracePower(0)(0), 1)
        Assert.Equal("dBuV", Member(v, "sUnits"))
        IO.File.Delete(file)
    End Sub

    ' An overlay file is drawn over the trace, also beside a shown overlay whose file is missing;
    ' title and note come back after a save.
    <Fact>
    Public Sub OverlayTitleAndNoteAreShownAndSaved()
        Dim file = Samples.WriteMS276xA(Samples.TempFile("ixremex"))
        Dim other = Samples.WriteMS276xA(Samples.TempFile("ixremex"))
        IO.File.WriteAllText(other, IO.File.ReadAllText(other).Replace("value=""-5", "value=""-2"))
        Dim v = Load(file)
        Dim overlays As ZalreRo.modPlots.OverlayStructure() = Member(v, "Overlays")
        overlays(0).Name = other
        overlays(1).Name = Samples.TempFile("ixremex")
        v.ToggleOverlays()
        Dim b As Bitmap = v.GetPicture(), n = 0
        For x = 0 To b.Width - 1
            For y = 0 To b.Height - 1
                If b.GetPixel(x, y).ToArgb() = Color.LightGreen.ToArgb() Then n += 1
            Next
        Next
        Assert.True(n > 100, n.ToString())
        Answer(Function(f) f.Text = "Enter Title",
               Sub(dlg)
                   dlg.Controls.OfType(Of TextBox)().First().Text = "Site 7"
                   CType(dlg.AcceptButton, Button).PerformClick()
               End Sub)
        Click(v, "menuFileTitle")
        Click(v, "MenuNoteAdd")
        v.SaveFile(file)
        Dim w = Load(file)
        Assert.Equal("Site 7", Member(w, "sTitle"))
        Assert.Equal(other, CType(Member(w, "Overlays"), ZalreRo.modPlots.OverlayStructure())(0).Name)
        Assert.Equal(1, w.NoteCount)
        IO.File.Delete(file) : IO.File.Delete(other)
    End Sub

    ' CSV export, JPEG with summary, preview, HTML report and the clipboard copy.
    <Fact>
    Public Sub ExportsPictureReportAndClipboard()
        Dim file = Samples.WriteMS20x0A(Samples.TempFile("fmspa"))
        Dim v = Load(file)
        Dim csv = Path.ChangeExtension(file, "csv"), jpg = Path.ChangeExtension(file, "jpg")
        v.ExportCSV(csv, 0)
        Assert.Contains("MarkerPosition,1000000000", IO.File.ReadAllText(csv))
        v.ExportCSV(csv, 1)
        Assert.Contains("MarkerValue;-55,5", IO.File.ReadAllText(csv))
        v.SavePicture(jpg, True, True, False, 90)
        Using img = Image.FromFile(jpg)
            Assert.True(img.Height > 600, img.Height.ToString())
        End Using
        Assert.Equal(New Size(220, 180), v.GetPreview(file).Size)
        Dim report = v.CreateReport()
        Assert.Contains(".jpg", report)
        Assert.Contains("Center Freq", report)
        IO.File.Delete(report.Split(""""c)(1))
        Click(v, "menuCopy2Clip")
        Assert.Contains("<Rendalor>", Clipboard.GetText())
        IO.File.Delete(file) : IO.File.Delete(csv) : IO.File.Delete(jpg)
    End Sub

    ' A marker preset brings a moved marker back, and marker 2's row (a delta marker on
    ' marker 1) its delta; a limit-line preset a changed limit line; a point edited in the trace
    ' editor is shown once the editor closes.
    <Fact>
    Public Sub PresetsAndTraceEditor()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim xml = Replace(IO.File.ReadAllText(file), "OFF""/><Setting id=""MarkerReference"" value=""0", "DELT""/><Setting id=""MarkerReference"" value=""1", 1, 1)
        IO.File.WriteAllText(file, Replace(xml, "MarkerState"" value=""0", "MarkerState"" value=""1", 1, 1))
        Dim preset = Path.ChangeExtension(file, "xml")
        Dim limits = Path.ChangeExtension(file, "lim")
        Dim v = Load(file)
        AnswerFile(preset)
        Click(v, "menuSavePreset")
        v.Markers(0).Freq = 960
        AnswerFile(preset)
        Click(v, "menuLoadPreset")
        Assert.Equal(1000.0, v.Markers(0).Freq, 3)
        Assert.Equal(0.0, CType(Member(v, "markerTableModel"), List(Of IXREMEX.MarkerInfo))(1).XValue, 3)
        AnswerFile(limits)
        Click(v, "menuSaveLimitLines")
        v.LimitLines(0, 1, 1) = -40
        AnswerFile(limits)
        Click(v, "menuLoadLimitLines")
        Assert.Equal(-30.0F, v.LimitLines(0, 1, 1))
        Click(v, "menuTraceEditor")
        Assert.True(v.Locked)
        Dim editor As Form = Member(v, "traceForm")
        editor.Controls.OfType(Of DataGridView)().First().Rows(0).Cells(2).Value = "-70"
        editor.Controls.OfType(Of Panel)().First().Controls.OfType(Of Button)().First(Function(c) c.Text = "Close").PerformClick()
        Assert.False(v.Locked)
        Assert.Equal(-70.0, v.TracePower(0)(0))
        IO.File.Delete(file) : IO.File.Delete(preset) : IO.File.Delete(limits)
    End Sub

    ' A delta marker is read at its own position, and its level above 1000 is scaled like its
    ' reference's. The report's compressed marker table gives it the row after its reference;
    ' without a position it takes its reference's there.
    <Fact>
    Public Sub DeltaMarkerIsReadAndReported()
        Dim file = Samples.WriteMS2710xA(Samples.TempFile("ixremex"))
        Dim parts = IO.File.ReadAllText(file).Split({"<Marker>"}, StringSplitOptions.None)
        parts(3) = parts(3).Replace("OFF""/><Setting id=""MarkerReference"" value=""0", "DELT""/><Setting id=""MarkerReference"" value=""1").
            Replace("-55.5", "5000").Replace("1000000000", "1200000000").Replace("MarkerState"" value=""0", "MarkerState"" value=""1")
        IO.File.WriteAllText(file, String.Join("<Marker>", parts))
        Dim v = Load(file)
        Assert.Equal(10.0F, v.Markers(2).Point)
        Assert.Equal(-50.5, v.Markers(2).Power, 3)
        v.bCompressMarkerTable = True
        v.Markers(2).Point = -1
        v.SavePicture(Path.ChangeExtension(file, "jpg"), False, False, False, 90)
        Assert.Equal(2, v.VisibleMarkerRows(1))
        Assert.Equal(1000.0, v.Markers(2).Freq, 3)
        Assert.Equal(-55.5, v.Markers(2).Power, 3)
        Assert.Equal("DELT", v.Markers(2).Mode)
        ' With marker 1 as the reference, a marker key leaves marker 1 at its trace level.
        Click(v, "menuMarkersRefMarker1")
        For i = 1 To 2
            GetType(IXREMEXView).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(v, {New Message(), Keys.Home})
            Assert.Equal(-60.5, v.Markers(0).Power, 3)
        Next
        IO.File.Delete(file) : IO.File.Delete(Path.ChangeExtension(file, "jpg"))
    End Sub

    ' The values the host asks for: trace points, trace bits, type and the GPS fix of
    ' key=value text.
    <Fact>
    Public Sub ValueQueries()
        Dim file = Samples.WriteMS20x0A(Samples.TempFile("fmspa"))
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("<SEM><Settings/></SEM>", "<SEM><Settings/></SEM><Amfm><Settings><Setting id=""AmfmDemodType"" value=""FM""/></Settings></Amfm>" &
            "<CINT><Settings/><MeasurementData carrier=""-20""/></CINT>"))
        Checksum.Tools.ResetChecksum(file, Checksum.ChecksumCalculator.PrivateKey)
        Dim v = Load(file)
        ' The model serves each mode's settings and data, and takes a name without an extension.
        Dim model As BaseDataModel = Member(v, "ixremexModel")
        Assert.Equal("FM", model.GetModeSetting(MeasurementMode.AMFM, "AmfmDemodType").value)
        Assert.True(model.HasMeasurementData(MeasurementMode.CI))
        Assert.True(model.ValidateChecksum("noextension"))
        Assert.Equal(1100.0, v.TraceFreq(0)(10), 6)
        Assert.Equal(-50.5, v.TracePower(0)(10), 6)
        Assert.Equal(1, v.GetTraceStatus() And 1)
        Assert.Equal("FMSPA", v.TraceExtension())
        Assert.False(v.GPSAvailable())
        ' A trace longer than 32767 points is kept and drawn.
        Dim xs = Enumerable.Range(0, 40000).Select(Function(i) 900.0 + i / 200.0).ToArray()
        v.SetData(xs, xs.Select(Function(f) -50.0).ToArray())
        Assert.True(v.HaveData)
        Assert.NotNull(v.GetPicture())
        IO.File.WriteAllText(file, "# GPS" & vbCrLf & "GPS_FIX_AVAIL=1" & vbCrLf & "GPS_FIX_TIME=12:00" & vbCrLf &
            "GPS_FIX_LONGITUDE=13.4" & vbCrLf & "GPS_FIX_LATITUDE=52.5" & vbCrLf)
        v.LoadFromFile(file)
        Assert.Equal("12:00|13.4|52.5", v.GPSInfo())
        IO.File.Delete(file)
    End Sub

End Class
