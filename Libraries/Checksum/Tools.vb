''' <summary>Writes a fresh checksum into a saved file.</summary>
Public Class Tools

    ''' <summary>
    ''' Replaces (or adds) the file's checksum, computed with key. XML files get
    ''' " &lt;Checksum value="NNNNNNNNNN"/&gt;" in place of the old element, or after the root's
    ''' start tag; legacy text gets "CHECKSUM=NNNNNNNNNN" as its last line.
    ''' </summary>
    Public Shared Function ResetChecksum(ByVal fileName As String, ByVal key As String) As Boolean
        Dim text As String = File.ReadAllText(fileName).Replace(vbCrLf, vbLf)
        Dim result As String
        If ChecksumCalculator.IsXml(text) Then
            Const Blank As String = " <Checksum value=""0000000000""/>" & vbLf
            Dim lineRegex As Regex = ChecksumCalculator.XmlLine
            Dim m As Match = lineRegex.Match(text)
            If m.Success Then
                text = text.Remove(m.Index, m.Length).Insert(m.Index, Blank)
            Else
                text = text.Insert(AfterRootStart(text), Blank)
            End If
            ' Hash what a reader strips, so the value always checks out.
            m = lineRegex.Match(text)
            Dim sum As String = ChecksumCalculator.ComputeChecksum(text.Remove(m.Index, m.Length), key)
            Dim tagAt As Integer = text.IndexOf("0000000000", m.Index)
            result = text.Remove(tagAt, 10).Insert(tagAt, sum)
        Else
            text = ChecksumCalculator.StripText(text)
            If text.Length > 0 AndAlso Not text.EndsWith(vbLf) Then text &= vbLf
            result = (text & "CHECKSUM=" & ChecksumCalculator.ComputeChecksum(text, key) & vbLf).Replace(vbLf, vbCrLf)
        End If
        File.WriteAllText(fileName, result, New UTF8Encoding(False))
        Return True
    End Function

    ' Start of the line after the root element's start tag (0 when there is none).
    Private Shared Function AfterRootStart(ByVal text As String) As Integer
        Dim m As Match = Regex.Match(text, "<[A-Za-z_][^>]*>")
        If Not m.Success Then Return 0
        Dim nl As Integer = text.IndexOf(vbLf, m.Index + m.Length)
        If nl < 0 Then Return text.Length
        Return nl + 1
    End Function

End Class
