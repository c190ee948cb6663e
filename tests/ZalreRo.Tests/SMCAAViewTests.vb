Imports System.Text
Imports System.Text.RegularExpressions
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
End Class
