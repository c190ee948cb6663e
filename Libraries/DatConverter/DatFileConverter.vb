Namespace DatConverter

    ''' <summary>
    ''' Writes an XML cable/antenna measurement (.smcaa, .fmcaausb) as a DAT file in the legacy
    ''' key=value layout: FREQ_START, FREQ_STOP (Hz), UI_DATA_POINTS and RESOLUTION, then
    ''' &lt;APP_DATA&gt; and one "real,imaginary" row per point in millionths, taken from the
    ''' first trace's TraceData (base64 float32, interleaved real/imaginary).
    ''' </summary>
    Public Class DatFileConverter

        Public Shared Sub convertToDATFile(ByVal sourceFile As String, ByVal datFile As String)
            Dim doc As New XmlDocument()
            doc.Load(sourceFile)
            Dim data As XmlNodeList = doc.GetElementsByTagName("TraceData")
            If data.Count = 0 OrElse data(0).InnerText.Trim() = "" Then
                Throw New InvalidDataException(Path.GetFileName(sourceFile) & " holds no trace data.")
            End If
            Dim bytes As Byte() = Convert.FromBase64String(data(0).InnerText.Trim())
            Dim values(bytes.Length \ 4 - 1) As Single
            Buffer.BlockCopy(bytes, 0, values, 0, values.Length * 4)
            Dim points As Integer = values.Length \ 2

            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim sb As New StringBuilder()
            sb.Append("FREQ_START=").Append(Setting(doc, "StartFrequency")).Append(vbCrLf)
            sb.Append("FREQ_STOP=").Append(Setting(doc, "StopFrequency")).Append(vbCrLf)
            sb.Append("UI_DATA_POINTS=").Append(points).Append(vbCrLf)
            sb.Append("RESOLUTION=").Append(points).Append(vbCrLf)
            sb.Append("<APP_DATA>").Append(vbCrLf)
            For i As Integer = 0 To points - 1
                sb.Append(Math.Round(values(2 * i) * 1000000.0).ToString("0", inv)).Append(",")
                sb.Append(Math.Round(values(2 * i + 1) * 1000000.0).ToString("0", inv)).Append(vbCrLf)
            Next
            File.WriteAllText(datFile, sb.ToString(), Encoding.ASCII)
        End Sub

        ' The value attribute of the element whose id is settingId ("" when there is none).
        Private Shared Function Setting(ByVal doc As XmlDocument, ByVal settingId As String) As String
            Dim e As XmlElement = CType(doc.SelectSingleNode("//*[@id='" & settingId & "']"), XmlElement)
            If e Is Nothing Then Return ""
            Return e.GetAttribute("value")
        End Function

    End Class

End Namespace
