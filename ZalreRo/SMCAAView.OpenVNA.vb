' Loads a Rendalor VNA trace into a DataStructure and prepares the view's graph boxes to show it.
' OpenVNA takes header settings from the TraceData text, which is already loaded, and sizes and
' fills the frequency and distance axes. It then reopens the file on disk and parses S11 and S21
' rows into the arrays it sized, counting points so the arrays are not overrun. Afterwards it sets
' up box 0 and, for a dual display, a second box through AddChannel, then calls SetData,
' ReadMarkerValues and ReadLimitValues. Shared view state such as AppVersion, GraphBoxes, BoxCount
' and the overlay flags is written here and read by the channel helpers.
Imports ZalreRo.modPlots

Imports System.IO
Imports System.Numerics
Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl




    ''' <summary>
    ''' Returns False when TraceData lacks the Rendalor tag and True otherwise, even when parsing
    ''' the data rows fails, because that failure is only reported in a message box. TraceData must
    ''' already hold this file's text: every header value comes from it, while the data rows are
    ''' read from Filename itself.
    ''' </summary>
    Private Function OpenVNA(ByVal Filename As String, ByRef DataObj As DataStructure) As Boolean
        Dim OpenVNAres As Boolean = True
        Dim s As String
        Dim VNAData() As String
        Dim pt As Single, ct_segment As Single
        Dim TEMP As Single, TEMP2 As Single
        Dim SS11Sum As Double = 0
        Dim SS21Sum As Double = 0
        Dim lastPointIndex As Integer


        Dim fileNumber As Integer = FreeFile()
        Dim ExtractSuccess As Boolean

        Dim j As Integer

        IsSPHVnaMode = True


        ' Creating the key first makes sure it exists before OpenSubKey reads it. Operator and
        ' tower names are taken from the registry only when they are not already set, and any
        ' registry failure is ignored so loading goes on.
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\AMST\CurrentApp")
            regKey.Close()
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\AMST\CurrentApp", False)

            If String.IsNullOrEmpty(sOperatorName) Then sOperatorName = CStr(regKey.GetValue("Operator Name", String.Empty))
            If String.IsNullOrEmpty(sTowerName) Then sTowerName = CStr(regKey.GetValue("Tower Name", String.Empty))
            iMarkerType = CType(regKey.GetValue("Marker Type", MarkerTypes.Triangle), MarkerTypes)
            regKey.Close()
        Catch ex As Exception

        End Try


        AppVersion = GetVersion(TraceData)

        ' The Rendalor tag is matched without regard to case. The message shows only the bare file
        ' name, with the directory and backslashes removed.
        If Not TraceData.ToUpper.Contains("<RENDALOR>") Then
            MessageBox.Show(Filename.Replace(My.Computer.FileSystem.GetFileInfo(Filename).DirectoryName, "").Replace("\", "") & " is not a valid Rendalor VNA file.")
            OpenVNAres = False
            Exit Function
        End If

        Dim traceFileInfo As New FileInfo(Filename)
        ' If the file is missing the limit is 0, so the clamped index can be at most 0.
        Dim pointLimit As Long = If(traceFileInfo.Exists, traceFileInfo.Length, 0L)

        ' For version 5 and later, the larger of UI_DATA_POINTS and RESOLUTION, each minus one,
        ' sets the last index. Earlier versions use UI_DATA_POINTS alone.
        If AppVersion < 5 Then


            lastPointIndex = ClampPointIndex(Val(ExtractParameter(TraceData, "UI_DATA_POINTS")) - 1, pointLimit)
        Else


            lastPointIndex = ClampPointIndex(Val(ExtractParameter(TraceData, "UI_DATA_POINTS")) - 1, pointLimit)


            Dim resValue As Integer = ClampPointIndex(Val(ExtractParameter(TraceData, "RESOLUTION")) - 1, pointLimit)
            If resValue > lastPointIndex Then
                lastPointIndex = resValue
            End If

        End If

        ' Each per-point array gets lastPointIndex + 1 slots, and an index of -1 leaves them
        ' empty. Both validity flags start True and are cleared later by out-of-range or zero-sum
        ' data.
        ReDim DataObj.S11Img(lastPointIndex)
        ReDim DataObj.S11Real(lastPointIndex)
        ReDim DataObj.Freq(lastPointIndex)
        ReDim DataObj.S21Img(lastPointIndex)
        ReDim DataObj.S21Real(lastPointIndex)
        ReDim DataObj.S11iRhoMag(lastPointIndex)

        DataObj.S11Valid = True
        DataObj.S21Valid = True


        sSubtitle = ExtractParameter(TraceData, "#Subtitle")
        ' A subtitle of "- -" falls back to the description with its path removed.
        If sSubtitle = "- -" Then
            sSubtitle = NoPath(ExtractParameter(TraceData, "DESCR"))
            VNAData = Split(ExtractParameter(TraceData, "DATE"), "-")
            If UBound(VNAData) > 5 And VNAData(0) <> "" Then
                s = DateSerial(CInt(VNAData(0)), CInt(VNAData(1)), CInt(VNAData(2))) & " " & TimeSerial(CInt(VNAData(4)), CInt(VNAData(5)), CInt(VNAData(6)))
            End If
        End If

        ' An empty or still unset subtitle becomes the file's base name. A subtitle equal to the
        ' TNERRUC token, in any case, is blanked.
        If sSubtitle = "" Then sSubtitle = "- -"
        If sSubtitle = "- -" Then sSubtitle = StripBasefile(Filename, True)

        If sSubtitle.ToUpper = "TNERRUC" Then sSubtitle = ""


        sTitle = ExtractParameter(TraceData, "#Title")
        If sTitle = "- -" Then
        Else
        End If

        ' Each #OverlayN entry must split on semicolons into exactly two fields: a "True" flag and
        ' a name. Any other shape clears that overlay slot. File numbering starts at 1 while slots
        ' start at 0.
        For j = 0 To OverlayUBound
            VNAData = Split(ExtractParameter(TraceData, "#Overlay" & Format(j + 1)), ";")
            If UBound(VNAData) = 1 Then
                Overlays(j).bShowOverlay = (VNAData(0) = "True")
                Overlays(j).Name = VNAData(1)
            Else
                Overlays(j).bShowOverlay = False
                Overlays(j).Name = ""
            End If
        Next

        DataObj.ActiveChannel = 0
        ' Older files hold one draw mode and may ask for the dual overlay. Version 5 and later use
        ' a dual display instead, whose second channel mode is read only when DISPLAY_FORMAT is
        ' nonzero.
        If AppVersion < 5 Then
            isDualOverlay = (Val(ExtractParameter(TraceData, "DUAL_OVERLAY")) <> 0)
            DataObj.iDrawComplexMode = GetTypeFromFile(TraceData, True, False)
        Else

            DataObj.ActiveChannel = Val(ExtractParameter(TraceData, "ACTIVE_DISPLAY_CHANNEL"))

            isDualOverlay = False
            isDietPepsiDualDisplay = (Val(ExtractParameter(TraceData, "DISPLAY_FORMAT")) <> 0)

            DataObj.iDrawComplexMode = GetTypeFromFile(TraceData, True, isDietPepsiDualDisplay)
            If isDietPepsiDualDisplay Then DataObj.iDrawComplexModeCH2 = GetTypeFromFile(TraceData, False, isDietPepsiDualDisplay)
        End If

        ModeType = CInt(DataObj.iDrawComplexMode)

        ' A RESOLUTION of 0 maps to 4, 1 maps to 2, and any other value maps to 1.
        Dim TRes As Double = Val(ExtractParameter(TraceData, "RESOLUTION"))
        If TRes = 0 Then
            DataObj.Resolution = 4
        ElseIf TRes = 1 Then
            DataObj.Resolution = 2
        Else
            DataObj.Resolution = 1
        End If


        DistUnits = CType(Val(ExtractParameter(TraceData, "DIST_UNITS")), DistanceUnits)
        MyData.DistUnits = DistUnits

        DataObj.Span = CSng(rVal(ExtractParameter(TraceData, "SPAN")))

        ' For older files, when MyData's mode is a distance mode, the axis uses DIST_START and
        ' DIST_STOP, both divided by 1000 when the stop is at least 1000, and the start is stored
        ' in StartFreq. Otherwise the frequency range is used. ZeroSpan marks a start equal to the
        ' stop.
        If AppVersion < 5 Then
            If (MyData.iDrawComplexMode = DrawModes.DistRL) Or (MyData.iDrawComplexMode = DrawModes.DistSWR) Then

                If rVal(ExtractParameter(TraceData, "DIST_STOP")) >= 1000.0 Then
                    TEMP = rVal(ExtractParameter(TraceData, "DIST_START")) / 1000.0
                    TEMP2 = rVal(ExtractParameter(TraceData, "DIST_STOP")) / 1000.0
                Else
                    TEMP = rVal(ExtractParameter(TraceData, "DIST_START"))
                    TEMP2 = rVal(ExtractParameter(TraceData, "DIST_STOP"))
                End If

            Else
                TEMP = rVal(ExtractParameter(TraceData, "FREQ_START"))
                TEMP2 = rVal(ExtractParameter(TraceData, "FREQ_STOP"))


            End If

            ' The step spreads the range over lastPointIndex intervals. For example, 1e6 to 3e6 with
            ' index 500 gives 4000 per point.
            pt = (TEMP2 - TEMP) / lastPointIndex

            DataObj.StartFreq = TEMP
            MyData.Span = TEMP2 - TEMP

            DataObj.ZeroSpan = pt = 0
        Else
            TEMP = rVal(ExtractParameter(TraceData, "FREQ_START"))


            TEMP2 = rVal(ExtractParameter(TraceData, "FREQ_STOP"))


            ' Version 5 files always use the frequency range for this axis, whatever the draw
            ' mode.
            pt = (TEMP2 - TEMP) / lastPointIndex


            DataObj.StartFreq = TEMP


            DataObj.ZeroSpan = pt = 0
            ReDim DataObj.Freq(lastPointIndex)

        End If
        ' Every version fills Freq point by point from the start value and the step.
        Dim ii As Integer
        For ii = 0 To lastPointIndex
            DataObj.Freq(ii) = DataObj.StartFreq + pt * ii
        Next

        ' The distance axis is built the same way for every version, with the same 1000 scaling.
        ' For example, a start of 0 and a stop of 1500 become 0 and 1.5, and with index 300 the
        ' step is 0.005. Exceptions here are only written to the console.
        Try


            If rVal(ExtractParameter(TraceData, "DIST_STOP")) >= 1000.0 Then
                TEMP = rVal(ExtractParameter(TraceData, "DIST_START")) / 1000.0
                TEMP2 = rVal(ExtractParameter(TraceData, "DIST_STOP")) / 1000.0
            Else
                TEMP = rVal(ExtractParameter(TraceData, "DIST_START"))
                TEMP2 = rVal(ExtractParameter(TraceData, "DIST_STOP"))
            End If

            ct_segment = (TEMP2 - TEMP) / lastPointIndex


            DataObj.DistanceStart = TEMP
            DataObj.DistanceStep = ct_segment

            ReDim DataObj.Distance(lastPointIndex)

            Dim iii As Integer
            For iii = 0 To lastPointIndex
                DataObj.Distance(iii) = TEMP + ct_segment * iii
            Next
        Catch ex As Exception
            Console.Write("Hi")
        End Try


        ' The aperture is held between 0.02 and 0.2, so a parsed 0.5 becomes 0.2.
        ApertureValue = rVal(ExtractParameter(TraceData, "GD_APERTURE", 4, 0.01))
        If ApertureValue < 0.02 Then ApertureValue = 0.02
        If ApertureValue > 0.2 Then ApertureValue = 0.2

        j = 0

        Try
            Dim phase_is_degreesInFile As Boolean = False
            ' Only base version 5.28 files, when DPlatform is off, keep an S11 first field of
            ' exactly 1 unscaled. Every other value is divided by 1e6.
            If GetBaseVersion(TraceData).ToString = "5.28" AndAlso MyData.DPlatform = False Then
                phase_is_degreesInFile = True
            End If


            ' open file
            CableLossMax = -1000000000
            ' The extremes start far outside any real loss, so the first point sets both.
            CableLossMin = 1000000000

            FileOpen(fileNumber, Filename, OpenMode.Input, OpenAccess.Default, OpenShare.Default)

            While EOF(fileNumber) = False
                s = LineInput(fileNumber)


                ' Rows are parsed only after the start marker has been seen: <APP_DATA> for a
                ' single trace, or "# START TRACE A DATA" for a dual overlay. The marker test
                ' comes after this block, so the marker line itself is never parsed. The first
                ' later line that begins with "<" ends the read.
                If ExtractSuccess = True Then
                    If Mid(s, 1, 1) = "<" Then Exit While

                    ' Mid starts nine characters into the match, so the text is kept from its
                    ' "P_0" part onward.
                    If InStr(s, "frequencyP_0") > 0 Then
                        pt = InStr(s, "frequencyP_0")
                        s = Mid(s, CInt(pt + 9))
                    End If

                    ' Text after a # is a comment, and only the part after the first "=" is data.
                    ' A line with no "=" is kept whole.
                    If InStr(s, "#") > 0 Then
                        s = Strings.Left(s, InStr(s, "#") - 1)
                    End If


                    s = Mid(s, InStr(s, "=") + 1)

                    If Len(s) >= 1 Then
                        ' Fields are split on commas with optional spaces around them, or on runs
                        ' of whitespace. Lines with 16 or more fields are skipped without using a
                        ' point slot. Reading S21 needs at least four fields.
                        VNAData = System.Text.RegularExpressions.Regex.Split(s.Trim(), "[\s]*,[\s]*|[\s][\s]*")
                        If UBound(VNAData) < 15 Then

                            ' S11 is stored in millionths, so a raw 500000, 0 gives 0.5 + 0j. S11
                            ' reading stops once a point has both scaled parts at or above 1e9 in
                            ' magnitude. The loss is -10·log10 of the magnitude: 0.5 gives about
                            ' 3.01. It is floored at -120 and tracked as a running max and min.
                            If (DataObj.S11Valid = True) Then
                                TEMP = Val(VNAData(0))
                                If phase_is_degreesInFile Then
                                    If TEMP <> 1 Then
                                        ' prior to vna 5.30 phase was in degree and amplitude was in dBs
                                        TEMP = Val(VNAData(0)) / 1000000.0
                                    End If
                                Else
                                    TEMP = Val(VNAData(0)) / 1000000.0
                                End If
                                TEMP2 = Val(VNAData(1)) / 1000000.0
                                SS11Sum = SS11Sum + TEMP + TEMP2

                                DataObj.S11Valid = (System.Math.Abs(TEMP) < 1.0E+9) Or (System.Math.Abs(TEMP2) < 1.0E+9)
                                DataObj.S11Real(j) = TEMP
                                DataObj.S11Img(j) = TEMP2

                                Dim totalLoss As Double = CDbl(Math.Sqrt(((TEMP ^ 2) + (TEMP2 ^ 2))))
                                totalLoss = -10 * Math.Log10(totalLoss)
                                If totalLoss < -120 Then
                                    totalLoss = -120
                                End If
                                If totalLoss > CableLossMax Then
                                    CableLossMax = totalLoss
                                End If
                                If totalLoss < CableLossMin Then
                                    CableLossMin = totalLoss
                                End If
                            End If

                            If DataObj.S21Valid = True Then
                                ' Rows with fewer than ten fields carry S21 in fields 2 and 3.
                                ' Longer rows carry it in fields 4 and 5, counting from 0.
                                If UBound(VNAData) < 9 Then

                                    TEMP = Val(VNAData(2)) / 1000000.0
                                    TEMP2 = Val(VNAData(3)) / 1000000.0
                                Else

                                    TEMP = Val(VNAData(4)) / 1000000.0
                                    TEMP2 = Val(VNAData(5)) / 1000000.0

                                End If

                                SS21Sum = SS21Sum + TEMP + TEMP2

                                DataObj.S21Valid = (System.Math.Abs(TEMP) < 1.0E+9) Or (System.Math.Abs(TEMP2) < 1.0E+9)
                                DataObj.S21Real(j) = TEMP
                                DataObj.S21Img(j) = TEMP2


                            End If


                            ' With more than six fields, fields 4 and 5 give the scaled magnitude
                            ' that AddChannel draws for distance modes. Otherwise the magnitude is
                            ' 0.
                            If UBound(VNAData) > 5 Then
                                DataObj.S11iRhoMag(j) = Math.Sqrt(Val(VNAData(4)) / 1000000.0 * Val(VNAData(4)) / 1000000.0 + Val(VNAData(5)) / 1000000.0 * Val(VNAData(5) / 1000000.0))
                            Else
                                DataObj.S11iRhoMag(j) = 0
                            End If

                            j = j + 1
                            ' Stops after lastPointIndex + 1 points so the arrays sized above are not
                            ' overrun.
                            If j > lastPointIndex Then Exit While
                        End If


                    End If
                End If

                If s = "<APP_DATA>" And isDualOverlay = False Then ExtractSuccess = True

                If s = "# START TRACE A DATA" And isDualOverlay = True Then ExtractSuccess = True
                ' Reading also stops once both S11 and S21 have turned invalid.
                If DataObj.S11Valid = False And DataObj.S21Valid = False Then Exit While

            End While
        Catch
            ' Any parse or file error ends reading with this message, and the points read so far
            ' are kept. Finally closes the file in every case.
            MessageBox.Show("Error loading VNA file.  Invalid Format.")

        Finally
            FileClose(fileNumber)

        End Try

        ' A dual overlay file also loads its second trace as a two-port overlay named after this
        ' file.
        If isDualOverlay Then
            DualOverlay.bShowOverlay = True
            DualOverlay.Name = Filename
            LoadOverlayData(DrawModes.TwoPortDual, DualOverlay, True)
        End If


        ' Boxes 0 to 3 are numbered by position before any channel is added.
        GraphBoxes(0).channelNumber = 0
        GraphBoxes(1).channelNumber = 1
        GraphBoxes(2).channelNumber = 2
        GraphBoxes(3).channelNumber = 3

        ' add channel boxes here


        If isDietPepsiDualDisplay Then
            ' Box 1 receives the second channel's mode and data. An ActiveChannel of 0 makes box 0
            ' active, and any other value makes box 1 active.
            AddChannel(DataObj.iDrawComplexModeCH2)
            If DataObj.ActiveChannel = 0 Then
                GraphBoxes(0).isActiveMeasurement = True
                GraphBoxes(1).isActiveMeasurement = False
            Else
                GraphBoxes(0).isActiveMeasurement = False
                GraphBoxes(1).isActiveMeasurement = True
            End If
        Else
            GraphBoxes(0).isActiveMeasurement = True
            GraphBoxes(1).isActiveMeasurement = False
        End If

        ' A trace whose real and imaginary parts sum to 0 counts as empty. HaveData needs at least
        ' one valid trace.
        DataObj.S11Valid = DataObj.S11Valid And (SS11Sum <> 0)
        DataObj.S21Valid = DataObj.S21Valid And (SS21Sum <> 0)

        bAutoRedraw = False

        HaveData = DataObj.S11Valid Or DataObj.S21Valid

        ' The Smith chart view is reset to the centre with no zoom for the new trace.
        DataObj.SmithCenterX = 0
        DataObj.SmithCenterY = 0
        DataObj.SmithZoom = 1

        GraphBoxes(0).GraphType = DataObj.iDrawComplexMode
        ' Power monitor traces turn mouse functions off.
        If DataObj.iDrawComplexMode = DrawModes.PowerMonitor Then iMouseMode = MouseModes.NoFunction

        GetDefaultScaleFromFile(GraphBoxes(0), True)


        ' Without a dual display, only box 0 shows a graph.
        If Not isDietPepsiDualDisplay Then
            GraphBoxes(1).GraphType = DrawModes.Unknown

        Else
            GraphBoxes(1).GraphType = DataObj.iDrawComplexModeCH2
        End If
        GraphBoxes(2).GraphType = DrawModes.Unknown
        GraphBoxes(3).GraphType = DrawModes.Unknown

        ' -1 selects no marker.
        DataObj.ActiveMarker = -1

        SetData()

        ReadMarkerValues()
        ReadLimitValues()

        AutoRedraw = True
        ' MyData's active channel is set to 0 here, whatever the file asked for.
        MyData.ActiveChannel = 0
        Return OpenVNAres
    End Function

    ' Each data point occupies at least one byte of the trace file, so the
    ' highest point index can never exceed the file length.
    Private Shared Function ClampPointIndex(ByVal value As Double, ByVal limit As Long) As Integer
        ' Results lie between -1 and the smaller of limit and Integer.MaxValue - 1, so adding 1
        ' for an array size cannot overflow, and NaN gives -1. For example, 4000 with a limit of
        ' 2500 gives 2500, and -3 gives -1.
        Dim upper As Double = Math.Min(CDbl(limit), CDbl(Integer.MaxValue - 1))
        If Double.IsNaN(value) Then Return -1
        Return CInt(Math.Max(-1.0, Math.Min(value, upper)))
    End Function

    ''' <summary>
    ''' Advances BoxCount and fills that box. A box already showing this mode keeps its data and
    ''' scale, but BoxCount still moves on. Distance modes draw from S11iRhoMag and other modes from
    ''' S11Real, both paired with S11Img and all read from MyData.
    ''' </summary>
    Private Sub AddChannel(ByVal mode As DrawModes)

        BoxCount += 1


        If GraphBoxes(BoxCount).GraphType <> mode Then
            GraphBoxes(BoxCount).GraphType = mode
            If (mode <> DrawModes.DistRL) And (mode <> DrawModes.DistSWR) Then
                LoadYData(GraphBoxes(BoxCount).GraphType, MyData.S11Real, MyData.S11Img, GraphBoxes(BoxCount).YData, GraphBoxes(BoxCount).ZData, GraphBoxes(BoxCount), AppVersion)
            Else
                LoadYData(GraphBoxes(BoxCount).GraphType, MyData.S11iRhoMag, MyData.S11Img, GraphBoxes(BoxCount).YData, GraphBoxes(BoxCount).ZData, GraphBoxes(BoxCount), AppVersion)
            End If

            GetDefaultScaleFromFile(GraphBoxes(BoxCount), True)
        End If

    End Sub


    ''' <summary>
    ''' Works like AddChannel, except that scaling goes through RaptorGetGraphScale and is applied
    ''' to box 0 rather than to the new box.
    ''' </summary>
    Private Sub RaptorAddChannel(ByVal mode As DrawModes)


        BoxCount += 1


        If GraphBoxes(BoxCount).GraphType <> mode Then
            GraphBoxes(BoxCount).GraphType = mode
            If (mode <> DrawModes.DistRL) And (mode <> DrawModes.DistSWR) Then
                LoadYData(GraphBoxes(BoxCount).GraphType, MyData.S11Real, MyData.S11Img, GraphBoxes(BoxCount).YData, GraphBoxes(BoxCount).ZData, GraphBoxes(BoxCount), AppVersion)
            Else
                LoadYData(GraphBoxes(BoxCount).GraphType, MyData.S11iRhoMag, MyData.S11Img, GraphBoxes(BoxCount).YData, GraphBoxes(BoxCount).ZData, GraphBoxes(BoxCount), AppVersion)
            End If

            RaptorGetGraphScale(GraphBoxes(0), True)
        End If

    End Sub

End Class
