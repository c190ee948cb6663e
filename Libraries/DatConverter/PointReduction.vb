Namespace Common

    Public Enum PointReductionMethods
        Unknown = 0
    End Enum

    ''' <summary>
    ''' Thins the data rows of a legacy key=value measurement (the rows after &lt;APP_DATA&gt;, up to
    ''' the next line starting with "&lt;") to at most maxPoints evenly spaced rows, keeping the first
    ''' and last so the frequency span stays the same. NewFileContents is the whole file with the
    ''' kept rows; ActualPoints is their number. The header counts are left to the caller.
    ''' </summary>
    Public Class PointReduction

        Private ReadOnly contents As String
        Private ReadOnly points As Integer

        Public Sub New(ByVal maxPoints As Integer, ByVal fileName As String, ByVal method As PointReductionMethods)
            Dim lines As String() = File.ReadAllText(fileName).Replace(vbCrLf, vbLf).Split(ChrW(10))
            Dim first As Integer = Array.FindIndex(lines, Function(l) l.Trim() = "<APP_DATA>") + 1
            Dim last As Integer = first
            Dim data As New List(Of Integer)
            If first > 0 Then
                Do While last < lines.Length AndAlso Not lines(last).StartsWith("<")
                    If lines(last).Trim() <> "" AndAlso Not lines(last).TrimStart().StartsWith("#") Then data.Add(last)
                    last += 1
                Loop
            End If
            Dim keep As New HashSet(Of Integer)(data)
            If data.Count > maxPoints AndAlso maxPoints > 1 Then
                keep.Clear()
                For i As Integer = 0 To maxPoints - 1
                    keep.Add(data(CInt(Math.Round(i * (data.Count - 1) / (maxPoints - 1)))))
                Next
            End If
            points = keep.Count
            Dim sb As New StringBuilder()
            For i As Integer = 0 To lines.Length - 1
                If data.Contains(i) AndAlso Not keep.Contains(i) Then Continue For
                sb.Append(lines(i))
                If i < lines.Length - 1 Then sb.Append(vbCrLf)
            Next
            contents = sb.ToString()
        End Sub

        Public ReadOnly Property NewFileContents As String
            Get
                Return contents
            End Get
        End Property

        Public ReadOnly Property ActualPoints As Integer
            Get
                Return points
            End Get
        End Property

    End Class

End Namespace
