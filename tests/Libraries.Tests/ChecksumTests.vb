''' <summary>
''' Exercises the checksum tools on temporary files: each case resets a file's checksum with the
''' calculator's key, then judges it through Verify, which pairs the file with a copy of itself that
''' has the checksum stripped.
''' </summary>
Public Class ChecksumTests

    Private Const Key As String = Checksum.ChecksumCalculator.PrivateKey

    ''' <summary>
    ''' Verification compares the file with its stripped copy, so both must exist when
    ''' VerifyCheckSum runs; the copy is deleted after the result is stored.
    ''' </summary>
    Private Shared Function Verify(file As String) As Boolean
        Dim tmp As String = Path.GetTempFileName()
        Checksum.ChecksumCalculator.StripCheckSum(file, tmp)
        Verify = Checksum.ChecksumCalculator.VerifyCheckSum(file, tmp)
        IO.File.Delete(tmp)
    End Function

    ' A reset file verifies (also after a second reset); an edited one does not.
    <Theory>
    <InlineData("<?xml version=""1.0""?>" & vbCrLf & "<Rendalor>" & vbCrLf & "  <Checksum value=""1""/>" & vbCrLf & "  <A>5</A>" & vbCrLf & "</Rendalor>" & vbCrLf, "<A>5</A>", "<A>6</A>")>
    <InlineData("<?xml version=""1.0""?>" & vbLf & "<Rendalor>" & vbLf & "  <A>5</A>" & vbLf & "</Rendalor>" & vbLf, "<A>5</A>", "<A>6</A>")>
    <InlineData("FREQ_START=1" & vbCrLf & "CHECKSUM=0000000001" & vbCrLf & "FREQ_STOP=2" & vbCrLf, "FREQ_STOP=2", "FREQ_STOP=3")>
    Public Sub ResetThenVerifyAndTamper(content As String, original As String, tampered As String)
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, content)
        ' The inputs cover XML with and without a Checksum element and key=value text.
        Assert.True(Checksum.Tools.ResetChecksum(file, Key))
        Assert.True(Verify(file))
        Checksum.Tools.ResetChecksum(file, Key)
        Assert.True(Verify(file))
        ' Only body text changes, so the stored checksum no longer matches.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(original, tampered))
        Assert.False(Verify(file))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub FileWithoutChecksumFails()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "A=1" & vbCrLf)
        Assert.False(Verify(file))
        IO.File.Delete(file)
    End Sub

End Class
