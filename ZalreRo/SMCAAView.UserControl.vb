' Loads measurement data into the control and resets it. ImportCSV reads a delimited text export
' into the S11 arrays of MyData and sets up the first graph box. LoadOverlayData fills one overlay
' from either an XML measurement file or a text file with an APP_DATA section. GetVersion and
' GetBaseVersion pull version numbers out of a file's text. TraceData is shared state: ImportCSV
' replaces it, and LoadOverlayData takes the start and stop values for a text overlay's frequency
' axis from it, not from the overlay file.
Imports System.IO
Imports System.Drawing.Image
Imports Raptor
Imports System.Math
Imports ZalreRo.modPlots
Imports System.Text.RegularExpressions

Imports Viewers.VBFileIO

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    Shadows Sub ImportCSV(ByVal Filename As String)
        ' Clear(False) resets everything with redraw left off; AutoRedraw is turned back on only
        ' after the new data is in place, or in the error handler.
        Clear(False)
        TraceData = ""
        If iPreviewMode = drPrevType.drPreview Then
            CurrentFile = Filename
        End If
        Try

            ' The whole file is read as one string so it can be split into lines below; any read
            ' error falls to the Catch and is shown in a message box.
            FileOpen(1, Filename, OpenMode.Binary)
            TraceData = Space(LOF(1))
            FileGet(1, TraceData)
            FileClose(1)
            CheckSumFailed = False

            ' Tabs become commas, so tab- and comma-separated exports parse the same way.
            TraceData = Replace(TraceData, vbTab, ",")
            sSubtitle = StripBasefile(Filename, True)
            sTitle = "VNA Imported Measurement Data"
            For iOverlay As Int16 = 0 To OverlayUBound
                Overlays(iOverlay).bShowOverlay = False
                Overlays(iOverlay).Name = ""
            Next
            Dim Parameters() As String
            Parameters = Split(TraceData, vbCrLf)
            ' The third line of the file decides the mode. A file with fewer than three lines
            ' throws here and is reported by the Catch.
            If Parameters(2).ToUpper.IndexOf("CABLE") > -1 Then
                MyData.iDrawComplexMode = DrawModes.CableLoss
            Else
                MyData.iDrawComplexMode = DrawModes.ReturnLoss
            End If
            ModeType = CStr(MyData.iDrawComplexMode)
            ' Start at line 5, skip header
            Dim iPoints As Integer
            Dim sn As Short
            Dim dDbLoss As Double
            Dim fMag, fRads As Single
            Dim i As Integer
            iPoints = UBound(Parameters) - 5

            ReDim MyData.S11Img(iPoints)
            ReDim MyData.S11Real(iPoints)
            ReDim MyData.Freq(iPoints)
            ReDim MyData.S21Img(iPoints)
            ReDim MyData.S21Real(iPoints)
            MyData.S11Valid = True
            MyData.S21Valid = False
            i = 0
            ' Data starts on the fifth line (index 4). Each usable line holds frequency, loss in
            ' dB and phase in degrees.
            For sn = 4 To UBound(Parameters)
                If Parameters(sn).Trim.Length < 1 Then Continue For
                Dim Comps() As String = Split(Parameters(sn), ",")
                ' Lines without exactly three fields, such as stray headers, are skipped and do
                ' not use up an array slot.
                If UBound(Comps) <> 2 Then Continue For
                ' The frequency is multiplied by 1000 before storage.
                MyData.Freq(i) = CDbl(Val(Comps(0))) * 1000
                dDbLoss = CDbl(Val(Comps(1)))
                ' Cable loss is treated as a power ratio (divide by 10) and return loss as a
                ' voltage ratio (divide by 20). For example, 20 dB gives 0.01 for cable loss and
                ' 0.1 for return loss.
                If MyData.iDrawComplexMode = DrawModes.CableLoss Then fMag = CSng((10 ^ (dDbLoss / -10)))
                If MyData.iDrawComplexMode = DrawModes.ReturnLoss Then fMag = CSng((10 ^ (dDbLoss / -20)))
                ' 45/Atan(1) equals 180/π, so this converts degrees to radians. For example, 90°
                ' becomes 1.5708.
                fRads = CSng(Val(Comps(2)) / (45 / Math.Atan(1)))

                MyData.S11Real(i) = fMag * CDbl(Cos(fRads))
                MyData.S11Img(i) = fMag * CDbl(Sin(fRads))
                i = i + 1
                ' This stops once index iPoints has been filled, so the arrays sized above are
                ' never overrun.
                If i > iPoints Then Exit For
            Next
            bAutoRedraw = False
            HaveData = MyData.S11Valid Or MyData.S21Valid

            MyData.SmithCenterX = 0
            MyData.SmithCenterY = 0
            MyData.SmithZoom = 1
            ' Only the first graph box shows the import; the other three are set to Unknown.
            GraphBoxes(0).GraphType = MyData.iDrawComplexMode
            GetDefaultScaleFromFile(GraphBoxes(0), True)
            GraphBoxes(1).GraphType = DrawModes.Unknown
            GraphBoxes(2).GraphType = DrawModes.Unknown
            GraphBoxes(3).GraphType = DrawModes.Unknown
            SetData()

            AutoRedraw = True
            Exit Try
        Catch er As Exception
            AutoRedraw = True
            MsgBox("Error loading requested file." & vbCrLf & er.Message, MsgBoxStyle.Critical, "File Error")

        End Try

    End Sub
    Function GetBaseVersion(ByRef TraceData As String) As Single
        Try
            ' DPlatform is set as a side effect and is True only when PLATFORM extracts as "D".
            MyData.DPlatform = ExtractParameter(TraceData, "PLATFORM", -1, _
            1, "") = "D"

            Dim i As Integer
            Dim Parameter As String
            i = TraceData.IndexOf("BASE_VER=")
            ' If BASE_VER= is absent, IndexOf gives -1, Substring throws, and the outer Catch
            ' leads to a return of 0.
            Parameter = TraceData.Substring(i, TraceData.IndexOf(Environment.NewLine, i) - i)
            Try
                ' This pattern also consumes one non-digit character after '='. If the value
                ' starts with a digit, the split gives one element, (1) throws, and the plain '='
                ' split below is tried. Val then reads the leading number, so "BASE_VER= 2.5"
                ' gives 2.5.
                Return CSng(Val(Regex.Split(Parameter, "\s*[=]\s*\D")(1)))
            Catch er As Exception

            End Try
            Try
                Return CSng(Val(Regex.Split(Parameter, "\s*[=]\s*")(1)))
            Catch er As Exception

            End Try

        Catch er As Exception

        End Try

        Return 0


    End Function
    Function GetVersion(ByRef TraceData As String) As Single
        Try
            MyData.DPlatform = ExtractParameter(TraceData, "PLATFORM", -1, _
            1, "") = "D"
            ' The D platform reports version 3 without looking for APP_VER.
            If MyData.DPlatform = True Then Return 3

            Dim i As Integer
            Dim Parameter As String
            i = TraceData.IndexOf("APP_VER=")
            Parameter = TraceData.Substring(i, TraceData.IndexOf(Environment.NewLine, i) - i)
            Try
                ' This has no fallback to a plain '=' split. A value that begins right after '='
                ' with a digit, or a missing key, ends in the Catch and a return of 0.
                Return CSng(Val(Regex.Split(Parameter, "\s*[=]\s*\D")(1)))
            Catch er As Exception

            End Try

        Catch er As Exception

        End Try

        Return 0


    End Function
    Private Function LoadOverlayData(ByVal iMode As Integer, ByRef Overlay As OverlayStructure, Optional ByRef LogMag As Boolean = False) As Boolean

        Dim DataPoints As Integer
        Dim record As String
        Dim Comp() As String
        Dim pointPair(1) As Single
        Dim StartFreq As Single
        Dim StopFreq As Single
        Dim FreqIncrement As Single
        Dim FreqCounter As Integer
        Dim LoadedOK As Boolean
        Dim UseApp As Boolean
        DataPoints = CInt(Val(ExtractParameter(TraceData, "UI_DATA_POINTS", -1, 1, "")) - 1)
        LoadedOK = False
        ' An overlay with no name returns False and leaves the overlay untouched.
        If Overlay.Name <> "" Then

            ' A name that does not resolve is retried in the folder of CurrentFileName. If that
            ' also fails, the function returns False and the name is kept as it was.
            If Dir(Overlay.Name) = "" Then
                Dim i As Int16 = InStrRev(CurrentFileName, "\")
                Dim Path As String = Microsoft.VisualBasic.Left(CurrentFileName, i) & Overlay.Name
                If Dir(Path) = "" Then Exit Function
                Overlay.Name = Path
            End If
            Dim overlayText As String = String.Empty
            Dim overlayFileNumber As Integer = FreeFile()
            FileOpen(overlayFileNumber, Overlay.Name, OpenMode.Binary)
            overlayText = Space(LOF(overlayFileNumber))
            FileGet(overlayFileNumber, overlayText)

            FileClose(overlayFileNumber)
            ' A version already stored on the overlay is kept; it is only read from the file when
            ' it is 0.
            If Overlay.AppVersion = 0 Then Overlay.AppVersion = GetVersion(overlayText)
            ' The point count comes from the overlay file and replaces the value set above. It is
            ' clamped between -1 and the text length, so a missing key gives -1.
            DataPoints = CInt(Math.Max(-1, Math.Min(Val(ExtractParameter(overlayText, "UI_DATA_POINTS", -1, 1, "")) - 1, overlayText.Length)))
            ' A Raptor measurement file holds its points as real/imaginary pairs, read as OpenRaptorMeas
            ' reads them, on the overlay's own frequencies (MHz).
            Dim overlayAdapter As Raptor.RaptorDataAdapter = Nothing
            If IsXmlFormat(Overlay.Name) Then
                overlayAdapter = Raptor.RaptorDataAdapter.CreateFromFile(Overlay.Name)
                ' For XML files the adapter's display point count overrides the text value.
                DataPoints = overlayAdapter.TraceDisplayPointCount - 1
            End If
            ReDim Overlay.S11Real(DataPoints)
            ReDim Overlay.S11Img(DataPoints)
            ReDim Overlay.S21Real(DataPoints)
            ReDim Overlay.S21Img(DataPoints)
            ReDim Overlay.YData(DataPoints)
            ReDim Overlay.Freq(DataPoints)
            ReDim Overlay.S11iRhoMag(DataPoints)
            ' Distance modes store DIST_START and DIST_STOP scaled by 1/1000 in the frequency
            ' fields.
            If iMode = DrawModes.DistRL Or iMode = DrawModes.DistSWR Then
                StartFreq = CSng(rVal(ExtractParameter(TraceData, "DIST_START", -1, 1, "")) / 1000)
                StopFreq = CSng(rVal(ExtractParameter(TraceData, "DIST_STOP", -1, 1, "")) / 1000)
            Else
                StartFreq = CSng(rVal(ExtractParameter(TraceData, "FREQ_START", -1, 1, "")))
                StopFreq = CSng(rVal(ExtractParameter(TraceData, "FREQ_STOP", -1, 1, "")))
            End If
            ' Text overlays get evenly spaced frequencies. For example, start 100, stop 200 and
            ' 100 intervals give a step of 1.
            FreqIncrement = (StopFreq - StartFreq) / DataPoints
            FreqCounter = 0
            If overlayAdapter IsNot Nothing Then
                Dim iq As Single() = overlayAdapter.GetTracePoints(0)
                For FreqCounter = 0 To DataPoints
                    ' The adapter returns real and imaginary parts interleaved, so point n takes
                    ' elements 2n and 2n+1. Frequencies are converted from Hz to MHz.
                    Overlay.S11Real(FreqCounter) = iq(2 * FreqCounter)
                    Overlay.S11Img(FreqCounter) = iq(2 * FreqCounter + 1)
                    Overlay.Freq(FreqCounter) = CSng(overlayAdapter.FrequencyPoints(FreqCounter) / 1000000)
                Next
            End If

            ' The file is opened even on the XML path, but the loop condition skips reading when
            ' an adapter exists; the Finally block still closes it.
            FileOpen(1, Overlay.Name, OpenMode.Input)
            Try
            While Not EOF(1) And overlayAdapter Is Nothing
                record = LineInput(1)
                If UseApp Then
                    ' Inside APP_DATA, the next line starting with '<' ends the section.
                    If Mid(record, 1, 1) = "<" Then Exit While
                    If InStr(record, "#") > 0 Then
                        record = Microsoft.VisualBasic.Left(record, InStr(record, "#") - 1)
                    End If
                    ' Text after '#' is a comment, and anything up to the first '=' is a key, so
                    ' only the value list is kept.
                    record = Mid(record, InStr(record, "=") + 1)

                    If Len(record) >= 1 Then
                        record = Replace(record, vbTab, ",")
                        ' Separators are normalised: tabs and triple spaces become commas,
                        ' remaining spaces are removed and doubled commas are collapsed.
                        record = Replace(record, "   ", ",")
                        record = Replace(record, " ", "")
                        record = Replace(record, ",,", ",")
                        Comp = Split(record, ",")
                        ' Only records with exactly five fields are used. The first four are
                        ' divided by 1,000,000 and give the S11 and S21 real and imaginary parts.
                        If UBound(Comp) = 4 Then
                            pointPair(0) = CSng(Val(Comp(0)) / 1000000)
                            pointPair(1) = CSng(Val(Comp(1)) / 1000000)

                            Overlay.S11iRhoMag(FreqCounter) = CSng(pointPair(0))
                            Overlay.S11Real(FreqCounter) = CSng(pointPair(0))
                            Overlay.S11Img(FreqCounter) = CSng(pointPair(1))

                            pointPair(0) = CSng(Val(Comp(2)) / 1000000)
                            pointPair(1) = CSng((Val(Comp(3)) / 1000000))

                            Overlay.S21Real(FreqCounter) = CSng(pointPair(0))
                            Overlay.S21Img(FreqCounter) = CSng(pointPair(1))

                            Overlay.Freq(FreqCounter) = CSng(StartFreq + (FreqCounter * FreqIncrement))
                            FreqCounter = FreqCounter + 1
                            ' Reading stops once the last array slot is filled, which guards
                            ' against files with more records than UI_DATA_POINTS.
                            If FreqCounter > DataPoints Then Exit While
                        End If
                    End If
                End If
                ' The marker is checked after the record is processed, so parsing starts on the
                ' line after "<APP_DATA>".
                If record = "<APP_DATA>" Then UseApp = True
            End While

            ' Two-port modes derive the Y data from S21; every other mode uses S11.
            If iMode = DrawModes.TwoPortGroupDelay Or iMode = DrawModes.TwoPortGain Or iMode = DrawModes.TwoPortDual Then
                LoadYData(iMode, Overlay.S21Real, Overlay.S21Img, Overlay.YData, Overlay.ZData, New GraphBox, Overlay.AppVersion)
            Else
                LoadYData(iMode, Overlay.S11Real, Overlay.S11Img, Overlay.YData, Overlay.ZData, New GraphBox, Overlay.AppVersion)
            End If


            LoadedOK = True
            Overlay.HaveData = LoadedOK
            Finally
                FileClose(1)
            End Try
            Overlay.LogMag = LogMag
        End If
        Return LoadedOK
    End Function
    Sub Clear(Optional ByVal Refresh As Boolean = True)
        ' bAutoRedraw stays False while fields are reset and is set to Refresh at the end, so
        ' ImportCSV's Clear(False) leaves redraw off.
        bAutoRedraw = False
        xLbl = ""
        yLbl = ""
        iFontSize = 9

        bDrawXLabels = True
        bXGridLines = True
        bYGridLines = True


        iMouseMode = MouseModes.Position

        HaveData = False
        sTitle = ""
        sSubtitle = ""

        bShowMarkerTable = False
        bShowMarkerNumbers = True
        bSnaptoPoint = False


        For i As Int16 = 0 To OverlayUBound
            Overlays(i).HaveData = False
            Overlays(i).Name = ""
        Next

        MyData.Name = "S11"
        MyData.iDrawComplexMode = DrawModes.ReturnLoss
        ModeType = CStr(MyData.iDrawComplexMode)
        MyData.bSmithCoords = True
        ' Marker arrays are recreated empty, and ActiveMarker -1 means no marker is selected.
        ReDim MyData.Markers(0 To MarkerUbound)
        ReDim MyData.DeltaMarkers(0 To MarkerUbound)
        iMarkerType = MarkerTypes.Triangle
        MyData.ActiveMarker = -1

        For i As Int16 = 0 To 3
            ' Each of the four graph boxes gets fresh limit-line storage, default Smith limit
            ' radii of 0.2 and 0.6, and no active line, node or Smith line (-1).
            ReDim GraphBoxes(i).LimitLines(2, 1, LimitUbound)
            ReDim GraphBoxes(i).LimitNodeCount(8)
            GraphBoxes(i).bShowLowerLimit = False
            GraphBoxes(i).bShowUpperLimit = False
            GraphBoxes(i).SmithLimitLine1 = 0.2
            GraphBoxes(i).SmithLimitLine2 = 0.6
            GraphBoxes(i).bShowSmithLimitLines = False
            GraphBoxes(i).ActiveLine = -1
            GraphBoxes(i).ActiveNode = -1
            GraphBoxes(i).ActiveSmithLine = -1
        Next

        bAutoScale = False
        bAutoRedraw = Refresh
    End Sub

End Class 'SMCAAView
