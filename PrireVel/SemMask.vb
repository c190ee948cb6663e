''' <summary>
''' Builds a piecewise list of SemMaskSegment limits around one channel, picked by a mask code given
''' to the constructor, and converts frequencies between absolute values and offsets from that
''' channel. The constructor stores the channel center, bandwidth, reference power, offset type and
''' optional custom text, then at once calls CreateSEMMaskSegments. That method either fills the
''' list from a hard-coded table for the code or, for "CUST", parses the custom text in
''' CreateCustomMaskSegments. Custom points are offsets that GetAbsoluteFreq turns into absolute
''' frequencies, and GetRelativeFreq does the reverse. Callers read the result through
''' GetSegmentLength, GetMaskSegment and GetDisplayName.
''' </summary>
Public Class SemMask

    ''' <summary>
    ''' Mask code that selects a case in CreateSEMMaskSegments; it is stored but not read again
    ''' after construction.
    ''' </summary>
    Dim maskName As String
    ''' <summary>
    ''' Channel width; the edges used throughout are centerFreq ± centerChannelBw / 2. The W43, W41,
    ''' W35 and W31 tables ignore it, but the frequency conversions still use it.
    ''' </summary>
    Dim centerChannelBw As Double
    ''' <summary>
    ''' Channel center; every built-in segment bound is an offset from this value or from a channel
    ''' edge derived from it.
    ''' </summary>
    Dim centerFreq As Double
    ''' <summary>
    ''' Reference power that makes limits relative. Only the LT38, NK35, W41, W35, WK41 and WK35
    ''' tables read it; the other tables use fixed numbers.
    ''' </summary>
    Dim refChannelPow As Double
    ''' <summary>
    ''' Segments in the order they were added. The built-in tables add them from lowest to highest
    ''' frequency, and custom masks keep the file's order. It stays Nothing when the mask code
    ''' matches no case.
    ''' </summary>
    Dim maskSegments As List(Of SemMaskSegment)
    ''' <summary>
    ''' "CENT" makes offsets count from the channel center; any other value makes them count from
    ''' the nearer channel edge. GetRelativeFreq and GetAbsoluteFreq both branch on it.
    ''' </summary>
    Dim semMaskOffsetType As String
    Dim displayName As String
    ''' <summary>
    ''' Raw text for the "CUST" mask, HTML-encoded JSON with a "mask" entry. Other codes never read
    ''' it.
    ''' </summary>
    Dim customMaskData As String

    ''' <summary>
    ''' All fields must be assigned before the segments are built. The tables read centerFreq,
    ''' centerChannelBw and refChannelPow, and the custom path reads customMaskData and
    ''' semMaskOffsetType through GetAbsoluteFreq.
    ''' </summary>
    Public Sub New(name As String, fcenter As Double, fBw As Double, ref As Double, type As String, Optional customData As String = "")
        maskName = name
        centerFreq = fcenter
        centerChannelBw = fBw
        refChannelPow = ref
        semMaskOffsetType = type
        customMaskData = customData
        ' Runs last so that every value the segment tables and the custom parser depend on is
        ' already set.
        CreateSEMMaskSegments(maskName)
    End Sub

    ''' <summary>
    ''' Replaces maskSegments and displayName for a known code and logs the code to the console. An
    ''' unrecognised code matches no case and leaves both fields as they were, which is Nothing
    ''' straight after construction. The segments then report a length of 0 and the display name is
    ''' Nothing.
    ''' </summary>
    Public Sub CreateSEMMaskSegments(name As String)
        Select Case name
            ' Six segments, three on each side of the channel, with a 50000 gap left next to each
            ' edge. The outer segments stretch a further bandwidth plus 40E6 beyond the 10.05E6
            ' point.
            Case "LT38"
                Console.WriteLine("LT38")
                maskSegments = New List(Of SemMaskSegment)
                ' The outer limit is capped at -25. With refChannelPow = 40, refChannelPow - 60 =
                ' -20, so Min gives -25. With 30 it gives -30.
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - centerChannelBw - 40E6, centerFreq - centerChannelBw / 2 - 10.05E6, Math.Min(refChannelPow - 60, -25), Math.Min(refChannelPow - 60, -25)))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, refChannelPow - 60, refChannelPow - 60))
                ' Sloped segment: the limit goes from refChannelPow - 60 at the far end to
                ' refChannelPow - 53 near the edge. With refChannelPow = 40 that is -20 to -13.
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, refChannelPow - 60, refChannelPow - 53))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, refChannelPow - 53, refChannelPow - 60))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 10.05E6, refChannelPow - 60, refChannelPow - 60))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 10.05E6, centerFreq + centerChannelBw / 2 + centerChannelBw + 40E6, Math.Min(refChannelPow - 60, -25), Math.Min(refChannelPow - 60, -25)))
                displayName = "5G NR P < 38 dBm"
            ' Same frequency layout as LT38, but every limit is a fixed number that does not
            ' depend on refChannelPow.
            Case "GT38"
                Console.WriteLine("GT38")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - centerChannelBw - 40E6, centerFreq - centerChannelBw / 2 - 10.05E6, -15, -15))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -14, -14))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -14, -7))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -7, -14))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 10.05E6, -14, -14))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 10.05E6, centerFreq + centerChannelBw / 2 + centerChannelBw + 40E6, -15, -15))
                displayName = "5G NR P > 38 dBm"
            ' Same layout and inner limits as GT38; only the outermost pair drops to -25.
            Case "NK38"
                Console.WriteLine("NK38")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - centerChannelBw - 40E6, centerFreq - centerChannelBw / 2 - 10.05E6, -25, -25))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -14, -14))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -14, -7))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -7, -14))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 10.05E6, -14, -14))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 10.05E6, centerFreq + centerChannelBw / 2 + centerChannelBw + 40E6, -25, -25))
                displayName = "5G NR KR P >= 38 dBm"
            ' Same layout as LT38, except that the outer limit comes from the KR branch below and
            ' not from Math.Min.
            Case "NK35"
                Console.WriteLine("NK35")
                Dim KR As Double
                ' Gives -25 above 35 and refChannelPow - 60 otherwise. With 33 this gives -27 and
                ' with 36 it gives -25. At exactly 35 both sides give -25, so the value has no
                ' jump.
                If refChannelPow > 35 Then
                    KR = -25
                Else
                    KR = refChannelPow - 60
                End If
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - centerChannelBw - 40E6, centerFreq - centerChannelBw / 2 - 10.05E6, KR, KR))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, refChannelPow - 60, refChannelPow - 60))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, refChannelPow - 60, refChannelPow - 53))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, refChannelPow - 53, refChannelPow - 60))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 10.05E6, refChannelPow - 60, refChannelPow - 60))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 10.05E6, centerFreq + centerChannelBw / 2 + centerChannelBw + 40E6, KR, KR))
                displayName = "5G NR KR 31 <= P < 38 dBm "
            ' Fixed levels on the LT38 layout, with -29 everywhere except the -22 peak next to
            ' each edge.
            Case "NK28"
                Console.WriteLine("NK28")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - centerChannelBw - 40E6, centerFreq - centerChannelBw / 2 - 10.05E6, -29, -29))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -29, -29))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -29, -22))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -22, -29))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 10.05E6, -29, -29))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 10.05E6, centerFreq + centerChannelBw / 2 + centerChannelBw + 40E6, -29, -29))
                displayName = "5G NR KR 24 <= P < 31 dBm "
            ' Fixed levels on the LT38 layout, 8 below NK28: -37 everywhere, rising to -30 next to
            ' each edge.
            Case "NK24"
                Console.WriteLine("NK24")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - centerChannelBw - 40E6, centerFreq - centerChannelBw / 2 - 10.05E6, -37, -37))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -37, -37))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -37, -30))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -30, -37))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 10.05E6, -37, -37))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 10.05E6, centerFreq + centerChannelBw / 2 + centerChannelBw + 40E6, -37, -37))
                displayName = "5G NR KR P < 24 dBm"
            ' Only four segments: each side spans from 50000 to 15.05E6 beyond the channel edge,
            ' and there is no wide outer segment.
            Case "LK24"
                Console.WriteLine("LK24")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 15.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -12.5, -5.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -5.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 15.05E6, -12.5, -12.5))
                displayName = "LTE KR P >= 24 dBm "
            ' Same four-segment layout as LK24 with lower fixed limits, sloping from -35.5 to
            ' -28.5 toward the edge.
            Case "LK22"
                Console.WriteLine("LK22")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 15.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -35.5, -35.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -35.5, -28.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -28.5, -35.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 15.05E6, -35.5, -35.5))
                displayName = "LTE KR 20 <= P < 24 dBm"
            ' Same layout as LK24 and LK22, sloping from -40.5 to -34.5 toward the edge.
            Case "LK20"
                Console.WriteLine("LK20")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 15.05E6, centerFreq - centerChannelBw / 2 - 5.05E6, -40.5, -40.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.05E6, centerFreq - centerChannelBw / 2 - 50000, -40.5, -34.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 50000, centerFreq + centerChannelBw / 2 + 5.05E6, -34.5, -40.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.05E6, centerFreq + centerChannelBw / 2 + 15.05E6, -40.5, -40.5))
                displayName = "LTE KR P < 20 dBm"
            ' Ten segments at fixed offsets from centerFreq alone, so centerChannelBw plays no
            ' part. The band within ±2.515E6 of the center is left uncovered.
            Case "W43"
                Console.WriteLine("W43")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - 12.5E6, centerFreq - 8E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 8E6, centerFreq - 4E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 4E6, centerFreq - 3.515E6, -24.5, -24.5))
                ' The limit climbs from -24.5 at 3.515E6 from center to -12.5 at 2.715E6, and it
                ' is held flat from there to 2.515E6.
                maskSegments.Add(New SemMaskSegment(centerFreq - 3.515E6, centerFreq - 2.715E6, -24.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 2.715E6, centerFreq - 2.515E6, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.515E6, centerFreq + 2.715E6, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.715E6, centerFreq + 3.515E6, -12.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 3.515E6, centerFreq + 4E6, -24.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 4E6, centerFreq + 8E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 8E6, centerFreq + 12.5E6, -11.5, -11.5))
                displayName = "WCDMA P >= 43 dBm "
            ' W43 layout, but the outermost pair, 8E6 to 12.5E6 from center, follows refChannelPow
            ' - 54.5. With refChannelPow = 41 that is -13.5.
            Case "W41"
                Console.WriteLine("W41")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - 12.5E6, centerFreq - 8E6, refChannelPow - 54.5, refChannelPow - 54.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 8E6, centerFreq - 4E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 4E6, centerFreq - 3.515E6, -24.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 3.515E6, centerFreq - 2.715E6, -24.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 2.715E6, centerFreq - 2.515E6, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.515E6, centerFreq + 2.715E6, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.715E6, centerFreq + 3.515E6, -12.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 3.515E6, centerFreq + 4E6, -24.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 4E6, centerFreq + 8E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 8E6, centerFreq + 12.5E6, refChannelPow - 54.5, refChannelPow - 54.5))
                displayName = "WCDMA 39 <= P < 43 dBm"
            ' Every limit is relative to refChannelPow. With 35, the 4E6 to 8E6 band gets -15.5
            ' and the slope runs from -28.5 to -16.5.
            Case "W35"
                Console.WriteLine("W35")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - 12.5E6, centerFreq - 8E6, refChannelPow - 54.5, refChannelPow - 54.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 8E6, centerFreq - 4E6, refChannelPow - 50.5, refChannelPow - 50.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 4E6, centerFreq - 3.515E6, refChannelPow - 63.5, refChannelPow - 63.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 3.515E6, centerFreq - 2.715E6, refChannelPow - 63.5, refChannelPow - 51.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 2.715E6, centerFreq - 2.515E6, refChannelPow - 51.5, refChannelPow - 51.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.515E6, centerFreq + 2.715E6, refChannelPow - 51.5, refChannelPow - 51.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.715E6, centerFreq + 3.515E6, refChannelPow - 51.5, refChannelPow - 63.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 3.515E6, centerFreq + 4E6, refChannelPow - 63.5, refChannelPow - 63.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 4E6, centerFreq + 8E6, refChannelPow - 50.5, refChannelPow - 50.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 8E6, centerFreq + 12.5E6, refChannelPow - 54.5, refChannelPow - 54.5))
                displayName = "WCDMA 31 <= P < 39 dBm"
            ' Fixed levels on the W43 layout, with each band 8 below W35 evaluated at
            ' refChannelPow = 39.
            Case "W31"
                Console.WriteLine("W31")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - 12.5E6, centerFreq - 8E6, -23.5, -23.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 8E6, centerFreq - 4E6, -19.5, -19.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 4E6, centerFreq - 3.515E6, -32.5, -32.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 3.515E6, centerFreq - 2.715E6, -32.5, -20.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - 2.715E6, centerFreq - 2.515E6, -20.5, -20.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.515E6, centerFreq + 2.715E6, -20.5, -20.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 2.715E6, centerFreq + 3.515E6, -20.5, -32.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 3.515E6, centerFreq + 4E6, -32.5, -32.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 4E6, centerFreq + 8E6, -19.5, -19.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + 8E6, centerFreq + 12.5E6, -23.5, -23.5))
                displayName = "WCDMA P < 31 dBm"
            ' Eight segments measured from the channel edges rather than the center, reaching
            ' 10.5E6 beyond each edge. A 15000 gap is left next to each edge.
            Case "WK43"
                Console.WriteLine("WK43")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.5E6, centerFreq - centerChannelBw / 2 - 5.5E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.5E6, centerFreq - centerChannelBw / 2 - 1.5E6, -11.5, -11.5))
                ' Sloped segment from 1.5E6 beyond the edge at -24.5 up to -12.5 at 215000 from
                ' the edge.
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 1.5E6, centerFreq - centerChannelBw / 2 - 215000, -24.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 215000, centerFreq - centerChannelBw / 2 - 15000, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 15000, centerFreq + centerChannelBw / 2 + 215000, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 215000, centerFreq + centerChannelBw / 2 + 1.5E6, -12.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 1.5E6, centerFreq + centerChannelBw / 2 + 5.5E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.5E6, centerFreq + centerChannelBw / 2 + 10.5E6, -11.5, -11.5))
                displayName = "WCDMA KR P >= 43 dBm "
            ' WK43 layout, with the outermost pair, 5.5E6 to 10.5E6 beyond each edge, following
            ' refChannelPow - 54.5.
            Case "WK41"
                Console.WriteLine("WK41")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.5E6, centerFreq - centerChannelBw / 2 - 5.5E6, refChannelPow - 54.5, refChannelPow - 54.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.5E6, centerFreq - centerChannelBw / 2 - 1.5E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 1.5E6, centerFreq - centerChannelBw / 2 - 215000, -24.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 215000, centerFreq - centerChannelBw / 2 - 15000, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 15000, centerFreq + centerChannelBw / 2 + 215000, -12.5, -12.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 215000, centerFreq + centerChannelBw / 2 + 1.5E6, -12.5, -24.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 1.5E6, centerFreq + centerChannelBw / 2 + 5.5E6, -11.5, -11.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.5E6, centerFreq + centerChannelBw / 2 + 10.5E6, refChannelPow - 54.5, refChannelPow - 54.5))
                displayName = "WCDMA KR 39 <= P < 43 dBm"
            ' Every limit is relative to refChannelPow on the WK43 layout, matching W35's offsets
            ' but measured from the edges.
            Case "WK35"
                Console.WriteLine("WK35")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.5E6, centerFreq - centerChannelBw / 2 - 5.5E6, refChannelPow - 54.5, refChannelPow - 54.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.5E6, centerFreq - centerChannelBw / 2 - 1.5E6, refChannelPow - 50.5, refChannelPow - 50.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 1.5E6, centerFreq - centerChannelBw / 2 - 215000, refChannelPow - 63.5, refChannelPow - 51.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 215000, centerFreq - centerChannelBw / 2 - 15000, refChannelPow - 51.5, refChannelPow - 51.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 15000, centerFreq + centerChannelBw / 2 + 215000, refChannelPow - 51.5, refChannelPow - 51.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 215000, centerFreq + centerChannelBw / 2 + 1.5E6, refChannelPow - 51.5, refChannelPow - 63.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 1.5E6, centerFreq + centerChannelBw / 2 + 5.5E6, refChannelPow - 50.5, refChannelPow - 50.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.5E6, centerFreq + centerChannelBw / 2 + 10.5E6, refChannelPow - 54.5, refChannelPow - 54.5))
                displayName = "WCDMA KR 31 <= P < 39 dBm"
            ' Fixed levels on the WK43 layout. Here the 1.5E6 to 5.5E6 segments slope from -19.5
            ' to -10.5 instead of staying flat.
            Case "WK31"
                Console.WriteLine("WK31")
                maskSegments = New List(Of SemMaskSegment)
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 10.5E6, centerFreq - centerChannelBw / 2 - 5.5E6, -23.5, -23.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 5.5E6, centerFreq - centerChannelBw / 2 - 1.5E6, -19.5, -10.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 1.5E6, centerFreq - centerChannelBw / 2 - 215000, -32.5, -20.5))
                maskSegments.Add(New SemMaskSegment(centerFreq - centerChannelBw / 2 - 215000, centerFreq - centerChannelBw / 2 - 15000, -20.5, -20.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 15000, centerFreq + centerChannelBw / 2 + 215000, -20.5, -20.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 215000, centerFreq + centerChannelBw / 2 + 1.5E6, -20.5, -32.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 1.5E6, centerFreq + centerChannelBw / 2 + 5.5E6, -19.5, -10.5))
                maskSegments.Add(New SemMaskSegment(centerFreq + centerChannelBw / 2 + 5.5E6, centerFreq + centerChannelBw / 2 + 10.5E6, -23.5, -23.5))
                displayName = "WCDMA KR P < 31 dBm"
            ' Builds the segments from customMaskData. If that data has no "mask" entry, the list
            ' is not replaced, but displayName is still set to "Custom".
            Case "CUST"
                Console.WriteLine("CUST")
                CreateCustomMaskSegments()
                displayName = "Custom"
        End Select
    End Sub

    ''' <summary>
    ''' The index must lie from 0 to GetSegmentLength() - 1. The list is Nothing when no mask was
    ''' built, so check the length first.
    ''' </summary>
    Public Function GetMaskSegment(index As Integer) As SemMaskSegment
        Return maskSegments.Item(index)
    End Function

    ''' <summary>
    ''' Returns 0 both for an empty list and for a list that was never created.
    ''' </summary>
    Public Function GetSegmentLength() As Integer
        Return If(maskSegments Is Nothing, 0, maskSegments.Count)
    End Function

    ''' <summary>
    ''' Turns an absolute frequency into the offset used by the mask settings. With centerFreq =
    ''' 3.5E9 and centerChannelBw = 100E6, and an edge-based type, 3.6E9 gives 3.6E9 - 3.55E9 =
    ''' 50E6, and 3.4E9 gives 3.4E9 - 3.45E9 = -50E6.
    ''' </summary>
    Public Function GetRelativeFreq(freq As Double) As Double

        Dim fLow As Double = centerFreq - centerChannelBw / 2
        Dim fHigh As Double = centerFreq + centerChannelBw / 2
        ' Center-based: a plain offset from centerFreq, so 3.6E9 gives 100E6 in the example above.
        If semMaskOffsetType = "CENT" Then
            freq = freq - centerFreq
        Else
            ' The side of the center picks the reference edge, so offsets below the channel come
            ' out negative and offsets above come out positive. A frequency exactly at the center
            ' counts as the upper side.
            If freq < centerFreq Then
                freq = freq - fLow
            Else
                freq = freq - fHigh
            End If
        End If
        Return freq
    End Function

    ''' <summary>
    ''' Reverse of GetRelativeFreq. The sign of the offset decides which edge it counts from. Offset
    ''' 0 lands on the center and is treated as the upper side, so it maps to the upper edge.
    ''' </summary>
    Public Function GetAbsoluteFreq(freq As Double) As Double

        Dim fLow As Double = centerFreq - centerChannelBw / 2
        Dim fHigh As Double = centerFreq + centerChannelBw / 2
        ' The offset is first placed relative to the center. This provisional value is what the
        ' side test below compares against centerFreq.
        freq = freq + centerFreq
        ' Edge-based types then shift by half the bandwidth toward the matching side. With
        ' centerFreq = 3.5E9, centerChannelBw = 100E6 and offset -10E6: first 3.49E9, then 3.49E9
        ' + (3.45E9 - 3.5E9) = 3.44E9.
        If semMaskOffsetType <> "CENT" Then
            If freq < centerFreq Then
                freq = freq + fLow - centerFreq
            Else
                freq = freq + fHigh - centerFreq
            End If
        End If
        Return freq

    End Function

    ''' <summary>
    ''' Returns Nothing if CreateSEMMaskSegments matched no code.
    ''' </summary>
    Public Function GetDisplayName() As String
        Return displayName
    End Function

    ''' <summary>
    ''' Parses customMaskData into segments. Each line of the "mask" entry is one segment, whose
    ''' offsets are converted through GetAbsoluteFreq using the current center, bandwidth and offset
    ''' type.
    ''' </summary>
    Public Sub CreateCustomMaskSegments()

        ' The stored text is HTML-encoded, so entities are decoded before any JSON handling.
        Dim fields As String = System.Net.WebUtility.HtmlDecode(customMaskData)
        ' In Visual Basic "\n" is the two literal characters backslash and n, not a line break.
        ' Those pairs become real line breaks here, so the mask lines can later be split on
        ' Environment.NewLine.
        fields = fields.Replace("\n", Environment.NewLine)
        ' Removes everything from a "#" to the end of its line. This also strips a "#" and what
        ' follows it inside a JSON string.
        fields = System.Text.RegularExpressions.Regex.Replace(fields, "#[^\r\n]*", "", System.Text.RegularExpressions.RegexOptions.Multiline)
        ' Drops whitespace-only lines left behind by the comment removal, so the text handed to
        ' the serializer has no blank lines.
        fields = Text.RegularExpressions.Regex.Replace(fields, "^\s*$\r?\n", "", Text.RegularExpressions.RegexOptions.Multiline)
        Dim serializer = New Web.Script.Serialization.JavaScriptSerializer()
        ' Declared As Object, so later member calls on it are late-bound; they only work with late
        ' binding allowed. The "mask" value must come back as a string for Split to apply.
        Dim de As Object = serializer.Deserialize(Of Dictionary(Of String, Object))(fields)

        ' A missing "mask" key shows a message box and leaves maskSegments as it was. Straight
        ' after construction that means Nothing and a segment length of 0.
        If Not de.ContainsKey("mask") Then
            MessageBox.Show("No SEM mask present in the file")
        Else
            ' One entry per line, with empty lines discarded by RemoveEmptyEntries.
            Dim points As String() = de("mask").Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            maskSegments = New List(Of SemMaskSegment)

            For Each point In points
                ' Each line needs at least eight comma-separated fields. Indexes 0, 1, 6 and 7 are
                ' read, and a shorter line raises an index exception that stops the whole parse.
                Dim pts As String() = point.Split(",")
                Dim fLower As Double = 0
                Dim fUpper As Double = 0
                Dim eLimLower As Double = 0
                Dim eLimUpper As Double = 0
                ' The invariant culture makes "." the decimal mark whatever the machine locale,
                ' and Float allows exponents such as 5.05E6. A field that fails to parse leaves
                ' the value at 0 rather than raising an error.
                Double.TryParse(pts(0).Trim, System.Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fLower)
                Double.TryParse(pts(1).Trim, System.Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fUpper)
                ' Fields 6 and 7 are the limits at the lower and upper ends of the segment. Fields
                ' 2 to 5 are read past and never used.
                Double.TryParse(pts(6).Trim, System.Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, eLimLower)
                Double.TryParse(pts(7).Trim, System.Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, eLimUpper)
                ' The frequencies are stored as offsets and made absolute here, but the limits are
                ' stored exactly as parsed. With an edge-based type and centerFreq = 3.5E9 and
                ' centerChannelBw = 100E6, the pair -15.05E6, -5.05E6 becomes 3.43495E9 to
                ' 3.44495E9.
                maskSegments.Add(New SemMaskSegment(GetAbsoluteFreq(fLower), GetAbsoluteFreq(fUpper), eLimLower, eLimUpper))
            Next

        End If

    End Sub

End Class
