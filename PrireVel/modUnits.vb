''' <summary>
''' Amplitude and frequency helpers of the spectrum view, unit codes as in modPlots.ConvertUnits.
''' Values in V, W and A are linear, the rest logarithmic.
''' </summary>
Public Module modUnits

    Private ReadOnly UnitNames As String() = {"dBm", "dBV", "dBmV", "dBuV", "V", "W", "dBW", "A", "dBA"}

    Private Function IsLinear(ByVal units As Integer) As Boolean
        Return units = 4 Or units = 5 Or units = 7
    End Function

    ' Metric prefix and factor that bring value to 1 or more, e.g. 0.0025 gives "m" and 1000.
    Private Sub LinearPrefix(ByVal value As Double, ByRef prefix As String, ByRef factor As Double)
        Dim prefixes As String() = {"", "m", "u", "n", "p"}
        Dim a As Double = Math.Abs(value)
        factor = 1
        prefix = ""
        For i As Integer = 0 To prefixes.Length - 1
            prefix = prefixes(i)
            If a * factor >= 1 OrElse a = 0 OrElse i = prefixes.Length - 1 Then Exit For
            factor *= 1000
        Next
    End Sub

    ''' <summary>
    ''' Sets the unit text, the delta unit text and the display factor for the plot. Linear units
    ''' get a metric prefix from the larger end of the amplitude range (MaxY 0.003 V gives "mV" and
    ''' iMul 1000) and "X" for deltas, which are ratios; the dB units get "dB" and iMul 1.
    ''' </summary>
    Public Sub SetUnitStrings(ByVal iUnits As Integer, ByRef sUnits As String, ByRef sDeltaUnits As String,
                              ByVal MinY As Double, ByVal MaxY As Double, ByRef iMul As Double, ByVal TraceData As String)
        If iUnits < 0 Or iUnits > 8 Then iUnits = 0
        If IsLinear(iUnits) Then
            Dim prefix As String = ""
            LinearPrefix(Math.Max(Math.Abs(MinY), Math.Abs(MaxY)), prefix, iMul)
            sUnits = prefix & UnitNames(iUnits)
            sDeltaUnits = "X"
        Else
            iMul = 1
            sUnits = UnitNames(iUnits)
            sDeltaUnits = "dB"
        End If
    End Sub

    ''' <summary>
    ''' The unit code of a unit text; prefixed linear units count as their base unit ("mV" is 4).
    ''' Unknown text gives 0 (dBm).
    ''' </summary>
    Public Function GetUnitNumber(ByVal sUnits As String) As Integer
        If sUnits Is Nothing Then Return 0
        Dim code As Integer = Array.IndexOf(UnitNames, sUnits.Trim())
        If code >= 0 Then Return code
        If sUnits.Trim().Length > 0 Then
            code = Array.IndexOf(UnitNames, sUnits.Trim().Substring(sUnits.Trim().Length - 1))
            If IsLinear(code) Then Return code
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Amplitude text with its unit, e.g. (0.0025, 4, 2) gives "2.50 mV" and (-10, 0, 2) "-10.00 dBm".
    ''' </summary>
    Public Function ScaleAmplitude(ByVal value As Double, ByVal units As Integer, ByVal decimals As Integer) As String
        If units < 0 Or units > 8 Then units = 0
        Dim formatStr As String = "0." & New String("0"c, Math.Max(decimals, 0))
        If decimals <= 0 Then formatStr = "0"
        If IsLinear(units) Then
            Dim prefix As String = ""
            Dim factor As Double = 1
            LinearPrefix(value, prefix, factor)
            Return Format(value * factor, formatStr) & " " & prefix & UnitNames(units)
        End If
        Return Format(value, formatStr) & " " & UnitNames(units)
    End Function

    ' Format text with the given count of decimals (the count is folded into 0 to 9).
    Private Function DecimalFormat(ByVal precision As Integer) As String
        precision = Math.Abs(precision) Mod 10
        If precision = 0 Then Return "#,##0"
        Return "#,##0." & New String("0"c, precision)
    End Function

    ''' <summary>
    ''' Frequency text from a value in Hz, or time text from seconds in zero span. precision is the
    ''' count of decimals. For example 2400000000 gives "2.400 GHz" and, in zero span, 0.005 gives
    ''' "5.000 ms".
    ''' </summary>
    Public Function ScaleFrequency(ByVal value As Double, ByVal precision As Integer, ByVal zeroSpan As Boolean) As String
        Dim fmt As String = DecimalFormat(precision)
        Dim a As Double = Math.Abs(value)
        If zeroSpan Then
            If a >= 1 OrElse a = 0 Then Return Format(value, fmt) & " s"
            If a >= 0.001 Then Return Format(value * 1000.0, fmt) & " ms"
            If a >= 0.000001 Then Return Format(value * 1000000.0, fmt) & " us"
            Return Format(value * 1000000000.0, fmt) & " ns"
        End If
        If a >= 1000000000.0 Then Return Format(value / 1000000000.0, fmt) & " GHz"
        If a >= 1000000.0 Then Return Format(value / 1000000.0, fmt) & " MHz"
        If a >= 1000.0 Then Return Format(value / 1000.0, fmt) & " kHz"
        Return Format(value, fmt) & " Hz"
    End Function

    ''' <summary>
    ''' Frequency text from a value in MHz, with as many decimals as show 1 Hz (or 1 mHz for
    ''' milliHz) in the unit chosen. For example 2400.5 gives "2.400500000 GHz" and 0.0015 gives
    ''' "1.500 kHz".
    ''' </summary>
    Public Function NewScaleFrequency(ByVal freqMHz As Double, ByVal precision As NewFrequencyPrecision, ByVal zeroSpan As Boolean) As String
        If zeroSpan Then Return ScaleFrequency(freqMHz, 3, True)
        Dim hz As Double = freqMHz * 1000000.0
        Dim extra As Integer = If(precision = NewFrequencyPrecision.milliHz, 3, 0)
        Dim a As Double = Math.Abs(hz)
        If a >= 1000000000.0 Then Return Format(hz / 1000000000.0, "#,##0." & New String("0"c, 9 + extra)) & " GHz"
        If a >= 1000000.0 Then Return Format(hz / 1000000.0, "#,##0." & New String("0"c, 6 + extra)) & " MHz"
        If a >= 1000.0 Then Return Format(hz / 1000.0, "#,##0." & New String("0"c, 3 + extra)) & " kHz"
        If extra = 0 Then Return Format(hz, "#,##0") & " Hz"
        Return Format(hz, "#,##0.000") & " Hz"
    End Function

    ''' <summary>
    ''' Turns a typed value in the shown unit back into the default scale: MHz for frequency
    ''' ("GHz", "MHz", "kHz", "Hz", "mHz") and seconds in zero span ("s", "ms", "us", "ns").
    ''' An unknown unit leaves the value as typed.
    ''' </summary>
    Public Function ConvertBackToDefaultFreqScale(ByVal value As Double, ByVal unitsText As String, ByVal zeroSpan As Boolean,
                                                  ByVal precision As NewFrequencyPrecision) As Double
        Dim u As String = If(unitsText, "").Trim()
        If zeroSpan Then
            Select Case u.ToLowerInvariant()
                Case "ms" : Return value / 1000.0
                Case "us" : Return value / 1000000.0
                Case "ns" : Return value / 1000000000.0
                Case Else : Return value
            End Select
        End If
        Select Case u
            Case "GHz" : Return value * 1000.0
            Case "kHz" : Return value / 1000.0
            Case "Hz" : Return value / 1000000.0
            Case "mHz" : Return value / 1000000000.0
            Case Else : Return value
        End Select
    End Function

    Public Sub SwapDbl(ByRef a As Double, ByRef b As Double)
        Dim t As Double = a
        a = b
        b = t
    End Sub

End Module
