/*
 * Builds a two-trace cable and antenna XML file in memory, writes it to a per-test temp folder
 * with a checksum from ChecksumProvider, and checks RaptorDataAdapter against it: loading,
 * checksum and graph-type rejection, edits kept through SaveAs, CSV export, per-graph scale
 * limits, trace counting and dual-graph splitting. Most tests start from Write(Xml()), so the
 * expected values below come from the Start/Stop frequencies, point count, scales, marker and
 * limit lines set in Trace and Xml.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Raptor;
using Xunit;

public class RaptorDataAdapterTests : IDisposable
{
    /// <summary>
    /// A fresh GUID-named folder keeps each test's files apart; xUnit builds one instance per test,
    /// so the constructor and Dispose create and remove it around every test.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "raptor-" + Guid.NewGuid().ToString("N"));

    public RaptorDataAdapterTests() { Directory.CreateDirectory(dir); }

    public void Dispose() { Directory.Delete(dir, true); }

    /// <summary>
    /// Each trace has an RLOS and an SWR scale, marker M1 at 2 GHz, an active single upper limit
    /// line with no X values, and an inactive two-segment lower limit line.
    /// </summary>
    private static string Trace(string name, string graph, string data) =>
$@"        <Trace name=""{name}"">
          <Settings>
            <Setting id=""GraphType"" value=""{graph}"" />
            <Setting id=""TraceDomain"" value=""FREQ"" />
            <Setting id=""GraphTop"" value=""0"" />
            <Setting id=""GraphBottom"" value=""-60"" />
          </Settings>
          <Scales>
            <Scale graph=""RLOS"" Top=""0"" Bottom=""-60"" SmithChartScale=""1"" />
            <Scale graph=""SWR"" Top=""3"" Bottom=""1"" SmithChartScale=""1"" />
          </Scales>
          <Markers Domain=""FREQ"">
            <Marker name=""M1"" Initialized=""true"">
              <Settings>
                <Setting id=""MarkerState"" value=""1"" />
                <Setting id=""MarkerMode"" value=""NORM"" />
                <Setting id=""MarkerPosition"" value=""2000000000"" />
              </Settings>
            </Marker>
          </Markers>
          <Limits domain=""FREQ"">
            <Limit graph=""{graph}"">
              <LimitLineControl state=""ON"" activeLineMode=""SINGLE"" type=""UPPER"">
                <Lines mode=""SINGLE"" count=""1""><Line id=""0"" startY=""-10"" stopY=""-12"" /></Lines>
              </LimitLineControl>
              <LimitLineControl state=""OFF"" activeLineMode=""SEGMENTED"" type=""LOWER"">
                <Lines mode=""SEGMENTED"" count=""2"">
                  <Line id=""0"" startX=""1000000000"" startY=""-40"" stopX=""2000000000"" stopY=""-30"" />
                  <Line id=""1"" startX=""2000000000"" startY=""-30"" stopX=""3000000000"" stopY=""-35"" />
                </Lines>
              </LimitLineControl>
            </Limit>
          </Limits>
          <TraceData>{data}</TraceData>
        </Trace>
";

    /// <summary>
    /// graph2 sets the second trace's graph type and units sets DistanceUnits; the Checksum line
    /// holds only a placeholder value that Write swaps for a real one.
    /// </summary>
    private static string Xml(string graph2 = "SWR", string units = "MET") =>
$@"<?xml version=""1.0"" encoding=""utf-8""?>
<Rendalor>
  <Header>
    <Model value=""S331L"" />
    <OptionsInstalled value=""2/10"" />
    <TimeStamp day=""5"" month=""3"" year=""2021"" hour=""14"" minute=""7"" second=""9"" />
  </Header>
  <System><Settings><Setting id=""Language"" value=""EN"" /></Settings></System>
  <Application id=""CAA"" name=""Cable and Antenna Analyzer"">
    <Modes>
      <Mode name=""CAA"">
        <Settings>
          <Setting id=""StartFrequency"" value=""1000000000"" />
          <Setting id=""StopFrequency"" value=""3000000000"" />
          <Setting id=""DisplayPointCount"" value=""3"" />
          <Setting id=""TotalTraceCount"" value=""2"" />
          <Setting id=""ActiveTrace"" value=""1"" />
          <Setting id=""DistanceUnits"" value=""{units}"" />
          <Setting id=""PropVelocity"" value=""0.8"" />
          <Setting id=""StopDistance"" value=""10"" />
        </Settings>
        <Ports><Port name=""Port1""><Settings><Setting id=""PortSourcePowerRange"" value=""HIGH"" /></Settings></Port></Ports>
        <Traces>
{Trace("Tr1", "RLOS", "AAAAPwAAgL4AAAA+AABAPwAAwL8AAABA")}{Trace("Tr2", graph2, "AADAPwAAoD8AAJA/AADgPwAAwD8AAABA")}        </Traces>
      </Mode>
    </Modes>
  </Application>
  <Checksum value=""0000000000"" />
  <Appendix>
    <Title value=""Feeder A"" />
    <Overlays><Overlay shown=""true"" value=""over.smcaa"" /></Overlays>
  </Appendix>
</Rendalor>
";

    /// <summary>Writes the file with its checksum line taken from ChecksumProvider.</summary>
    private string Write(string xml, string name = "m.smcaa")
    {
        // Multiline lets ^ match at the start of the Checksum line, and the match takes that
        // line's leading spaces and its line break.
        var m = Regex.Match(xml, @"^\s*<Checksum\b[^>]*>\s*\r?\n?", RegexOptions.Multiline);
        string rest = xml.Remove(m.Index, m.Length);
        // The checksum covers the UTF-8 bytes of the document with the Checksum line removed, and
        // the new line goes back in at the same place.
        string sum = ChecksumProvider.Instance().GetEncryptedChecksum(Encoding.UTF8.GetBytes(rest));
        string path = Path.Combine(dir, name);
        File.WriteAllText(path, rest.Insert(m.Index, " <Checksum value=\"" + sum + "\"/>\n"));
        return path;
    }

    [Fact]
    public void LoadsFrequenciesPointsGraphsMarkersLimitsAndAppendix()
    {
        var adapter = RaptorDataAdapter.CreateFromFile(Write(Xml()));

        // Three display points spread from 1 GHz to 3 GHz give a step of (3e9 - 1e9) / (3 - 1) =
        // 1e9.
        Assert.Equal(new[] { 1e9, 2e9, 3e9 }, adapter.FrequencyPoints);
        // Three points give six floats, two per point, matching the pairs the CSV test finds.
        Assert.Equal(new[] { 0.5f, -0.25f, 0.125f, 0.75f, -1.5f, 2f }, adapter.GetTracePoints(0));
        Assert.Equal(GraphType.ReturnLoss, adapter.GetGraphType(0));
        Assert.Equal(GraphType.SWR, adapter.GetGraphType("Tr2"));
        var marker = adapter.GetMarkerSettings(0, 0);
        Assert.True(marker.IsOn && marker.IsNormal && marker.Initialized);
        Assert.Equal(2e9, marker.Position);
        Assert.Equal(GraphType.ReturnLoss, marker.GraphType);
        var limits = adapter.GetLimits(0);
        Assert.Equal(LimitLineControl.LineMode.Single, limits.ActiveLineMode);
        Assert.True(limits.SingleUpperLimitsEnabled && limits.ShowUpperLimit);
        Assert.False(limits.SegmentedLowerLimitsEnabled);
        // The single line has only Y values, so its X values are the start and stop frequencies:
        // 1e9, 3e9.
        Assert.Equal(new List<double> { 1e9, -10, 3e9, -12 }, limits.UpperSingleLimitPoints);
        // Two segments meeting at 2e9 come back as three points, with the shared point listed
        // once.
        Assert.Equal(new List<double> { 1e9, -40, 2e9, -30, 3e9, -35 }, limits.LowerSegmentedLimitPoints);
        Assert.Equal("Feeder A", adapter.Appendix.Title);
        Assert.True(adapter.Appendix.IsOverlayShown(0));
        Assert.Equal("over.smcaa", adapter.Appendix.GetOverlayValue(0));
        Assert.False(adapter.Appendix.IsOverlayShown(1));
    }

    [Fact]
    public void RefusesBadChecksumAndUnsupportedGraph()
    {
        string path = Write(Xml());
        // The edit is made after the checksum was written, so the stored checksum no longer
        // matches the content.
        File.WriteAllText(path, File.ReadAllText(path).Replace("Feeder A", "Feeder B"));
        Assert.Throws<ChecksumValidationException>(() => RaptorDataAdapter.CreateFromFile(path));

        // Write gives this file a valid checksum, so the exception comes from the GDEL graph type
        // alone.
        Assert.Throws<UnsupportedGraphException>(() => RaptorDataAdapter.CreateFromFile(Write(Xml(graph2: "GDEL"))));
    }

    [Fact]
    public void EditsSurviveSaveAsWithValidChecksum()
    {
        var adapter = RaptorDataAdapter.CreateFromFile(Write(Xml()));
        adapter.DistanceUnits = DistanceUnits.Feet;
        // Switching to feet converts the stored stop distance: 10 m × 3.28084 = 32.8084 ft.
        Assert.Equal(32.8084, adapter.StopDistance, 6);
        adapter.PropagationVelocity = 0.7;
        var marker = adapter.GetMarkerSettings(0, 0);
        marker.Type = MarkerSettings.MarkerType.DELTA;
        marker.DisplayYValue = "-13.5";
        var limits = adapter.GetLimits(0);
        // The active lower limit line is the segmented one, so showing it comes back as
        // SegmentedLowerLimitsEnabled after the reload.
        limits.ShowLowerLimit = true;
        limits.LowerSegmentedLimitPoints = new List<double> { 1e9, -50, 3e9, -45 };
        adapter.Appendix.Tower = "T7";
        adapter.Appendix.ShowOverlay(1, true);
        string saved = Path.Combine(dir, "saved.smcaa");
        Assert.True(adapter.SaveAs(saved));

        // ValidateContent takes the whole saved text, so SaveAs must write a checksum that matches
        // its own output.
        Assert.True(ChecksumProvider.Instance().ValidateContent(File.ReadAllText(saved)));
        var reloaded = RaptorDataAdapter.CreateFromFile(saved);
        Assert.Equal(DistanceUnits.Feet, reloaded.DistanceUnits);
        Assert.Equal(0.7, reloaded.PropagationVelocity);
        Assert.True(reloaded.GetMarkerSettings(0, 0).IsDelta);
        Assert.Equal("-13.5", reloaded.GetMarkerSettings(0, 0).DisplayYValue);
        Assert.True(reloaded.GetLimits(0).SegmentedLowerLimitsEnabled);
        Assert.Equal(new List<double> { 1e9, -50, 3e9, -45 }, reloaded.GetLimits(0).LowerSegmentedLimitPoints);
        Assert.Equal("T7", reloaded.Appendix.Tower);
        Assert.True(reloaded.Appendix.IsOverlayShown(1));
    }

    [Fact]
    public void CsvHoldsThePoints()
    {
        var adapter = RaptorDataAdapter.CreateFromFile(Write(Xml()));
        string csv = adapter.SerializeAsCSV(new DataExportOptions { MeasurementData = true, S11RealImag = true, Delimiter = ";" });
        // Each row is point label, real, imaginary and frequency, with six decimals and the chosen
        // ";" delimiter.
        Assert.Contains("P_0;0.500000;-0.250000;1000000000.000000", csv);
        Assert.Contains("P_2;-1.500000;2.000000;3000000000.000000", csv);
        // A second P_0 row with 1.5 and 1.25 belongs to Tr2, so the export holds the points of
        // both traces.
        Assert.Contains("P_0;1.500000;1.250000;1000000000.000000", csv);
    }

    [Fact]
    public void GraphTopAndBottomPerGraphType()
    {
        var adapter = RaptorDataAdapter.CreateFromFile(Write(Xml()));
        adapter.SetGraphTop(0, GraphType.ReturnLoss, -5);
        adapter.SetGraphBottom(0, GraphType.SWR, 1.5);
        // Scales are kept per graph type, so changing the RLOS top leaves the SWR top at its file
        // value of 3, and the SWR bottom change leaves the RLOS bottom at -60.
        Assert.Equal(-5, adapter.GetGraphTop(0, GraphType.ReturnLoss));
        Assert.Equal(3, adapter.GetGraphTop(0, GraphType.SWR));
        Assert.Equal(1.5, adapter.GetGraphBottom(0, GraphType.SWR));
        Assert.Equal(-60, adapter.GetGraphBottom(0, GraphType.ReturnLoss));
        // With no graph type given, the trace's own graph type (RLOS) is used, which gives -5.
        Assert.Equal(-5, adapter.GetGraphTop(0));
    }

    [Fact]
    public void TraceCountIsZeroForUnreadableFile()
    {
        Assert.Equal(2, RaptorDataAdapter.GetTraceCount(Write(Xml())));
        // A missing file gives a count of 0 instead of an exception.
        Assert.Equal(0, RaptorDataAdapter.GetTraceCount(Path.Combine(dir, "missing.smcaa")));
    }

    [Fact]
    public void SplitDualGraphWritesOneFilePerTrace()
    {
        var snap = RaptorDataAdapter.SplitDualGraph(Write(Xml()));
        Assert.Equal(ApplicationID.SiteMasterCAA, snap.Application);
        Assert.Equal("smcaa", snap.TraceInfo.TraceExtension);

        // The split XML is written as it is returned, with no call to Write, so CreateFromFile
        // accepting it shows each half carries a checksum that passes validation.
        File.WriteAllText(Path.Combine(dir, "one.smcaa"), snap.GraphOneXml);
        File.WriteAllText(Path.Combine(dir, "two.smcaa"), snap.GraphTwoXml);
        var one = RaptorDataAdapter.CreateFromFile(Path.Combine(dir, "one.smcaa"));
        var two = RaptorDataAdapter.CreateFromFile(Path.Combine(dir, "two.smcaa"));
        Assert.Equal(1, one.TotalTraceCount);
        Assert.Equal(GraphType.ReturnLoss, one.GetGraphType(0));
        Assert.Equal(GraphType.SWR, two.GetGraphType(0));
        // The second file holds Tr2 alone, whose first value is 1.5, the same value its first CSV
        // row shows.
        Assert.Equal(1.5f, two.GetTracePoints(0)[0]);
    }
}
