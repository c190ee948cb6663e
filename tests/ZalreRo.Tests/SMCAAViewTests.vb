Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports ZalreRo

Public Class SMCAAViewTests
    Implements IDisposable

    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "zalrero-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly frm As New Form With {.Width = 800, .Height = 600}
    Private ReadOnly view As New SMCAAView With {.Dock = DockStyle.Fill}

    Public Sub New()
        Directory.CreateDirectory(dir)
        frm.Controls.Add(view)
        frm.Show()
        ' bShowMessages is private and has no public setter; off, the load and drop errors show no message box.
        GetType(SMCAAView).GetField("bShowMessages", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(view, False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        frm.Dispose()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>Eleven return-loss points from 1 to 3 GHz, |gamma| falling from 0.5 to 0.05.</summary>
    Private Shared Function TracePoints() As String
        Dim bytes As New List(Of Byte)
        For i As Integer = 0 To 10
            Dim g As Single = 0.5F - 0.045F * i
            bytes.AddRange(BitConverter.GetBytes(g * CSng(Math.Cos(i))))
            bytes.AddRange(BitConverter.GetBytes(g * CSng(Math.Sin(i))))
        Next
        Return Convert.ToBase64String(bytes.ToArray())
    End Function

    ''' <summary>Eight markers as the instrument saves them: M1 on at 2 GHz, the others off.</summary>
    Private Shared Function Markers() As String
        Dim sb As New StringBuilder
        For i As Integer = 1 To 8
            sb.Append("<Marker name=""M" & i & """ Initialized=""true""><Settings><Setting id=""MarkerState"" value=""" & If(i = 1, 1, 0) & """ />" &
                      "<Setting id=""MarkerMode"" value=""NORM"" /><Setting id=""MarkerPosition"" value=""2000000000"" /></Settings></Marker>")
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Writes a cable/antenna file with its checksum from Raptor's ChecksumProvider.</summary>
    Private Function WriteSmcaa(Optional edit As Func(Of String, String) = Nothing) As String
        Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
"<Rendalor>" & vbLf &
"  <Header><Model value=""S331L"" /><OptionsInstalled value=""2/10"" /><ExternalSerialNumber value=""123456"" /><FileFormatVersion value=""1.0"" /><FileType value=""MEAS"" /><Description value="""" /><PackageInfo value=""V1.0"" /><TimeStamp day=""5"" month=""3"" year=""2021"" hour=""14"" minute=""7"" second=""9"" />" & vbLf &
"    <GPS><GoodFix value=""0"" /><Latitude value=""0"" /><Longitude value=""0"" /><Altitude value=""0"" /><SatelliteCount value=""0"" /></GPS></Header>" & vbLf &
"  <System><Settings><Setting id=""Language"" value=""EN"" /></Settings></System>" & vbLf &
"  <Application id=""CAA"" name=""Cable and Antenna Analyzer""><Modes><Mode name=""CAA""><Settings>" & vbLf &
"    <Setting id=""StartFrequency"" value=""1000000000"" /><Setting id=""StopFrequency"" value=""3000000000"" /><Setting id=""Span"" value=""2000000000"" />" & vbLf &
"    <Setting id=""DisplayPointCount"" value=""11"" /><Setting id=""TotalTraceCount"" value=""1"" /><Setting id=""ActiveTrace"" value=""1"" />" & vbLf &
"    <Setting id=""DistanceUnits"" value=""MET"" /><Setting id=""PropVelocity"" value=""0.8"" /><Setting id=""StartDistance"" value=""0"" /><Setting id=""StopDistance"" value=""10"" />" & vbLf &
"    <Setting id=""CableLoss"" value=""0"" /><Setting id=""DistanceResolution"" value=""0.1"" /><Setting id=""RfImmunity"" value=""HIGH"" /><Setting id=""ActiveCalibrationType"" value=""NONE"" /><Setting id=""AveragingState"" value=""0"" /><Setting id=""AveragingFactor"" value=""1"" /><Setting id=""SweepCountForAveraging"" value=""1"" /><Setting id=""MarkerTableState"" value=""1"" />" & vbLf &
"  </Settings><RFCalibration><DUTSetup port=""Port1"" calKitId=""NONE"" /></RFCalibration><Ports><Port name=""Port1""><Settings><Setting id=""PortSourcePowerRange"" value=""HIGH"" /></Settings></Port></Ports>" & vbLf &
"  <Traces><Trace name=""Tr1"">" & vbLf &
"    <Settings><Setting id=""GraphType"" value=""RLOS"" /><Setting id=""TraceDomain"" value=""FREQ"" /><Setting id=""GroupDelayAperature"" value=""5"" /><Setting id=""SmoothingAperature"" value=""0"" /><Setting id=""GraphTop"" value=""30"" /><Setting id=""GraphBottom"" value=""0"" /></Settings>" & vbLf &
"    <Scales><Scale graph=""RLOS"" Top=""30"" Bottom=""0"" SmithChartScale=""1"" />" & vbLf &
"      <Scale graph=""SWR"" Top=""2"" Bottom=""1"" /><Scale graph=""PHAS"" Top=""180"" Bottom=""-180"" /><Scale graph=""CLOS"" Top=""10"" Bottom=""0"" /><Scale graph=""DTFR"" Top=""60"" Bottom=""0"" /><Scale graph=""DTFS"" Top=""2"" Bottom=""1"" /></Scales>" & vbLf &
"    <Markers Domain=""FREQ"">" & Markers() & "</Markers>" & vbLf &
"    <Limits domain=""FREQ""><Limit graph=""RLOS""><LimitLineControl state=""ON"" activeLineMode=""SINGLE"" type=""UPPER""><Lines mode=""SINGLE"" count=""1""><Line id=""0"" startY=""15"" stopY=""15"" /></Lines></LimitLineControl></Limit></Limits>" & vbLf &
"    <TraceData>" & TracePoints() & "</TraceData>" & vbLf &
"  </Trace></Traces></Mode></Modes></Application>" & vbLf &
"  <Checksum value=""0000000000"" />" & vbLf &
"  <Appendix><Title value=""Feeder A"" /></Appendix>" & vbLf &
"</Rendalor>" & vbLf
        If edit IsNot Nothing Then xml = edit(xml)
        Dim m As Match = Regex.Match(xml, "^\s*<Checksum\b[^>]*>\s*\r?\n?", RegexOptions.Multiline)
        Dim rest As String = xml.Remove(m.Index, m.Length)
        Dim sum As String = Raptor.ChecksumProvider.Instance().GetEncryptedChecksum(Encoding.UTF8.GetBytes(rest))
        Dim file As String = IO.Path.Combine(dir, "feeder.smcaa")
        IO.File.WriteAllText(file, rest.Insert(m.Index, " <Checksum value=""" & sum & """/>" & vbLf))
        Return file
    End Function

    ''' <summary>A segmented upper line in place of the single one: 10 dB at 1 GHz, 20 dB from 2 to 3 GHz.</summary>
    Private Shared Function Segmented(xml As String) As String
        Return Regex.Replace(xml, "<LimitLineControl .*</LimitLineControl>",
            "<LimitLineControl state=""ON"" activeLineMode=""SEGMENTED"" type=""UPPER""><Lines mode=""SEGMENTED"" count=""2"">" &
            "<Line id=""0"" startX=""1000000000"" startY=""10"" stopX=""2000000000"" stopY=""20"" /><Line id=""1"" startX=""2000000000"" startY=""20"" stopX=""3000000000"" stopY=""20"" /></Lines></LimitLineControl>")
    End Function

    ''' <summary>Writes a version 5 legacy key=value file: return loss from 1 to 3 GHz, S11 rows in millionths.</summary>
    Private Function WriteVna(Optional version As String = "V5.20", Optional rowEnd As String = ",0,0,0") As String
        Dim sb As New StringBuilder("APP_VER=" & version & vbCrLf & "ACTIVE_MEASUREMENT=4" & vbCrLf & "UI_DATA_POINTS=11" & vbCrLf & "FREQ_START=1000" & vbCrLf &
            "FREQ_STOP=3000" & vbCrLf & "RL_MAG_TOP=30" & vbCrLf & "RL_MAG_BOTTOM=0" & vbCrLf & "<RENDALOR>" & vbCrLf & "<APP_DATA>" & vbCrLf)
        For i As Integer = 0 To 10
            sb.Append(500000 - 45000 * i & rowEnd & vbCrLf)
        Next
        Dim file As String = IO.Path.Combine(dir, "feeder.vna")
        IO.File.WriteAllText(file, sb.Append("</APP_DATA>" & vbCrLf).ToString())
        modPlots.SetCheckSum(file)
        Return file
    End Function

    ''' <summary>Clicks one of the view's (Friend) popup menu items.</summary>
    Private Sub ClickMenu(name As String)
        CType(GetType(SMCAAView).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view), MenuItem).PerformClick()
    End Sub

    ''' <summary>Raises one of the view's (or another control's) events through its protected On... method.</summary>
    Private Sub Raise(name As String, e As EventArgs, Optional target As Control = Nothing)
        GetType(Control).GetMethod("On" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(If(target, view), {e})
    End Sub

    ''' <summary>Presses and releases a mouse button on the view.</summary>
    Private Sub Click(button As MouseButtons, x As Integer, y As Integer, Optional x2 As Integer = -1, Optional y2 As Integer = -1)
        Raise("MouseDown", New MouseEventArgs(button, 1, x, y, 0))
        Raise("MouseUp", New MouseEventArgs(button, 1, If(x2 < 0, x, x2), If(y2 < 0, y, y2), 0))
    End Sub

    ''' <summary>Answers the next modal dialog that isIt picks, as a user would.</summary>
    Private Sub AnswerDialog(isIt As Func(Of Form, Boolean), answer As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim dlg As Form = Application.OpenForms.OfType(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso isIt(f))
                               If dlg Is Nothing Then Return
                               t.Dispose()
                               answer(dlg)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Answers the next file dialog: types the path and presses its OK button.</summary>
    Private Sub AnswerFileDialog(path As String)
        AnswerDialog(Function(f) f.AcceptButton IsNot Nothing,
                     Sub(dlg)
                         dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                         dlg.AcceptButton.PerformClick()
                     End Sub)
    End Sub

    <Fact>
    Public Sub LoadsChecksummedFileAndDrawsItsGraph()
        Assert.True(view.LoadFromFile(WriteSmcaa()))
        view.ShowMarkerTable = True

        Assert.False(view.CheckSumFailed)
        Dim box As SMCAAView.GraphBox = view.GraphBoxes(0)
        Assert.Equal(modPlots.DrawModes.ReturnLoss, box.GraphType)
        Assert.Equal(1000.0F, box.MinX)
        Assert.Equal(3000.0F, box.MaxX)
        ' Return loss of the first point, |gamma| = 0.5, is 6.02 dB.
        Assert.Equal(6.02, box.YData(0), 2)
        Assert.True(box.bShowUpperLimit)
        Assert.Equal(15.0F, box.LimitLines(0, 1, 0))
        Assert.Equal("Feeder A", view.sTitle)

        Dim pic As Bitmap = CType(view.GetPicture(), Bitmap)
        Dim yellow As Integer = 0
        For x As Integer = 0 To pic.Width - 1 Step 2
            For y As Integer = 0 To pic.Height - 1 Step 2
                If pic.GetPixel(x, y).ToArgb() = Color.Yellow.ToArgb() Then yellow += 1
            Next
        Next
        Assert.True(yellow > 20, "trace drawn")
        ' A resized view draws onto a bitmap of its new size.
        frm.Size = New Size(640, 480)
        Assert.Equal(view.Size, view.GetPicture().Size)
    End Sub

    <Fact>
    Public Sub RefusesFileWithBadChecksum()
        Dim file As String = WriteSmcaa()
        view.LoadFromFile(file)
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("Feeder A", "Feeder B"))

        Assert.NotNull(view.GetPreview(file))

        Assert.True(view.CheckSumFailed)
        Assert.False(view.HaveData)
    End Sub

    <Fact>
    Public Sub LoadsLegacyVnaFile()
        Dim file As String = WriteVna()
        view.LoadFromFile(file)
        view.Title = "Feeder B"
        ClickMenu("menuSaveDataFile")

        Assert.True(view.LoadFromFile(file))
        Assert.Equal("Feeder B", view.sTitle)

        Assert.True(view.HaveData)
        Dim box As SMCAAView.GraphBox = view.GraphBoxes(0)
        Assert.Equal(modPlots.DrawModes.ReturnLoss, box.GraphType)
        Assert.Equal(1000.0F, box.MinX)
        Assert.Equal(3000.0F, box.MaxX)
        Assert.Equal(6.02, box.YData(0), 2)
        ' A name without an extension is saved with ".vna".
        view.SaveFile(IO.Path.Combine(dir, "trace"))
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "trace.vna")))
        ' Another name is written without the checksum line, here the first, and the next line is whole.
        Dim text As String = IO.File.ReadAllText(file), sum As Match = Regex.Match(text, "CHECKSUM=\d+\r\n")
        IO.File.WriteAllText(file, sum.Value & text.Remove(sum.Index, sum.Length))
        Assert.True(view.LoadFromFile(file))
        view.SaveFile(IO.Path.Combine(dir, "trace.dat"))
        Assert.StartsWith("APP_VER=V5.20", IO.File.ReadAllText(IO.Path.Combine(dir, "trace.dat")))
        ' A file from before version 5 has its rows and frequencies read too. Its dual overlay is
        ' flat, so its scale, from the overlay as the file gives none, gets no labels.
        file = WriteVna("V4.00", ",0,500000,0,0")
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("RL_MAG_TOP=30", "RL_MAG_TOP=0").Replace("<APP_DATA>", "MEASUREMENT=3" & vbCrLf & "DISPLAY_CHANNELS=4" & vbCrLf &
            "DUAL_OVERLAY=1" & vbCrLf & "<APP_DATA>" & vbCrLf & "# START TRACE A DATA"))
        modPlots.SetCheckSum(file)
        Assert.True(view.LoadFromFile(file))
        Assert.Equal(6.02, view.GraphBoxes(0).YData(0), 2)
        Assert.Equal(3000.0F, view.GraphBoxes(0).MaxX)
    End Sub

    ''' <summary>SavePreset and LoadPreset, the members the marker preset menus call, through their file dialogs.</summary>
    <Fact>
    Public Sub MarkerPresetRoundTrips()
        view.LoadFromFile(WriteSmcaa())
        Dim preset As String = IO.Path.Combine(dir, "markers.xml")
        AnswerFileDialog(preset)
        view.SavePreset()
        Assert.True(IO.File.Exists(preset))

        view.SetMarker(1) = 1500
        AnswerFileDialog(preset)
        view.LoadPreset()

        Assert.Equal(2000.0, view.SetMarker(1), 2)
    End Sub

    <Fact>
    Public Sub DroppedMeasurementBecomesOverlay()
        view.LoadFromFile(WriteSmcaa())
        Dim other As String = IO.Path.Combine(dir, "other.smcaa")
        IO.File.Copy(view.CurrentFileName, other)

        Raise("DragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {WriteVna()}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Raise("DragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, {other}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))

        ' The legacy file is another kind of measurement and is refused; the copy takes the first slot.
        Assert.Equal(other, view.Overlays(0).Name)
        Assert.True(view.Overlays(0).bShowOverlay)
        Assert.True(String.IsNullOrEmpty(view.Overlays(1).Name))
        ' The overlay's own points are read for drawing.
        Assert.True(view.Overlays(0).HaveData)
        Assert.True(view.Overlays(0).YData.Length > 1 AndAlso view.Overlays(0).YData(0) > 0)
    End Sub

    <Fact>
    Public Sub LimitLinePresetMenusWriteAndReadBack()
        ' Return loss drawn either way up: 30 dB at the top, or 0 dB at the top as the instrument saves it.
        ' A refused preset's message is closed, so the test fails instead of waiting.
        AnswerDialog(Function(f) f.Text = "Graph Limit Extends", Sub(dlg) dlg.Close())
        For Each scale As String In {"Top=""30"" Bottom=""0""", "Top=""0"" Bottom=""30"""}
            view.LoadFromFile(WriteSmcaa(Function(x) x.Replace("<Scale graph=""RLOS"" Top=""30"" Bottom=""0""", "<Scale graph=""RLOS"" " & scale)))
            Dim lim As String = IO.Path.Combine(dir, "limits.lim")
            AnswerFileDialog(lim)
            ClickMenu("menuSaveLimitLinePreset")
            Assert.True(IO.File.Exists(lim))

            ClickMenu("menuUpperLimit")
            view.LimitNodeY(0, 0) = 20
            Assert.False(view.GraphBoxes(0).bShowUpperLimit)
            AnswerFileDialog(lim)
            ClickMenu("menuLoadLimitLinePreset")

            Assert.True(view.GraphBoxes(0).bShowUpperLimit)
            Assert.Equal(15.0F, view.LimitNodeY(0, 0))
            IO.File.Delete(lim)
        Next
    End Sub

    ' A click on the marker table's row picks marker 1; typed digits and Enter move it; a key steps it.
    <Fact>
    Public Sub MarkerTableTypedEntryAndKeysMoveTheMarker()
        view.LoadFromFile(WriteSmcaa())
        view.ShowMarkerTable = True
        Raise("MouseDown", New MouseEventArgs(MouseButtons.Left, 1, view.MFreqLeft + 2, view.MFreqTop + 2, 0))

        Raise("KeyPress", New KeyPressEventArgs("2"c))
        Dim entry As Control = view.Controls("txtMarkerEntry")
        Assert.True(entry.Visible)
        Assert.Equal("2", entry.Text)
        entry.Text = "2600"
        Raise("KeyPress", New KeyPressEventArgs(ChrW(13)), entry)
        Assert.Equal(2600.0, view.SetMarker(1), 2)
        Assert.False(entry.Visible)

        GetType(SMCAAView).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {New Message(), Keys.Right})
        Assert.True(view.SetMarker(1) > 2600)

        ' In the table's delta column the typed value is an offset from the marker.
        Raise("MouseDown", New MouseEventArgs(MouseButtons.Left, 1, view.Width * 7 \ 10, view.MFreqTop + 2, 0))
        Raise("KeyPress", New KeyPressEventArgs("-"c))
        entry.Text = "-400"
        Raise("KeyPress", New KeyPressEventArgs(ChrW(13)), entry)
        Assert.Equal(view.SetMarker(1) - 400, view.SetDeltaMarker(1), 2)

        ' A marker turned on and then cleared reads as off.
        view.SetMarkerState(2) = True
        GetType(SMCAAView).GetMethod("ClearMarkers", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {Nothing})
        Assert.False(view.SetMarkerState(2))

        ' On a distance graph shown in time, 10 ns typed is shown as 10 ns.
        Dim file As String = WriteVna()
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("ACTIVE_MEASUREMENT=4", "ACTIVE_MEASUREMENT=9" & vbCrLf & "DIST_UNITS=2" & vbCrLf & "DIST_STOP=10"))
        modPlots.SetCheckSum(file)
        view.LoadFromFile(file)
        view.ShowMarkerTable = True
        Raise("MouseDown", New MouseEventArgs(MouseButtons.Left, 1, view.MFreqLeft + 2, view.MFreqTop + 2, 0))
        Raise("KeyPress", New KeyPressEventArgs("1"c))
        entry.Text = "10"
        Raise("KeyPress", New KeyPressEventArgs(ChrW(13)), entry)
        Assert.Equal("10.0 ns", GetType(SMCAAView).GetMethod("ScaleFreq", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {view.SetMarker(1), modPlots.DrawModes.DistRL, 1}))
    End Sub

    <Fact>
    Public Sub SaveDataFileMenuRewritesTheFile()
        view.LoadFromFile(WriteSmcaa(AddressOf Segmented))
        view.Title = "Feeder B"

        ClickMenu("menuSaveDataFile")

        Dim again As New SMCAAView
        again.GetPreview(view.CurrentFileName)
        Assert.False(again.CheckSumFailed)
        Assert.Equal("Feeder B", again.sTitle)
        ' Reopened, the marker and the segmented line are where they were.
        Assert.True(view.LoadFromFile(view.CurrentFileName))
        Assert.Equal(2000.0, view.SetMarker(1), 2)
        Assert.Equal(3, view.NodeCount(0))
        Assert.Equal(2000.0F, view.LimitNodeX(0, 1))

        ' So are a DTF file's segmented line (0, 25 and 50 m) and a node added to a single line.
        view.LoadFromFile(WriteSmcaa(Function(x) Segmented(x).Replace("""FREQ""", """DIST""").Replace("value=""RLOS", "value=""DTFR").
            Replace("Limit graph=""RLOS", "Limit graph=""DTFR").Replace("X=""1000000000", "X=""0").Replace("X=""2000000000", "X=""25000000").Replace("X=""3000000000", "X=""50000000")))
        ClickMenu("menuSaveDataFile")
        Assert.True(view.LoadFromFile(view.CurrentFileName))
        Assert.Equal(25.0F, view.LimitNodeX(0, 1))
        Assert.Contains("Averaging = OFF", view.TraceInfo())
        view.LoadFromFile(WriteSmcaa())
        Dim box As SMCAAView.GraphBox = view.GraphBoxes(0)
        Click(MouseButtons.Left, box.Location.Left + 1, box.Location.Top + CInt((15 - box.MaxY) * box.Location.Height / (box.MinY - box.MaxY)))
        ClickMenu("menuAddNode")
        ClickMenu("menuSaveDataFile")
        Assert.True(view.LoadFromFile(view.CurrentFileName))
        Assert.Equal(3, view.NodeCount(0))
        Assert.Equal(2000.0F, view.LimitNodeX(0, 1))
    End Sub

    ' A tab-separated .txt trace (GHz, dB, degrees) is imported through LoadFromFile.
    <Fact>
    Public Sub ImportsTxtTrace()
        Dim file As String = IO.Path.Combine(dir, "feeder.txt")
        IO.File.WriteAllText(file, String.Join(vbCrLf, "Exported", "S331L", "Return Loss", "GHz" & vbTab & "dB" & vbTab & "deg",
                                               "1" & vbTab & "6.02" & vbTab & "0", "2" & vbTab & "10" & vbTab & "90", "3" & vbTab & "20" & vbTab & "180", ""))

        Assert.True(view.LoadFromFile(file))

        Assert.True(view.HaveData)
        Dim box As SMCAAView.GraphBox = view.GraphBoxes(0)
        Assert.Equal(modPlots.DrawModes.ReturnLoss, box.GraphType)
        Assert.Equal(1000.0F, box.MinX)
        Assert.Equal(3000.0F, box.MaxX)
        Assert.Equal({6.02, 10, 20}, box.YData.Take(3).Select(Function(v) Math.Round(v, 2)))
        Assert.Equal("VNA Imported Measurement Data", view.sTitle)
    End Sub

    ' A segmented upper line; a click picks its first node, the node menus add, edit (frmNodeEdit) and level it.
    <Fact>
    Public Sub NodeMenusEditASegmentedLimitLine()
        view.LoadFromFile(WriteSmcaa(AddressOf Segmented))
        Dim box As SMCAAView.GraphBox = view.GraphBoxes(0)
        Assert.True(box.bShowUpperLimit)
        Assert.Equal(3, view.NodeCount(0))
        ' With no node picked, the level menus change nothing.
        Click(MouseButtons.Left, box.Location.Left + box.Location.Width \ 2, box.Location.Top + box.Location.Height - 2)
        ClickMenu("menuHorzRight")
        ClickMenu("menuVertRight")
        Assert.Equal(10.0F, view.LimitNodeY(0, 0))
        Click(MouseButtons.Left, box.Location.Left + 1, box.Location.Top + CInt((10 - box.MaxY) * box.Location.Height / (box.MinY - box.MaxY)))

        ClickMenu("menuAddNode")
        Assert.Equal(4, view.NodeCount(0))
        Assert.Equal(1500.0F, view.LimitNodeX(0, 1))
        AnswerDialog(Function(f) TypeOf f Is frmNodeEdit,
                     Sub(dlg)
                         dlg.Controls("txtPower").Text = "12"
                         CType(dlg.Controls("bttnOk"), Button).PerformClick()
                     End Sub)
        ClickMenu("menuEditNode")
        Assert.Equal(12.0F, view.LimitNodeY(0, 0))
        ClickMenu("menuHorzRight")
        Assert.Equal(view.LimitNodeY(0, 1), view.LimitNodeY(0, 0))
        ClickMenu("menuLowerLimit")
        Assert.True(view.GraphBoxes(0).bShowLowerLimit)
    End Sub

    ' A group delay graph added in PlotSetup: a phase falling 36 degrees a point, wrapping at
    ' -180, is a flat, positive delay.
    <Fact>
    Public Sub GroupDelayOfFallingPhaseIsPositive()
        Dim bytes As New List(Of Byte)
        For i As Integer = 0 To 10
            bytes.AddRange(BitConverter.GetBytes(0.5F * CSng(Math.Cos(-0.2 * Math.PI * i))))
            bytes.AddRange(BitConverter.GetBytes(0.5F * CSng(Math.Sin(-0.2 * Math.PI * i))))
        Next
        view.LoadFromFile(WriteSmcaa(Function(x) x.Replace(TracePoints(), Convert.ToBase64String(bytes.ToArray()))))
        AnswerDialog(Function(f) TypeOf f Is PlotSetup,
                     Sub(dlg)
                         CType(dlg.Controls.Find("chkGroupDelay", True)(0), CheckBox).Checked = True
                         dlg.AcceptButton.PerformClick()
                     End Sub)
        view.ShowEditDialog()
        Dim gd As Double() = view.GraphBoxes.First(Function(b) b.GraphType = modPlots.DrawModes.GroupDelay).YData
        Assert.True(gd.All(Function(d) d > 0 AndAlso Math.Abs(d - gd(5)) < 0.01), String.Join(" ", gd))
    End Sub

    ' In zoom mode a drag narrows the box; Undo Zoom brings back the file's scale.
    <Fact>
    Public Sub DragZoomsAndUndoZoomRestores()
        view.LoadFromFile(WriteSmcaa())
        ClickMenu("menuMouseZoom")
        Dim loc As modPlots.MyBox = view.GraphBoxes(0).Location

        Click(MouseButtons.Left, loc.Left + loc.Width \ 4, loc.Top + loc.Height \ 4, loc.Left + loc.Width * 3 \ 4, loc.Top + loc.Height * 3 \ 4)
        Assert.InRange(view.GraphBoxes(0).MinX, 1400, 1600)
        Assert.InRange(view.GraphBoxes(0).MaxX, 2400, 2600)
        Assert.InRange(view.GraphBoxes(0).MaxY, 22, 23)

        ClickMenu("menuUndoZoom")
        Assert.Equal(1000.0F, view.GraphBoxes(0).MinX)
        Assert.Equal(3000.0F, view.GraphBoxes(0).MaxX)
        Assert.Equal(30.0F, view.GraphBoxes(0).MaxY)
    End Sub

    ' CSV, tab-delimited text, Touchstone and .dat exports, and the file's text on the
    ' clipboard. A cancelled Touchstone dialog writes nothing.
    <Fact>
    Public Sub ExportsCsvS2pDatAndCopiesToClipboard()
        view.LoadFromFile(WriteSmcaa())
        Dim f As Func(Of String, String) = Function(ext) IO.Path.Combine(dir, "feeder" & ext)

        AnswerDialog(Function(d) d.AcceptButton IsNot Nothing, Sub(dlg) dlg.Close())
        ClickMenu("MenuExports2p")
        Assert.Empty(Directory.GetFiles(dir, "*.s2p"))
        view.ExportCSV(f(".csv"))
        view.ExportCSV(f(".txt"), 2)
        view.ExportCSV(f(".s2p"))
        AnswerFileDialog(f(".dat"))
        ClickMenu("menuSaveFile")
        ClickMenu("menuCopy2Clip")

        Assert.Contains("1000", IO.File.ReadAllText(f(".csv")))
        Assert.Contains("Limit", IO.File.ReadAllLines(f(".csv")))
        Assert.Contains("Model" & vbTab & "S331L", IO.File.ReadAllText(f(".txt")))
        Assert.Contains("# MHz S", IO.File.ReadAllText(f(".s2p")))
        Assert.StartsWith("FREQ_START=1000000000", IO.File.ReadAllText(f(".dat")))
        Assert.Equal(IO.File.ReadAllText(view.CurrentFileName), Clipboard.GetText())
    End Sub

    ' The JPEG picture, the preview thumbnail written to a file, and the HTML report with its picture.
    <Fact>
    Public Sub SavesPicturePreviewAndReport()
        Dim file As String = WriteSmcaa()
        view.LoadFromFile(file)
        Dim jpg As String = IO.Path.Combine(dir, "pic.jpg"), png As String = IO.Path.Combine(dir, "thumb.png")

        view.SavePicture(jpg, True, True, False, 90)
        view.Preview2File(file, png)
        Dim report As String = view.CreateReport()

        Using pic As Image = Image.FromFile(jpg)
            Assert.Equal(Imaging.ImageFormat.Jpeg, pic.RawFormat)
            Assert.True(pic.Height > view.Height, "summary table below the graph")
        End Using
        Using thumb As Image = Image.FromFile(png)
            Assert.Equal(New Size(220, 180), thumb.Size)
        End Using
        ' A thumbnail of another file, or a preview of one that fails to load, leaves the view on its own file.
        Dim other As String = IO.Path.Combine(dir, "other.smcaa")
        IO.File.Copy(file, other)
        view.Preview2File(other, png)
        Assert.Equal(file, view.CurrentFileName)
        Assert.Null(view.GetPreview(IO.Path.Combine(dir, "missing.smcaa")))
        view.LoadFromFile(file)
        Assert.Equal(view.Size, view.GetPicture().Size)
        Dim src As String = Regex.Match(report, "src=""([^""]+)""").Groups(1).Value
        Assert.True(IO.File.Exists(src), src)
        Assert.Contains("Measurement Parameters", report)
    End Sub

    ' PlotSetup sets the return-loss scale and smoothing and adds a VSWR graph for the
    ' file's one trace, and counts a ticked magnitude graph among the four; a click on the
    ' title edits it.
    <Fact>
    Public Sub PlotSetupAndTitleEditing()
        view.LoadFromFile(WriteSmcaa())
        Dim phaseOpen As Boolean = True
        AnswerDialog(Function(f) TypeOf f Is PlotSetup,
                     Sub(dlg)
                         dlg.Controls.Find("txtRLTop", True)(0).Text = "40"
                         CType(dlg.Controls.Find("chkSmoothing", True)(0), CheckBox).Checked = True
                         Dim chk As Func(Of String, CheckBox) = Function(name) CType(dlg.Controls.Find(name, True)(0), CheckBox)
                         chk("chkMag").Checked = True
                         chk("chkSmith").Checked = True
                         Raise("Click", EventArgs.Empty, chk("chkVSWR"))
                         phaseOpen = chk("chkPhase").Enabled
                         chk("chkMag").Checked = False
                         chk("chkSmith").Checked = False
                         dlg.AcceptButton.PerformClick()
                     End Sub)
        view.ShowEditDialog()

        Assert.False(phaseOpen)
        Assert.Equal(modPlots.DrawModes.VSWR, view.GraphBoxes(0).GraphType)
        Assert.Equal(2.0F, view.GraphBoxes(0).MaxY)
        Assert.Equal(40.0F, view.GraphBoxes(1).MaxY)
        Assert.True(view.Controls("lblSmoothing").Visible)
        ' The view's registry key still takes the tower name after the dialog's OK.
        AnswerDialog(Function(f) f.Text = "Enter Tower Name",
                     Sub(dlg)
                         dlg.Controls.OfType(Of TextBox)().First().Text = "Tower 7"
                         dlg.AcceptButton.PerformClick()
                     End Sub)
        ClickMenu("menuEditTowerName")
        Assert.Equal("Tower 7", view.sTowerName)

        Dim title As Rectangle = CType(GetType(SMCAAView).GetField("titleBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view), Rectangle)
        AnswerDialog(Function(f) f.Text = "Enter Title",
                     Sub(dlg)
                         dlg.Controls.OfType(Of TextBox)().First().Text = "Feeder C"
                         dlg.AcceptButton.PerformClick()
                     End Sub)
        Raise("MouseClick", New MouseEventArgs(MouseButtons.Left, 1, title.X + 2, title.Y + 2, 0))
        Assert.Equal("Feeder C", view.sTitle)
    End Sub
    ' Prints through the view's own print path to the default printer, the CUPS-PDF stand-in
    ' (stubs/printer/setup.sh): a complete PDF holding the drawn graph must come out.
    <Fact>
    Public Sub PrintWritesAPageToTheDefaultPrinter()
        Const outDir As String = "/var/spool/cups-pdf/out"
        view.LoadFromFile(WriteSmcaa())
        Dim before As String() = Directory.GetFiles(outDir)
        view.PrintGraphNoDialog(True, True, True, New Printing.PrinterSettings().PrinterName, True, True)
        Dim pdf As String = "", printed As String = Nothing
        For i As Integer = 1 To 600
            For Each f As String In Directory.GetFiles(outDir)
                If Array.IndexOf(before, f) < 0 Then printed = f : pdf = File.ReadAllText(f, Encoding.GetEncoding(28591))
            Next
            If pdf.TrimEnd().EndsWith("%%EOF") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        If printed IsNot Nothing Then File.Delete(printed)
        Assert.StartsWith("%PDF", pdf)
        Assert.Contains("/Image", pdf)
    End Sub

End Class
