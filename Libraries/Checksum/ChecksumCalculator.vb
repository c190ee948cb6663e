''' <summary>
''' The program's one checksum: HMAC-SHA256 over the file's text with CRLF made LF and its
''' checksum line taken out, the first 4 bytes read as a big-endian unsigned integer and written
''' as 10 digits. XML files carry it as a Checksum element, legacy key=value text as a
''' CHECKSUM= line at the end.
''' </summary>
Public Module ChecksumCalculator

    ' The key the program gives (modPlots.SetCheckSum).
    Public Const PrivateKey As String = "CHECKSUM_KEY_PLACEHOLDER"

    Public ReadOnly XmlLine As New Regex("^\s*<Checksum\b[^>]*>\s*\r?\n?", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
    Private ReadOnly LegacyLine As New Regex("^CHECKSUM=[^\n]*\n?", RegexOptions.Multiline)
    Private ReadOnly XmlValue As New Regex("<Checksum\b[^>]*\bvalue\s*=\s*""([^""]*)""", RegexOptions.IgnoreCase)
    Private ReadOnly LegacyValue As New Regex("^CHECKSUM=([^\r\n]*)", RegexOptions.Multiline)

    ''' <summary>Writes fileName's text, without its checksum line, to tmpFile.</summary>
    Public Sub StripCheckSum(ByVal fileName As String, ByVal tmpFile As String)
        File.WriteAllText(tmpFile, StripText(File.ReadAllText(fileName)), New UTF8Encoding(False))
    End Sub

    ''' <summary>True when the checksum fileName carries matches the text in tmpFile.</summary>
    Public Function VerifyCheckSum(ByVal fileName As String, ByVal tmpFile As String) As Boolean
        Dim stored As String = StoredChecksum(File.ReadAllText(fileName))
        If stored = "" Then Return False
        Return stored = ComputeChecksum(File.ReadAllText(tmpFile).Replace(vbCrLf, vbLf), PrivateKey)
    End Function

    Friend Function IsXml(ByVal text As String) As Boolean
        If XmlLine.IsMatch(text) Then Return True
        If LegacyLine.IsMatch(text) Then Return False
        Return text.TrimStart().StartsWith("<")
    End Function

    ' The text that is hashed: LF line ends, first checksum line removed.
    Public Function StripText(ByVal text As String) As String
        Dim normalized As String = text.Replace(vbCrLf, vbLf)
        Dim m As Match = If(IsXml(normalized), XmlLine, LegacyLine).Match(normalized)
        If m.Success Then normalized = normalized.Remove(m.Index, m.Length)
        Return normalized
    End Function

    Public Function StoredChecksum(ByVal text As String) As String
        Dim m As Match = If(IsXml(text), XmlValue, LegacyValue).Match(text)
        If m.Success Then Return m.Groups(1).Value.Trim()
        Return ""
    End Function

    Public Function ComputeChecksum(ByVal strippedText As String, ByVal key As String) As String
        Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes(key))
            Dim h As Byte() = hmac.ComputeHash(Encoding.UTF8.GetBytes(strippedText))
            Dim v As UInteger = (CUInt(h(0)) << 24) Or (CUInt(h(1)) << 16) Or (CUInt(h(2)) << 8) Or CUInt(h(3))
            Return v.ToString("D10")
        End Using
    End Function

End Module
