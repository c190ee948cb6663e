Public Class DataModelTests

    ' Each family's file opens as its model and gives its settings, trace, marker and sub-mode.
    <Theory>
    <InlineData("ixremex", "Port", "MS27102A", InstrumentModelClass.MS2710XA)>
    <InlineData("ixremex", "Modes", "MS2760A", InstrumentModelClass.MS276XA)>
    <InlineData("fmspa", "Modes", "MS2090A", InstrumentModelClass.MS20X0A)>
    Public Sub CreateInstanceReadsEachFamily(ext As String, layout As String, modelName As String, expected As InstrumentModelClass)
        Dim file = Samples.Write(Samples.TempFile(ext), layout, modelName, If(ext = "fmspa", "0", Nothing))
        Dim model = RaptorDataModel.CreateInstance(file)
        Assert.Equal(expected, model.InstrumentClass)
        Assert.True(model.IsValid And model.IsChecksumValid)
        Assert.Equal("1000000000", model.GetSpectrumSetting("CenterFrequency").value)
        Assert.Equal(-59.5, CDbl(model.GetTrace()(1).value))
        Assert.Equal("POS", model(0, "MarkerMode").value)
        Assert.Equal(MeasurementMode.ChannelPower, model.MeasurementSubMode)
        Assert.Equal(-30.0, CDbl(model.GetUpperLimits().Data(1)))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ChecksumMismatchIsMarked()
        Dim file = Samples.WriteMS20x0A(Samples.TempFile("fmspa"))
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("-50.5", "-51.5"))
        Dim model = RaptorDataModel.CreateInstance(file)
        Assert.False(model.IsChecksumValid)
        Assert.False(model.IsValid)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ChangedMarkerSurvivesSaveAndReload()
        Dim file = Samples.WriteMS276xA(Samples.TempFile("ixremex"))
        Dim model = RaptorDataModel.CreateInstance(file)
        model("MarkerValue(0)").value = "-12.5"
        model.Save(file)
        Assert.Equal("-12.5", RaptorDataModel.CreateInstance(file)(0, "MarkerValue").value)
        IO.File.Delete(file)
    End Sub

End Class
