Imports System.Drawing

Public Class IXREMEXViewTests

    Private Shared ReadOnly Yellow As Func(Of Color, Boolean) = Function(c) c.R > 180 And c.G > 180 And c.B < 90

    ' Pixels of the view's picture that match: yellow trace, green limit line, marker table.
    Private Shared Function Pixels(v As IXREMEXView, match As Func(Of Color, Boolean)) As Integer
        Dim b As Bitmap = v.GetPicture()
        Dim n As Integer = 0
        For x = 0 To b.Width - 1
            For y = 0 To b.Height - 1
                If match(b.GetPixel(x, y)) Then n += 1
            Next
        Next
        Return n
    End Function

    ' Each family's file is drawn with its trace, marker 1 in the marker table and the upper limit.
    ' Marker 2, made a delta marker on marker 1, shows its delta (0 Hz, its own -55.5 dB) there.
    <Theory>
    <InlineData("Port", "MS27102A", Nothing)>
    <InlineData("Modes", "MS2760A", Nothing)>
    <InlineData("Modes", "MS2090A", "0")>
    Public Sub LoadsEachFamilyAndDrawsIt(layout As String, model As String, sum As String)
        Dim file = Samples.Write(Samples.TempFile(If(sum Is Nothing, "ixremex", "fmspa")), layout, model, sum)
        Dim xml = Replace(IO.File.ReadAllText(file), "OFF""/><Setting id=""MarkerReference"" value=""0", "DELT""/><Setting id=""MarkerReference"" value=""1", 1, 1)
        IO.File.WriteAllText(file, Replace(xml, "MarkerState"" value=""0", "MarkerState"" value=""1", 1, 1))
        If sum IsNot Nothing Then Checksum.Tools.ResetChecksum(file, Checksum.ChecksumCalculator.PrivateKey)
        Dim v = Load(file)
        Assert.True(v.HaveData)
        Assert.Equal(1000.0, v.Markers(0).Freq, 6)
        Assert.Equal(-55.5, v.Markers(0).Power, 6)
        Dim delta = CType(Member(v, "markerTableModel"), List(Of IXREMEX.MarkerInfo))(1)
        Assert.Equal(IXREMEX.MarkerMode.Delta, delta.MarkerMode)
        Assert.Equal(0.0, delta.XValue, 6)
        Assert.Equal(-55.5, delta.YValue, 6)
        Assert.Equal(2, v.LimitNodeCount(0))
        Assert.Equal(-30.0F, v.LimitLines(0, 1, 1))
        Assert.True(Pixels(v, Yellow) > 100)
        Assert.True(Pixels(v, Function(c) c.R = &H9A And c.G = &HFF And c.B = &HF5) > 10000)
        Assert.True(Pixels(v, Function(c) c.G > 90 And c.R < 40 And c.B < 40) > 100)
        IO.File.Delete(file)
    End Sub

    ' Key=value text (a .lim file, or legacy text) opens on its own: its limit line over a
    ' hidden placeholder trace. The key on the first line is read too.
    <Theory>
    <InlineData("lim")>
    <InlineData("ixremex")>
    Public Sub KeyValueTextLoadsItsLimitLine(ext As String)
        Dim text = Samples.TempFile(ext)
        IO.File.WriteAllText(text, "LIM_LFLAGS_UP-1=4" & vbCrLf & "LIM_NUMPTS_UP-1=3" & vbCrLf & "LIM_FREQNC_UP0=950" & vbCrLf &
            "LIM_FREQNC_UP1=1000" & vbCrLf & "LIM_FREQNC_UP2=1050" & vbCrLf & "LIM_MAGNTD_UP0=-20" & vbCrLf &
            "LIM_MAGNTD_UP1=-25" & vbCrLf & "LIM_MAGNTD_UP2=-20" & vbCrLf)
        Dim v = Load(text)
        Assert.Equal(3, v.LimitNodeCount(0))
        Assert.Equal(-25.0F, v.LimitLines(0, 1, 1))
        Assert.Equal(1050.0F, v.LimitLines(0, 0, 2))
        Assert.True(Pixels(v, Function(c) c.G > 90 And c.R < 40 And c.B < 40) > 100)
        Assert.Equal(0, Pixels(v, Yellow))
        IO.File.Delete(text)
    End Sub

    <Fact>
    Public Sub BadChecksumIsRefused()
        Dim file = Samples.WriteMS20x0A(Samples.TempFile("fmspa"))
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("-50.5", "-51.5"))
        Dim v = Load(file)
        Assert.False(v.HaveData)
        Assert.Equal(0, Pixels(v, Yellow))
        IO.File.Delete(file)
    End Sub

    ' A moved marker is saved (with a fresh checksum for MS20x0A) and read back.
    <Theory>
    <InlineData("ixremex")>
    <InlineData("fmspa")>
    Public Sub SaveFileWritesAFileThatLoadsAgain(ext As String)
        Dim file = Samples.Write(Samples.TempFile(ext), "Modes", If(ext = "fmspa", "MS2090A", "MS2760A"), If(ext = "fmspa", "0", Nothing))
        Dim v = Load(file)
        v.Markers(0).Freq = 1020.0
        v.Markers(0).Power = -52.5
        Assert.True(v.SaveFile(file))
        Dim w = Load(file)
        Assert.True(w.HaveData)
        Assert.Equal(1020.0, w.Markers(0).Freq, 6)
        IO.File.Delete(file)
    End Sub

    ' A full spectrum (six traces, its measurement window and the marker table) prints through
    ' the view's own print path, in landscape, to the default printer, the CUPS-PDF stand-in
    ' (stubs/printer/setup.sh): a complete PDF holding the drawn spectrum must come out.
    <Fact>
    Public Sub FullSpectrumPrintsToTheDefaultPrinter()
        Const outDir As String = "/var/spool/cups-pdf/out"
        Dim file = Samples.WriteMS276xA(Samples.TempFile("ixremex"))
        Dim xml = IO.File.ReadAllText(file), trace = xml.Substring(xml.IndexOf("<Trace "), xml.IndexOf("</Traces>") - xml.IndexOf("<Trace "))
        For n = 2 To 6
            xml = xml.Replace("</Traces>", trace.Replace("Trace1", "Trace" & n) & "</Traces>")
        Next
        IO.File.WriteAllText(file, xml)
        Dim v = Load(file)
        IO.File.Delete(file)
        Assert.True(v.bMeasurementWindow)
        Dim before = Directory.GetFiles(outDir)
        v.PrintGraphNoDialog(True, True, True, New Drawing.Printing.PrinterSettings().PrinterName, True, True)
        Dim pdf = "", printed As String = Nothing
        For i = 1 To 600
            For Each f In Directory.GetFiles(outDir)
                If Array.IndexOf(before, f) < 0 Then printed = f : pdf = IO.File.ReadAllText(f, System.Text.Encoding.GetEncoding(28591))
            Next
            If pdf.TrimEnd().EndsWith("%%EOF") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        If printed IsNot Nothing Then IO.File.Delete(printed)
        Assert.StartsWith("%PDF", pdf)
        Assert.Contains("/Image", pdf)
    End Sub

End Class
