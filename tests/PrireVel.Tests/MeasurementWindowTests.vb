Imports System.Drawing

Public Class MeasurementWindowTests

    ''' <summary>
    ''' Builds one Setting element in the form the loader reads from a settings list, with id and
    ''' value as attributes.
    ''' </summary>
    Private Shared Function Setting(id As String, value As String) As String
        Return "<Setting id=""" & id & """ value=""" & value & """/>"
    End Function

    ''' <summary>
    ''' Samples.Write always emits this empty SEM section, so it marks where a case's own section is
    ''' put. The CHP and ACP sections replace it outright. The OBW and THD sections start with it,
    ''' so the empty SEM stays and their own section follows it.
    ''' </summary>
    Private Const NoSem As String = "<SEM><Settings/></SEM>"

    ''' <summary>
    ''' Each row gives the model, the DisplayMeasurement value, the XML section to put in, the
    ''' expected first result text, the expected MeasurementHeight and the expected banner held in
    ''' sMeasurementMode.
    ''' </summary>
    Public Shared ReadOnly Property Files As TheoryData(Of String, String, String, String, Integer, String)
        Get
            Return New TheoryData(Of String, String, String, String, Integer, String) From {
                {"MS27102A", "CHP", "<ChannelPower><Settings>" & Setting("ChannelPowerBandwidth", "20000000") & "</Settings>" &
                    "<MeasurementData power=""-20.5"" density=""-93.5""/></ChannelPower>", "-20.50 dBm", 2, "Channel Power"},
                {"MS2760A", "ACP", "<ACPR><Settings>" & Setting("MainChannelBandwidth", "10000000") & Setting("AdjacentChannelBandwidth", "10000000") &
                    Setting("AlternateChannelBandwidth", "10000000") & Setting("ChannelSpacing", "30000000") & "</Settings><MeasurementData main=""-20"" " &
                    "lowerAdjacentRel=""-45"" upperAdjacentRel=""-46"" lowerAlternateRel=""-60"" upperAlternateRel=""-61""/></ACPR>", "-45.00 dBc", 3, "Adjacent Channel Power"},
                {"MS2090A", "OBW", NoSem & "<OBW><Settings>" & Setting("OccupiedBandwidthMethod", "XDB") & "</Settings><MeasurementData xdbBandwidth=""4000000"" " &
                    "xdbStartFrequency=""998000000"" xdbEndFrequency=""1002000000"" channelPower=""-21.5""/></OBW>", "4.000 MHz", 2, "Occupied Bandwidth"},
                {"MS2090A", "SEM", "<SEM><Settings>" & Setting("SemMaskType", "LT38") & Setting("SemChannelBandwidth", "20000000") & Setting("SemOffsetType", "EDGE") &
                    "</Settings><MeasurementData referenceChannelPwr=""10""><Segments><Segment name=""A""><Result name=""1"" peakFreq=""960000000"" " &
                    "peakPwr=""-60"" limitPass=""1""/></Segment></Segments></MeasurementData></SEM>", "10.00 dBm", 2, "Spectral Emission Mask 5G NR P < 38 dBm"},
                {"MS2090A", "THD", NoSem & "<THD><Settings/><MeasurementData><Fundamental><Frequency>1000000000</Frequency><Level>-20</Level></Fundamental>" &
                    "<Harmonics><Harmonic><Frequency>1050000000</Frequency><Level>-70</Level></Harmonic></Harmonics>" &
                    "<THD><THD><Name>THD</Name><Units>%</Units><Value>0.32</Value></THD></THD></MeasurementData></THD>", "-20.00 dBm", 2, "Total Harmonic Distortion"}
            }
        End Get
    End Property

    ' A file of each measurement kind shows its results in the measurement window and draws it.
    <Theory>
    <MemberData(NameOf(Files))>
    Public Sub FileShowsItsMeasurementWindow(model As String, display As String, section As String, firstValue As String, rows As Integer, banner As String)
        ' Only MS27102A uses the Port layout. MS2760A and MS2090A use the Modes layout.
        Dim layout = If(model = "MS27102A", "Port", "Modes")
        ' MS2090A files carry a checksum, so they get the "0" seed and the .fmspa extension. The
        ' others have no checksum element and use .ixremex.
        Dim sum = If(model = "MS2090A", "0", Nothing)
        ' The display setting is passed as extraSettings, so it is written after the spectrum
        ' settings that Samples.Write fills in.
        Dim file = Samples.Write(Samples.TempFile(If(sum Is Nothing, "ixremex", "fmspa")), layout, model, sum, Setting("DisplayMeasurement", display))
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(NoSem, section))
        ' Samples.Write has already set the checksum, but the section replace above changed the
        ' text, so it must be computed again or the file would be refused.
        If sum IsNot Nothing Then Checksum.Tools.ResetChecksum(file, Checksum.ChecksumCalculator.PrivateKey)
        Dim v As New IXREMEXView() With {.bShowMessages = False, .Size = New Size(800, 600)}
        v.LoadFromFile(file)

        Assert.True(v.bMeasurementWindow)
        Assert.Equal(rows, v.MeasurementHeight)
        ' For ACP, row 0 does not hold the first expected value; -45.00 dBc, the lower adjacent
        ' result, is in row 1. The other kinds show theirs in row 0, column 1.
        Assert.Equal(firstValue, v.MeasurementText(If(display = "ACP", 1, 0), 1))
        ' sMeasurementMode is a non-public instance field, so it is read by reflection.
        Assert.Equal(banner, GetType(IXREMEXView).GetField("sMeasurementMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(v))
        ' The same picture without the window, the channel lines and the mask differs from it.
        Dim shown As New Bitmap(v.GetPicture())
        ' Each of these settings removes one overlay: the measurement window, the channel lines
        ' and the active measurement, such as the mask. AutoRedraw is then set so the next picture
        ' is drawn again.
        v.bMeasurementWindow = False
        v.ChannelPowerWidth = 0
        v.ActiveMeasurement = 0
        v.AutoRedraw = True
        Dim plain As Bitmap = v.GetPicture()
        Dim changed = 0
        ' Only every second pixel in each direction is checked. On the 800 by 600 view that is 400
        ' × 300 = 120,000 samples.
        For x = 0 To shown.Width - 1 Step 2
            For y = 0 To shown.Height - 1 Step 2
                If shown.GetPixel(x, y) <> plain.GetPixel(x, y) Then changed += 1
            Next
        Next
        ' The changed count is the failure message, so a near miss shows how many samples
        ' differed.
        Assert.True(changed > 200, changed.ToString())
        IO.File.Delete(file)
    End Sub

End Class
