' Rebuilds the four-entry MyData.MarkerList of marker positions and state flags, and hit-tests
' markers against a pointer position. LoadDietPepsiMarkers reads every marker from tagged
' parameters in the TraceData text. LoadRaptorMarkers takes entry 0 from raptorAdapter marker
' settings and the other entries from TraceData. Both loaders divide raw positions by a factor
' chosen from the draw mode, place each marker with SetMarker2Freq, and finish by pointing
' MyData.Markers and MyData.DeltaMarkers at entry 0 with bDeltaActive cleared. PickupMarker then
' searches those MyData arrays for the nearest switched-on marker, and GetMarkerIndex maps a value
' to the nearest index in MyData.Freq.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports Preset.XMLFileStuff
Imports Raptor
Imports ZalreRo.modPlots
Imports ZalreRo.modSMCAA
Imports TraceDataStuff
Imports Viewers
Partial Public Class SMCAAView
    Inherits UserControl

    ''' <summary>
    ''' Coordinates that PickupMarker falls back to when it is called without an X or a Y argument.
    ''' </summary>
    Dim DistX0 As Integer
    Dim DistY0 As Integer

    ''' <summary>
    ''' Scan markers from TraceData.
    ''' </summary>
    Private Sub LoadDietPepsiMarkers()
        ' m is the slot written in each MarkerClass, and mval is the numeric suffix of the
        ' MKR_REF_* parameter names; slot m pairs suffix 2m for the main marker with 2m + 1 for
        ' its delta marker.
        Dim m As Integer
        Dim iDataType As Integer = 1
        Dim mFactor As Single = 1000000000
        Dim mval As Integer
        ' Replaces any previous list, and each of the four entries gets Init before any loop
        ' indexes it. Entry 0 is filled from all of TraceData; entries 1 to 3 are filled from the
        ' channel-1 slice cut out further down.
        MyData.MarkerList = New List(Of MarkerClass)
        Dim CHMarkerList0 As New MarkerClass
        CHMarkerList0.Init()
        Dim CHMarkerList1 As New MarkerClass
        CHMarkerList1.Init()
        Dim CHMarkerList2 As New MarkerClass
        CHMarkerList2.Init()
        Dim CHMarkerList3 As New MarkerClass
        CHMarkerList3.Init()
        MyData.MarkerList.Add(CHMarkerList0)
        MyData.MarkerList.Add(CHMarkerList1)
        MyData.MarkerList.Add(CHMarkerList2)
        MyData.MarkerList.Add(CHMarkerList3)

        'Channel 1 markers
        m = 0
        ' mFactor turns the raw value into display units: in the distance modes a raw 2500 becomes
        ' 2.5, otherwise a raw 1.5E9 becomes 1.5. The factor is picked once from channel 1's mode
        ' and stays fixed for the whole first loop.
        If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
            mFactor = 1000 'One decimal in km is good enough
        Else
            mFactor = 1000000000 'Ghz
        End If
        ' Six passes, mval = 0, 2, ..., 10. For example, pass m = 2 reads MKR_REF_FREQM4 and
        ' MKR_REF_FLAGS4 for the main marker and MKR_REF_FREQM5 and MKR_REF_FLAGS5 for its delta.
        For mval = 0 To 11 Step 2 ' There are 6 markers for each channel
            'Marker frequency
            Dim fx As Double = rVal(ExtractParameter(TraceData, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            ' The position is parsed by rVal and scaled. The flags are parsed with Val into an
            ' integer bit set, and bit 0 of that set is tested below as on/off.
            MyData.MarkerList(0).Markers(m).Freq = rVal(ExtractParameter(TraceData, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(0).Markers(m).State = Val(ExtractParameter(TraceData, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
            ' Runs only after both Freq and State of slot m have been written.
            MyData.MarkerList(0).ProcessMarkerState(m)
            ' Only a switched-off marker is pulled back; an on marker keeps its position even
            ' outside the box. The bounds come from the active channel's GraphBox, so MinX 1, MaxX
            ' 3 and Freq 5 give Freq 2.
            If (MyData.MarkerList(0).Markers(m).State And 1) = 0 Then
                'if marker is off and it fell outside DistMinX..DistMinX then move it to middle of range
                If ((MyData.MarkerList(0).Markers(m).Freq < GraphBoxes(MyData.ActiveChannel).MinX) Or (MyData.MarkerList(0).Markers(m).Freq > GraphBoxes(MyData.ActiveChannel).MaxX)) Then
                    MyData.MarkerList(0).Markers(m).Freq = (GraphBoxes(MyData.ActiveChannel).MinX + GraphBoxes(MyData.ActiveChannel).MaxX) / 2
                End If
            End If
            ' Channel index 0 and channel 1's draw mode are used to place entry 0's markers.
            SetMarker2Freq(MyData.MarkerList(0).Markers(m).Freq, m, MyData.iDrawComplexMode, 0)
            ' This runs after the main marker is placed and before the delta marker is placed, so
            ' the delta SetMarker2Freq call sees bDeltaActive = True. The real value is written
            ' only after the delta is placed.
            MyData.MarkerList(0).bDeltaActive = True  'Delta marker scanning is not allowed
            'Delta Marker frequency
            MyData.MarkerList(0).DeltaMarkers(m).Freq = MyData.MarkerList(0).Markers(m).Freq + rVal(ExtractParameter(TraceData, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(0).DeltaMarkers(m).State = Val(ExtractParameter(TraceData, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags

            MyData.MarkerList(0).ProcessDeltaMarkerState(m)
            ' Compares the whole flag value, not bit 0. Only a state of exactly 1 skips the range
            ' check, so a state of 0 or 3 still gets recentered when it lies outside MinX..MaxX.
            If MyData.MarkerList(0).DeltaMarkers(m).State <> 1 Then  'It's a normal marker
                'if marker is off (first mkr was moved off screen +/-1 GHz) and it fell outside DistMinX..DistMinX then move it to middle of range
                If ((MyData.MarkerList(0).DeltaMarkers(m).Freq < GraphBoxes(MyData.ActiveChannel).MinX) Or (MyData.MarkerList(0).DeltaMarkers(m).Freq > GraphBoxes(MyData.ActiveChannel).MaxX)) Then
                    MyData.MarkerList(0).DeltaMarkers(m).Freq = (GraphBoxes(MyData.ActiveChannel).MinX + GraphBoxes(MyData.ActiveChannel).MaxX) / 2
                End If
            End If
            SetMarker2Freq(MyData.MarkerList(0).DeltaMarkers(m).Freq, m, MyData.iDrawComplexMode, 0)
            ' Overwritten on every pass, so after the loop this entry's bDeltaActive reflects slot
            ' 5 only.
            MyData.MarkerList(0).bDeltaActive = MyData.MarkerList(0).State(m).IsDelta And MyData.MarkerList(0).State(m).IsOn
            m += 1
        Next

        'Copy the Marker Flags for channel1
        'The search stops at <APP_CONFIG>
        Dim TDCh1 As String = TraceData
        ' Cuts TraceData from "MKR_CHAN1" up to, but not including, the next "<APP_CONFIG>": with
        ' idx0 = 100 and idx = 400 the slice is 300 characters. If either tag is missing, IndexOf
        ' yields -1 and Substring throws. The empty Catch then leaves TDCh1 as the whole
        ' TraceData, so the same names are read from the full text.
        Try
            Dim idx0 = TraceData.IndexOf("MKR_CHAN1")
            Dim idx = TraceData.IndexOf("<APP_CONFIG>", idx0 + 1)
            TDCh1 = TraceData.Substring(idx0, idx - idx0)
        Catch ex As Exception
        End Try

        'Channel 2
        m = 0
        ' Same six passes and suffix pairing as the channel 1 loop, but reading from the slice.
        ' Unlike entry 0, entries 1 to 3 get no off-screen recentering.
        For mval = 0 To 11 Step 2 ' There are 6 markers for each channel
            If MyData.iDrawComplexModeCH2 = DrawModes.DistRL Or MyData.iDrawComplexModeCH2 = DrawModes.DistSWR Then
                mFactor = 1000 'One decimal in km is good enough
            Else
                mFactor = 1000000000 'Ghz
            End If
            'Marker frequency
            MyData.MarkerList(1).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(1).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags

            MyData.MarkerList(1).ProcessMarkerState(m)
            ' Entry 1 is placed with channel index 1 and channel 2's draw mode.
            SetMarker2Freq(MyData.MarkerList(1).Markers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(1).bDeltaActive = True  'Delta marker scanning is not allowed

            'Delta Marker frequency
            MyData.MarkerList(1).DeltaMarkers(m).Freq = MyData.MarkerList(1).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(1).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(1).ProcessDeltaMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(1).DeltaMarkers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(1).bDeltaActive = MyData.MarkerList(1).State(m).IsDelta And MyData.MarkerList(1).State(m).IsOn

            MyData.OriginalActiveChannel = MyData.ActiveChannel
            ' When the display is not dual and channel 1 is active, slot m of entry 0 is reloaded
            ' from the slice using channel 1's draw mode and factor. This replaces what the first
            ' loop read from the full TraceData, and no off-screen recentering is applied.
            If Not isDietPepsiDualDisplay Then
                If MyData.ActiveChannel = 1 Then
                    If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                        mFactor = 1000 'One decimal in km is good enough
                    Else
                        mFactor = 1000000000 'Ghz
                    End If
                    MyData.MarkerList(0).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
                    MyData.MarkerList(0).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
                    MyData.MarkerList(0).ProcessMarkerState(m)
                    SetMarker2Freq(MyData.MarkerList(0).Markers(m).Freq, m, MyData.iDrawComplexMode, 0)
                    MyData.MarkerList(0).bDeltaActive = True  'Delta marker scanning is not allowed

                    'Delta Marker frequency
                    MyData.MarkerList(0).DeltaMarkers(m).Freq = MyData.MarkerList(0).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
                    MyData.MarkerList(0).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
                    MyData.MarkerList(0).ProcessDeltaMarkerState(m)
                    SetMarker2Freq(MyData.MarkerList(0).DeltaMarkers(m).Freq, m, MyData.iDrawComplexMode, 0)
                    MyData.MarkerList(0).bDeltaActive = MyData.MarkerList(0).State(m).IsDelta And MyData.MarkerList(0).State(m).IsOn
                End If
            End If


            ' Reset to channel 2's factor, because the block above may have left channel 1's
            ' factor in mFactor.
            If MyData.iDrawComplexModeCH2 = DrawModes.DistRL Or MyData.iDrawComplexModeCH2 = DrawModes.DistSWR Then
                mFactor = 1000 'One decimal in km is good enough
            Else
                mFactor = 1000000000 'Ghz
            End If

            ' Entries 2 and 3 receive the same slice parameters as entry 1. Each is placed with
            ' channel index 1 and channel 2's draw mode.
            MyData.MarkerList(2).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(2).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(2).ProcessMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(2).Markers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(2).bDeltaActive = True  'Delta marker scanning is not allowed

            'Delta Marker frequency
            MyData.MarkerList(2).DeltaMarkers(m).Freq = MyData.MarkerList(2).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(2).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(2).ProcessDeltaMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(2).DeltaMarkers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(2).bDeltaActive = MyData.MarkerList(2).State(m).IsDelta And MyData.MarkerList(2).State(m).IsOn

            MyData.MarkerList(3).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(3).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(3).ProcessMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(3).Markers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(3).bDeltaActive = True  'Delta marker scanning is not allowed

            'Delta Marker frequency
            MyData.MarkerList(3).DeltaMarkers(m).Freq = MyData.MarkerList(3).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(3).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(3).ProcessDeltaMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(3).DeltaMarkers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(3).bDeltaActive = MyData.MarkerList(3).State(m).IsDelta And MyData.MarkerList(3).State(m).IsOn

            m += 1
        Next

        If isDietPepsiDualDisplay Then
        Else
            Select Case MyData.ActiveChannel
                Case 1
                Case 2
            End Select
        End If

        ' Entry 0 becomes the current set that PickupMarker searches through MyData.Markers and
        ' MyData.DeltaMarkers.
        MyData.Markers = MyData.MarkerList(0).Markers
        MyData.DeltaMarkers = MyData.MarkerList(0).DeltaMarkers
        ' Leaves no delta marker selected after loading; PickupMarker sets the flag again when a
        ' delta marker is picked.
        MyData.bDeltaActive = False
    End Sub

    ''' <summary>
    ''' Builds the integer flag set stored in Markers(m).State from a settings object. MarkerState
    ''' true adds VNA4_MKR_FLAG_ON_OFF, and MarkerMode "DELT" adds VNA4_MKR_FLAG_DELTA_MKR. So an on
    ''' delta marker gets both flags, and an off marker in any other mode gets 0.
    ''' </summary>
    Private Function CreateMarkerStateFlags(ByVal markerSetting As Raptor.MarkerSettings) As Integer
        Dim flags As Integer = 0
        Dim isOn As Boolean = markerSetting.GetValue(Of Boolean)("MarkerState")
        Dim Mode As String = markerSetting.GetValue(Of String)("MarkerMode")
        If isOn Then flags = flags Or MarkerState.VNA4_MKR_FLAG_ON_OFF
        If Mode = "DELT" Then flags = flags Or MarkerState.VNA4_MKR_FLAG_DELTA_MKR
        Return flags
    End Function

    ''' <summary>
    ''' Uses the same four-entry layout as LoadDietPepsiMarkers. Entry 0 holds eight markers taken
    ''' from raptorAdapter channel 0, and the other entries are read from the TraceData slice in
    ''' eight passes.
    ''' </summary>
    Private Sub LoadRaptorMarkers()
        Dim m As Integer
        Dim iDataType As Integer = 1
        Dim mFactor As Single = 1000000000
        Dim mval As Integer

        MyData.MarkerList = New List(Of MarkerClass)
        Dim CHMarkerList0 As New MarkerClass
        CHMarkerList0.Init()
        Dim CHMarkerList1 As New MarkerClass
        CHMarkerList1.Init()
        Dim CHMarkerList2 As New MarkerClass
        CHMarkerList2.Init()
        Dim CHMarkerList3 As New MarkerClass
        CHMarkerList3.Init()
        MyData.MarkerList.Add(CHMarkerList0)
        MyData.MarkerList.Add(CHMarkerList1)
        MyData.MarkerList.Add(CHMarkerList2)
        MyData.MarkerList.Add(CHMarkerList3)

        'Channel 1
        m = 0
        ' Raw positions here are divided by 1 in the distance modes and by 1E6 otherwise, so a
        ' position of 2500000 becomes 2.5. These factors differ from the ones the TraceData values
        ' use below.
        If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
            mFactor = 1 'One decimal in km is good enough
        Else
            mFactor = 1000000 'Ghz
        End If
        For mval = 0 To 7
            'Marker frequency
            Dim RaptorMarker0 As MarkerSettings
            ' Marker 0's settings are fetched on every pass because its position is the reference
            ' that delta offsets are added to.
            RaptorMarker0 = raptorAdapter.GetMarkerSettings(0, 0)
            Dim RaptorMarker As MarkerSettings
            RaptorMarker = raptorAdapter.GetMarkerSettings(0, mval)
            Dim Marker0Freq As Double
            Marker0Freq = RaptorMarker0.Position / mFactor
            Dim markerStateFlags As Integer = 0
            Dim deltaMarkerStateFlags As Integer = 0
            Dim MarkerFreq As Double
            MarkerFreq = RaptorMarker.Position / mFactor

            ' An on delta marker puts its flags only on the delta slot and leaves the main slot at
            ' 0. Every other marker, on or off, puts its flags on the main slot and clears the
            ' delta slot.
            If RaptorMarker.IsOn And RaptorMarker.IsDelta Then
                markerStateFlags = 0
                deltaMarkerStateFlags = CreateMarkerStateFlags(RaptorMarker)
            ElseIf RaptorMarker.IsOn And RaptorMarker.IsNormal Then
                markerStateFlags = CreateMarkerStateFlags(RaptorMarker)
                deltaMarkerStateFlags = 0
            Else
                markerStateFlags = CreateMarkerStateFlags(RaptorMarker)
                deltaMarkerStateFlags = 0
            End If


            MyData.MarkerList(0).Markers(m).Freq = MarkerFreq
            MyData.MarkerList(0).Markers(m).State = markerStateFlags
            MyData.MarkerList(0).ProcessMarkerState(m)
            ' Same off-marker recentering against the active channel's GraphBox as in
            ' LoadDietPepsiMarkers.
            If (MyData.MarkerList(0).Markers(m).State And 1) = 0 Then
                'if marker is off and it fell outside DistMinX..DistMinX then move it to middle of range
                If ((MyData.MarkerList(0).Markers(m).Freq < GraphBoxes(MyData.ActiveChannel).MinX) Or (MyData.MarkerList(0).Markers(m).Freq > GraphBoxes(MyData.ActiveChannel).MaxX)) Then
                    MyData.MarkerList(0).Markers(m).Freq = (GraphBoxes(MyData.ActiveChannel).MinX + GraphBoxes(MyData.ActiveChannel).MaxX) / 2
                End If
            End If
            SetMarker2Freq(MyData.MarkerList(0).Markers(m).Freq, m, MyData.iDrawComplexMode, 0)
            MyData.MarkerList(0).bDeltaActive = True  'Delta marker scanning is not allowed

            ' Copies Point back from MyData.Markers, which still refers to the set in use before
            ' this call; MyData.Markers is pointed at entry 0 only at the end.
            MyData.MarkerList(0).Markers(m).Point = MyData.Markers(m).Point


            'Delta Marker frequency
            If RaptorMarker.IsDelta Then
                MyData.MarkerList(0).DeltaMarkers(m).Freq = Marker0Freq + MarkerFreq
                MyData.MarkerList(0).Markers(m).Freq = Marker0Freq + MarkerFreq
            Else
                MyData.MarkerList(0).DeltaMarkers(m).Freq = MarkerFreq
                MyData.MarkerList(0).Markers(m).Freq = MarkerFreq
            End If
            MyData.MarkerList(0).DeltaMarkers(m).State = deltaMarkerStateFlags
            MyData.MarkerList(0).ProcessDeltaMarkerState(m)
            ' Same exact-value test as in LoadDietPepsiMarkers: only a delta state of exactly 1
            ' skips the recentering.
            If MyData.MarkerList(0).DeltaMarkers(m).State <> 1 Then  'It's a normal marker
                'if marker is off (first mkr was moved off screen +/-1 GHz) and it fell outside DistMinX..DistMinX then move it to middle of range
                If ((MyData.MarkerList(0).DeltaMarkers(m).Freq < GraphBoxes(MyData.ActiveChannel).MinX) Or (MyData.MarkerList(0).DeltaMarkers(m).Freq > GraphBoxes(MyData.ActiveChannel).MaxX)) Then
                    MyData.MarkerList(0).DeltaMarkers(m).Freq = (GraphBoxes(MyData.ActiveChannel).MinX + GraphBoxes(MyData.ActiveChannel).MaxX) / 2
                End If
            End If
            ' MyData.bDeltaActive is forced True only while the delta marker is placed and its
            ' Point copied, then restored. The shared flag is therefore the same after each pass
            ' as it was before.
            Dim safeTemp As Boolean = MyData.bDeltaActive
            MyData.bDeltaActive = True
            SetMarker2Freq(MyData.MarkerList(0).DeltaMarkers(m).Freq, m, MyData.iDrawComplexMode, 0)
            MyData.MarkerList(0).bDeltaActive = MyData.MarkerList(0).State(m).IsDelta And MyData.MarkerList(0).State(m).IsOn
            MyData.MarkerList(0).DeltaMarkers(m).Point = MyData.DeltaMarkers(m).Point
            MyData.bDeltaActive = safeTemp

            m += 1
        Next

        'Copy the Marker Flags for channel1
        'The search stops at <APP_CONFIG>
        Dim TDCh1 As String = TraceData
        Try
            Dim idx0 = TraceData.IndexOf("MKR_CHAN1")
            Dim idx = TraceData.IndexOf("<APP_CONFIG>", idx0 + 1)
            TDCh1 = TraceData.Substring(idx0, idx - idx0)
        Catch ex As Exception
        End Try

        'Channel 2
        m = 0
        ' Eight passes, mval = 0, 2, ..., 14, filling slots 0 to 7 to match the eight markers of
        ' entry 0. Pass m reads suffixes 2m and 2m + 1.
        For mval = 0 To 15 Step 2
            If MyData.iDrawComplexModeCH2 = DrawModes.DistRL Or MyData.iDrawComplexModeCH2 = DrawModes.DistSWR Then
                mFactor = 1000 'One decimal in km is good enough
            Else
                mFactor = 1000000000 'Ghz
            End If
            'Marker frequency
            MyData.MarkerList(1).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(1).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags

            MyData.MarkerList(1).ProcessMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(1).Markers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(1).bDeltaActive = True  'Delta marker scanning is not allowed

            'Delta Marker frequency
            MyData.MarkerList(1).DeltaMarkers(m).Freq = MyData.MarkerList(1).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(1).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(1).ProcessDeltaMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(1).DeltaMarkers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(1).bDeltaActive = MyData.MarkerList(1).State(m).IsDelta And MyData.MarkerList(1).State(m).IsOn

            MyData.OriginalActiveChannel = MyData.ActiveChannel
            ' As in LoadDietPepsiMarkers, outside dual display with channel 1 active, slot m of
            ' entry 0 is reloaded from the slice. This replaces the raptorAdapter values loaded
            ' above.
            If Not isDietPepsiDualDisplay Then
                If MyData.ActiveChannel = 1 Then
                    If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                        mFactor = 1000 'One decimal in km is good enough
                    Else
                        mFactor = 1000000000 'Ghz
                    End If
                    MyData.MarkerList(0).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
                    MyData.MarkerList(0).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
                    MyData.MarkerList(0).ProcessMarkerState(m)
                    SetMarker2Freq(MyData.MarkerList(0).Markers(m).Freq, m, MyData.iDrawComplexMode, 0)
                    MyData.MarkerList(0).bDeltaActive = True  'Delta marker scanning is not allowed

                    'Delta Marker frequency
                    MyData.MarkerList(0).DeltaMarkers(m).Freq = MyData.MarkerList(0).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
                    MyData.MarkerList(0).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
                    MyData.MarkerList(0).ProcessDeltaMarkerState(m)
                    SetMarker2Freq(MyData.MarkerList(0).DeltaMarkers(m).Freq, m, MyData.iDrawComplexMode, 0)
                    MyData.MarkerList(0).bDeltaActive = MyData.MarkerList(0).State(m).IsDelta And MyData.MarkerList(0).State(m).IsOn
                End If
            End If


            ' Reset to channel 2's factor, because the block above may have left channel 1's
            ' factor in mFactor.
            If MyData.iDrawComplexModeCH2 = DrawModes.DistRL Or MyData.iDrawComplexModeCH2 = DrawModes.DistSWR Then
                mFactor = 1000 'One decimal in km is good enough
            Else
                mFactor = 1000000000 'Ghz
            End If

            MyData.MarkerList(2).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(2).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(2).ProcessMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(2).Markers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(2).bDeltaActive = True  'Delta marker scanning is not allowed

            'Delta Marker frequency
            MyData.MarkerList(2).DeltaMarkers(m).Freq = MyData.MarkerList(2).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(2).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(2).ProcessDeltaMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(2).DeltaMarkers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(2).bDeltaActive = MyData.MarkerList(2).State(m).IsDelta And MyData.MarkerList(2).State(m).IsOn

            MyData.MarkerList(3).Markers(m).Freq = rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval, -1, iDataType, "")) / mFactor
            MyData.MarkerList(3).Markers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(3).ProcessMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(3).Markers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(3).bDeltaActive = True  'Delta marker scanning is not allowed

            'Delta Marker frequency
            MyData.MarkerList(3).DeltaMarkers(m).Freq = MyData.MarkerList(3).Markers(m).Freq + rVal(ExtractParameter(TDCh1, "MKR_REF_FREQM" & mval + 1, -1, iDataType, "")) / mFactor
            MyData.MarkerList(3).DeltaMarkers(m).State = Val(ExtractParameter(TDCh1, "MKR_REF_FLAGS" & mval + 1, -1, 1, "")) 'Marker status flags
            MyData.MarkerList(3).ProcessDeltaMarkerState(m)
            SetMarker2Freq(MyData.MarkerList(3).DeltaMarkers(m).Freq, m, MyData.iDrawComplexModeCH2, 1)
            MyData.MarkerList(3).bDeltaActive = MyData.MarkerList(3).State(m).IsDelta And MyData.MarkerList(3).State(m).IsOn

            m += 1
        Next

        If isDietPepsiDualDisplay Then
        Else
            Select Case MyData.ActiveChannel
                Case 1
                Case 2
            End Select
        End If

        ' Entry 0 becomes the current set that PickupMarker searches.
        MyData.Markers = MyData.MarkerList(0).Markers
        MyData.DeltaMarkers = MyData.MarkerList(0).DeltaMarkers
        MyData.bDeltaActive = False
    End Sub


    ''' <summary>
    ''' Returns the index in MyData.Freq whose value is nearest a. The loop stops at the first entry
    ''' above a, then steps back to i - 1 if that entry is closer. With Freq = {1, 2, 3, 4} and a =
    ''' 2.4, the loop stops at i = 2, and since 0.6 &gt; 0.4 the result is 1. If no entry before the
    ''' last exceeds a, i ends at UBound. When MyData.Freq is Nothing, no Return runs and the
    ''' Integer default 0 results.
    ''' </summary>
    Private Function GetMarkerIndex(ByVal S As DataStructure, ByRef a As Single) As Integer
        Dim i As Short = 0
        If (MyData.Freq IsNot Nothing) Then
            For i = 0 To UBound(MyData.Freq) - 1
                If (MyData.Freq(i) > a) Then Exit For ' It's either "i-1" or "i" 
            Next
            ' At i = 0 there is no lower neighbour, so a value below the first entry returns 0.
            If Not (i <= 0) Then If Math.Abs(MyData.Freq(i) - a) > Math.Abs(MyData.Freq(i - 1) - a) Then i -= 1
            Return (i)
        End If
    End Function

    ''' <summary>
    ''' Hit-tests a point against the on markers of gBox by horizontal distance only, returning True
    ''' when the nearest on main or delta marker is under 3 pixels away. When X or Y is omitted,
    ''' DistX0/DistY0 fill in and the result also updates MyData.ActiveMarker and bDeltaActive. With
    ''' both coordinates given, it only reports the hit. A point outside the box falls through and
    ''' returns False.
    ''' </summary>
    Private Function PickupMarker(ByRef gBox As GraphBox, Optional ByVal X As Integer = -1, Optional ByVal Y As Integer = -1) As Boolean
        ' 1000 acts as the starting bound, so the first on marker closer than that is taken.
        ' iMarker stays -9 when no marker qualifies.
        Dim iMarkerXDistance As Integer = 1000
        Dim iMarker As Short = -9
        Dim i As Short
        Dim iX As Integer
        Dim isDelten As Boolean = False
        Dim bUseActiveMarkerState As Boolean = (X = -1) Or (Y = -1)
        If X = -1 Then X = DistX0
        If Y = -1 Then Y = DistY0
        Dim isOn As Boolean = False
        Dim isDeltaMarkerOn As Boolean = False
        If InBox(X, Y, gBox.Location) Then
            ' Made relative to the box's left edge so it can be compared with ScaleX results. X =
            ' 205 with Left = 100 gives 105, and a marker scaled to 103 is 2 away, which is a hit.
            iX = X - gBox.Location.Left
            For i = 0 To MarkerUbound
                ' Below the cutoff, the on state is the MKR_FLAG_ON_OFF bit of
                ' MyData.Markers(i).State. Otherwise it comes from MarkerList entry ActiveChannel,
                ' while the position is still read from MyData.Markers.
                If AppVersion < MarkerAppVersionCutoff Then
                    isOn = (MyData.Markers(i).State And MKR_FLAG_ON_OFF) > 0
                Else 'New code
                    isOn = MyData.MarkerList(MyData.ActiveChannel).State(i).IsOn
                End If
                If isOn AndAlso Math.Abs(iX - ScaleX(MyData.Markers(i).Freq, gBox)) < iMarkerXDistance Then
                    iMarkerXDistance = Math.Abs(iX - ScaleX(MyData.Markers(i).Freq, gBox))
                    iMarker = i
                End If
            Next
            For i = 0 To MarkerUbound
                If AppVersion < MarkerAppVersionCutoff Then
                    isDeltaMarkerOn = (MyData.DeltaMarkers(i).State And MKR_FLAG_ON_OFF) > 0
                Else 'New code
                    isDeltaMarkerOn = MyData.MarkerList(MyData.ActiveChannel).DeltaState(i).IsOn
                End If
                ' Strict comparison: a delta marker replaces the current pick only when it is
                ' strictly closer, so a tie with a main marker keeps the main marker.
                If isDeltaMarkerOn AndAlso Math.Abs(iX - ScaleX(MyData.DeltaMarkers(i).Freq, gBox)) < iMarkerXDistance Then
                    iMarkerXDistance = Math.Abs(iX - ScaleX(MyData.DeltaMarkers(i).Freq, gBox))
                    isDelten = True
                    iMarker = i
                End If
            Next
            ' iMarker >= 0 means some on marker was found, and the distance must then be 0 to 2
            ' pixels.
            If iMarker >= 0 And iMarkerXDistance < 3 Then
                If bUseActiveMarkerState Then MyData.ActiveMarker = iMarker
                If bUseActiveMarkerState Then MyData.bDeltaActive = isDelten
                Return True
            ElseIf bUseActiveMarkerState Then
                ' SetUpControl is called only when a marker was active before the selection is
                ' cleared.
                If MyData.ActiveMarker >= 0 Then SetUpControl()
                MyData.ActiveMarker = -1
                MyData.bDeltaActive = False
                Return False
            End If
            ' Reached on a miss when explicit coordinates were passed, leaving the active marker
            ' state unchanged.
            Return False
        End If
    End Function

End Class
