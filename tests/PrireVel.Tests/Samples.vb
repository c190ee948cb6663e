Imports System.Globalization

''' <summary>
''' Spectrum files of each family, as a user would open them: spectrum settings, one trace of 11
''' points (-60.5 to -50.5), twelve markers (marker 1 a position marker, the rest off) and an upper
''' limit line of two points. The Port layout is MS2710xA, the Modes layout MS276xA or, with a
''' checksum, MS20x0A. extraSettings adds Setting elements to the spectrum settings.
''' </summary>
Public Module Samples

    ''' <summary>
    ''' These flags cover public and non-public instance members. Member uses them, and so do tests
    ''' that read or set a private field with GetField.
    ''' </summary>
    Public Const Flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    ''' <summary>A view on the file, with its message boxes off.</summary>
    Public Function Load(file As String) As IXREMEXView
        ' A fixed 800 by 600 size makes pictures and click positions the same on every run. With
        ' bShowMessages off, a refused or failed load shows no message box, so it cannot block the
        ' test.
        Dim v As New IXREMEXView() With {.bShowMessages = False, .Size = New Drawing.Size(800, 600)}
        v.LoadFromFile(file)
        Return v
    End Function

    ''' <summary>A Friend or Private property or field of the view, by name.</summary>
    Public Function Member(o As Object, name As String) As Object
        ' A property is tried first, then a field. If neither exists, GetField returns Nothing and
        ' calling GetValue on it throws a NullReferenceException.
        Dim p = o.GetType().GetProperty(name, Flags)
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType().GetField(name, Flags).GetValue(o))
    End Function

    ''' <summary>Raises a control's event through its protected On... method.</summary>
    Public Sub Raise(c As Windows.Forms.Control, name As String, e As EventArgs)
        ' The On method is looked up on Control, so only events declared there can be raised.
        ' Invoking it dispatches to the view's override, so "MouseUp" runs the view's own
        ' OnMouseUp.
        GetType(Windows.Forms.Control).GetMethod("On" & name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {e})
    End Sub

    Public Function TempFile(ext As String) As String
        ' A new GUID gives each call its own file in the temp folder. The extension chooses how
        ' the view treats the file, for example ixremex, fmspa or lim.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & "." & ext)
    End Function

    Public Function WriteMS2710xA(file As String, Optional extraSettings As String = "") As String
        Return Write(file, "Port", "MS27102A", Nothing, extraSettings)
    End Function

    Public Function WriteMS276xA(file As String, Optional extraSettings As String = "") As String
        Return Write(file, "Modes", "MS2760A", Nothing, extraSettings)
    End Function

    Public Function WriteMS20x0A(file As String, Optional extraSettings As String = "") As String
        ' The checksum attribute is first written as "0". Write then replaces it with a computed
        ' value.
        Return Write(file, "Modes", "MS2090A", "0", extraSettings)
    End Function

    Private Function Setting(id As String, value As String) As String
        Return "<Setting id=""" & id & """ value=""" & value & """/>"
    End Function

    Public Function Write(file As String, layout As String, model As String, Optional sum As String = Nothing, Optional extraSettings As String = "") As String
        ' The span runs from 900 to 1100 MHz over 11 display points, so points are 20 MHz apart
        ' and point 5 falls on 1000 MHz.
        Dim body = "<Settings>" & Setting("CenterFrequency", "1000000000") & Setting("Span", "200000000") &
            Setting("StartFrequency", "900000000") & Setting("StopFrequency", "1100000000") &
            Setting("DisplayPointCount", "11") & Setting("DisplayReferenceLevel", "0") &
            Setting("DisplayReferenceLevelOffset", "0") & Setting("ScalePerDivision", "10") &
            Setting("MeasurementUnits", "DBM") & Setting("SweepTime", "1000") & Setting("DisplayMeasurement", "CHP") &
            "<Setting id=""ResolutionBandwidth"" value=""30000"" unit=""Hz""/><Setting id=""VideoBandwidth"" value=""10000"" unit=""Hz""/>" &
            Setting("ChannelPowerState", "1") & Setting("OccupiedBandwidthState", "0") &
            Setting("AdjacentChannelPowerState", "0") & extraSettings & "</Settings>" &
            "<Traces><Trace name=""Trace1""><Settings>" & Setting("TraceDisplayState", "1") & "</Settings><TraceData>"
        For k = 0 To 10
            ' Invariant culture keeps "." as the decimal mark under any locale. Point 0 is -60.5,
            ' point 5 is -55.5 and point 10 is -50.5 dBm, rising 1 dB per 20 MHz.
            body &= "<Point id=""" & k & """ value=""" & (k - 60.5).ToString(CultureInfo.InvariantCulture) & """ unit=""dBm""/>"
        Next
        ' The upper limit has two nodes, at 950 and 1050 MHz, both at -30. The Modes layout also
        ' gets a second limit that is OFF with empty data.
        body &= "</TraceData></Trace></Traces><SEM><Settings/></SEM>" &
            "<Limits><Limit state=""ON""><Control mode=""ABS""><Data><Point>950000000</Point><Point>1050000000</Point></Data></Control>" &
            "<Upper mode=""ABS"" state=""ON""><Data><Point>-30</Point><Point>-30</Point></Data></Upper><Lower><Data/></Lower></Limit>" &
            If(layout = "Modes", "<Limit state=""OFF""><Lower><Data/></Lower></Limit>", "") & "</Limits><Markers>"
        ' Of the 12 markers, only marker 1 has mode POS and state 1. Every marker sits at 1000 MHz
        ' with -55.5, which matches trace point 5.
        For i = 1 To 12
            body &= "<Marker><Settings>" & Setting("MarkerMode", If(i = 1, "POS", "OFF")) & Setting("MarkerReference", "0") &
                Setting("MarkerValue", "-55.5") & Setting("MarkerDisplayValue", "-55.5") & Setting("MarkerPosition", "1000000000") &
                Setting("MarkerPositionZeroSpan", "0") & Setting("MarkerTrace", "1") & Setting("MarkerFunction", "OFF") &
                Setting("MarkerState", If(i = 1, "1", "0")) & Setting("MarkerDeltaState", "0") & "</Settings></Marker>"
        Next
        body &= "</Markers>"
        ' The same body is nested under Port/Measurements/Measurement for the Port layout, or
        ' under Modes/Mode name="SPA" for the Modes layout.
        If layout = "Port" Then
            body = "<Port><Measurements><Measurement>" & body & "</Measurement></Measurements></Port>"
        Else
            body = "<Modes><Mode name=""SPA"">" & body & "</Mode></Modes>"
        End If
        ' A Checksum element, placed before Header, is written only when sum is given, so MS2710xA
        ' and MS276xA files have none.
        IO.File.WriteAllText(file, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & "<Rendalor>" & vbCrLf &
            If(sum Is Nothing, "", " <Checksum value=""" & sum & """/>" & vbCrLf) &
            "<Header><Model value=""" & model & """/><TimeStamp year=""2024"" month=""1"" day=""2"" hour=""3"" minute=""4"" second=""5""/></Header>" &
            "<Application><Settings>" & Setting("ImpedanceMatchingDevice", "M50") & "</Settings>" & body & "</Application>" & vbCrLf &
            "</Rendalor>" & vbCrLf)
        ' The checksum is recomputed over the file once it has been written, so this call must
        ' come after WriteAllText.
        If sum IsNot Nothing Then Checksum.Tools.ResetChecksum(file, Checksum.ChecksumCalculator.PrivateKey)
        Return file
    End Function

End Module
