' Loads a measurement file through the Raptor data adapter into a DataStructure and into this
' control's shared display state. It returns False only when the adapter cannot be built from the
' file. Otherwise it fills the frequency, distance and I/Q arrays, sets titles, overlays and
' per-box graph types, and scales each box through a delegate chosen from the file's application
' type. It finishes with SetData, ReadMarkerValues and ReadLimitValues. The adapter must exist
' before any other step, because every later value is read from it.
Option Strict Off
Option Explicit On
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Math
Imports ZalreRo.modPlots
Imports ZalreRo.modDeclares
Imports Raptor

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Read from the "Marker Type" registry value, with 1 when the value is absent.
    ''' </summary>
    Private iMarkerType As MarkerTypes
    ''' <summary>
    ''' Holds the string form of DataObj.iDrawComplexMode once a file has loaded.
    ''' </summary>
    Public ModeType As String

    ''' <summary>
    ''' Used only when isDualOverlay is set; it then names the loaded file itself and is passed to
    ''' LoadOverlayData.
    ''' </summary>
    Dim DualOverlay As OverlayStructure  '  Dual Overlay Name

    ''' <summary>
    ''' DataObj is passed ByRef so that its arrays can be redimensioned here to the file's display
    ''' point count.
    ''' </summary>
    Private Function OpenRaptorMeas(ByVal Filename As String, ByRef DataObj As DataStructure) As Boolean

        Dim rDistIncrement As Single
        Dim rDistStart As Single
        Dim sVar() As String
        Dim traceIndex As Integer
        Dim boxIndex As Integer
        Dim pointIndex As Integer

        OpenRaptorMeas = True

        Dim iFileNum As Integer = FreeFile()

        IsSPHVnaMode = False

        Dim PrefRegKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' Creating and closing the key first makes sure OpenSubKey finds it; the key is then
            ' opened read-only.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\AMST\CurrentApp").Close()
            PrefRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\AMST\CurrentApp", False)

            ' The registry only fills names that are still empty, so values already set in the
            ' session are kept.
            If String.IsNullOrEmpty(sOperatorName) Then
                sOperatorName = CStr(PrefRegKey.GetValue("Operator Name", String.Empty))
            End If

            If String.IsNullOrEmpty(sTowerName) Then
                sTowerName = CStr(PrefRegKey.GetValue("Tower Name", String.Empty))
            End If

            iMarkerType = CInt(PrefRegKey.GetValue("Marker Type", 1))

            PrefRegKey.Close()
        Catch ex As Exception
        Finally
            ' Closes the key when an exception skipped the Close inside the Try; registry errors
            ' are swallowed and earlier values stay in place.
            If PrefRegKey IsNot Nothing Then PrefRegKey.Close()
        End Try


        AppVersion = GetVersion(TraceData)
        AppVersion = 10

        Try
            ' A checksum failure or any unexpected exception sets CheckSumFailed, and an
            ' unsupported graph sets UnsupportedMeasurement; either flag makes the function return
            ' False before any data is touched.
            raptorAdapter = Raptor.RaptorDataAdapter.CreateFromFile(Filename)
        Catch ex As Raptor.ChecksumValidationException
            CheckSumFailed = True
        Catch ex As Raptor.UnsupportedGraphException
            UnsupportedMeasurement = True
        Catch ex As Exception
            CheckSumFailed = True
        End Try

        If CheckSumFailed = True Or UnsupportedMeasurement = True Then
            OpenRaptorMeas = False
            Exit Function
        End If

        ' The scale delegate is chosen once here and is called later for each graph box.
        If raptorAdapter.Application = ApplicationID.SiteMasterVNA Then
            RaptorGetGraphScale = AddressOf RaptorVNAGetDefaultScaleFromFile
        Else
            RaptorGetGraphScale = AddressOf RaptorCAAGetDefaultScaleFromFile
        End If

        Dim numberDisplayPoints As Integer

        If (AppVersion < 5) Then
            ' This is the upper array bound, the point count minus one, so 551 points give indices
            ' 0 to 550.
            numberDisplayPoints = Val(ExtractParameter(TraceData, "UI_DATA_POINTS", -1, 1, "")) - 1
        Else
            numberDisplayPoints = raptorAdapter.TraceDisplayPointCount - 1
        End If

        ' Each array gets numberDisplayPoints + 1 elements, one per display point.
        ReDim DataObj.S11Img(numberDisplayPoints)
        ReDim DataObj.S11Real(numberDisplayPoints)
        ReDim DataObj.Freq(numberDisplayPoints)
        ReDim DataObj.S21Img(numberDisplayPoints)
        ReDim DataObj.S21Real(numberDisplayPoints)
        ReDim DataObj.S11iRhoMag(numberDisplayPoints)
        DataObj.S11Valid = True
        DataObj.S21Valid = True

        '  Load Title and Subtitle
        Dim appendix As AppendixInfo = raptorAdapter.Appendix

        sSubtitle = appendix.Subtitle
        ' "- -" marks an absent subtitle; the code then tries the description, then a date built
        ' from a dash-split DATE field that needs at least seven parts, where part 3 is not used.
        If sSubtitle = "- -" Then
            sSubtitle = NoPath(ExtractParameter(TraceData, "DESCR", -1, 1, ""))
            sVar = Split(ExtractParameter(TraceData, "DATE", -1, 1, ""), "-")
            If UBound(sVar) > 5 And sVar(0) <> "" Then
                sSubtitle = CStr(DateSerial(CInt(sVar(0)), CInt(sVar(1)), CInt(sVar(2)))) & " " & CStr(TimeSerial(CInt(sVar(4)), CInt(sVar(5)), CInt(sVar(6))))
            End If
        End If

        If sSubtitle = "" Then sSubtitle = "- -"
        ' With no subtitle at all, the file name passed through StripBasefile is used.
        If sSubtitle = "- -" Then sSubtitle = StripBasefile(Filename, True)
        'BugFix 1946 Removes both the string and the extension
        If sSubtitle.ToUpper = "TNERRUC" Then
            sSubtitle = ""
        End If

        sTitle = appendix.Title
        If sTitle = "- -" Then sTitle = "Site Master CAA Measurement Data"
        Dim ii As Integer
        ' Overlay slots 0 to OverlayUBound mirror the appendix; hidden slots get an empty name so
        ' names from an earlier file do not stay.
        For ii = 0 To OverlayUBound
            If appendix.IsOverlayShown(ii) = True Then
                Overlays(ii).bShowOverlay = True
                Overlays(ii).Name = appendix.GetOverlayValue(ii)
            Else
                Overlays(ii).bShowOverlay = False
                Overlays(ii).Name = ""
            End If
        Next

        DataObj.ActiveChannel = 0
        If (AppVersion < 5) Then
            isDualOverlay = CBool(Val(ExtractParameter(TraceData, "DUAL_OVERLAY", -1, 1, "")))
            DataObj.iDrawComplexMode = GetTypeFromFile(TraceData, True, False)
        Else
            DataObj.ActiveChannel = Val(ExtractParameter(TraceData, "ACTIVE_DISPLAY_CHANNEL", -1, 1, ""))
            isDualOverlay = False
            DataObj.iDrawComplexMode = RaptorGetTypeFromFile(TraceData, True, isDietPepsiDualDisplay)
        End If

        ModeType = CStr(DataObj.iDrawComplexMode)

        Dim rDatRes As Double
        ' Val of a missing field gives 0, so an absent RESOLUTION maps to 4, a value of 1 maps to
        ' 2, and any other value maps to 1.
        rDatRes = Val(ExtractParameter(TraceData, "RESOLUTION", -1, 1, ""))
        If rDatRes = 0 Then
            DataObj.Resolution = 4
        ElseIf rDatRes = 1 Then
            DataObj.Resolution = 2
        Else
            DataObj.Resolution = 1
        End If

        DistUnits = raptorAdapter.DistanceUnits
        MyData.DistUnits = DistUnits


        ' Adapter frequencies are divided by 1,000,000, so 2,000,000,000 becomes 2000; Span is
        ' overwritten below with stop minus start.
        DataObj.Span = rVal(raptorAdapter.Span) / 1000000

        Dim freqStep As Single ' frequency span between data points
        Dim StartFreq As Single = raptorAdapter.StartFrequency / 1000000
        Dim StopFreq As Single = raptorAdapter.StopFrequency / 1000000
        ' The points are spaced evenly, so start 2000 and stop 4000 with an upper bound of 200
        ' give a step of 10.
        freqStep = (StopFreq - StartFreq) / numberDisplayPoints
        DataObj.StartFreq = StartFreq

        ' Zero span means the start and stop frequencies are equal.
        DataObj.ZeroSpan = (freqStep = 0)

        DataObj.Span = CSng(StopFreq - StartFreq)

        ReDim DataObj.Freq(numberDisplayPoints)

        For pointIndex = 0 To numberDisplayPoints
            DataObj.Freq(pointIndex) = DataObj.StartFreq + freqStep * pointIndex
        Next


        Try

            Dim CurrentDistance As Single
            ' The distance axis uses the same linear spacing; an exception here is written to the
            ' console and loading continues.
            rDistStart = CSng(raptorAdapter.StartDistance)
            rDistIncrement = (CSng(raptorAdapter.StopDistance) - rDistStart) / numberDisplayPoints

            DataObj.DistanceStart = rDistStart
            DataObj.DistanceStep = rDistIncrement
            ReDim DataObj.Distance(numberDisplayPoints)

            For pointIndex = 0 To numberDisplayPoints
                CurrentDistance = rDistStart + (rDistIncrement * pointIndex)
                DataObj.Distance(pointIndex) = CurrentDistance
            Next
        Catch ex As Exception
            System.Console.Write("Hi")
        End Try


        ' The aperture is divided by 100 and then clamped to the range 0.02 to 0.2, so 25 becomes
        ' 0.25 and is then cut to 0.2.
        ApertureValue = raptorAdapter.GetGroupDelayAperature(0) / 100
        If ApertureValue < 0.02 Then ApertureValue = 0.02
        If ApertureValue > 0.2 Then ApertureValue = 0.2

        traceIndex = 0

        Try
            Dim Vers As Single
            Vers = GetBaseVersion(TraceData)
            If Vers.ToString = "5.28" Then
                Select Case MyData.DPlatform
                End Select
            End If
            ' These extreme starting values make the first point set both the maximum and the
            ' minimum.
            CableLossMax = -1.0E+09
            CableLossMin = 1.0E+09
            ' Only trace 0 is read. Values come in pairs: index 2k is stored as real (realPart) and 2k+1
            ' as imaginary (imagPart). The array must hold twice TraceDisplayPointCount values.
            Dim iqVector As Single() = raptorAdapter.GetTracePoints(traceIndex)
            DataObj.S11Valid = True
            Dim ioffset As Integer = 0
            Dim LogLinCL As Double
            ' S11 keeps the raw pair, while S21 and the rho magnitude are scaled by 1e-6. For
            ' example, real 600000 and imag 800000 give a rho magnitude of sqrt(0.36 + 0.64) =
            ' 1.0. The loss value uses the unscaled magnitude: -10 * log10(1000000) = -60, and it
            ' is floored at -120.
            For pointIndex = 0 To raptorAdapter.TraceDisplayPointCount - 1
                Dim realPart As Single = iqVector(ioffset)
                Dim imagPart As Single = iqVector(ioffset + 1)
                DataObj.S11Real(pointIndex) = realPart
                DataObj.S11Img(pointIndex) = imagPart
                DataObj.S21Real(pointIndex) = realPart / 1000000.0
                DataObj.S21Img(pointIndex) = imagPart / 1000000.0
                DataObj.Freq(pointIndex) = StartFreq + pointIndex * freqStep

                Dim re As Single = iqVector(ioffset) / 1000000.0
                Dim ri As Single = iqVector(ioffset + 1) / 1000000.0
                DataObj.S11iRhoMag(pointIndex) = System.Math.Sqrt(re * re + ri * ri)
                LogLinCL = Sqrt(imagPart ^ 2 + realPart ^ 2)
                LogLinCL = -10 * Log10(LogLinCL)
                If LogLinCL < -120 Then LogLinCL = -120
                If LogLinCL > CableLossMax Then CableLossMax = LogLinCL
                If LogLinCL < CableLossMin Then CableLossMin = LogLinCL
                ioffset += 2
            Next

        Catch ex As Exception
            ' A failure inside the loop shows this message and loading goes on; points not yet
            ' read keep their values from the earlier loops or stay zero.
            MessageBox.Show("Error loading VNA file.  Invalid Format.")
        Finally
            FileClose(iFileNum)
        End Try

        'Overlays
        If isDualOverlay = True Then
            DualOverlay.bShowOverlay = True
            DualOverlay.Name = Filename
            LoadOverlayData(DrawModes.TwoPortDual, DualOverlay, True)
        End If

        ' The four graph boxes are bound to channels 0 to 3 in order.
        GraphBoxes(0).channelNumber = 0
        GraphBoxes(1).channelNumber = 1
        GraphBoxes(2).channelNumber = 2
        GraphBoxes(3).channelNumber = 3

        ' With a dual display a second channel is added, and only ActiveChannel 0 marks box 0 as
        ' active; any other value marks box 1.
        If isDietPepsiDualDisplay Then
            RaptorAddChannel(DataObj.iDrawComplexModeCH2)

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

        ' Both validity flags are set True whatever was read, so HaveData ends up True.
        DataObj.S11Valid = True
        DataObj.S21Valid = True
        bAutoRedraw = False

        HaveData = DataObj.S11Valid Or DataObj.S21Valid
        ' Resets the Smith chart view to the centre with a zoom of 1.
        DataObj.SmithCenterX = 0
        DataObj.SmithCenterY = 0
        DataObj.SmithZoom = 1

        GraphBoxes(0).GraphType = DataObj.iDrawComplexMode
        ' In power monitor mode mouse functions are turned off.
        If DataObj.iDrawComplexMode = DrawModes.PowerMonitor Then iMouseMode = MouseModes.NoFunction

        If IsSPHVnaMode Then
            RaptorGetGraphScale(GraphBoxes(0), True)

            If Not isDietPepsiDualDisplay Then
                GraphBoxes(1).GraphType = DrawModes.Unknown
            Else
                GraphBoxes(1).GraphType = DataObj.iDrawComplexModeCH2
            End If

            GraphBoxes(2).GraphType = DrawModes.Unknown
            GraphBoxes(3).GraphType = DrawModes.Unknown

        ElseIf raptorAdapter.Application = ApplicationID.SiteMasterCAA Or raptorAdapter.Application = ApplicationID.FieldMasterCAA Then
            ' All four boxes are cleared first, so boxes beyond TotalTraceCount stay Unknown; each
            ' trace's graph type is mapped to a draw mode and then scaled by the delegate chosen
            ' earlier.
            For boxIndex = 0 To 3
                GraphBoxes(boxIndex).GraphType = DrawModes.Unknown
            Next
            For boxIndex = 0 To raptorAdapter.TotalTraceCount - 1
                Select Case raptorGraphToDrawModeMap(raptorAdapter.GetGraphType(boxIndex))
                    Case Else
                        GraphBoxes(boxIndex).GraphType = raptorGraphToDrawModeMap(raptorAdapter.GetGraphType(boxIndex))
                End Select
                RaptorGetGraphScale(GraphBoxes(boxIndex), True)
            Next boxIndex
        ElseIf raptorAdapter.Application = ApplicationID.SiteMasterVNA Then
            ' This branch matches the CAA branch: boxes are cleared, each trace is mapped, and the
            ' VNA scale delegate is applied.
            For boxIndex = 0 To 3
                GraphBoxes(boxIndex).GraphType = DrawModes.Unknown
            Next
            For boxIndex = 0 To raptorAdapter.TotalTraceCount - 1
                Select Case raptorGraphToDrawModeMap(raptorAdapter.GetGraphType(boxIndex))

                    Case Else
                        GraphBoxes(boxIndex).GraphType = raptorGraphToDrawModeMap(raptorAdapter.GetGraphType(boxIndex))
                End Select
                RaptorGetGraphScale(GraphBoxes(boxIndex), True)
            Next boxIndex
        End If

        ' No marker is selected after a load.
        DataObj.ActiveMarker = -1

        ' Markers and limits are read only after SetData, and automatic redraw is turned back on
        ' only after all three calls.
        SetData()
        ReadMarkerValues()
        ReadLimitValues()
        AutoRedraw = True
        MyData.ActiveChannel = 0
    End Function

End Class
