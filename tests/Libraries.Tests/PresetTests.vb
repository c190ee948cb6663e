Public Class PresetTests

    ' What SavePreset/SaveLimitLines write, LoadPreset/LoadLimitLinePreset read back.
    <Fact>
    Public Sub SaveThenLoadRoundTrip()
        Dim file As String = Path.GetTempFileName()
        Dim lines(1, 2, 39) As Single
        Dim counts(1) As Short
        lines(1, 0, 0) = 1.5F : lines(1, 1, 0) = -10
        lines(1, 0, 1) = 2.5F : lines(1, 1, 1) = -20
        counts(1) = 2
        Dim p As New Preset.IXREMEXPreset
        p.CreatePresetXML(file)
        p.AddApplicationPreset()
        p.AddApplicationTypeElement("FMSPA")
        p.AddApplicationDomainElement("Time")
        p.AddGraphLimitsPreset()
        p.AddGraphLimitsElement(100.0, 200.0)
        p.AddMarkerPreset()
        p.AddMarkerElement("3", 150.25, 7, -33.5, 33, 2)
        p.AddLimitLinePreset()
        p.AddLimitLineElement("UpperLimitLine", False, 0, lines, counts, 0)
        p.AddLimitLineElement("LowerLimitLine", True, 2, lines, counts, 1)

        Dim r As New Preset.IXREMEXPreset
        r.SetFileName(file)
        Dim appType As String = "", domain As String = "", maxX, minX, value As Double
        Dim point, power As Single, state, ref, n As Integer, vis As Boolean
        r.GetApplicationType(appType)
        r.GetApplicationDomain(domain)
        r.GetGraphLimits(maxX, minX)
        r.GetMarkerValues("3", value, point, power, state, ref)
        Assert.Equal({"FMSPA", "Time"}, {appType, domain})
        Assert.Equal({200.0, 100.0, 150.25}, {maxX, minX, value})
        Assert.Equal({7.0F, -33.5F}, {point, power})
        Assert.Equal({33, 2}, {state, ref})

        r.GetLimitLineVisibility("UpperLimitLine", vis)
        Assert.False(vis)
        r.GetLimitLineVisibility("LowerLimitLine", vis)
        Assert.True(vis)
        r.GetLimitLineCount("LowerLimitLine", n)
        Dim x0, x1, y1, y0 As Double
        r.CheckGraphLimits("LowerLimitLine", n, x0, x1, y1, y0)
        Assert.Equal({1.5, 2.5, -10.0, -20.0}, {x0, x1, y1, y0})
        Dim got(1, 2, 39) As Single
        Dim gotCounts(1) As Short
        r.GetLimitLineValues("LowerLimitLine", gotCounts, 1, n, got)
        Assert.Equal(2S, gotCounts(1))
        Assert.Equal({2.5F, -20.0F}, {got(1, 0, 1), got(1, 1, 1)})
        IO.File.Delete(file)
    End Sub

End Class
