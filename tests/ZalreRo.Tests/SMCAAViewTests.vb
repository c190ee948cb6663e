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
    Private Function WriteSmcaa() As String
        Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
"<Rendalor>" & vbLf &
"  <Header><Model value=""S331L"" /><OptionsInstalled value=""2/10"" /><ExternalSerialNumber value=""123456"" /><PackageInfo value=""V1.0"" /><TimeStamp day=""5"" month=""3"" year=""2021"" hour=""14"" minute=""7"" second=""9"" /></Header>" & vbLf &
"  <System><Settings><Setting id=""Language"" value=""EN"" /></Settings></System>" & vbLf &
"  <Application id=""CAA"" name=""Cable and Antenna Analyzer""><Modes><Mode name=""CAA""><Settings>" & vbLf &
"    <Setting id=""StartFrequency"" value=""1000000000"" /><Setting id=""StopFrequency"" value=""3000000000"" /><Setting id=""Span"" value=""2000000000"" />" & vbLf &
"    <Setting id=""DisplayPointCount"" value=""11"" /><Setting id=""TotalTraceCount"" value=""1"" /><Setting id=""ActiveTrace"" value=""1"" />" & vbLf &
"    <Setting id=""DistanceUnits"" value=""MET"" /><Setting id=""PropVelocity"" value=""0.8"" /><Setting id=""StartDistance"" value=""0"" /><Setting id=""StopDistance"" value=""10"" />" & vbLf &
"    <Setting id=""CableLoss"" value=""0"" /><Setting id=""DistanceResolution"" value=""0.1"" /><Setting id=""RfImmunity"" value=""HIGH"" /><Setting id=""ActiveCalibrationType"" value=""NONE"" /><Setting id=""AveragingState"" value=""0"" /><Setting id=""AveragingFactor"" value=""1"" /><Setting id=""SweepCountForAveraging"" value=""1"" />" & vbLf &
"  </Settings><Ports><Port name=""Port1""><Settings><Setting id=""PortSourcePowerRange"" value=""HIGH"" /></Settings></Port></Ports>" & vbLf &
"  <Traces><Trace name=""Tr1"">" & vbLf &
"    <Settings><Setting id=""GraphType"" value=""RLOS"" /><Setting id=""TraceDomain"" value=""FREQ"" /><Setting id=""GroupDelayAperature"" value=""5"" /><Setting id=""SmoothingAperature"" value=""0"" /></Settings>" & vbLf &
"    <Scales><Scale graph=""RLOS"" Top=""30"" Bottom=""0"" SmithChartScale=""1"" /></Scales>" & vbLf &
"    <Markers Domain=""FREQ"">" & Markers() & "</Markers>" & vbLf &
"    <Limits domain=""FREQ""><Limit graph=""RLOS""><LimitLineControl state=""ON"" activeLineMode=""SINGLE"" type=""UPPER""><Lines mode=""SINGLE"" count=""1""><Line id=""0"" startY=""15"" stopY=""15"" /></Lines></LimitLineControl></Limit></Limits>" & vbLf &
"    <TraceData>" & TracePoints() & "</TraceData>" & vbLf &
"  </Trace></Traces></Mode></Modes></Application>" & vbLf &
"  <Checksum value=""0000000000"" />" & vbLf &
"  <Appendix><Title value=""Feeder A"" /></Appendix>" & vbLf &
"</Rendalor>" & vbLf
        Dim m As Match = Regex.Match(xml, "^\s*<Checksum\b[^>]*>\s*\r?\n?", RegexOptions.Multiline)
        Dim rest As String = xml.Remove(m.Index, m.Length)
        Dim sum As String = Raptor.ChecksumProvider.Instance().GetEncryptedChecksum(Encoding.UTF8.GetBytes(rest))
        Dim file As String = IO.Path.Combine(dir, "feeder.smcaa")
        IO.File.WriteAllText(file, rest.Insert(m.Index, " <Checksum value=""" & sum & """/>" & vbLf))
        Return file
    End Function

    ''' <summary>Writes a version 5 legacy key=value file: return loss from 1 to 3 GHz, S11 rows in millionths.</summary>
    Private Function WriteVna() As String
        Dim sb As New StringBuilder("APP_VER=V5.20" & vbCrLf & "ACTIVE_MEASUREMENT=4" & vbCrLf & "UI_DATA_POINTS=11" & vbCrLf & "FREQ_START=1000" & vbCrLf &
            "FREQ_STOP=3000" & vbCrLf & "RL_MAG_TOP=30" & vbCrLf & "RL_MAG_BOTTOM=0" & vbCrLf & "<RENDALOR>" & vbCrLf & "<APP_DATA>" & vbCrLf)
        For i As Integer = 0 To 10
            sb.Append(500000 - 45000 * i & ",0,0,0" & vbCrLf)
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

    ''' <summary>Raises one of the view's Control events through its protected On... method.</summary>
    Private Sub Raise(name As String, e As EventArgs)
        GetType(Control).GetMethod("On" & name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {e})
    End Sub

    ''' <summary>Answers the next file dialog as a user would: types the path and presses its OK button.</summary>
    Private Sub AnswerFileDialog(path As String)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim dlg As Form = Application.OpenForms.OfType(Of Form)().LastOrDefault(Function(f) f.AcceptButton IsNot Nothing)
                               If dlg Is Nothing Then Return
                               t.Dispose()
                               dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                               dlg.AcceptButton.PerformClick()
                           End Sub
        t.Start()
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
        pic.Save(IO.Path.Combine(IO.Path.GetTempPath(), "smcaa.png"), Imaging.ImageFormat.Png)
        Dim yellow As Integer = 0
        For x As Integer = 0 To pic.Width - 1 Step 2
            For y As Integer = 0 To pic.Height - 1 Step 2
                If pic.GetPixel(x, y).ToArgb() = Color.Yellow.ToArgb() Then yellow += 1
            Next
        Next
        Assert.True(yellow > 20, "trace drawn")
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
        Assert.True(view.LoadFromFile(WriteVna()))

        Assert.True(view.HaveData)
        Dim box As SMCAAView.GraphBox = view.GraphBoxes(0)
        Assert.Equal(modPlots.DrawModes.ReturnLoss, box.GraphType)
        Assert.Equal(1000.0F, box.MinX)
        Assert.Equal(3000.0F, box.MaxX)
        Assert.Equal(6.02, box.YData(0), 2)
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
    Public Sub MouseMenusSetTheMouseMode()
        view.LoadFromFile(WriteSmcaa())

        ClickMenu("menuMouseDistance")
        Assert.Equal(SMCAAView.MouseModes.Distance, view.MouseMode)
        ClickMenu("menuMouseDragOverlay")
        Assert.Equal(SMCAAView.MouseModes.DragOverlay, view.MouseMode)
        ClickMenu("menuMouseRealImg")
        Assert.False(view.SmithCoords)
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
        view.LoadFromFile(WriteSmcaa())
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
    End Sub

    <Fact>
    Public Sub ResizeRebuildsTheBitmap()
        view.LoadFromFile(WriteSmcaa())

        frm.Size = New Size(640, 480)

        Assert.Equal(view.Size, view.GetPicture().Size)
        Assert.True(view.IsResizing)
    End Sub

    <Fact>
    Public Sub TypedDigitStartsMarkerEntry()
        view.LoadFromFile(WriteSmcaa())
        view.ShowMarkerTable = True
        ' A click on the marker table's first row makes marker 1 the active marker.
        Raise("MouseDown", New MouseEventArgs(MouseButtons.Left, 1, view.MFreqLeft + 2, view.MFreqTop + 2, 0))

        Raise("KeyPress", New KeyPressEventArgs("2"c))

        Dim entry As Control = view.Controls("txtMarkerEntry")
        Assert.True(entry.Visible)
        Assert.Equal("2", entry.Text)
    End Sub

    <Fact>
    Public Sub SaveDataFileMenuRewritesTheFile()
        view.LoadFromFile(WriteSmcaa())
        view.Title = "Feeder B"

        ClickMenu("MenuItem21")

        Dim again As New SMCAAView
        again.GetPreview(view.CurrentFileName)
        Assert.False(again.CheckSumFailed)
        Assert.Equal("Feeder B", again.sTitle)
    End Sub
End Class
