''' <summary>
''' Writes a legacy key=value measurement (.vna) as a DAT file: its header lines (without
''' CHECKSUM), then &lt;APP_DATA&gt; and its data rows. A DAT file holds at most 517 points.
''' </summary>
Public Class DatCreator

    Private Const MaxDatPoints As Integer = 517

    ''' <summary>Returns the number of points written, or -1 when the source holds no data.</summary>
    Public Shared Function CreateDat(ByVal sourceFile As String, ByVal datFile As String) As Integer
        Dim header As New StringBuilder()
        Dim data As New List(Of String)
        Dim inData As Boolean = False
        For Each raw As String In File.ReadAllLines(sourceFile)
            Dim line As String = raw.Trim()
            If inData Then
                If line.StartsWith("<") Then Exit For
                If line <> "" AndAlso Not line.StartsWith("#") Then data.Add(line)
            ElseIf line = "<APP_DATA>" Then
                inData = True
            ElseIf line.Contains("=") AndAlso Not line.StartsWith("CHECKSUM=") Then
                header.Append(line).Append(vbCrLf)
            End If
        Next
        If data.Count = 0 Then Return -1
        If data.Count > MaxDatPoints Then
            Throw New InvalidOperationException("The trace has " & data.Count & " points, above the " & MaxDatPoints & " point limit of a DAT file.")
        End If
        header.Append("<APP_DATA>").Append(vbCrLf)
        For Each row As String In data
            header.Append(row).Append(vbCrLf)
        Next
        File.WriteAllText(datFile, header.ToString(), Encoding.ASCII)
        Return data.Count
    End Function

End Class
