' Builds and draws an instrument trace view on a user control, and reads parameters from the text
' of a trace file. SetUpControl picks colours for the preview mode, works out the graph and
' parameter-box layout from font heights and row counts, creates the bitmaps and their Graphics
' objects, then calls the drawing routines. The two trace routines draw the model's trace points
' onto ctlGraphics, so they need SetUpControl to have run first. OpenIXREMEXLimit pulls values out
' of TraceData through ExtractParameter and fills titles, overlays, annotations and data arrays
' before handing them to SetData and the marker and limit readers. ReloadFromTrace reparses
' CurrentFile and then rebuilds the layout, in that order.
Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Maps marker-mode text to the enum, with both "POS" and "ON" giving Position; any other text
    ''' falls out without a Return, so the enum's default (zero) value comes back.
    ''' </summary>
    Private Function MarkerModeEnum(ByVal mode As String) As IXREMEX.MarkerMode
        If mode = "POS" Or mode = "ON" Then
            Return IXREMEX.MarkerMode.Position
        ElseIf mode = "FIX" Then
            Return IXREMEX.MarkerMode.Fixed
        ElseIf mode = "DELT" Then
            Return IXREMEX.MarkerMode.Delta
        ElseIf mode = "OFF" Then
            Return IXREMEX.MarkerMode.Off
        End If
    End Function

    ''' <summary>
    ''' Walks the plot one pixel column at a time and resamples the trace, mapping each column's
    ''' fraction of the width to a point index, so the cost follows the plot width rather than the
    ''' point count.
    ''' </summary>
    Private Sub DrawIXREMEXTrace()
        ' An invalid model leaves the plot untouched.
        If Not ixremexModel.IsValid Then
            Return
        End If

        Dim tracePoints As RendalorApplicationPortMeasurementsMeasurementTracesTracePoint()
        Dim ptCount As Integer
        ' Plot margins are 50 px above and below and 30 px left and right; e.g. a 460 x 460 target
        ' gives a 400 x 360 plot area.
        Dim lBottom As Integer = 50 'pixels
        Dim lx1 As Single, lx2 As Single
        Dim y1 As Object, y2 As Object
        Dim lCenter As Integer = 30 'pixels
        Dim lPos1 As Integer, lPos2 As Integer

        Dim rlevel As Single = ixremexModel.GetSpectrumSetting("DisplayReferenceLevel").value
        Dim left As Integer = lCenter
        Dim top As Integer = lBottom
        Dim width As Integer = Me.MyTarget.Width - lCenter * 2 - 0
        Dim height As Integer = Me.MyTarget.Height - lBottom * 2 - 0


        ' The plot spans 90 level units, and the sign is negative so larger values rise; with
        ' height 360 each unit is -4 px, so a point 10 below the reference level lands 40 px under
        ' the top edge.
        Dim dYPerPixel As Single = -height / 90.0


        tracePoints = ixremexModel.GetTrace()
        ptCount = tracePoints.Length
        ' Stops at width-2 so that i+1, the right end of each segment, stays inside the plot.
        For i As Integer = 0 To width - 2

            lx1 = CSng(i) / width
            lx2 = CSng(i + 1) / width

            ' The Single product is rounded when stored in the Integer and can reach ptCount, so
            ' Min holds the index at the last point; e.g. width 400, ptCount 551, i 200 gives
            ' 275.5, which rounds to 276.
            lPos1 = Math.Min(lx1 * ptCount, ptCount - 1)
            lPos2 = Math.Min(lx2 * ptCount, ptCount - 1)

            ' Values come back late-bound as Object and are converted with CSng when scaled below.
            y1 = tracePoints.GetValue(lPos1).value
            y2 = tracePoints.GetValue(lPos2).value

            Dim x1 As Integer = i
            Dim y1Px As Integer = dYPerPixel * (CSng(y1) - rlevel)
            Dim x2 As Integer = i + 1
            Dim y2Px As Integer = dYPerPixel * (CSng(y2) - rlevel)
            ' Offsetting by the margins places the segment inside the plot area; the pen is always
            ' yellow, whatever cDataLine holds.
            ctlGraphics.DrawLine(Pens.Yellow, left + x1, top + y1Px, left + x2, top + y2Px)

        Next

    End Sub

    ''' <summary>
    ''' Draws one segment per pair of neighbouring trace points instead of per pixel column,
    ''' spreading the points evenly across the plot width.
    ''' </summary>
    Private Sub DrawIXREMEXTrace2()
        If Not ixremexModel.IsValid Then
            Return
        End If


        Dim tracePoints As RendalorApplicationPortMeasurementsMeasurementTracesTracePoint()
        Dim ptCount As Integer
        Dim lBottom As Integer = 50 'pixels
        Dim y1 As Object, y2 As Object
        Dim lCenter As Integer = 30 'pixels

        Dim rlevel As Single = ixremexModel.GetSpectrumSetting("DisplayReferenceLevel").value
        Dim left As Integer = lCenter
        Dim top As Integer = lBottom
        Dim width As Integer = Me.MyTarget.Width - lCenter * 2 - 0
        Dim height As Integer = Me.MyTarget.Height - lBottom * 2 - 0


        Dim dYPerPixel As Single = -height / 90.0

        tracePoints = ixremexModel.GetTrace()
        ptCount = tracePoints.Length
        ' E.g. width 400 and 401 points gives 1 px per point; with one point or none the loop
        ' below does not run.
        Dim lXPerUnit As Single = CSng(width) / CSng(ptCount - 1)
        For i As Integer = 0 To ptCount - 2
            y1 = tracePoints.GetValue(i).value
            y2 = tracePoints.GetValue(i + 1).value


            ' The Single x position is rounded when stored in the Integer, so nearby points can
            ' share a pixel column when points outnumber pixels.
            Dim x1 As Integer = i * lXPerUnit
            Dim y1Px As Integer = dYPerPixel * (CSng(y1) - rlevel)
            Dim x2 As Integer = (i + 1) * lXPerUnit
            Dim y2Px As Integer = dYPerPixel * (CSng(y2) - rlevel)
            ctlGraphics.DrawLine(Pens.Yellow, left + x1, top + y1Px, left + x2, top + y2Px)

        Next

    End Sub


    ''' <summary>
    ''' Interpolates each RGB channel linearly: t = 0 gives colorStart and t = 1 gives colorEnd;
    ''' e.g. R from 0 to 200 at t = 0.25 gives 50. Alpha is not carried, so the result is opaque,
    ''' and t is expected in 0..1, since a channel outside 0–255 makes Color.FromArgb throw.
    ''' </summary>
    Public Function LerpColor(ByVal colorStart As Color, ByVal colorEnd As Color, ByVal t As Single) As Color
        Dim r As Integer = colorStart.R + (CDbl(colorEnd.R) - CDbl(colorStart.R)) * t
        Dim g As Integer = colorStart.G + (CDbl(colorEnd.G) - CDbl(colorStart.G)) * t
        Dim b As Integer = colorStart.B + (CDbl(colorEnd.B) - CDbl(colorStart.B)) * t
        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Returns 0 for any text that Double.TryParse rejects, which parses with the thread's current
    ''' culture.
    ''' </summary>
    Private Function SafeCDbl(ByVal num As String) As Double
        Dim Result As Double
        Result = 0
        Double.TryParse(num, Result)
        Return Result
    End Function
    ''' <summary>
    ''' Returns the text from the first case-insensitive match of sSectionName up to, but not
    ''' including, the next sNextSection after it; e.g. "x#DATA abc#END" with "#DATA" gives "#DATA
    ''' abc". A match at the very first character, no match, or no closing marker all give "".
    ''' </summary>
    Public Function ExtractSection(ByVal TraceData As String, ByVal sSectionName As String, Optional ByVal sNextSection As String = "#") As String
        Dim StartSection, EndSection As Integer

        StartSection = 0
        EndSection = 0
        ExtractSection = ""
        StartSection = InStr(1, TraceData, sSectionName, vbTextCompare)
        If StartSection > 1 Then
            ' Searching from one past the start keeps a section name that begins with the
            ' delimiter from ending itself.
            EndSection = InStr(StartSection + 1, TraceData, sNextSection, vbTextCompare)
            If EndSection > 1 Then
                ExtractSection = Mid(TraceData, StartSection, EndSection - StartSection)
            End If
        End If
    End Function

    Private Sub OpenIXREMEXLimit(ByVal Filename As String)
        ' given the filename of a valid IXREMEX file, extract the thata from it.
        '  the assumption is made that another function is monitoring the file, and
        '   has determined that the file is valid, and is available for reading.
        Dim hldr() As String, sTmp As String, ptCount, ptPlace, LastPtPlace As Integer
        ' VB array bounds are inclusive, so these hold 551 values, indexes 0 to 550.
        Dim y(550) As Double, x(550) As Double
        Dim firstFreq, lastFreq As Double, I As Integer, lCount As Integer

        ptCount = 0
        ptPlace = 0
        LastPtPlace = 0


        ' Values are read from the shared TraceData through ExtractParameter; Filename is only
        ' used for the title and subtitle text.
        firstFreq = rVal(ExtractParameter("LIM_FREQNC_UP0", -1, 1, ""))  ' read first value
        ' lastFreq ends up holding the last frequency read. With a count of zero or less the loop
        ' never runs and lastFreq stays 0.
        For I = 0 To rVal(ExtractParameter("LIM_NUMPTS_UP-1", -1, 1, "")) - 1
            lastFreq = rVal(ExtractParameter("LIM_FREQNC_UP" & I, -1, 1, ""))
        Next

        ' When both frequencies are zero nothing below runs and the view's state is left as it
        ' was.
        If firstFreq <> 0 Or lastFreq <> 0 Then  ' indicates data populated in trace1
            ' LastPtPlace stays -1 up to the bounds check further down, so the bad-value message
            ' is not shown on this path.
            ptCount = 550
            LastPtPlace = -1
            ptPlace = 0

            sSubtitle = "Dummy trace Data"
            If sSubtitle = "- -" Then
                ' if no value is returned, then use the DESCRIPTION parameter (may need some timestamping to indicate different saves)
                sSubtitle = NoPath((ExtractParameter("DESCR", -1, 1, "")))
                ' if has version history,return time and date
                sTmp = ExtractParameter("DATE")
                ' The date text must split on "-" into at least seven parts: parts 0–2 feed
                ' DateSerial and parts 4–6 feed TimeSerial, with part 3 not used.
                hldr = Split(sTmp, "-")
                If UBound(hldr) > 5 Then
                    sTmp = DateSerial(hldr(0), hldr(1), hldr(2)) & " " & TimeSerial(hldr(4), hldr(5), hldr(6))
                    sSubtitle += " (" & sTmp & ")"
                End If
            End If
            If sSubtitle = "- -" Then sSubtitle = StripBasefile(Filename, True)  ' if no description, use the filename itself as description

            ' The length check guards Substring, which throws on strings shorter than seven
            ' characters; matching is case-insensitive through ToUpper.
            If sSubtitle.Length >= 7 Then
                If sSubtitle.ToUpper().Substring(0, 7) = "TNERRUC" Then
                    sSubtitle = ""
                End If
            End If

            ' ".tm" anywhere in the lower-cased file name picks the transmission title.
            If Filename.ToLower().IndexOf(".tm") > -1 Then
                sTitle = "Transmission Measurement Data"
            Else
                sTitle = "Spectrum Analyzer Data"
            End If

            ' attempts to read the overlay data entries (string will be consumed by next file structure viewer)
            For I = 0 To 4
                ' Each overlay entry must split on ";" into exactly two fields, flag and name; any
                ' other shape hides that overlay and clears its name.
                hldr = Split(0 & Format(I + 1, ""), ";")
                If UBound(hldr) = 1 Then
                    Overlays(I).bShowOverlay = hldr(0) = "True"
                    Overlays(I).Name = hldr(1)
                Else
                    Overlays(I).bShowOverlay = False
                    Overlays(I).Name = ""
                End If
            Next
            NoteCount = 0  ' attempt to load annotation data

            ' An annotation is kept only when its entry splits into "key=value" and the value into
            ' six ";" fields; NoteCount advances only on a kept entry, so kept annotations are
            ' packed at the front of the array.
            For I = 0 To Annotations.Length - 1
                hldr = Split(0 & Format(I + 1, ""), "=")
                If hldr.Length = 2 Then
                    hldr = Split(hldr(1), ";")
                    If hldr.Length = 6 Then
                        Annotations(NoteCount).Freq = Val(hldr(0))
                        Annotations(NoteCount).Top = Val(hldr(1))
                        ' Flags are true only for the text "TRUE" after trimming, in any letter
                        ' case, and "<cr>" in the text becomes a line break.
                        Annotations(NoteCount).RightSide = hldr(2).Trim().ToUpper() = "TRUE"
                        Annotations(NoteCount).Visible = hldr(3).Trim().ToUpper() = "TRUE"
                        Annotations(NoteCount).Coords = hldr(4).Trim().ToUpper() = "TRUE"
                        Annotations(NoteCount).Text = Replace(hldr(5).Trim(), "<cr>", vbCrLf)
                        NoteCount += 1
                    End If
                End If
            Next

            bAutoRedraw = False
            nCurrentView = ViewModes.Spectrum
            iUnits = 0
            ' Equal first and last frequencies mark a zero-span trace.
            ZeroSpan = firstFreq = lastFreq

            ' ReDim without Preserve replaces both arrays with ptCount+1 (551) zeros, so index 550
            ' below is valid.
            ReDim x(ptCount)
            ReDim y(ptCount)
            ptPlace = 0
            If LastPtPlace > -1 And bShowMessages Then
                MsgBox("There is a value that is out of physical bounds @ " & ScaleFreq(x(LastPtPlace), 3) & ".  This value will be ignored.", MsgBoxStyle.Information, "Bad value in file.")
            End If
            ActiveMeasurement = 0
            ' MydBm gets its own copy of the all-zero level array, so later writes to y do not
            ' reach it.
            MydBm = y.Clone()
            ' Only the two end frequencies are filled in; every point in between stays 0.
            x(0) = firstFreq
            x(550) = lastFreq
            SetData(x, y, lCount - 1)
            Call GetDefaultScaleFromFilelimit(True)

            ReadMarkerValues()
            ReadLimitValueslimit()
            ' The centre is the midpoint of the span, e.g. 100 and 300 give 200.
            FreqCenter = (lastFreq + firstFreq) / 2
            xLbl = "Frequency (MHz)"
            yLbl = sUnits
            bShowMarkerTable = False
            sViewMode = "Spectrum Analyzer"
            Me.AutoRedraw = False
        End If
    End Sub

    ''' <summary>
    ''' The table and its seven columns are built once; the column widths are fractions of the table
    ''' width that add up to 1.00. Later calls only rebind the data source.
    ''' </summary>
    Private Sub SetupMarkerTable()
        If markerTable Is Nothing Then
            markerTable = New MarkerTable()
            markerTable.Header.Add(New IXREMEX.HeaderField("Marker", 0.07F))
            markerTable.Header.Add(New IXREMEX.HeaderField("Mode", 0.11F))
            markerTable.Header.Add(New IXREMEX.HeaderField("Function", 0.11F))
            markerTable.Header.Add(New IXREMEX.HeaderField("Trace", 0.1F))
            markerTable.Header.Add(New IXREMEX.HeaderField("Ref Marker", 0.11F))
            markerTable.Header.Add(New IXREMEX.HeaderField("X", 0.25F))
            markerTable.Header.Add(New IXREMEX.HeaderField("Y", 0.25F))
            markerTable.DataSource = markerTableModel
        Else
            markerTable.DataSource = markerTableModel
        End If

        ' A new mode popup is created and wired to MarkerModeChange on every call.
        markerModeControl = New CustomPopup(markerModes)
        AddHandler markerModeControl.ItemSelected, AddressOf MarkerModeChange
    End Sub


    Private Sub SetUpControl()
        Dim Multiplier As Single
        Dim hGraph, hParamBox, LeftSpacing, ParamRows As Integer
        Dim TickXF, LabelXF As Font

        ' Multiplier serves as the tick-label font size and scales the graph's left margin;
        ' preview mode 1 replaces it with 4.
        Multiplier = GetFontScale()
        ' Print mode (2) changes colours only for monochrome page settings; colour printing keeps
        ' the colours already set. Mode 0 sizes the target to the control, mode 1 fixes it at 220
        ' x 180, and any other value darkens the table.
        If iPreviewMode = 2 Then
            If Not MyDoc.DefaultPageSettings.Color Then
                cGridColor = Color.FromArgb(100, 100, 100)
                cBackground = Color.White
                cPlotFrame = Color.Black
                ' A non-empty ChangeTextClr overrides the default text colour in both schemes.
                If Not ChangeTextClr.IsEmpty Then
                    cTextColor = ChangeTextClr
                Else cTextColor = Color.Black
                End If
                cDataLine = Color.Black
                cTableFore = Color.Black
                cTableBack = Color.FromArgb(228, 228, 228)
                cTableHilite = Color.Black
                cLimitLines = Color.Green
                cMarkerColor = Color.FromArgb(0, 255, 0)
                Overlays(0).cColor = Color.LightGreen
                Overlays(1).cColor = Color.Turquoise
                Overlays(2).cColor = Color.LightCoral
                Overlays(3).cColor = Color.Chartreuse
                Overlays(4).cColor = Color.Orange
            End If
        Else
            cGridColor = Color.FromArgb(160, 160, 160)
            If Not ChildWindowBackClr.IsEmpty Then
                cBackground = ChildWindowBackClr
            Else cBackground = Color.Black
            End If
            cPlotFrame = Color.WhiteSmoke
            If Not ChangeTextClr.IsEmpty Then
                cTextColor = ChangeTextClr
            Else cTextColor = Color.White
            End If
            cDataLine = Color.Yellow
            cTableFore = Color.Black
            cTableBack = Color.FromArgb(112, 208, 200)
            cTableHilite = Color.Red
            cLimitLines = Color.Blue
            cMarkerColor = Color.FromArgb(0, 255, 0)
            Overlays(0).cColor = Color.LightGreen
            Overlays(1).cColor = Color.Turquoise
            Overlays(2).cColor = Color.LightCoral
            Overlays(3).cColor = Color.DarkGoldenrod
            Overlays(4).cColor = Color.Orange
            If iPreviewMode = 0 Then
                MyTarget.Left = Me.Left     ' Screen spce availible
                MyTarget.Top = Me.Top
                MyTarget.Width = Me.Width
                MyTarget.Height = Me.Height
            ElseIf iPreviewMode = 1 Then
                MyTarget.Left = 0       ' 1/2 page width
                MyTarget.Top = 0
                MyTarget.Width = 220
                MyTarget.Height = 180
                iFontSize = 4
                Multiplier = 4
            Else
                cTableFore = Color.White
                cTableBack = Color.FromArgb(35, 35, 35)
            End If
        End If
        GraphBox.Left = 6 * Multiplier
        ' A target of 10 px or less in either direction gets no layout, bitmaps or drawing at all.
        If MyTarget.Width > 10 And MyTarget.Height > 10 Then
            ' The last layout's graphics are released before their bitmaps are replaced, so none
            ' is finalized after its bitmap (which ends the program under libgdiplus).
            If ctlGraphics IsNot Nothing Then ctlGraphics.Dispose() : formGraphics.Dispose()
            ctlBitmap = New Bitmap(MyTarget.Width, MyTarget.Height)
            TickXF = New Font("Arial", Multiplier)
            LabelXF = New Font("Arial", 1.4 * Multiplier)
            ' Temporary fonts are created only to measure row heights: ticks set the parameter-row
            ' height and labels the title height.
            hParamBox = TickXF.Height
            hGraph = LabelXF.Height
            TickXF.Dispose()
            LabelXF.Dispose()

            Me.BackColor = cBackground

            ' Overlay colours are set again here for every mode, so the monochrome Chartreuse for
            ' overlay 3 becomes DarkGoldenrod whenever the layout runs.
            Overlays(0).cColor = Color.LightGreen
            Overlays(1).cColor = Color.Turquoise
            Overlays(2).cColor = Color.LightCoral
            Overlays(3).cColor = Color.DarkGoldenrod
            Overlays(4).cColor = Color.Orange

            ' The first layout, with no graphics yet, starts the graph 4 px down; later layouts
            ' also leave one parameter row above it.
            If ctlGraphics Is Nothing Then
                GraphBox.Top = 4
            Else
                GraphBox.Top = 4 + hParamBox
            End If

            ' A string compares greater than "" whenever it is non-empty, so a title adds one
            ' label height and a subtitle one tick height.
            If sTitle > "" Then GraphBox.Top += hGraph
            If sSubtitle > "" Then GraphBox.Top += hParamBox
            ' Leaves a 20 px right margin and keeps the previous width when that would not be
            ' positive.
            If MyTarget.Width - GraphBox.Left - 20 > 0 Then GraphBox.Width = MyTarget.Width - GraphBox.Left - 20
            ParamBoxTop = MyTarget.Height - 4   ' extra pixels on bottom    less HParamBOX
            ParamBoxHeight = 0

            If bShowMarkerTable Then
                ' look for number of marker rows
                Dim iCount = 1
                ' Modes 2 and 4 check twelve markers; the other modes check six.
                For iCount2 As Integer = 0 To If(iPreviewMode = 2 OrElse iPreviewMode = 4, 11, 5)
                    ' The comparison yields True (-1) when a marker is counted, so subtracting
                    ' adds one; a marker is skipped only when compression is on and it is
                    ' disabled. E.g. with compression and 4 of 6 enabled, iCount ends at 5, giving
                    ' 4 rows plus a header row.
                    iCount -= (((bCompressMarkerTable And ((Markers(iCount2).State And MarkerStates.Enable) = 0))) = False)
                Next iCount2
                iMarkerRows = iCount - 1
                ParamBoxTop -= (iMarkerRows + 1) * (hParamBox + 6) + 2
            Else
                ' Without the table the row count is set to 6, but no height is taken from the
                ' parameter box.
                iMarkerRows = 6
            End If
            ' Reserves MeasurementHeight+1 rows of hParamBox+4 px, plus 2 px.
            ParamBoxTop -= ((MeasurementHeight + 1) * (hParamBox + 4) + 2)

            ParamRows = 0
            ' Counts parameter text rows: for the two listed instrument classes, one per trace
            ' setting whose first value is not "0", one more in print mode and two with the
            ' measurement window; other classes get one row, a missing trace setting gets two, and
            ' no model gets none.
            If Not ixremexModel Is Nothing Then
                Dim traceSetting As Object = ixremexModel.GetTraceSetting()
                If traceSetting IsNot Nothing Then
                    If ixremexModel.InstrumentClass = InstrumentModelClass.MS276XA Or ixremexModel.InstrumentClass = InstrumentModelClass.MS20X0A Then
                        For i As Integer = 0 To traceSetting.Length - 1
                            If traceSetting(i).Settings(0).value <> "0" Then
                                ParamRows += 1
                            End If
                        Next
                        If iPreviewMode = 2 Then
                            ParamRows += 1
                        End If
                        If bMeasurementWindow Then
                            ParamRows += 2
                        End If
                    Else
                        ParamRows += 1
                    End If
                Else
                    ParamRows = 2
                End If
            End If
            ' The graph gets the space between its top and the parameter box less the parameter
            ' rows; e.g. ParamBoxTop 500, top 40, 3 rows of 15 px gives 415.
            LeftSpacing = (ParamBoxTop - GraphBox.Top) - (ParamRows * hParamBox)
            If iPreviewMode = 2 Then
                ' In print mode the printed table takes PrintTableRows+0.5 rows from the graph,
                ' and the parameter box moves up by PrintTableRows-0.5 rows.
                LeftSpacing -= (PrintTableRows + 0.5) * hParamBox
                ParamBoxTop -= (PrintTableRows - 0.5) * hParamBox
            End If
            ' The graph is never shorter than 20 px; a space of 20 or less is replaced by 20.
            If LeftSpacing - 20 > 0 Then
                GraphBox.Height = LeftSpacing
            Else
                GraphBox.Height = 20
            End If
            ' The graph bitmap and the whole-control bitmap each get their own Graphics before any
            ' drawing, and the trace routines draw through ctlGraphics.
            formBitmap = New Bitmap(GraphBox.Width, GraphBox.Height)
            formGraphics = Graphics.FromImage(formBitmap)
            ctlGraphics = Graphics.FromImage(ctlBitmap)
            DrawBorder()
            DrawData()
            DrawTitles(globalTitleColor, globalSubTitleColor)
            ' Only screen mode copies the finished bitmap to the control at once; the preview and
            ' print modes leave it in ctlBitmap.
            If iPreviewMode = 0 Then
                Me.CreateGraphics.DrawImage(ctlBitmap, 0, 0)
            End If
            Me.Focus()
        End If
    End Sub

    Private Sub DrawAxisLabels()


    End Sub

    ''' <summary>
    ''' Resets labels, grid, zoom, limit, overlay and marker flags to their defaults; data arrays
    ''' are left in place and only the HaveData flags are cleared. The Refresh argument is stored in
    ''' AutoRedraw after all other state has been reset.
    ''' </summary>
    Public Sub Clear(Optional ByVal Refresh As Boolean = True)
        Dim I As Short

        mAutoScale = False
        bXGridLines = True
        bDrawXLabels = True
        bYGridLines = True
        xLbl = ""
        yLbl = ""
        iMouseMode = MouseModes.Position
        bCanZoom = True
        bShowLimitLines(0) = False
        bShowLimitLines(1) = False
        bAllowLimitLines = True
        LimitNodeCount(0) = 0
        LimitNodeCount(1) = 0

        For I = 0 To 4
            Overlays(I).HaveData = False
            Overlays(I).Name = ""
        Next
        bShowMarkerTable = False
        bShowMarkerNumbers = True
        bAllowMarkers = True
        nCurrentView = ViewModes.Spectrum
        iFontSize = 9
        HaveData = False
        sTitle = ""
        sSubtitle = ""
        AutoRedraw = Refresh

    End Sub


    ''' <summary>
    ''' Reparsing comes before the layout so that titles and table flags from the file shape the new
    ''' layout.
    ''' </summary>
    Public Sub ReloadFromTrace()
        OpenIXREMEX(CurrentFile)

        SetUpControl()
    End Sub

    ''' <summary>
    ''' Works like ExtractParameter on caller-supplied text, without the trigger-file handling.
    ''' </summary>
    Public Function ExtractParameterFromFileContents(ByVal fileContents As String, _
                        ByVal sPName As String, Optional ByVal Resolution As Integer = -1, _
                        Optional ByVal Multiplier As Double = 1, Optional ByVal Units As String = "") As String
        ' Given the P-Name (sPName), extract its value from the given file contents

        Dim Current, para As Long
        Dim sTmp As String, scaledValue As Double

        ExtractParameterFromFileContents = ""
        ' Sets the calling thread's culture to en-US, which stays in effect after return, so Val,
        ' IsNumeric and Format here all use "." as the decimal point.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        sTmp = ""
        Try
            ' A case-insensitive match counts only at the very start or right after a control
            ' character, so searching "FREQ" skips "XFREQ=".
            Current = InStr(1, fileContents, (sPName & "="), vbTextCompare)
            While Current > 0
                If Current = 1 OrElse (Mid(fileContents, Current - 1, 1) < " ") Then
                    Exit While
                End If
                Current = InStr(Current + 1, fileContents, (sPName & "="), vbTextCompare)
            End While

            If Current > 0 Then
                ' The value runs from just after the "=" to the next carriage return; with no
                ' carriage return or an empty value the result is just the trimmed Units.
                Current = InStr(Current + 1, fileContents, "=", vbTextCompare) + 1
                para = InStr(Current, fileContents, vbCr, vbBinaryCompare)
                If para > Current Then
                    sTmp = Mid(fileContents, Current, para - Current)
                    ' Non-numeric text is returned as found; numeric text is scaled by Multiplier
                    ' and then formatted.
                    If IsNumeric(sTmp) Then
                        scaledValue = Multiplier * Val(sTmp)
                        sTmp = Format(scaledValue, "")
                        ' Resolution 0 to 14 keeps that many decimals, e.g. 2 takes "#0.00" and
                        ' turns 1.5 into "1.50"; other values use the plain format.
                        If Resolution >= 0 And Resolution < 15 Then
                            sTmp = Format(scaledValue, Strings.Left("#0.000000000000000", Resolution + 3))
                            ' Resolution 9 splits the decimals into groups of three, e.g.
                            ' "1.234567891" becomes "1.234 567 891".
                            If Resolution = 9 Then
                                sTmp = Strings.Left(sTmp, Len(sTmp) - 6) & " " & Strings.Right(sTmp, 6)
                                sTmp = Strings.Left(sTmp, Len(sTmp) - 3) & " " & Strings.Right(sTmp, 3)
                            End If
                        End If
                    End If
                End If
                ' Trimming drops the joining space when Units is empty.
                ExtractParameterFromFileContents = Trim(sTmp & " " & Units)
            Else : ExtractParameterFromFileContents = "- -"
            End If
        Catch
            ' Any exception gives the same "- -" as a missing parameter.
            ExtractParameterFromFileContents = "- -"
        End Try

    End Function
    ''' <summary>
    ''' Reads the shared TraceData, so the file text must already be loaded there.
    ''' </summary>
    Public Function ExtractParameter(ByVal sPName As String, Optional ByVal Resolution As Integer = -1, _
                                     Optional ByVal Multiplier As Double = 1, Optional ByVal Units As String = "") As String
        ' Given the P-Name (sPName), extract its value from the control file
        '  the assumption is that another function has already determined that
        '  the TraceData holds a valid file that is ready to be read

        Dim Current, para As Long
        Dim sTmp As String, scaledValue As Double

        ExtractParameter = ""
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        sTmp = ""
        Try
            Current = InStr(1, TraceData, (sPName & "="), vbTextCompare)
            'a      check to see if current is pointing to an id. For triggered files, there will be two 
            'a      instances of the SPA_FREQM in the file.  We only want it's second occurance.
            If (isTrigger And sPName.StartsWith("MKR_SPA_FREQM")) Then
                Current = InStr(Current + 1, TraceData, (sPName & "="), vbTextCompare)
            End If
            ' A match at position 1 ends the loop at once and is accepted below, just as in
            ' ExtractParameterFromFileContents; later matches count only right after a control
            ' character.
            While Current > 1
                If (Mid(TraceData, Current - 1, 1) < " ") Then
                    Exit While
                End If
                Current = InStr(Current + 1, TraceData, (sPName & "="), vbTextCompare)
            End While

            If Current > 0 Then
                Current = InStr(Current + 1, TraceData, "=", vbTextCompare) + 1
                para = InStr(Current, TraceData, vbCr, vbBinaryCompare)
                If para > Current Then
                    sTmp = Mid(TraceData, Current, para - Current)
                    If IsNumeric(sTmp) Then
                        scaledValue = Multiplier * Val(sTmp)
                        sTmp = Format(scaledValue, "")
                        If Resolution >= 0 And Resolution < 15 Then
                            sTmp = Format(scaledValue, Strings.Left("#0.000000000000000", Resolution + 3))
                            If Resolution = 9 Then
                                sTmp = Strings.Left(sTmp, Len(sTmp) - 6) & " " & Strings.Right(sTmp, 6)
                                sTmp = Strings.Left(sTmp, Len(sTmp) - 3) & " " & Strings.Right(sTmp, 3)
                            End If
                        End If
                    End If
                End If
                ' Units are joined with a space and trimmed, so an empty Units adds nothing.
                ExtractParameter = Trim(sTmp & " " & Units)
            Else : ExtractParameter = "- -"
            End If
        Catch
            ExtractParameter = "- -"
        End Try

    End Function

End Class
