' Loads limit-line presets from .lim files into the first graph box, and writes the measurement
' out as CSV or text, S2P or the native file depending on the extension. It also renders the graph
' bitmap to JPEG, with an optional parameter table and optional colour inversion, prints it, and
' copies text or the bitmap to the clipboard. Several paths change shared rendering state
' (iPreviewMode, iFontSize, MyTarget size) and call SetUpControl to redraw ctlBitmap before
' reading it, then restore preview mode and redraw again. GetOptions is raised before option
' fields such as bPrintMeasureInfo, bInvertJPEG and iJPEGQuality are read, so a handler can set
' them first. Save and export calls all pass through RaptorSaveFile or SaveFile, which pick the
' writer from IsRaptor and the file extension.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading
Imports Common
Imports Raptor

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Raised with this control as sender and empty arguments, just before report, print and JPEG
    ''' code reads its option fields.
    ''' </summary>
    Public Event GetOptions As EventHandler


''' <summary>
''' Asks for a .lim preset and checks its application type and domain against the current trace and
''' the first graph box's graph type. Each visible upper or lower line whose extents fit that box's
''' axis ranges is then loaded. Any exception anywhere in the flow ends with the same "error reading
''' this preset file" message.
''' </summary>
Public Sub LoadLimitLinePreset()
        Try
            Dim GraphBox As GraphBox = GraphBoxes(0)
            Dim fd As New OpenFileDialog()
            Dim currentTrace As Raptor.TraceMetaData = raptorAdapter.TraceInfo
            ' The last used folder is kept under the "Folder" value of currentFolderRegKey; when
            ' it is missing or the directory no longer exists, the dialog opens in the
            ' application's startup folder.
            Dim folderPath As String = currentFolderRegKey.GetValue("Folder", String.Empty)
            Dim filename As String
            If folderPath Is Nothing Or folderPath = String.Empty Or Not System.IO.Directory.Exists(folderPath) Then
                folderPath = Application.StartupPath
            End If
            'Set the Open File dialog options
            fd.InitialDirectory = folderPath
            fd.CheckFileExists = True
            fd.CheckPathExists = True
            fd.Filter = "LIM Files (*.lim*)|*.lim"

            If fd.ShowDialog() = DialogResult.OK Then



                filename = fd.FileName
                ' Set the file name
                preset.SetFileName(filename)
                Dim LimitLine As String = ""
                Dim LimitLineVisibility As Boolean = False
                Dim LimitLineMessage As String = ""
                Dim LimitLineBound As Boolean = False
                ' Two slots: index 0 for the upper line and index 1 for the lower line; a slot
                ' stays Nothing unless that line falls outside the graph ranges.
                Dim LimitLineBoundList(1) As String
                Dim strType As String = currentTrace.TraceType
                Dim strDomain As String = "Frequency"
                ' checks the format and domain of open file  
                preset.GetApplicationType(strType)
                preset.GetApplicationDomain(strDomain)
                ' check the vna frequency and distance option
                If strType.Equals("VNA") And ((strDomain.Equals("Distance") And (GraphBox.GraphType = DrawModes.DistRL Or GraphBox.GraphType = DrawModes.DistSWR)) Or (strDomain.Equals("Frequency") And (GraphBox.GraphType <> DrawModes.DistRL And GraphBox.GraphType <> DrawModes.DistSWR))) Then
                    ' i selects the line (0 upper, 1 lower) and is also the slot used in
                    ' LimitNodeCount, LimitLines and LimitLineBoundList.
                    For i = 0 To 1
                        Dim NoOfLimits As Integer
                        If i = 0 Then
                            LimitLine = "UpperLimitLine"
                        Else
                            LimitLine = "LowerLimitLine"
                        End If
                        preset.GetLimitLineVisibility(LimitLine, LimitLineVisibility)


                        If LimitLineVisibility Then
                            preset.GetLimitLineCount(LimitLine, NoOfLimits)
                            Dim MinX, MaxX, MaxY, MinY As Double

                            ' The extents tested below are the ones this call leaves in MinX,
                            ' MaxX, MaxY and MinY for the named line and node count.
                            preset.CheckGraphLimits(LimitLine, NoOfLimits, MinX, MaxX, MaxY, MinY)
                            ' A line fits only if its whole X and Y extent lies inside the
                            ' graph's; Min and Max over the graph's Y bounds let an inverted Y
                            ' axis still pass. Example: graph Y from 0 to -50 and preset Y from
                            ' -30 to -10 fits, since -50 <= -30 and 0 >= -10.
                            If (Not (GraphBox.MinX <= MinX And GraphBox.MaxX >= MaxX And Math.Min(GraphBox.MinY, GraphBox.MaxY) <= MinY And Math.Max(GraphBox.MinY, GraphBox.MaxY) >= MaxY)) Then
                                ' A line that does not fit is not loaded at all, so whatever that
                                ' slot held before stays as it was.
                                LimitLineBound = True
                                LimitLineBoundList(i) = LimitLine
                            Else
                                If LimitLine = "UpperLimitLine" And LimitLineVisibility Then
                                    GraphBoxes(MyData.ActiveChannel).bShowUpperLimit = True

                                Else
                                    If LimitLine = "LowerLimitLine" And LimitLineVisibility Then
                                        GraphBoxes(MyData.ActiveChannel).bShowLowerLimit = True
                                    End If
                                End If
                                ' Node values are copied into GraphBox.LimitLines for slot i, and
                                ' the count is then stored so later drawing uses NoOfLimits nodes.
                                preset.GetLimitLineValues(LimitLine, GraphBox.LimitNodeCount, i, NoOfLimits, GraphBox.LimitLines)
                                GraphBox.LimitNodeCount(i) = NoOfLimits
                            End If
                        End If
                    Next
                    ' One message names the rejected line or lines; by this point any line that
                    ' did fit has already been loaded.
                    If LimitLineBound = True Then
                        If LimitLineBoundList(0) IsNot Nothing And LimitLineBoundList(1) IsNot Nothing Then
                            LimitLineMessage = "Limitline preset cannot be applied for Upper Limit Line and Lower Limit Line"
                        Else
                            If LimitLineBoundList(0) IsNot Nothing And LimitLineBoundList(1) Is Nothing Then
                                LimitLineMessage = "Limitline preset cannot be applied for Upper Limit Line."
                            Else
                                If LimitLineBoundList(0) Is Nothing And LimitLineBoundList(1) IsNot Nothing Then
                                    LimitLineMessage = "Limitline preset cannot be applied for Lower Limit Line."
                                End If
                            End If
                        End If
                        LimitLineMessage = LimitLineMessage & Environment.NewLine + "The limit line(s) extends beyond the range for this measurement"
                        MessageBox.Show(LimitLineMessage, "Graph Limit Extends", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ' Redraws so the newly loaded nodes and show flags appear; this runs whether
                    ' or not a line was rejected.
                    SetUpControl()

                Else
                    LimitLineMessage = "There is a mismatch in the following file parameter(s) :"
                    If (Not strType.Equals("VNA")) Then
                        LimitLineMessage = LimitLineMessage + Environment.NewLine + "Preset file is of type - " + strType + "."
                    End If
                    ' The same domain rule as the acceptance test, negated, so the domain is
                    ' reported only when it is the cause. Example: a non-VNA Frequency preset on a
                    ' frequency graph reports only the type.
                    If ((Not strDomain.Equals("Distance")) And (GraphBox.GraphType = DrawModes.DistRL Or GraphBox.GraphType = DrawModes.DistSWR) Or (Not strDomain.Equals("Frequency")) And (GraphBox.GraphType <> DrawModes.DistRL And GraphBox.GraphType <> DrawModes.DistSWR)) Then
                        LimitLineMessage = LimitLineMessage + Environment.NewLine + "Preset file is of domain - " + strDomain + "."
                    End If
                    MessageBox.Show(LimitLineMessage, "File Parameter Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                ' The folder is remembered for every chosen file, including mismatched ones, but
                ' not when an exception skips past this line.
                currentFolderRegKey.SetValue("Folder", System.IO.Path.GetDirectoryName(fd.FileName))
            End If

        Catch ex As Exception
            MessageBox.Show("There was an error reading this preset file. Please ensure that it is properly formatted or try another file.", "Error Reading Preset File", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The extension from GetExtension includes its leading dot; a name with no extension gives an
    ''' empty string and returns False.
    ''' </summary>
    Private Function IsCSVSelected(filename As String) As Boolean
        Dim ext = System.IO.Path.GetExtension(filename)
        Return ext = ".csv"

    End Function

    ''' <summary>
    ''' Same extension test as IsCSVSelected, for S-parameter files.
    ''' </summary>
    Private Function IsS2PSelected(filename As String) As Boolean
        Dim ext = System.IO.Path.GetExtension(filename)
        Return ext = ".s2p"

    End Function

    ''' <summary>
    ''' Copies the XPort* section flags into DataExportOptions so the adapter's serializer decides
    ''' which sections appear, and writes the result to filename. Returns False if anything throws;
    ''' the exception is discarded.
    ''' </summary>
    Private Function RaptorExportCSV(filename As String, CSVMode As Integer) As Boolean
        Dim success As Boolean = False
        Try
            Dim ExportOptions = New DataExportOptions()
            ExportOptions.DeviceInformation = XPortDeviceInfo
            ExportOptions.SetupParameters = XPortSetup
            ExportOptions.DataMarkers = XPortMarkers
            ExportOptions.LimitLines = XPortLimits
            ExportOptions.MeasurementData = XPortData
            ExportOptions.S11RealImag = XPortS11RI
            ExportOptions.S11MagPhase = XPortS11MP
            ExportOptions.S21RealImag = XPortS21RI
            ExportOptions.S21MagPhase = XPortS21MP
            ' CSVMode is the 0-based filter index chosen in ExportCSV: 0 gives a comma, 1 a
            ' semicolon, and 2 or 3 both give a tab. Any other value leaves Delimiter as
            ' DataExportOptions sets it.
            Select Case CSVMode
                Case 0
                    ExportOptions.Delimiter = ","
                Case 1
                    ExportOptions.Delimiter = ";"
                Case 2, 3
                    ExportOptions.Delimiter = vbTab
            End Select

            Dim csvOutput = raptorAdapter.SerializeAsCSV(ExportOptions)
            ' The serialized text is also echoed to the console before it is written to disk.
            Console.WriteLine(csvOutput)
            System.IO.File.WriteAllText(filename, csvOutput)
            success = True

        Catch ex As Exception

        End Try
        Return success
    End Function


    ''' <summary>
    ''' When IsRaptor is false, returns False without writing anything. Example: "trace.txt" with
    ''' mode 2 goes to RaptorExportCSV with a tab delimiter, and "trace.smcaa" goes to
    ''' SaveFileRaptorCAA.
    ''' </summary>
    Public Function RaptorSaveFile(Filename As String, CSVMode As Integer) As Boolean
        If (IsRaptor) Then

            ' The extension picks the format: .s2p, .csv or .txt, or the native file for anything
            ' else.
            If IsS2PSelected(Filename) Then
                Exports2p(Filename)
            ElseIf IsCSVSelected(Filename) OrElse System.IO.Path.GetExtension(Filename) = ".txt" Then
                Return RaptorExportCSV(Filename, CSVMode)
            Else
                Return SaveFileRaptorCAA(Filename)

            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unlike RaptorSaveFile, a Raptor ".csv" name always uses comma mode 0, and ".txt" gets no
    ''' special case, so it is saved as the native file. When IsRaptor is false, every name goes to
    ''' SaveFileDietPepsi.
    ''' </summary>
    Public Function SaveFile(Filename As String) As Boolean
        If (IsRaptor) Then
            If IsCSVSelected(Filename) Then
                Return RaptorExportCSV(Filename, 0)

            Else
                Return SaveFileRaptorCAA(Filename)
            End If
        Else
            Return SaveFileDietPepsi(Filename)
        End If

    End Function
    ''' <summary>
    ''' Saves a fixed-size JPEG beside CurrentFile with the same base name, then returns an HTML
    ''' fragment that shows that image by its full path above two parameter tables. Inversion and
    ''' quality come from bInvertJPEG and iJPEGQuality as they stand after the GetOptions handlers
    ''' run.
    ''' </summary>
    Public Function CreateReport() As String
        RaiseEvent GetOptions(Me, New System.EventArgs)
        Dim JPEGFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(CurrentFile), BaseFilename(CurrentFile) & ".jpg")
        ' No table is drawn into the image here, because the parameters are added as HTML tables
        ' instead.
        SavePicture(JPEGFile, False, False, bInvertJPEG, iJPEGQuality, True)
        CreateReport = "<center>" & _
            "<img border=3 width=640 src=""" & JPEGFile & """>" & vbCrLf & _
            HTMLTable("Measurement Parameters", 2, TraceInfo) & _
            HTMLTable("Device Information", 2, DeviceInfo) & _
            "</center>"
    End Function
    ''' <summary>
    ''' Copies ctlBitmap, optionally adds a parameter table below it, optionally inverts all
    ''' colours, and saves the result as JPEG at the given quality. Invert and iQuality are stored
    ''' back into bInvertJPEG and iJPEGQuality for later calls.
    ''' </summary>
    Public Sub SavePicture(ByVal Filename As String, ByVal AddSummary As Boolean, ByVal AddDevice As Boolean, ByVal Invert As Boolean, _
                           ByVal iQuality As Integer, Optional ByVal StandardSize As Boolean = False)
        Dim PicWithText As Bitmap
        Dim Params As String
        Dim TableHeight As Integer
        Dim TableBoxFull As Brush
        Dim TableFont As Font
        Dim HeightBasic As Integer

        ' StandardSize redraws the control at 640 by 400 in preview mode 3, then sets preview mode
        ' back; the redraw after the save returns the control to its usual layout.
        If StandardSize Then
            iPreviewMode = 3
            MyTarget.Left = 0
            MyTarget.Top = 0
            MyTarget.Width = 640
            MyTarget.Height = 400
            SetUpControl()
            iPreviewMode = drPrevType.drPreview
        End If

        HeightBasic = ctlBitmap.Height
        If AddSummary Or AddDevice Then
            Params = "Measurement Parameters"
            If AddSummary Then Params = Params & vbCrLf & TraceInfo
            If AddDevice Then Params = Params & vbCrLf & DeviceInfo
            ' A single pass collapses doubled line breaks so empty lines do not become blank rows.
            ' Replace does not rescan, so three breaks in a row become two.
            Params = Replace(Params, vbCrLf & vbCrLf, vbCrLf)

            ' With Invert, the table background is drawn black so that the colour inversion below
            ' turns it white; either way the table ends up as black text on white.
            If Not Invert Then
                InvertedColor = Color.White
                TableColor = Color.Black
            Else
                InvertedColor = Color.Black
                TableColor = Color.White
            End If
            TableBoxFull = New SolidBrush(InvertedColor)
            TableFont = New Font("Arial", GetFontScale, FontStyle.Regular)
            Dim FullWidth As Integer = ctlBitmap.Width
            ' The row count is Int(UBound/2 + 1.5), which equals Int(lines/2) + 1. Example: 5
            ' lines give Int(2 + 1.5) = 3 rows, each as tall as "Hy" measures in TableFont, plus 6
            ' pixels.
            TableHeight = Int((UBound(Split(Params, vbCrLf)) / 2) + 1.5) * ctlGraphics.MeasureString("Hy", TableFont).Height + 6
            PicWithText = New Bitmap(ctlBitmap.Width, ctlBitmap.Height + TableHeight)
            Dim PrintCanvas As Graphics
            PrintCanvas = Graphics.FromImage(PicWithText)

            Dim MyBox As New MyBox
            ' The table text box starts 3 pixels below the original graph and is inset 3 pixels on
            ' each side.
            MyBox.Top = HeightBasic + 3
            MyBox.Left = 3
            MyBox.Width = FullWidth - 6
            MyBox.Height = TableHeight
            PrintCanvas.DrawImage(ctlBitmap, 0, 0)
            ' The fill covers the whole strip added under the graph, starting at the original
            ' bitmap height.
            PrintCanvas.FillRectangle(TableBoxFull, 0, HeightBasic, FullWidth, TableHeight)
            BMPTable(PrintCanvas, TableFont, MyBox, Params)
            TableFont.Dispose()
            TableBoxFull.Dispose()
            PrintCanvas.Dispose()
        Else
            PicWithText = New Bitmap(ctlBitmap.Width, ctlBitmap.Height)
            Dim PrintCanvas As Graphics
            PrintCanvas = Graphics.FromImage(PicWithText)
            PrintCanvas.DrawImage(ctlBitmap, 0, 0)
            PrintCanvas.Dispose()
        End If
        bInvertJPEG = Invert
        iJPEGQuality = iQuality
        If bInvertJPEG Then
            Dim attributes As New ImageAttributes()
            ' This matrix maps each RGB channel c to 1 - c and keeps alpha. Example: white becomes
            ' black, and RGB(255,0,0) becomes RGB(0,255,255).
            Dim colorMatrix As New Imaging.ColorMatrix(New Single()() _
                {New Single() {-1, 0, 0, 0, 0}, _
                New Single() {0, -1, 0, 0, 0}, _
                New Single() {0, 0, -1, 0, 0}, _
                New Single() {0, 0, 0, 1, 0}, _
                New Single() {1, 1, 1, 0, 1}})
            attributes.SetColorMatrix(colorMatrix)
            ' Drawing from a copy keeps the source pixels unchanged while the same-sized target is
            ' overwritten in place.
            Dim copy As New Bitmap(PicWithText)

            Dim g As Graphics = Graphics.FromImage(PicWithText)
            g.DrawImage(copy, _
                        New Rectangle(0, 0, PicWithText.Width, PicWithText.Height), _
                        0, 0, PicWithText.Width, PicWithText.Height, _
                        GraphicsUnit.Pixel, attributes)
            g.Dispose()
            copy.Dispose()
        End If
        Try
            Dim JpgEncoder As ImageCodecInfo
            ' iQuality is passed as the JPEG encoder's Quality parameter. A failed save shows a
            ' message instead of throwing, and PicWithText is disposed in both cases.
            JpgEncoder = GetEncoderInfo("image/jpeg")
            Dim myEncoderParameters As New EncoderParameters(1)
            myEncoderParameters.Param(0) = New EncoderParameter(Encoder.Quality, iQuality)
            PicWithText.Save(Filename, JpgEncoder, myEncoderParameters)
        Catch
            MsgBox("There was an error saving the JPEG.", MsgBoxStyle.Critical, "File Error")
        End Try
        PicWithText.Dispose()
        If StandardSize Then SetUpControl()


    End Sub

    ''' <summary>
    ''' Redraws the graph at the page's margin size in print mode with 12-point text and draws an
    ''' info table over the bottom of ctlBitmap. The result is scaled into the margins as a single
    ''' page, and the font size and preview mode are restored with a final redraw.
    ''' </summary>
    Private Sub MyDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles MyDoc.PrintPage

        Dim TableFont As Font
        Dim TableBoxText As Brush
        Dim TableBoxFull As Brush
        Dim TablePen As Pen
        Dim ColsDisplay As Integer = 2
        Dim RowHeight As Integer
        Dim ColWidth As Single
        Dim TableTop As Integer
        Dim Params As String = ""
        Dim ParamList() As String
        Dim NumRows As Integer
        'Save current condition
        Dim SaveMode As Short = iFontSize


        TableFont = New Font("Arial", 12)
        ' Row height is the measured height of "Hy", which covers both ascenders and descenders at
        ' this font.
        RowHeight = ctlGraphics.MeasureString("Hy", TableFont).Height
        ' Landscape pages lay the table out in three columns instead of two.
        If MyDoc.DefaultPageSettings.Landscape Then
            ColsDisplay = 3
        End If
        If bPrintMeasureInfo Then Params = TraceInfo()
        If bPrintDeviceInfo Then
            If Params.Length > 0 Then Params = Params & vbCrLf
            Params = Params & DeviceInfo()
        End If
        Params = Replace(Params, vbCrLf & vbCrLf, vbCrLf)
        ParamList = Split(Params, vbCrLf)
        ' Ceiling division: 7 entries give (7+1)\2 = 4 rows in two columns and (7+2)\3 = 3 rows in
        ' three.
        NumRows = (ParamList.Length + ColsDisplay - 1) \ ColsDisplay
        ' These are set before the SetUpControl redraw below runs.
        PrintTableRows = NumRows
        PrintTableHeight = NumRows * RowHeight
        ' The table is placed up from the bottom, leaving NumRows + 0.5 rows plus 4 pixels.
        ' Example: height 900 and 4 rows of 20 give 900 - 90 - 4 = 806.
        TableTop = e.MarginBounds.Height - (NumRows + 0.5) * RowHeight - 4
        'Set to report settings.
        iPreviewMode = drPrevType.drPrint
        iFontSize = 12
        MyTarget.Width = e.MarginBounds.Width
        MyTarget.Height = e.MarginBounds.Height
        SetUpControl()

        TableBoxText = New SolidBrush(Me.cTableFore)
        TableBoxFull = New SolidBrush(Me.cTableBack)
        TablePen = New Pen(Me.cPlotFrame, 2)
        ' The string comparison is true for any non-empty Params.
        If Params > "" Then
            ctlGraphics.FillRectangle(TableBoxFull, 4, TableTop + 6, MyTarget.Width - 8, e.MarginBounds.Height - TableTop - 8)
            ctlGraphics.DrawRectangle(TablePen, 4, TableTop + 6, MyTarget.Width - 8, e.MarginBounds.Height - TableTop - 8)
            ' Text is drawn only when there are at least five entries (UBound >= 4); with fewer,
            ' only the filled and framed box appears.
            If UBound(ParamList) >= 4 Then
                Dim iCol As Short
                ColWidth = (MyTarget.Width - 8) / ColsDisplay
                For iRow As Short = 0 To NumRows - 1
                    For iCol = 0 To ColsDisplay - 1
                        Try
                            ' Entries fill column by column, at index iRow + iCol * NumRows.
                            ' Example: with 7 entries in 4 rows, the last cell would be index 7,
                            ' which is out of range; the empty Catch leaves it blank.
                            ctlGraphics.DrawString(ParamList(iRow + iCol * NumRows), TableFont, TableBoxText, iCol * ColWidth + 8, TableTop + 8 + iRow * RowHeight)
                        Catch
                        End Try

                    Next
                Next
            End If
        End If
        TableFont.Dispose()
        TableBoxText.Dispose()
        TableBoxFull.Dispose()
        TablePen.Dispose()
        ' MyTarget was sized to the margin width and height, so the bitmap is drawn into the
        ' margins at about its own size.
        e.Graphics.DrawImage(ctlBitmap, e.MarginBounds.Left, e.MarginBounds.Top, e.MarginBounds.Width, e.MarginBounds.Height)
        e.HasMorePages = False
        'Restore to current condition
        iFontSize = SaveMode
        iPreviewMode = drPrevType.drPreview
        SetUpControl()

    End Sub
    ''' <summary>
    ''' Builds the same graph-plus-table layout as MyDoc_PrintPage, but at a size and font size
    ''' given by the caller, always with two columns, and returns ctlBitmap.
    ''' </summary>
    Public Function GetPrintImage(ByVal Height As Integer, ByVal Width As Integer, ByVal FontSize As Integer, ByVal ShowMeasureInfo As Boolean, ByVal ShowDeviceInfo As Boolean) As Image
        Dim TableFont As Font = New Font("Arial", FontSize)
        Dim TableBoxText As SolidBrush = New SolidBrush(Me.cTableFore)
        Dim TableBoxFull As SolidBrush = New SolidBrush(Me.cTableBack)
        Dim TablePen As Pen = New Pen(Me.cPlotFrame, 2)
        Dim ColsDisplay As Integer = 2
        Dim RowHeight As Integer = ctlGraphics.MeasureString("Hy", TableFont).Height
        Dim ColWidth As Single
        Dim TableTop As Integer
        Dim Params As String = ""
        Dim ParamList() As String
        Dim NumRows As Integer
        Dim SaveMode As Short = iFontSize
        'Set to report settings.
        If ShowMeasureInfo Then Params = TraceInfo()
        If ShowDeviceInfo Then
            If Params.Length > 0 Then Params = Params & vbCrLf
            Params = Params & DeviceInfo()
        End If
        Params = Replace(Params, vbCrLf & vbCrLf, vbCrLf)
        ParamList = Split(Params, vbCrLf)
        NumRows = (ParamList.Length + ColsDisplay - 1) \ ColsDisplay
        PrintTableRows = NumRows
        PrintTableHeight = NumRows * RowHeight
        ' Same bottom-up placement as the printed table, measured from the requested height.
        TableTop = CInt(Height - (NumRows + 0.5) * RowHeight - 4)
        iPreviewMode = drPrevType.drPrint
        iFontSize = FontSize
        MyTarget.Width = Width
        MyTarget.Height = Height
        SetUpControl()

        ' The colours are read again after the redraw, so any values SetUpControl changed are the
        ' ones used for the table.
        TableBoxText.Color = Me.cTableFore
        TableBoxFull.Color = Me.cTableBack
        TablePen.Color = Me.cPlotFrame
        If Params > "" Then

            ctlGraphics.FillRectangle(TableBoxFull, 4, TableTop + 6, Width - 8, Height - TableTop - 8)
            ctlGraphics.DrawRectangle(TablePen, 4, TableTop + 6, Width - 8, Height - TableTop - 8)
            If UBound(ParamList) >= 4 Then
                Dim iCol As Short
                ColWidth = (MyTarget.Width - 8) / ColsDisplay
                For iRow As Short = 0 To NumRows - 1
                    For iCol = 0 To ColsDisplay - 1
                        Try
                            ctlGraphics.DrawString(ParamList(iRow + iCol * NumRows), TableFont, TableBoxText, iCol * ColWidth + 8, TableTop + 8 + iRow * RowHeight)
                        Catch
                        End Try

                    Next
                Next
            End If
        End If
        TableFont.Dispose()
        TableBoxText.Dispose()
        TableBoxFull.Dispose()
        TablePen.Dispose()
        ' Image is a reference type, so Retval is the ctlBitmap object itself and not a copy;
        ' whatever the redraw below does to that object is what the caller sees.
        Dim Retval As Image = ctlBitmap
        'Restore to current condition
        iFontSize = SaveMode
        iPreviewMode = drPrevType.drPreview
        SetUpControl()
        Return Retval
    End Function

    ''' <summary>
    ''' Puts the raw trace data on the clipboard as text.
    ''' </summary>
    Private Sub menuCopy2Clip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCopy2Clip.Click
        System.Windows.Forms.Clipboard.SetDataObject(TraceData.ToString)
    End Sub

    ''' <summary>
    ''' Registers a DataObject, adds the bitmap to it, pumps messages, waits 100 ms, then sets it
    ''' again with copy True so the data stays after the application exits. A failure on that second
    ''' call is ignored, since the clipboard can be busy in another process.
    ''' </summary>
    Private Sub menuCopyBitmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCopyBitmap.Click
        ' Setting the local clipData to Nothing below leaves the MyData field as it is.
        Dim clipData As New DataObject
        Clipboard.SetDataObject(clipData)

        'add the image of desired format
        clipData.SetData(DataFormats.Bitmap, False, ctlBitmap)

        Application.DoEvents()
        Thread.Sleep(100)
        Try
            Application.DoEvents()
            Clipboard.SetDataObject(clipData, True)
        Catch ex As Exception

        End Try
        clipData = Nothing
    End Sub

    ''' <summary>
    ''' The handlers get the chance to set the print flags before they are passed to PrintGraph.
    ''' </summary>
    Private Sub menuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrint.Click
        Dim evt As New System.EventArgs

        RaiseEvent GetOptions(Me, evt)
        PrintGraph(bPrintMeasureInfo, bPrintDeviceInfo, bDefaultToLandscape, bColorPrint)
    End Sub

    Private Sub menuSaveBitmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveBitmap.Click
        ' InStr gives the 1-based position of the first dot, and Left keeps the dot. Example:
        ' "trace.smcaa" becomes "trace.jpg", and "a.b.smcaa" becomes "a.jpg".
        Dim iDotPos As Short = InStr(CurrentFile, ".")
        If iDotPos > 0 Then
            SaveFileDialog.FileName = Strings.Left(CurrentFile, iDotPos) & "jpg"
        Else
            SaveFileDialog.FileName = CurrentFile & ".jpg"
        End If
        SaveFileDialog.OverwritePrompt = True
        SaveFileDialog.AddExtension = True
        SaveFileDialog.DefaultExt = "jpg"
        SaveFileDialog.Filter = "JPG files (*.jpg)|*.jpg"
        SaveFileDialog.FilterIndex = 1

        If SaveFileDialog.ShowDialog() = DialogResult.OK Then
            Dim evt As New System.EventArgs
            RaiseEvent GetOptions(Me, evt)
            SavePicture(SaveFileDialog.FileName, bJPEGSummary, bJPEGDevice, bInvertJPEG, iJPEGQuality, False)
        End If

    End Sub
    ''' <summary>
    ''' Conversion errors are shown using the exception's own message.
    ''' </summary>
    Public Sub SavePepsiDatFile(ByVal SourceFilename As String, ByVal DatFilename As String)
        Try
            DatConverter.DatFileConverter.convertToDATFile(SourceFilename, DatFilename)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Cannot Convert to DAT")
        End Try
    End Sub
    ''' <summary>
    ''' Saves the current trace under the chosen name. A name containing ".DAT" in any case is first
    ''' saved to a temporary .vna file and then converted to DAT, either by the newer converter or
    ''' by point reduction followed by SaveDatFile.
    ''' </summary>
    Private Sub menuSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveFile.Click
        SaveFileDialog.FileName = CurrentFile

        ' The source file is captured before the dialog changes anything; the version-5 converter
        ' reads it instead of the temporary file.
        Dim sourcefile = CurrentFile
        SaveFileDialog.DefaultExt = "vna"
        SaveFileDialog.Filter = "Site Master Cable and Antenna Analyzer files (*.smcaa)|*.smcaa;"
        SaveFileDialog.Filter &= "|Field Master Cable and Antenna Analyzer USB files (*.fmcaausb)|*.fmcaausb"
        SaveFileDialog.FilterIndex = 1
        SaveFileDialog.OverwritePrompt = True
        If SaveFileDialog.ShowDialog() = DialogResult.OK Then

            Dim fname As String = String.Empty
            fname = SaveFileDialog.FileName
            Dim fname1 = fname
            Dim Bytepepsi As Boolean = False
            If fname.ToUpper().Contains(".DAT") Then
                ' The whole path is uppercased first, so "C:\x\Trace.dat" becomes
                ' "C:\X\TRACEtempVNA.vna".
                fname = fname.ToUpper().Replace(".DAT", "tempVNA.vna")
                Bytepepsi = True
            End If
            SaveFile(fname)
            If Bytepepsi Then

                Try
                    If AppVersion >= 5.0 Then  'newer version 
                        SavePepsiDatFile(sourcefile, fname1)
                    Else 'Older version: reduce the data points to 517 or fewer, otherwise the DAT file cannot be generated.
                        ' ExtractParameter's default of -1 makes a missing UI_DATA_POINTS skip the
                        ' reduction step.
                        If Val(ExtractParameter(TraceData, "UI_DATA_POINTS", -1, 1.0, "")) > 517 Then
                            ' The temporary file is resampled to at most 517 points. Its header
                            ' point and resolution fields are set to the actual count, and the
                            ' checksum is recomputed after the rewrite.
                            Dim Temp As New PointReduction(517, fname, PointReductionMethods.Unknown)
                            Dim FH As String = Temp.NewFileContents
                            InsertParameter(FH, "UI_DATA_POINTS", Temp.ActualPoints, False)
                            InsertParameter(FH, "RESOLUTION", Temp.ActualPoints, False)
                            IO.File.WriteAllText(fname, FH)
                            SetCheckSum(fname)
                        End If

                        SaveDatFile(fname, fname1)
                        My.Computer.FileSystem.DeleteFile(fname)
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' A negative result from CreateDat shows a generic message. An exception is shown only when
    ''' "point limit" appears in its message after the first character; every other exception is
    ''' silently dropped.
    ''' </summary>
    Private Sub SaveDatFile(ByVal SourceFilename As String, ByVal DatFilename As String)
        Try
            If TraceEdit.DatCreator.CreateDat(SourceFilename, DatFilename) < 0 Then
                MessageBox.Show("Cannot Save as a DAT file.", "Dat File Save Issue")
            End If
        Catch ex As Exception
            If ex.Message.IndexOf("point limit") > 0 Then
                MessageBox.Show(ex.Message, "Cannot Convert to DAT")
            End If
        End Try
    End Sub


    Private Sub menuExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExport.Click
        ExportCSV("", 0)
    End Sub

    ''' <summary>
    ''' An empty Filename opens a dialog, and CSVMode then becomes the 0-based filter index (0 to
    ''' 3). A cancelled dialog leaves Filename empty, so nothing is written. Exceptions from
    ''' RaptorSaveFile are shown, but a False result is not.
    ''' </summary>
    Public Sub ExportCSV(ByVal Filename As String, Optional CSVMode As Integer = 0)
        If Filename = "" Then
            SaveFileDialog.Filter = "CSV [Comma delimited: #.##, #.##] (*.csv)|*.csv"
            SaveFileDialog.Filter += "|CSV [Semi-colon delimited: #,##; #,##] (*.csv)|*.csv"
            SaveFileDialog.Filter += "|Text [Tab delimited: #.##    #.##] (*.txt)|*.txt"
            SaveFileDialog.Filter += "|Text [Tab delimited: #,##    #,##] (*.txt)|*.txt"
            ' IIf gives 1 when CultureDot is "." (comma filter preselected) and 0 otherwise.
            ' Example: CultureDot "," gives index 2, the semicolon option suited to comma
            ' decimals.
            SaveFileDialog.FilterIndex = 2 - IIf(CultureDot = ".", 1, 0)
            SaveFileDialog.OverwritePrompt = True

            If SaveFileDialog.ShowDialog() = DialogResult.OK Then
                Filename = SaveFileDialog.FileName
                CSVMode = SaveFileDialog.FilterIndex - 1
            End If
        End If
        If Filename.Length > 0 Then
            Try
                RaptorSaveFile(Filename, CSVMode)
            Catch ex As Exception
                MsgBox("There was an error creating the export file." + vbNewLine + ex.Message, MsgBoxStyle.Critical, "Export CSV")
            End Try
        End If

        End Sub

    Private Sub MenuExports2p_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuExports2p.Click
        Exports2p("")
    End Sub


    End Class
