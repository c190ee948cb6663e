' Loads the upper and lower limit lines into the shared LimitLines array (index 0 upper, 1 lower;
' slot 0 frequency, slot 1 amplitude), either from the model's limit objects or from extracted
' parameters, and sets LimitNodeCount and bShowLimitLines to match. ScaleX/ScaleY and their
' inverses map between data values and GraphBox pixels, and the hit tests for picking or hovering
' a limit node rely on them. The print and export paths switch iPreviewMode to 2, resize MyTarget,
' set iFontSize and call SetUpControl to redraw ctlBitmap, then overlay a table of trace and
' device info. They restore the font size and mode and call SetUpControl again. The remaining
' helpers clear and frame the bitmap, draw a grid, centered titles and a summary box.
Option Explicit On

Imports System.Drawing.Printing
Imports System.Math
Imports System.Environment
Imports ThreadState = System.Threading.ThreadState
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Checksum.ChecksumCalculator

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Index 0 reads the upper limits and any other index reads the lower limits. Counter i
    ''' advances only when both the amplitude and the frequency of a point are valid, so each stored
    ''' node holds a complete pair.
    ''' </summary>
    Private Sub ReadOneLimit(limitIdx As Integer)
        Dim i As Integer = 0
        Dim iCpt As Integer = 0
        Dim rTmp As Double
        Dim sTmp As String
        Dim rlimData As Object
        ' The offset is refreshed first, so every amplitude stored below subtracts the current
        ' value.
        RefLevelOffset = CType(ixremexModel.GetSpectrumSetting("DisplayReferenceLevelOffset").value, Single)
        ' The count starts at zero, so a limit that stores no nodes has nothing to draw even if
        ' its show flag is still set.
        LimitNodeCount(limitIdx) = 0
        If limitIdx = 0 Then
            rlimData = ixremexModel.GetUpperLimits()
        Else
            rlimData = ixremexModel.GetLowerLimits()
        End If
        'rlimData contains the data
        If rlimData Is Nothing OrElse rlimData.Data Is Nothing OrElse (rlimData.Data.Length = 0) Then
            ' With no data the limit is hidden and its count stays zero.
            bShowLimitLines(limitIdx) = False
            Return
        End If

        ' Only a limit whose state is "ON" is read; any other state hides it.
        If ixremexModel.GetLimitObject(limitIdx).state = "ON" Then
            ' iCpt walks every raw entry while i counts stored nodes, so skipped "nan" or "-inf"
            ' entries leave no gaps in LimitLines.
            For iCpt = 0 To rlimData.Data.Length - 1
                sTmp = rlimData.Data(iCpt)
                If sTmp <> "nan" AndAlso sTmp <> "-inf" Then
                    rTmp = CDbl(sTmp)
                    If limitIdx = 0 Then
                        ' The relative flag is cleared for each valid point and set again only in
                        ' REL mode, so it ends up reflecting the last valid point read.
                        bUpperLimitRelAmp = False
                    Else
                        bLowerLimitRelAmp = False
                    End If
                    'Y mode of the limit
                    If rlimData.mode = "REL" Then
                        If limitIdx = 0 Then
                            bUpperLimitRelAmp = True
                        Else
                            bLowerLimitRelAmp = True
                        End If
                        ' A relative amplitude is added to the reference level, e.g. -10 with a
                        ' reference level of -20 gives -30.
                        rTmp += CDbl(ixremexModel.GetSpectrumSetting("DisplayReferenceLevel").value)
                    End If
                    ' The offset is removed before storing, e.g. -30 with RefLevelOffset 5 is
                    ' stored as -35.
                    LimitLines(limitIdx, 1, i) = CSng(rTmp - RefLevelOffset)
                    LimitLines(limitIdx, 2, i) = 0
                    'X mode of the limit
                    If ixremexModel.GetLimitObject(limitIdx).Control.Data.Length > 0 Then
                        sTmp = ixremexModel.GetLimitObject(limitIdx).Control.Data(iCpt)
                        ' When the frequency is invalid, i is not advanced, so the amplitude just
                        ' written at slot i is overwritten by the next valid point.
                        If sTmp <> "nan" AndAlso sTmp <> "-inf" Then
                            rTmp = CDbl(sTmp)
                            If limitIdx = 0 Then
                                bUpperLimitRelFreq = False
                            Else
                                bLowerLimitRelFreq = False
                            End If
                            If ixremexModel.GetLimitObject(limitIdx).Control.mode = "REL" Then
                                If limitIdx = 0 Then
                                    bUpperLimitRelFreq = True
                                Else
                                    bLowerLimitRelFreq = True
                                End If
                                ' A relative frequency is an offset from the center frequency.
                                rTmp += CDbl(ixremexModel.GetSpectrumSetting("CenterFrequency").value)
                            End If
                            ' Hz become MHz, e.g. 2400000000 becomes 2400.
                            rTmp /= 1000000.0
                            LimitLines(limitIdx, 0, i) = CSng(rTmp)
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            bShowLimitLines(limitIdx) = False
        End If
        ' The limit is shown and its count set only when at least one full node was stored. When
        ' that happens, the colour is set to green for either limit.
        If i > 0 Then
            bShowLimitLines(limitIdx) = True
            LimitNodeCount(limitIdx) = CType(i, Int16)
            cLimitLines = Color.Green
        End If
    End Sub

    ''' <summary>
    ''' Both limits are marked visible first, and each ReadOneLimit call may then hide its own.
    ''' Because ReadOneLimit sets green whenever it stores nodes, the final colour depends on the
    ''' lower limit's result.
    ''' </summary>
    Private Sub ReadLimitValuesTrace2()
        bShowLimitLines(0) = True
        bShowLimitLines(1) = True
        cLimitLines = Color.Green
        ReadOneLimit(0)
        cLimitLines = Color.CadetBlue
        ReadOneLimit(1)
    End Sub
    ''' <summary>
    ''' Reads both limits from named parameters. Bit &amp;H4 of each flags value decides visibility,
    ''' and each node count is capped at 321.
    ''' </summary>
    Private Sub ReadLimitValueslimit()
        Dim I As Int16
        Dim H As String
        Dim lflags As Integer
        Dim rTmp As Double
        lflags = CInt(rVal(ExtractParameter("LIM_LFLAGS_UP-1", -1, 1.0#, "")))
        bShowLimitLines(0) = ((lflags And &H4) <> 0)
        lflags = CInt(rVal(ExtractParameter("LIM_LFLAGS_LO-1", -1, 1.0#, "")))
        bShowLimitLines(1) = ((lflags And &H4) <> 0)
        LimitNodeCount(0) = CShort(rVal(ExtractParameter("LIM_NUMPTS_UP-1", -1, 1.0#, "")))
        ' More than 321 reported nodes are clamped to 321.
        If LimitNodeCount(0) > 321 Then LimitNodeCount(0) = 321
        For I = 0 To LimitNodeCount(0) - 1
            ' The index text is appended to the parameter name, e.g. "LIM_FREQNC_UP" plus "0".
            H = Format(I, "")
            rTmp = rVal(ExtractParameter("LIM_FREQNC_UP" & H, -1, 1.0#, ""))
            ' Values above 100000 are divided by 1e9, e.g. 3000000000 becomes 3.
            If rTmp > 100000.0# Then rTmp /= 1000000000.0
            ' The stored value is replaced only when its text read back through rVal differs from
            ' the new value.
            If rVal(CStr(LimitLines(0, 0, I))) <> rTmp Then LimitLines(0, 0, I) = CSng(rTmp)
            rTmp = rVal(ExtractParameter("LIM_MAGNTD_UP" & H, -1, 1.0#, "")) - RefLevelOffset
            ' Magnitudes beyond ±1000 are divided by 1000, e.g. -45000 becomes -45.
            If Abs(rTmp) > 1000.0# Then rTmp /= 1000.0#
            ' A magnitude still beyond ±200 ends the upper list at this node. Exit For leaves only
            ' this loop, so the lower limit is still read.
            If Abs(rTmp) > 200.0# Then LimitNodeCount(0) = I : Exit For
            If rVal(CStr(LimitLines(0, 1, I))) <> rTmp Then LimitLines(0, 1, I) = CSng(rTmp)
        Next
        LimitNodeCount(1) = CShort(rVal(ExtractParameter("LIM_NUMPTS_LO-1", -1, 1.0#, "")))
        If LimitNodeCount(1) > 321 Then LimitNodeCount(1) = 321
        For I = 0 To LimitNodeCount(1) - 1
            H = Format(I, "")
            rTmp = rVal(ExtractParameter("LIM_FREQNC_LO" & H, -1, 1.0#, ""))
            If rTmp > 100000.0# Then rTmp /= 1000000000.0
            If rVal(CStr(LimitLines(1, 0, I))) <> rTmp Then LimitLines(1, 0, I) = CSng(rTmp)
            rTmp = rVal(ExtractParameter("LIM_MAGNTD_LO" & H, -1, 1.0#, "")) - RefLevelOffset
            If Abs(rTmp) > 1000.0# Then rTmp /= 1000.0#
            ' For the lower limit Exit Sub has the same effect, since this is the last loop.
            If Abs(rTmp) > 200.0# Then LimitNodeCount(1) = I : Exit Sub
            If rVal(CStr(LimitLines(1, 1, I))) <> rTmp Then LimitLines(1, 1, I) = CSng(rTmp)
        Next
    End Sub
    ''' <summary>
    ''' Hit-tests the press point DistX0/DistY0 against every node of both limits within 3 pixels on
    ''' each axis. The loop does not stop at a match, so the last matching node becomes
    ''' ActiveLine/ActiveNode.
    ''' </summary>
    Private Function PickupLimitLine() As Boolean
        Dim xpos As Integer
        Dim ypos As Integer
        Dim I As Single
        Dim J As Single
        Dim k As Int16
        ' Graph-relative coordinates, matching the pixel space that ScaleX and ScaleY return.
        I = DistX0 - GraphBox.Left
        J = DistY0 - GraphBox.Top
        PickupLimitLine = False
        If InBox(DistX0, DistY0, GraphBox) Then
            ' The selection is reset only when the point lies inside GraphBox; outside, the
            ' previous selection is left as it was.
            ActiveLine = -1
            ActiveNode = -1
            For Line As Int16 = 0 To 1
                For k = 0 To LimitNodeCount(Line) - 1
                    Try
                        ' Nodes holding Single.MinValue in either coordinate are skipped.
                        If LimitLines(Line, 0, k) = Single.MinValue OrElse LimitLines(Line, 1, k) = Single.MinValue Then Continue For
                        xpos = CInt(ScaleX(LimitLines(Line, 0, k)))
                        ' The amplitude is converted to the display units in iUnits before
                        ' scaling, so the hit test matches what is drawn.
                        ypos = CInt(ScaleY(CSng(ConvertUnits(LimitLines(Line, 1, k), iUnits, 50.0#)), GraphBox))
                        If Abs(I - xpos) < 3 And Abs(J - ypos) < 3 Then
                            ActiveLine = Line
                            ActiveNode = k
                            PickupLimitLine = True
                        End If
                    Catch
                        ' Any exception ends the search with False and skips setting
                        ' bIHaveChanged.
                        PickupLimitLine = False
                        Exit Function
                    End Try
                Next
            Next
        End If
        ' Picking a node marks the view as changed.
        If PickupLimitLine Then bIHaveChanged = True
    End Function
    ''' <summary>
    ''' Runs the same 3-pixel test as PickupLimitLine, but only for visible limits. Y is divided by
    ''' iMul rather than converted by ConvertUnits. The result switches the node tooltip on or off.
    ''' </summary>
    Private Function MouseOverNode(X As Integer, Y As Integer) As Boolean
        Dim Xpos As Integer
        Dim Ypos As Integer
        Dim I As Single
        Dim J As Single
        Dim k As Int16
        I = X - GraphBox.Left
        J = Y - GraphBox.Top
        MouseOverNode = False
        For Line As Int16 = 0 To 1
            If bShowLimitLines(Line) Then
                For k = 0 To LimitNodeCount(Line) - 1
                    Try
                        Xpos = CInt(ScaleX(LimitLines(Line, 0, k)))
                        Ypos = CInt(ScaleY(CSng(LimitLines(Line, 1, k) / iMul), GraphBox))
                        If Abs(I - Xpos) < 3 And Abs(J - Ypos) < 3 Then
                            MouseOverNode = True
                        End If
                    Catch
                        MouseOverNode = False
                        Exit Function
                    End Try
                Next
            End If
        Next
        NodeTip.Active = MouseOverNode
    End Function
    ''' <summary>
    ''' Maps a frequency to a pixel column, leaving one pixel at each side of GraphBox. With XZero
    ''' the axis starts at 0. Otherwise, for width 502, MinX 100 and MaxX 200: XMul=5, XAdd=-500,
    ''' and 150 maps to 251.
    ''' </summary>
    Private Function ScaleX(XValue As Double) As Single
        Dim XMul As Double
        Dim XAdd As Double
        If XZero Then
            XMul = (GraphBox.Width - 2) / MaxX
            XAdd = 0
        Else
            XMul = (GraphBox.Width - 2) / (MaxX - MinX)
            XAdd = -MinX * XMul
        End If
        ScaleX = CSng(XValue * XMul + XAdd + 1)
    End Function
    ''' <summary>
    ''' Reverses ScaleX using the same GraphBox width, e.g. (251+500-1)/5 gives back 150.
    ''' </summary>
    Private Function InverseX(XValue As Double, TheBox As MyBox) As Double
        Dim XMul As Double
        Dim XAdd As Double
        If XZero Then
            XMul = (GraphBox.Width - 2) / MaxX
            XAdd = 0
        Else
            XMul = (GraphBox.Width - 2) / (MaxX - MinX)
            XAdd = -MinX * XMul
        End If
        InverseX = (XValue - XAdd - 1) / XMul
    End Function
    ''' <summary>
    ''' Maps an amplitude to a pixel row, with MaxY at 0 and MinY at the box height. The value is
    ''' first clamped to a widened range, so far-off values cannot produce huge coordinates.
    ''' </summary>
    Private Function ScaleY(YValue As Single, TheBox As MyBox) As Single
        Dim YMax As Double
        Dim YMin As Double
        YMax = Max(MaxY, MinY)
        YMin = Min(MaxY, MinY)
        ' Widening doubles positive maxima and halves negative ones, with the reverse for minima.
        ' For MaxY 0 and MinY -100 the range becomes 0 to -200, so -300 clamps to -200.
        YMax = CDbl(IIf(YMax > 0, YMax * 2.0, YMax / 2.0))
        YMin = CDbl(IIf(YMin > 0, YMin / 2.0, YMin * 2.0))
        If YValue > YMax Then YValue = CSng(YMax)
        If YValue < YMin Then YValue = CSng(YMin)
        ' Height 400 with MaxY 0 and MinY -100 maps -50 to 200.
        ScaleY = CSng((YValue - MaxY) * TheBox.Height / (MinY - MaxY))
    End Function
    Private Function InverseY(YValue As Single, TheBox As MyBox) As Single
        ' Reverses ScaleY without clamping, e.g. 200 gives 200*(-100)/400+0 = -50.
        InverseY = CSng(YValue * (MinY - MaxY) / TheBox.Height + MaxY)
    End Function
    ''' <summary>
    ''' Formats a frequency given in MHz with a unit chosen by magnitude. Precision is folded into 0
    ''' to 9, e.g. -12 becomes 2.
    ''' </summary>
    Private Function ScaleFreq(Freq As Double, Optional Precision As Integer = 3) As String
        Dim formatStr As String
        Dim OOS As String = "000000000"
        Precision = Abs(Precision) Mod 10
        formatStr = "#,##0." & OOS.Substring(0, Precision)
        If Abs(Freq) >= 1000 Then
            ' 2400 gives "2.400 GHz".
            ScaleFreq = Format(Freq / 1000.0#, formatStr) & " GHz"
        ElseIf Abs(Freq) < 0.001 Then
            ScaleFreq = Format(1000000.0# * Freq, formatStr) & " Hz"
        ElseIf Abs(Freq) < 1.0# Then
            ScaleFreq = Format(1000.0# * Freq, formatStr) & " kHz"
        Else
            ScaleFreq = Format(Freq, formatStr) & " MHz"
        End If
    End Function

    ''' <summary>
    ''' Renders one page by redrawing the control bitmap at margin size in preview mode 2 with font
    ''' size 12. It adds the info table along the bottom, scales the bitmap into the margins and
    ''' then restores screen settings.
    ''' </summary>
    Private Sub MyDoc_PrintPage(sender As Object, e As PrintPageEventArgs) Handles MyDoc.PrintPage
        Dim liPrintFont As New Font("Arial", 12)
        Dim liFontBrush As New SolidBrush(cTableFore)
        Dim liFillBrush As New SolidBrush(cTableBack)
        Dim liPenFrame As New Pen(cPlotFrame, 2)
        Dim liPrintColumns As Integer = 2
        Dim liFontPixels As Integer
        Dim liColWidth As Single
        Dim liVertStart As Integer
        Dim liTraceString As String = ""
        Dim tablefield As String()
        Dim fieldLength As Integer
        Dim liOldFontSize As Int16 = iFontSize

        ' The height of "Hy" covers both ascenders and descenders and is used as the row pitch.
        liFontPixels = CInt(ctlGraphics.MeasureString("Hy", liPrintFont).Height)
        If MyDoc.DefaultPageSettings.Landscape Then
            ' Landscape pages get three columns instead of two.
            liPrintColumns = 3
        End If
        If bPrintMeasureInfo Then
            liTraceString = TraceInfo()
        End If
        If bPrintDeviceInfo Then
            If (liTraceString.Length > 0) Then
                liTraceString &= vbNewLine
            End If
            liTraceString &= DeviceInfo()
        End If
        ' Blank lines are collapsed so they do not take table rows.
        liTraceString = Replace(liTraceString, vbNewLine & vbNewLine, vbNewLine)
        tablefield = Split(liTraceString, vbNewLine)
        ' Rounds up, e.g. 7 lines in 3 columns need 3 rows.
        fieldLength = (tablefield.Length + liPrintColumns - 1) \ liPrintColumns
        PrintTableRows = fieldLength
        ' The table's top edge sits rows plus half a row above the bottom, e.g. height 1000, 9
        ' rows of 20 pixels gives 806.
        liVertStart = CInt(e.MarginBounds.Height - (fieldLength + 0.5) * liFontPixels - 4)
        iPreviewMode = 2
        iFontSize = 12
        MyTarget.Width = e.MarginBounds.Width
        MyTarget.Height = e.MarginBounds.Height
        ' The redraw uses the new size and mode, and the brush and pen colours are reassigned
        ' afterwards from the colour fields as they then stand.
        SetUpControl()
        liFontBrush.Color = cTableFore
        liFillBrush.Color = cTableBack
        liPenFrame.Color = cPlotFrame
        If ShowMarkerTable Then
            DrawReportMarkerTable()
        End If
        If liTraceString > "" Then
            ctlGraphics.FillRectangle(liFillBrush, 4, liVertStart + 10, MyTarget.Width - 8, e.MarginBounds.Height - liVertStart - 15)
            ctlGraphics.DrawRectangle(liPenFrame, 4, liVertStart + 10, MyTarget.Width - 8, e.MarginBounds.Height - liVertStart - 15)
            ' Text is drawn only when there are at least five lines; with fewer, only the empty
            ' box appears.
            If UBound(tablefield) >= 4 Then
                liColWidth = CSng((MyTarget.Width - 8) / liPrintColumns)
                For fieldIndex As Int16 = 0 To fieldLength - 1
                    For columnIndex As Int16 = 0 To liPrintColumns - 1
                        Try
                            ' Lines fill column by column. Indexes past the last line, e.g. column
                            ' 2 row 1 of 7 lines in 3 rows gives 7, throw and are swallowed,
                            ' leaving those cells blank.
                            ctlGraphics.DrawString(tablefield(fieldIndex + columnIndex * fieldLength), liPrintFont,
                            liFontBrush, CSng(columnIndex * liColWidth + 8), CSng(liVertStart + 12 + fieldIndex * liFontPixels))
                        Catch
                        End Try
                    Next
                Next
            End If
        End If
        liPrintFont.Dispose()
        liFontBrush.Dispose()
        liFillBrush.Dispose()
        liPenFrame.Dispose()
        ' One page only; the bitmap is stretched to the margin bounds.
        e.Graphics.DrawImage(ctlBitmap, e.MarginBounds.Left, e.MarginBounds.Top, e.MarginBounds.Width, e.MarginBounds.Height)
        e.HasMorePages = False
        iFontSize = liOldFontSize
        iPreviewMode = 0
        ' Restoring the font size and mode before SetUpControl redraws the control for the screen.
        SetUpControl()
    End Sub
    ''' <summary>
    ''' Builds the same image as the print page at a caller-given size and font, always in two
    ''' columns. It returns the ctlBitmap reference itself, not a copy, then restores screen
    ''' settings.
    ''' </summary>
    Public Function GetPrintImage(Height As Integer, Width As Integer, FontSize As Integer, ShowMeasureInfo As Boolean, ShowDeviceInfo As Boolean) As Image
        Dim liPrintFont As New Font("Arial", CSng(FontSize))
        Dim liFontBrush As New SolidBrush(cTableFore)
        Dim liFillBrush As New SolidBrush(cTableBack)
        Dim liPenFrame As New Pen(cPlotFrame, 2)
        Dim liPrintColumns As Integer = 2
        Dim liFontPixels As Integer
        Dim liColWidth As Single
        Dim liVertStart As Integer
        Dim liTraceString As String = ""
        Dim tablefield As String()
        Dim fieldLength As Integer
        Dim liOldFontSize As Int16 = iFontSize
        liFontPixels = CInt(ctlGraphics.MeasureString("Hy", liPrintFont).Height)
        If ShowMeasureInfo Then
            liTraceString = TraceInfo()
        End If
        If ShowDeviceInfo Then
            If (liTraceString.Length > 0) Then
                liTraceString &= vbNewLine
            End If
            liTraceString &= DeviceInfo()
        End If
        liTraceString = Replace(liTraceString, vbNewLine & vbNewLine, vbNewLine)
        tablefield = Split(liTraceString, vbNewLine)
        fieldLength = (tablefield.Length + liPrintColumns - 1) \ liPrintColumns
        PrintTableRows = fieldLength

        ' The table top is worked out from the requested Height, with smaller padding than the
        ' printed page.
        liVertStart = CInt(Height - (fieldLength + 0.5) * liFontPixels - 4)
        iPreviewMode = 2
        iFontSize = CType(FontSize, Int16)
        MyTarget.Width = Width
        MyTarget.Height = Height
        SetUpControl()
        liFontBrush.Color = cTableFore
        liFillBrush.Color = cTableBack
        liPenFrame.Color = cPlotFrame
        If ShowMarkerTable Then
            DrawReportMarkerTable()
        End If
        If liTraceString > "" Then
            ctlGraphics.FillRectangle(liFillBrush, 4, liVertStart + 6, Width - 8, Height - liVertStart - 12)
            ctlGraphics.DrawRectangle(liPenFrame, 4, liVertStart + 6, Width - 8, Height - liVertStart - 12)
            If UBound(tablefield) >= 4 Then
                liColWidth = CSng((MyTarget.Width - 8) / liPrintColumns)
                For fieldIndex As Int16 = 0 To fieldLength - 1
                    For columnIndex As Int16 = 0 To liPrintColumns - 1
                        Try
                            ctlGraphics.DrawString(tablefield(fieldIndex + columnIndex * fieldLength), liPrintFont,
                            liFontBrush, CSng(columnIndex * liColWidth + 8), CSng(liVertStart + 8 + fieldIndex * liFontPixels))
                        Catch
                        End Try
                    Next
                Next
            End If
        End If
        liPrintFont.Dispose()
        liFontBrush.Dispose()
        liFillBrush.Dispose()
        liPenFrame.Dispose()

        GetPrintImage = ctlBitmap
        iFontSize = liOldFontSize
        iPreviewMode = 0
        SetUpControl()
    End Function

    ''' <summary>
    ''' Draws a "Measurement Parameters" box at the bottom and returns its height. In preview modes
    ''' 1, 2 and 3 it returns 0 without drawing. With EnableDrawing False it only measures.
    ''' </summary>
    Private Function DrawSummary(AddSummary As Boolean, AddDevice As Boolean, Optional Invert As Boolean = False,
                   Optional EnableDrawing As Boolean = True) As Integer
        Dim liBoxHeight As Integer
        Dim liBoxTop As Integer
        Dim liBoxWidth As Integer
        Dim labelStr As String
        Dim liFont As Font
        Dim TableBox As MyBox
        Dim fillBrush As SolidBrush

        liBoxHeight = 0
        If (iPreviewMode = 2) Or (iPreviewMode = 1) Or (iPreviewMode = 3) Then
            Return liBoxHeight
        End If

        labelStr = "Measurement Parameters"
        If AddSummary Then
            labelStr &= vbNewLine & TraceInfo()
        End If
        If AddDevice Then
            labelStr &= vbNewLine & DeviceInfo()
        End If
        labelStr = Replace(labelStr, vbNewLine & vbNewLine, vbNewLine)
        ' Invert swaps the fill and text colours kept in InvertedColor and TableColor.
        If Invert = False Then
            InvertedColor = Color.White
            TableColor = Color.Black
        Else
            InvertedColor = Color.Black
            TableColor = Color.White
        End If
        fillBrush = New SolidBrush(InvertedColor)

        liFont = New Font("Arial", CSng(GetFontScale), FontStyle.Regular)
        liBoxWidth = ctlBitmap.Width

        ' Rows assume two columns: 9 lines (UBound 8) give Int(4+1.5)=5 rows, so 5 rows of 20
        ' pixels plus 6 gives 106.
        liBoxHeight = CInt(Int(UBound(Split(labelStr, vbNewLine)) / 2 + 1.5) * ctlGraphics.MeasureString("Hy", liFont).Height + 6)

        liBoxTop = MyTarget.Height - 84 - 2
        If iPreviewMode = 1 Then
            TableBox.Top = liBoxTop
        Else
            ' The box is anchored to the bottom of the control's own height.
            TableBox.Top = Me.Height - liBoxHeight
        End If
        TableBox.Left = 3
        TableBox.Width = liBoxWidth - 6
        TableBox.Height = liBoxHeight
        If (EnableDrawing) Then
            ctlGraphics.FillRectangle(fillBrush, TableBox.Left, TableBox.Top, TableBox.Width, TableBox.Height)
            BMPTable(ctlGraphics, liFont, TableBox, labelStr)
        End If
        liFont.Dispose()
        fillBrush.Dispose()
        Return liBoxHeight
    End Function

    ''' <summary>
    ''' Clears the bitmap to the background, so it must run before anything else is drawn. It then
    ''' draws a 3-pixel top and left edge and doubled 1-pixel right and bottom edges.
    ''' </summary>
    Private Sub DrawBorder()
        Dim PlotPenFrame As New Pen(cPlotFrame, 1)
        Dim BorderPen As New Pen(cPlotFrame, 3)
        Dim xMin As Integer
        Dim xMax As Integer
        Dim yMin As Integer
        Dim yMax As Integer
        ctlGraphics.Clear(cBackground)
        xMin = 0
        xMax = MyTarget.Width - 1
        yMin = 0
        yMax = MyTarget.Height - 1
        ctlGraphics.DrawLine(BorderPen, xMin, yMin, xMax, yMin)
        ctlGraphics.DrawLine(BorderPen, xMin, yMax, xMin, yMin)
        ctlGraphics.DrawLine(PlotPenFrame, xMax, yMin, xMax, yMax)
        ctlGraphics.DrawLine(PlotPenFrame, xMax - 1, yMin + 1, xMax - 1, yMax)
        ctlGraphics.DrawLine(PlotPenFrame, xMax, yMax, xMin, yMax)
        ctlGraphics.DrawLine(PlotPenFrame, xMax, yMax - 1, xMin + 1, yMax - 1)
        PlotPenFrame.Dispose()
        BorderPen.Dispose()
    End Sub
    ''' <summary>
    ''' Draws a 10 by 10 grid inset 30 pixels at the left and 50 at the top. Width 660 gives xMax
    ''' 600 and a 60-pixel spacing. Loops draw the lines from index 0 to 9, and the rectangle
    ''' supplies the far edges.
    ''' </summary>
    Private Sub DrawGrid()
        Dim PlotPenFrame As New Pen(cPlotFrame, 1)
        Dim PlotPenGrid As New Pen(cPlotFrame, 1)
        Dim PlotPenNumbers As New Pen(Color.Gray, 1)
        Dim GridX As Integer = 10
        Dim GridY As Integer = 10
        Dim ScaleX As Integer = 30
        Dim ScaleY As Integer = 50
        Dim xMin As Integer
        Dim xMax As Integer
        Dim yMin As Integer
        Dim yMax As Integer
        Dim XSpacing As Integer
        Dim YSpacing As Integer

        xMin = ScaleX
        yMin = ScaleY
        xMax = MyTarget.Width - ScaleX * 2
        yMax = MyTarget.Height - ScaleY * 2
        XSpacing = CInt(xMax / GridX)
        YSpacing = CInt(yMax / GridY)

        ctlGraphics.DrawRectangle(PlotPenNumbers, xMin, yMin, xMax, yMax)

        For lLoop As Integer = 0 To GridY - 1
            ctlGraphics.DrawLine(PlotPenNumbers, xMin, yMin + lLoop * YSpacing, xMin + xMax, yMin + lLoop * YSpacing)
        Next
        For iloop As Integer = 0 To GridX - 1
            ctlGraphics.DrawLine(PlotPenNumbers, xMin + iloop * XSpacing, yMin, xMin + iloop * XSpacing, yMin + yMax)
        Next
        PlotPenFrame.Dispose()
        PlotPenGrid.Dispose()
        PlotPenNumbers.Dispose()
    End Sub
    ''' <summary>
    ''' Centers the title and the subtitle beneath it, and right-aligns the view-mode text.
    ''' </summary>
    Private Sub DrawTitles(titleTextColor As Color, subTitleTextColor As Color)
        Dim liFontScale As Single
        Dim titleFont As Font
        Dim subtitleFont As Font
        Dim viewFont As Font
        Dim xPos As Integer
        Dim yPos As Integer
        Dim titleBrush As SolidBrush
        Dim subtitleBrush As SolidBrush
        Dim viewBrush As SolidBrush
        liFontScale = GetFontScale()
        viewFont = New Font("Arial", CType(0.9 * liFontScale, Single))
        subtitleFont = New Font("Arial", CType(1.2 * liFontScale, Single))
        titleFont = New Font("Arial", CType(1.4 * liFontScale, Single))
        viewBrush = New SolidBrush(cTextColor)
        titleBrush = New SolidBrush(titleTextColor)
        subtitleBrush = New SolidBrush(subTitleTextColor)
        ' ChangeTextClr, when set, overrides all three colours.
        If Not ChangeTextClr.IsEmpty Then
            titleBrush.Color = ChangeTextClr
            subtitleBrush.Color = ChangeTextClr
            viewBrush.Color = ChangeTextClr
        End If
        ' When printing to a page without colour, text is forced to black; this runs after the
        ' override, so black wins.
        If iPreviewMode = 2 And (MyDoc.DefaultPageSettings.Color = False) Then
            titleBrush.Color = Color.Black
            subtitleBrush.Color = Color.Black
            viewBrush.Color = Color.Black
        End If
        xPos = CInt((MyTarget.Width - ctlGraphics.MeasureString(sTitle, titleFont).Width) / 2)
        ctlGraphics.DrawString(sTitle, titleFont, titleBrush, xPos, 2)
        xPos = CInt((MyTarget.Width - ctlGraphics.MeasureString(sSubtitle, subtitleFont).Width) / 2)
        ' The subtitle sits 2 pixels below the measured title height.
        yPos = CInt(ctlGraphics.MeasureString(sTitle, titleFont).Height + 2)
        ctlGraphics.DrawString(sSubtitle, subtitleFont, subtitleBrush, xPos, yPos)
        xPos = CInt(MyTarget.Width - ctlGraphics.MeasureString(sViewMode, viewFont).Width - 4)
        ' The view-mode line is placed one of its own line heights below the top.
        yPos = CInt(ctlGraphics.MeasureString(sViewMode, viewFont).Height)
        ctlGraphics.DrawString(sViewMode, viewFont, viewBrush, xPos, yPos)
        subtitleFont.Dispose()
        titleBrush.Dispose()
        subtitleBrush.Dispose()
        viewBrush.Dispose()
        titleFont.Dispose()
        viewFont.Dispose()
    End Sub
End Class
