' Saves the current trace and its marker and limit-line state in three ways, loads presets back,
' and prints. The .vna/.csv path patches the TraceData text, regenerating its marker block and
' limit-line blocks, and writes it with VB file I/O. The raptorAdapter path copies channel 0
' markers, limits and title text into the adapter and calls SaveAs. The XML preset and limit-line
' routines go through the preset object and remember the last folder in currentFolderRegKey. All
' paths read the shared MyData marker lists and the GraphBoxes limit arrays.
Imports Raptor
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    '========================================================================================
    'holds title information for the Print Header routine

    Friend WithEvents traceForm As TraceEdit.TraceForm

    ''' <summary>
    ''' Raised only after a save that ends in "vna" has written the file and set its checksum; .csv
    ''' writes and traceForm saves do not raise it.
    ''' </summary>
    Event SavedDataFile As EventHandler


    '========================================================================================

    Sub PrintGraphNoDialog(ByVal MeasureInfo As Boolean, _
                           ByVal DeviceInfo As Boolean, _
                           ByVal Landscape As Boolean, _
                           ByVal PrinterName As String, _
                           ByVal DefaultToLandscape As Boolean, _
                           ByVal ColorPrint As Boolean)

        ' Page orientation and colour go into the document's default page settings, and the flags
        ' are stored in fields before Print starts the job, so the page events that Print raises
        ' see the values for this call.
        MyDoc.DefaultPageSettings.Landscape = Landscape
        MyDoc.DefaultPageSettings.Color = ColorPrint

        bColorPrint = ColorPrint
        bPrintMeasureInfo = MeasureInfo
        bPrintDeviceInfo = DeviceInfo
        bDefaultToLandscape = DefaultToLandscape
        ' Setting the printer name here replaces a print dialog; Print then sends the job straight
        ' to that printer.
        MyDoc.PrinterSettings.PrinterName = PrinterName

        MyDoc.Print()

    End Sub

    ''' <summary>
    ''' Replaces the text from "# Upper Limit0" up to, but not including, "# Limit Done" with four
    ''' regenerated blocks (upper and lower for indexes 0 and 1). If either marker is missing,
    ''' IndexOf returns -1, Substring throws, and the catch returns the input unchanged.
    ''' </summary>
    Private Function CreateDietPepsiLimitLines(ByVal fileData As String) As String
        Try
            'This is a temporary solution until Diet Pepsi can separate all their data methods:
            Dim iLimitOffset As Integer = fileData.IndexOf("# Limit Done")

            Dim sBegin As String = fileData.Substring(0, fileData.IndexOf("# Upper Limit0"))
            ' sEnd starts at "# Limit Done", so that line and everything after it survive
            ' untouched.
            Dim sEnd As String = fileData.Substring(iLimitOffset, fileData.Length - iLimitOffset)
            Dim sNewPart As String = String.Empty
            Dim nl As String = System.Environment.NewLine

            Dim unitScale As Integer = 1
            Dim iGraphID As Integer

            ' The loop always writes two upper/lower pairs. When not in dual display and the
            ' original active channel is 1, both pairs are built from GraphBoxes(0), so the second
            ' pair repeats the first.
            For i As Integer = 0 To 1
                'default to channel 1 diplays if we are not in Dual Display mode and we are on channel 1
                If isDietPepsiDualDisplay = False AndAlso MyData.OriginalActiveChannel = 1 Then
                    iGraphID = 0
                Else
                    iGraphID = i
                End If

                sNewPart &= "# Upper Limit" & i & nl
                If GraphBoxes(iGraphID).bShowUpperLimit = True Then
                    sNewPart &= "LIMIT_FLAG=4" & nl
                    ' The type is written as the numeric value of the GraphType enum.
                    sNewPart &= "LIMIT_TYPE=" & CType(GraphBoxes(iGraphID).GraphType, Integer) & nl  'should be mode #
                    ' The X scale depends on the mode: distance modes use x1000 and all others
                    ' x1e9. For example, a node at 2.4 in a frequency mode is written as
                    ' 2400000000, with no decimals because of the "###########0" pattern.
                    If GraphBoxes(iGraphID).GraphType = DrawModes.DistRL Or GraphBoxes(iGraphID).GraphType = DrawModes.DistSWR Then 'distance is in km, else GHz
                        unitScale = 1000
                    Else
                        unitScale = 1000000000
                    End If
                    For k As Integer = 0 To GraphBoxes(iGraphID).LimitNodeCount(0) - 1
                        sNewPart &= "LIMIT_POINT" & k & "=" & Format(GraphBoxes(iGraphID).LimitLines(0, 0, k) * unitScale, "###########0") & " " & Format(GraphBoxes(iGraphID).LimitLines(0, 1, k) * 1000, "###0") & nl
                    Next
                Else
                    ' A hidden limit line still gets a placeholder block (flag 0, type 4, two zero
                    ' points), so all four blocks are always present.
                    sNewPart &= "LIMIT_FLAG=0" & nl
                    sNewPart &= "LIMIT_TYPE=4" & nl
                    sNewPart &= "LIMIT_POINT0=0.000000 0" & nl
                    sNewPart &= "LIMIT_POINT1=0.000000 0" & nl
                End If
                sNewPart &= "# Lower Limit" & i & nl
                If GraphBoxes(iGraphID).bShowLowerLimit = True Then
                    sNewPart &= "LIMIT_FLAG=4" & nl
                    sNewPart &= "LIMIT_TYPE=" & CType(GraphBoxes(iGraphID).GraphType, Integer) & nl  'should be mode #
                    If GraphBoxes(iGraphID).GraphType = DrawModes.DistRL Or GraphBoxes(iGraphID).GraphType = DrawModes.DistSWR Then 'distance is in km, else GHz
                        unitScale = 1000
                    Else
                        unitScale = 1000000000
                    End If
                    ' Line index 1 is the lower limit, with its own node count LimitNodeCount(1).
                    For k As Integer = 0 To GraphBoxes(iGraphID).LimitNodeCount(1) - 1
                        sNewPart &= "LIMIT_POINT" & k & "=" & Format(GraphBoxes(iGraphID).LimitLines(1, 0, k) * unitScale, "###########0") & " " & Format(GraphBoxes(iGraphID).LimitLines(1, 1, k) * 1000, "###0") & nl
                    Next
                Else
                    sNewPart &= "LIMIT_FLAG=0" & nl
                    sNewPart &= "LIMIT_TYPE=4" & nl
                    sNewPart &= "LIMIT_POINT0=0.000000 0" & nl
                    sNewPart &= "LIMIT_POINT1=0.000000 0" & nl
                End If
            Next

            Return sBegin & sNewPart & sEnd
        Catch ex As Exception
            Return fileData
        End Try
    End Function

    ''' <summary>
    ''' Replaces the text from "MKR_CHAN0" up to the first "&lt;APP_CONFIG&gt;" after it with
    ''' regenerated marker blocks for two channels. A missing "MKR_CHAN0" makes the IndexOf start
    ''' index -1, and a missing "&lt;APP_CONFIG&gt;" makes Substring fail. Either exception returns
    ''' the text unchanged.
    ''' </summary>
    Private Function CreateDietPepsiMarkers(ByVal fileData As String) As String
        Try

            Dim iMarkerStart As Integer = fileData.IndexOf("MKR_CHAN0")
            Dim iMarkerEnd As Integer = fileData.IndexOf("<APP_CONFIG>", iMarkerStart)

            'remove the current marker block
            Dim sBegin As String = fileData.Substring(0, iMarkerStart)
            Dim sEnd As String = fileData.Substring(iMarkerEnd, fileData.Length - iMarkerEnd)

            Dim sNewPart As String = String.Empty
            Dim nl As String = System.Environment.NewLine

            Dim unitScale As Integer = 1
            ' The channel 0 block takes its X scale from channel 0's draw mode: x1000 for distance
            ' modes, x1e9 otherwise.
            If Me.MyData.iDrawComplexMode = DrawModes.DistRL Or Me.MyData.iDrawComplexMode = DrawModes.DistSWR Then  'distance is in km, else GHz
                unitScale = 1000
            Else
                unitScale = 1000000000
            End If

            sNewPart &= "MKR_CHAN0" & nl
            Dim i As Integer = 0
            Dim iMarkerNo As Integer = 0
            Dim sMarkerNumber As String

            Dim Amount As Double
            ' Runs for iMarkerNo = 0, 2, 4, 6, 8, 10, which is six passes with i = 0..5. Each pass
            ' writes a normal marker under the even number and its delta under the next odd
            ' number, giving entries 0..11. Any list shorter than six entries throws, and the
            ' whole rewrite is abandoned.
            Do
                ' Format with an empty pattern yields the plain integer text, such as "4".
                sMarkerNumber = Format(iMarkerNo, "")
                Amount = CType(MyData.MarkerList(0).Markers(i).Freq * unitScale, Double)
                sNewPart &= "MKR_REF_FREQM" & sMarkerNumber & "=" & Amount.ToString(nfi) & nl
                sNewPart &= "MKR_REF_POINT" & sMarkerNumber & "=" & MyData.MarkerList(0).Markers(i).Point & nl
                sNewPart &= "MKR_REF_MAGNT" & sMarkerNumber & "=" & MyData.MarkerList(0).Markers(i).Power & nl
                ' The PRCNT value is the same constant 7.9 for every entry.
                sNewPart &= "MKR_REF_PRCNT" & sMarkerNumber & "=7.9" & nl
                'DO NOT CHANGE BELOW line to new STATE.
                sNewPart &= "MKR_REF_FLAGS" & sMarkerNumber & "=" & MyData.MarkerList(0).State(i).StateValue().ToString(nfi) & nl
                sNewPart &= "MKR_VNA_TRACE" & sMarkerNumber & "=0" & nl
                sNewPart &= "MKR_VNA_REF_TO" & sMarkerNumber & "=0" & nl


                sMarkerNumber = Format(iMarkerNo + 1, "")
                ' The delta frequency is written relative to its normal marker. For example,
                ' marker 1.0 and delta 1.25 in a frequency mode give 0.25 x 1e9 = 250000000.
                Amount = CType((MyData.MarkerList(0).DeltaMarkers(i).Freq - MyData.MarkerList(0).Markers(i).Freq) * unitScale, Double)

                sNewPart &= "MKR_REF_FREQM" & sMarkerNumber & "=" & Amount.ToString(nfi) & nl
                ' Point and power of the delta are written as stored, not relative to the normal
                ' marker.
                sNewPart &= "MKR_REF_POINT" & sMarkerNumber & "=" & MyData.MarkerList(0).DeltaMarkers(i).Point & nl
                sNewPart &= "MKR_REF_MAGNT" & sMarkerNumber & "=" & MyData.MarkerList(0).DeltaMarkers(i).Power & nl
                sNewPart &= "MKR_REF_PRCNT" & sMarkerNumber & "=7.9" & nl
                'DO NOT CHANGE BELOW line to new STATE.
                sNewPart &= "MKR_REF_FLAGS" & sMarkerNumber & "=" & MyData.MarkerList(0).DeltaState(i).DeltaStateValue().ToString(nfi) & nl
                sNewPart &= "MKR_VNA_TRACE" & sMarkerNumber & "=0" & nl
                sNewPart &= "MKR_VNA_REF_TO" & sMarkerNumber & "=0" & nl

                i = i + 1
                iMarkerNo = iMarkerNo + 2
            Loop While iMarkerNo <= 11


            Dim iChan As Integer

            sNewPart &= "MKR_CHAN1" & nl
            'default to channel 1 diplays if we are not in Dual Display mode and we are on channel 1
            If isDietPepsiDualDisplay = False AndAlso MyData.OriginalActiveChannel = 1 Then
                iChan = 0
                If Me.MyData.iDrawComplexMode = DrawModes.DistRL Or Me.MyData.iDrawComplexMode = DrawModes.DistSWR Then  'distance is in km, else GHz
                    unitScale = 1000
                Else
                    unitScale = 1000000000
                End If

            Else
                iChan = 1
                ' Otherwise channel 1 uses its own markers and the X scale from
                ' iDrawComplexModeCH2.
                If Me.MyData.iDrawComplexModeCH2 = DrawModes.DistRL Or Me.MyData.iDrawComplexModeCH2 = DrawModes.DistSWR Then  'distance is in km, else GHz
                    unitScale = 1000
                Else
                    unitScale = 1000000000
                End If
            End If


            i = 0 'ensemble number of marker
            iMarkerNo = 0 'actual marker number
            Do
                sMarkerNumber = Format(iMarkerNo, "")
                Amount = CType(MyData.MarkerList(iChan).Markers(i).Freq * unitScale, Double)

                sNewPart &= "MKR_REF_FREQM" & sMarkerNumber & "=" & Amount.ToString(nfi) & nl
                sNewPart &= "MKR_REF_POINT" & sMarkerNumber & "=" & MyData.MarkerList(iChan).Markers(i).Point & nl
                sNewPart &= "MKR_REF_MAGNT" & sMarkerNumber & "=" & MyData.MarkerList(iChan).Markers(i).Power & nl
                sNewPart &= "MKR_REF_PRCNT" & sMarkerNumber & "=7.9" & nl
                'DO NOT CHANGE BELOW line to new STATE
                sNewPart &= "MKR_REF_FLAGS" & sMarkerNumber & "=" & MyData.MarkerList(iChan).State(i).StateValue().ToString(nfi) & nl
                sNewPart &= "MKR_VNA_TRACE" & sMarkerNumber & "=0" & nl
                sNewPart &= "MKR_VNA_REF_TO" & sMarkerNumber & "=0" & nl

                sMarkerNumber = Format(iMarkerNo + 1, "")
                Amount = CType((MyData.MarkerList(iChan).DeltaMarkers(i).Freq - MyData.MarkerList(iChan).Markers(i).Freq) * unitScale, Double)

                sNewPart &= "MKR_REF_FREQM" & sMarkerNumber & "=" & Amount.ToString(nfi) & nl
                sNewPart &= "MKR_REF_POINT" & sMarkerNumber & "=" & MyData.MarkerList(iChan).DeltaMarkers(i).Point & nl
                sNewPart &= "MKR_REF_MAGNT" & sMarkerNumber & "=" & MyData.MarkerList(iChan).DeltaMarkers(i).Power & nl
                sNewPart &= "MKR_REF_PRCNT" & sMarkerNumber & "=7.9" & nl
                'DO NOT CHANGE BELOW line to new STATE
                sNewPart &= "MKR_REF_FLAGS" & sMarkerNumber & "=" & MyData.MarkerList(iChan).DeltaState(i).DeltaStateValue().ToString(nfi) & nl
                sNewPart &= "MKR_VNA_TRACE" & sMarkerNumber & "=0" & nl
                sNewPart &= "MKR_VNA_REF_TO" & sMarkerNumber & "=0" & nl

                i = i + 1
                iMarkerNo = iMarkerNo + 2
            Loop While iMarkerNo <= 11

            Return sBegin & sNewPart & sEnd
        Catch ex As Exception
            Return fileData
        End Try
    End Function

    Private Sub UpdateMarkerAmplitudes()
        Dim i As Integer
        For i = 0 To MarkerUbound
            With MyData.MarkerList(0).Markers(i)

            End With
        Next
    End Sub

    ''' <summary>
    ''' Writes a complex value as "real,imaginary" with six decimals each; 0.5 - 0.25i becomes
    ''' "0.500000,-0.250000".
    ''' </summary>
    Private Function FormatComplex(ByVal num As Numerics.Complex) As String
        Return CStr(Format(num.Real, "#0.000000")) & "," & CStr(Format(num.Imaginary, "#0.000000"))
    End Function

    ''' <summary>
    ''' Copies channel 0 marker state and limit lines into the adapter's settings objects, sets the
    ''' appendix text, and returns whatever raptorAdapter.SaveAs returns for the given name.
    ''' </summary>
    Private Overloads Function SaveFileRaptorCAA(ByVal Filename As String) As Boolean

        Dim i As Integer
        Dim channel_number As UInt16 = 0

        ' Marker 0 is the reference: delta positions subtract its frequency and delta display
        ' values add its power.
        Dim reference_frequency As Double = MyData.Markers(0).Freq
        Dim reference_power As Double = MyData.Markers(0).Power

        ' The X scale depends on the domain of channel 0: frequency values are multiplied by 1e6,
        ' so 2400 MHz becomes 2400000000, and any other domain is written as it is.
        Dim point_factor As Double = 1.0E+6
        Dim j As Integer
        Dim point_index As Integer = 0

        If raptorAdapter.GetTraceDomain(channel_number) = TraceDomain.Frequency Then
            point_factor = 1.0E+6
        Else
            point_factor = 1.0
        End If


        Dim markerSettings1 As MarkerSettings


        'update the marker settings in the RAPTOR adapter:
        For i = 0 To Me.MarkerUbound
            ' 0S is channel 0 as a Short; the settings object for marker i is fetched and then
            ' filled in.
            markerSettings1 = raptorAdapter.GetMarkerSettings(0S, i)
            Dim isNormalMarkerActive As Boolean = MyData.MarkerList(0).State(i).IsOn
            Dim isDeltaMarkerActive As Boolean = Me.MyData.MarkerList(0).DeltaState(i).IsOn

            Dim descriptivestring As String = ""

            Dim markerAbscissa As Double
            Dim markerOrdinate As Double

            ' If both the normal and delta markers are on, the delta block runs second and
            ' overwrites the type, positions, Y values and log label, so the delta settings win.
            If isNormalMarkerActive Then
                descriptivestring = "[Normal]"

                markerAbscissa = Me.MyData.MarkerList(0).Markers(i).Freq
                markerOrdinate = Me.MyData.MarkerList(0).Markers(i).Power
                markerSettings1.Type = MarkerSettings.MarkerType.NORMAL
                ' The position is the marker X times point_factor; for example, 2400 in the
                ' frequency domain becomes 2.4e9.
                markerSettings1.Position = markerAbscissa * point_factor
                markerSettings1.DisplayPosition = (markerAbscissa) * point_factor
                markerSettings1.Initialized = True
                markerSettings1.Enabled = True
                ' Smith charts carry complex amplitudes as text from FormatComplex; the Boolean
                ' argument asks for the normal (False) or delta (True) value.
                If markerSettings1.GraphType = Raptor.GraphType.Smith Then
                    Dim compValue As Numerics.Complex = GetSmithChartAmplValue(i, False)
                    markerSettings1.YValue = FormatComplex(compValue)
                    markerSettings1.DisplayYValue = FormatComplex(GetSmithChartAmplDisplayValue(i))
                Else
                    markerSettings1.YValue = markerOrdinate.ToString()
                    markerSettings1.DisplayYValue = markerOrdinate.ToString()
                End If
            End If

            If isDeltaMarkerActive Then
                descriptivestring = "[Delta]"

                markerAbscissa = Me.MyData.MarkerList(0).DeltaMarkers(i).Freq
                markerOrdinate = Me.MyData.MarkerList(0).DeltaMarkers(i).Power
                markerSettings1.Type = MarkerSettings.MarkerType.DELTA
                ' The stored position is relative to marker 0, while the display position is
                ' absolute. With a delta at 2450, reference 2400 and factor 1e6, Position is 5e7
                ' and DisplayPosition is 2.45e9.
                markerSettings1.Position = (markerAbscissa - reference_frequency) * point_factor
                markerSettings1.DisplayPosition = (markerAbscissa) * point_factor
                markerSettings1.Initialized = True
                markerSettings1.Enabled = True
                If markerSettings1.GraphType = Raptor.GraphType.Smith Then
                    Dim compValue As Numerics.Complex = GetSmithChartAmplValue(i, True)
                    markerSettings1.YValue = FormatComplex(compValue)
                    markerSettings1.DisplayYValue = FormatComplex(GetSmithChartAmplDisplayValue(i))
                Else
                    markerSettings1.YValue = (markerOrdinate).ToString()
                    ' The Y value is kept as the delta's power, and the display adds the reference
                    ' power. A delta power of 3 with reference -10 shows -7.
                    markerSettings1.DisplayYValue = (markerOrdinate + reference_power).ToString()
                End If
            End If

            ' A marker with neither state on has its settings fetched but left unchanged; only the
            ' log line differs.
            If isNormalMarkerActive = True OrElse isDeltaMarkerActive = True Then
                Console.WriteLine("#{3}: {0}, {1}, {2}", descriptivestring, markerAbscissa, markerOrdinate, i)
            Else
                Console.WriteLine("# {0} is off", i)
            End If

        Next i
        ' Only channel 0 limits are synchronised, taken from GraphBoxes(0).
        Dim LimitLineControl1 As Raptor.LimitLineControl = raptorAdapter.GetLimits(0)


        Dim upperLimitPoints1 As New List(Of Double)
        Dim lowerLimitPoints1 As New List(Of Double)

        'UPPER LIMIT
        LimitLineControl1.ShowUpperLimit = Me.GraphBoxes(0).bShowUpperLimit
        LimitLineControl1.ShowLowerLimit = Me.GraphBoxes(0).bShowLowerLimit


        ' Limit nodes are written x1e6 in every domain, as ReadLimitValuesRaptor divides them back.
        For j = 0 To GraphBoxes(0).LimitNodeCount(0) - 1
            Dim abscissa As Double = GraphBoxes(0).LimitLines(0, 0, j) * 1.0E+6
            Dim ordinate As Double = GraphBoxes(0).LimitLines(0, 1, j)
            Console.WriteLine("Upper Limit points:  {0}: {1}, {2}", j, abscissa, ordinate)
            ' Each list is flat, with alternating X and Y values: [x0, y0, x1, y1, ...].
            upperLimitPoints1.AddRange(New Double() {abscissa, ordinate})
            point_index = point_index + 2
        Next j

        'LOWER LIMIT
        For j = 0 To GraphBoxes(0).LimitNodeCount(1) - 1
            Dim abscissa As Double = GraphBoxes(0).LimitLines(1, 0, j) * 1.0E+6
            Dim ordinate As Double = GraphBoxes(0).LimitLines(1, 1, j)
            Console.WriteLine("Lower Limit points:  {0}: {1}, {2}", j, abscissa, ordinate)
            lowerLimitPoints1.AddRange(New Double() {abscissa, ordinate})
            point_index = point_index + 2
        Next j

        ' The same two lists go to either the segmented or the single properties, following the
        ' control's current mode; the other pair is not touched.
        If (LimitLineControl1.ActiveLineMode = LimitLineControl.LineMode.Segments) Then
            LimitLineControl1.UpperSegmentedLimitPoints = upperLimitPoints1
            LimitLineControl1.LowerSegmentedLimitPoints = lowerLimitPoints1
        Else
            LimitLineControl1.UpperSingleLimitPoints = upperLimitPoints1
            LimitLineControl1.LowerSingleLimitPoints = lowerLimitPoints1
        End If

        ' Title fields are copied into the adapter's appendix before SaveAs, so they are saved
        ' with the file.
        Dim appendix1 As AppendixInfo = raptorAdapter.Appendix

        appendix1.OperatorName = sOperatorName
        appendix1.Title = sTitle
        appendix1.Subtitle = sSubtitle
        appendix1.Tower = sTowerName

        Dim newFilename = GetFilenamePart(Filename)
        Return raptorAdapter.SaveAs(Filename)
    End Function

    ''' <summary>
    ''' Builds a sibling path ending in "_copy.smcaa": "C:\data\run.vna" becomes
    ''' "C:\data\run_copy.smcaa". For a bare name the directory part is empty, which gives
    ''' "\run_copy.smcaa".
    ''' </summary>
    Private Function GetFilenamePart(ByVal filename As String) As String

        Dim newFilenamePath As String
        Dim newFilename As String

        newFilename = System.IO.Path.GetFileNameWithoutExtension(filename)

        newFilenamePath = System.IO.Path.GetDirectoryName(filename) + "\" + newFilename + "_copy.smcaa"

        Return newFilenamePath

    End Function
    ''' <summary>
    ''' Saves the text trace. It returns False only when neither Filename nor CurrentFile is usable
    ''' and True otherwise; file errors are not caught here.
    ''' </summary>
    Private Overloads Function SaveFileDietPepsi(ByVal Filename As String) As Boolean

        Dim i As Short
        Dim SaveEventArgs As New System.EventArgs

        ' This early return also skips the CurrentFile update, the change flag reset and the
        ' SavedDataFile event.
        If (traceForm IsNot Nothing) Then
            traceForm.Save(Filename)
            Return True
        End If

        '############################################################################################################################################
        '
        ' This section checks to make sure that Filename is not empty.  If it is, then it sets Filename equal to the contents of CurrentFile
        '
        '############################################################################################################################################

        If Filename.Trim() = String.Empty Then
            Filename = CurrentFile
        End If

        If Filename.Trim() = String.Empty Then 'If we don't have a filename then it's time to bail.
            Return False
        End If

        ' CInt(True) is -1 in VB, so the negation writes "1.000000" when the table is shown and
        ' "0.000000" when it is not.
        InsertParameter(TraceData, "MARKER_TABLE", Format(-CInt(bShowMarkerTable), "0.000000"), False)

        ' TraceData is the text that is written out. Each step below patches it, and the marker
        ' block is regenerated from MyData on every save.
        TraceData = CreateDietPepsiMarkers(TraceData)
        ' The distance unit enum is written as a number with six decimals and nfi formatting; 1
        ' becomes "1.000000".
        InsertParameter(TraceData, "DIST_UNITS", (CInt(DistUnits).ToString("0.000000", nfi)), False)

        ' The .csv test is a case-insensitive search anywhere in the name. Names without ".csv"
        ' also get one "#OverlayN" line per overlay, while .csv names get only the title and
        ' subtitle.
        If Filename.ToLower.IndexOf(".csv") = -1 Then
            InsertParameter(TraceData, "#Title", sTitle, True)
            InsertParameter(TraceData, "#Subtitle", sSubtitle, True)

            Dim sOverlay As String

            For i = 0 To OverlayUBound
                ' The value is the Boolean's text and the overlay name, such as "True;Reference".
                sOverlay = Format(Overlays(i).bShowOverlay, "") & ";" & Overlays(i).Name

                ' Overlay keys are numbered from 1: index 0 is written as "#Overlay1".
                InsertParameter(TraceData, "#Overlay" & Format(i + 1, ""), sOverlay, True)
            Next
        Else
            InsertParameter(TraceData, "#Title", sTitle, True)
            InsertParameter(TraceData, "#Subtitle", sSubtitle, True)

        End If

        'Most likely is temporary until diet pepsi makes their new data reader
        TraceData = CreateDietPepsiLimitLines(TraceData)


        ' A name without a dot gets ".vna" appended, so "trace" becomes "trace.vna" and
        ' then takes the .vna branch below.
        If InStr(Filename, ".") = 0 Then
            Filename = Filename & ".vna"
        End If
        '####################################################################################################
        ' Open the filename indicated above 
        '####################################################################################################
        FileOpen(1, Filename, OpenMode.Output)
        ' Only names ending in "vna" (any case) get the full text, checksum, CurrentFile update,
        ' clean flag and event. Any other ending, such as csv, gets StripCheckSum()'s text and
        ' none of that bookkeeping.
        If Strings.Right(Filename, 3).ToLower() = "vna" Then
            Print(1, TraceData)

            FileClose(1)
            'CALCULATE AND SET this info on the file.
            SetCheckSum(Filename)

            CurrentFile = Filename
            bIHaveChanged = False
            RaiseEvent SavedDataFile(Me, SaveEventArgs)

        Else
            Print(1, StripCheckSum())
            FileClose(1)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Exports an XML preset with type "VNA", a domain chosen from the graph mode, the graph X
    ''' range, and markers 0..7 with their deltas. The folder is remembered only when the user
    ''' confirms the dialog.
    ''' </summary>
    Sub SavePreset()
        Try
            Dim currentFolder As String = CType(currentFolderRegKey.GetValue("Folder", String.Empty), String)

            ' Or evaluates every operand. VB treats a Nothing string as equal to String.Empty, so
            ' a missing registry value falls back to the startup path without an exception.
            If currentFolder Is Nothing Or currentFolder = String.Empty Or Not Directory.Exists(currentFolder) Then
                currentFolder = Application.StartupPath
            End If

            SaveFileDialog.InitialDirectory = currentFolder
            Dim gb As GraphBox = GraphBoxes(0)

            ' The suggested name reuses the current trace file's base name with ".xml".
            SaveFileDialog.FileName = System.IO.Path.GetFileNameWithoutExtension(CurrentFile) & ".xml"

            SaveFileDialog.Filter = "XML Files (*.xml*)|*.xml"
            SaveFileDialog.OverwritePrompt = True

            If SaveFileDialog.ShowDialog() = DialogResult.OK Then
                Dim sFileName As String = SaveFileDialog.FileName
                Dim sDomain As String = String.Empty

                preset.CreatePresetXML(sFileName)
                preset.AddApplicationPreset()
                preset.AddApplicationTypeElement("VNA")


                ' Same Distance/Frequency rule that LoadPreset checks before applying a preset.
                If gb.GraphType = DrawModes.DistRL Or gb.GraphType = DrawModes.DistSWR Then
                    sDomain = "Distance"
                Else
                    sDomain = "Frequency"
                End If
                preset.AddApplicationDomainElement(sDomain)
                preset.AddGraphLimitsPreset()
                ' MinX and MaxX are stored so LoadPreset can rescale marker positions to the graph
                ' range in force when loading.
                preset.AddGraphLimitsElement(gb.MinX, gb.MaxX)
                preset.AddMarkerPreset()

                Dim mkr As Integer
                Dim dMarkValue As Double
                ' Exactly eight markers and eight deltas are written, regardless of MarkerUbound.
                For mkr = 0 To 7
                    dMarkValue = CDbl(MyData.Markers(mkr).Freq.ToString(nfi))
                    ' Positions come from MyData.Markers, while on/off comes from the active
                    ' channel's MarkerList. CInt(True) writes -1, which LoadPreset reads as on
                    ' because it tests for nonzero.
                    preset.AddMarkerElement(mkr.ToString, dMarkValue, MyData.Markers(mkr).Point, MyData.Markers(mkr).Power, CInt(MyData.MarkerList(MyData.ActiveChannel).State(mkr).IsOn))
                    dMarkValue = CDbl(MyData.DeltaMarkers(mkr).Freq.ToString(nfi))
                    preset.AddDeltaMarkerElement(mkr.ToString, dMarkValue, MyData.DeltaMarkers(mkr).Point, MyData.DeltaMarkers(mkr).Power, CInt(MyData.MarkerList(MyData.ActiveChannel).DeltaState(mkr).IsOn))
                Next

                currentFolderRegKey.SetValue("Folder", IO.Path.GetDirectoryName(SaveFileDialog.FileName))
            End If
        Catch ex As Exception
            MessageBox.Show("An error occurred while generating the Preset file.")
        End Try

    End Sub
    ''' <summary>
    ''' Loads markers from an XML preset and applies them only when the type is "VNA" and the domain
    ''' matches the graph mode. Positions are rescaled from the saved X range to the current one,
    ''' and power is re-read from the current trace.
    ''' </summary>
    Sub LoadPreset()
        Try
            Dim gb As GraphBox = GraphBoxes(0)
            Dim ofd As New OpenFileDialog
            Dim currentFolder As String = CType(currentFolderRegKey.GetValue("Folder", String.Empty), String)

            If currentFolder Is Nothing Or currentFolder = String.Empty Or Not Directory.Exists(currentFolder) Then
                currentFolder = Application.StartupPath
            End If

            ofd.InitialDirectory = currentFolder
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.Filter = "XML Files (*.xml*)|*.xml"
            If ofd.ShowDialog() = DialogResult.OK Then
                Dim sFileName As String
                sFileName = ofd.FileName
                Dim nMarkerNum As Integer
                Dim nState As Integer
                Dim dMarkValue As Double
                Dim dAffectedValue As Single
                Dim dMinX As Double
                Dim dMaxX As Double
                Dim dMarkAmplitude As Single

                preset.SetFileName(sFileName)

                ' These defaults are the values held before the preset readers are called.
                Dim sType As String = "VNA"
                Dim sDomain As String = "Frequency"

                preset.GetApplicationType(sType)
                preset.GetApplicationDomain(sDomain)

                ' This is true only for type VNA with a matching domain. A preset in the Distance
                ' domain fits DistRL or DistSWR graphs, and one in the Frequency domain fits all
                ' other modes; for example, Frequency with DistRL fails.
                If sType.Equals("VNA") And (sDomain.Equals("Distance") And (gb.GraphType = DrawModes.DistRL Or gb.GraphType = DrawModes.DistSWR) Or (sDomain.Equals("Frequency") And ((gb.GraphType <> DrawModes.DistRL) And (gb.GraphType <> DrawModes.DistSWR)))) Then

                    For nMarkerNum = 0 To 7
                        ' The argument order is maximum, then minimum.
                        preset.GetGraphLimits(dMaxX, dMinX)
                        preset.GetMarkerValues(nMarkerNum.ToString, dMarkValue, dMarkAmplitude, dAffectedValue, nState)
                        ' Linear remap from the saved range to the current one. With saved range
                        ' 1000..2000, value 1500 and current range 500..1500, the result is 500 +
                        ' 0.5 x 1000 = 1000.
                        dMarkValue = gb.MinX + ((dMarkValue - dMinX) / (dMaxX - dMinX)) * (gb.MaxX - gb.MinX)
                        MyData.Markers(nMarkerNum).Freq = dMarkValue
                        MyData.MarkerList(MyData.ActiveChannel).State(nMarkerNum).IsOn = nState <> 0
                        ' Power is taken from the current trace at the new position, honouring
                        ' bSnaptoPoint, rather than from the preset.
                        MyData.Markers(nMarkerNum).Power = Me.GetYValue(gb, MyData.Markers(nMarkerNum).Freq, bSnaptoPoint)
                        ' When bit 0 of the marker's State is clear and the position falls outside
                        ' the graph, the marker moves to the centre. With range 0..10 and position
                        ' 12, it moves to 5.
                        If (MyData.Markers(nMarkerNum).State And 1) = 0 And (MyData.Markers(nMarkerNum).Freq < gb.MinX Or (MyData.Markers(nMarkerNum).Freq > gb.MaxX)) Then
                            MyData.Markers(nMarkerNum).Freq = (gb.MinX + gb.MaxX) / 2
                            MyData.Markers(nMarkerNum).Power = Me.GetYValue(gb, MyData.Markers(nMarkerNum).Freq, bSnaptoPoint)
                        End If
                        preset.GetDeltaMarkerValues(nMarkerNum.ToString, dMarkValue, dMarkAmplitude, dAffectedValue, nState)
                        dMarkValue = gb.MinX + ((dMarkValue - dMinX) / (dMaxX - dMinX)) * (gb.MaxX - gb.MinX)
                        MyData.DeltaMarkers(nMarkerNum).Freq = dMarkValue
                        MyData.MarkerList(MyData.ActiveChannel).DeltaState(nMarkerNum).IsOn = nState <> 0
                        MyData.DeltaMarkers(nMarkerNum).Power = Me.GetYValue(gb, MyData.DeltaMarkers(nMarkerNum).Freq, bSnaptoPoint)
                        If (MyData.DeltaMarkers(nMarkerNum).State And 1) = 0 And (MyData.DeltaMarkers(nMarkerNum).Freq < gb.MinX Or (MyData.DeltaMarkers(nMarkerNum).Freq > gb.MaxX)) Then
                            MyData.DeltaMarkers(nMarkerNum).Freq = (gb.MinX + gb.MaxX) / 2
                            MyData.DeltaMarkers(nMarkerNum).Power = Me.GetYValue(gb, MyData.DeltaMarkers(nMarkerNum).Freq, bSnaptoPoint)
                        End If
                    Next
                    ' The marker table is switched on and SetUpControl is called so the loaded
                    ' markers are shown.
                    bShowMarkerTable = True
                    Me.SetUpControl()

                Else
                    Dim st As String = "There is a mismatch in the following file parameter(s) :"
                    If Not sType.Equals("VNA") Then
                        st += System.Environment.NewLine + "Preset file is of type - " + sType + "."
                    End If

                    ' The message lists only the parameters that failed, using the same domain
                    ' rule as the check above.
                    If Not (sDomain.Equals("Distance") And (gb.GraphType = DrawModes.DistRL Or gb.GraphType = DrawModes.DistSWR) Or (sDomain.Equals("Frequency") And ((gb.GraphType <> DrawModes.DistRL) And (gb.GraphType <> DrawModes.DistSWR)))) Then
                        st += System.Environment.NewLine + "Preset file is of domain - " + sDomain + "."
                    End If

                    MessageBox.Show(st, "File Parameter Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If
                ' The folder is remembered even after a mismatch, as long as a file was chosen and
                ' no exception occurred.
                currentFolderRegKey.SetValue("Folder", IO.Path.GetDirectoryName(ofd.FileName))
            End If
        Catch ex As Exception
            ' Markers changed before an exception keep their new values, because the loop writes
            ' into MyData as it goes.
            MessageBox.Show("There was an error reading this preset file. Please ensure that it is properly formatted or try another file.", "Error Reading Preset File", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the upper and lower limit lines as preset XML under a ".lim" name. The file holds the
    ''' same type and domain header as SavePreset, followed by a limit-line section.
    ''' </summary>
    Sub SaveLimitLines()
        Try
            Dim gb As GraphBox = GraphBoxes(0)

            Dim currentFolder As String = CStr(currentFolderRegKey.GetValue("Folder", String.Empty))

            If currentFolder Is Nothing Or currentFolder = String.Empty Or Not Directory.Exists(currentFolder) Then
                currentFolder = Application.StartupPath
            End If

            SaveFileDialog.InitialDirectory = currentFolder

            SaveFileDialog.FileName = System.IO.Path.GetFileNameWithoutExtension(CurrentFile) & ".lim"
            SaveFileDialog.Filter = "LIM Files (*.lim*)|*.lim"
            SaveFileDialog.OverwritePrompt = True


            If SaveFileDialog.ShowDialog() = DialogResult.OK Then

                Dim sFileName As String = SaveFileDialog.FileName
                Dim sDomain As String = String.Empty
                preset.CreatePresetXML(sFileName)
                preset.AddApplicationPreset()
                preset.AddApplicationTypeElement("VNA")

                If gb.GraphType = DrawModes.DistRL Or gb.GraphType = DrawModes.DistSWR Then
                    sDomain = "Distance"
                Else
                    sDomain = "Frequency"
                End If

                preset.AddApplicationDomainElement(sDomain)
                preset.AddLimitLinePreset()


                Dim sLimitLineName As String = ""
                Dim bLimitLineActive As Boolean = False
                Dim nLimitLine As Integer
                For nLimitLine = 0 To 1
                    If nLimitLine = 0 Then
                        sLimitLineName = "UpperLimitLine"
                        ' The visibility flags come from the active channel's graph box, while the
                        ' node data passed below comes from gb, which is GraphBoxes(0).
                        bLimitLineActive = GraphBoxes(MyData.ActiveChannel).bShowUpperLimit
                    Else
                        sLimitLineName = "LowerLimitLine"
                        bLimitLineActive = GraphBoxes(MyData.ActiveChannel).bShowLowerLimit
                    End If
                    ' The whole LimitLines array and the node counts are passed, and nLimitLine (0
                    ' upper, 1 lower) selects which line is written.
                    preset.AddLimitLineElement(sLimitLineName, bLimitLineActive, CInt(gb.LimitNodeCount(nLimitLine)), gb.LimitLines, gb.LimitNodeCount, nLimitLine)
                Next
                currentFolderRegKey.SetValue("Folder", IO.Path.GetDirectoryName(SaveFileDialog.FileName))
            End If

        Catch ex As Exception
            ' Any failure in the dialog or in writing XML ends in this one message and nothing is
            ' returned to the caller.
            MessageBox.Show("An error occurred while generating the Preset file.")
        End Try
    End Sub

End Class
