' Draws a scrollable table of marker rows (marker number, mode, function, trace, reference marker,
' X and Y readouts) and turns mouse input into row selection, drag scrolling, and requests for
' mode, reference-marker and trace pickers. Every row is painted into an off-screen bitmap tall
' enough for the whole list, and Draw copies the slice at the current scroll offset under a header
' painted straight onto the target. While painting, DrawData records the column edges and the hit
' rectangles of the drop-down arrows; HandleMouseUp tests clicks against those rectangles, so Draw
' must run before arrow clicks can be recognised. HandleMouseDown must come before HandleMouseMove
' and HandleMouseUp, because it sets the Y values that drag distance and scrolling are measured
' from. The Update methods change the shared marker list and raise DataSourceChanged, and
' redrawing is left to the caller.
Imports System.ComponentModel
Imports TraceEdit

Public Class MarkerTable

    ''' <summary>
    ''' Width of the back buffer and of the table on screen. Header cell widths are this value
    ''' multiplied by each HeaderField.WidthPercent.
    ''' </summary>
    Dim _width As Integer = 700
    ''' <summary>
    ''' Full height of the back buffer, not of the visible area. PrepareOffscreenBuffers overwrites
    ''' it to fit every row.
    ''' </summary>
    Dim _height As Integer = 100
    Dim _leftMargin As Integer = 5
    Dim _topMargin As Integer = 2
    Dim _x As Integer = 0
    Dim _y As Integer = 0
    ''' <summary>
    ''' Added above and below the rows when the buffer height is computed, so 12 rows give 20 * 12 +
    ''' 2 * 1 = 242 pixels.
    ''' </summary>
    Dim _margin As Integer = 1
    Dim _headerHeight As Integer = 18
    Dim _rowHeight As Integer = 20
    Private _gOffscreenRenderer As Graphics
    Private _gPrimaryRenderer As Graphics
    Private _gBackBuffer As Bitmap = Nothing
    ''' <summary>
    ''' Vertical distance, in buffer pixels, from the top of the back buffer to the first visible
    ''' line. Scroll keeps it between 0 and _height - _clipHeight.
    ''' </summary>
    Private _scrollOffset As Integer = 0
    Private _brushBackground As New SolidBrush(Color.FromArgb(154, 255, 245))
    Private _scrollbarBrush As New SolidBrush(Color.FromArgb(64, 0, 0, 0))
    Private _rowLinePen As New Pen(Color.FromArgb(80, 0, 0, 0))
    Private _borderColor As Color = Color.FromArgb(124, 225, 215)
    Dim headerFont As New Font("Arial", 9, FontStyle.Bold)
    Dim dataFont As New Font("Arial", 9, FontStyle.Regular)
    Dim dataFontBold As New Font("Arial", 9, FontStyle.Bold)
    ''' <summary>
    ''' Height of the visible data area below the header (exposed as Height). Dividing 100 by 2
    ''' gives a starting value of 50.
    ''' </summary>
    Dim _clipHeight As Integer = _height / 2
    Dim _dataSource As New List(Of IXREMEX.MarkerInfo)
    ''' <summary>
    ''' _mouseDownY moves with every drag step so each HandleMouseMove scrolls only by the latest
    ''' movement. _mouseDragStartY stays fixed, so HandleMouseUp can tell a click from a drag.
    ''' </summary>
    Private _mouseDownY As Single
    Private _mouseDragStartY As Single
    ''' <summary>
    ''' Hit rectangles in back-buffer coordinates, rebuilt on every DrawData pass. Each spans the
    ''' full buffer height, so only the X coordinate of a click separates one arrow column from
    ''' another.
    ''' </summary>
    Dim modeSelBounds As New Rectangle
    Dim refMkrSelBounds As New Rectangle
    Dim traceNumSelBounds As New Rectangle
    ''' <summary>
    ''' Zero-based index of the highlighted row, or -1 when no row is highlighted.
    ''' </summary>
    Dim selectedRowIndex As Integer = -1
    Dim vDragDelta As Integer = 0
    Dim sUnits As String = "dBm"
    Dim sDeltaUnits As String = "dB"
    ''' <summary>
    ''' Vertical inset of text and arrow glyphs inside each 20-pixel row.
    ''' </summary>
    Dim rowTextVOffset As Integer = 3
    Dim _bool6xADevice As Boolean = False
    Dim _boolZeroSpan As Boolean = False
    ''' <summary>
    ''' When this is MS276XA, MarkerState also decides whether the mode shows "-" and whether X/Y
    ''' values are shown.
    ''' </summary>
    Dim _instrumentModel As InstrumentModelClass

    Public Delegate Sub DataSourceChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub MarkerModeSelectHandler(ByVal sender As Object, ByVal e As MarkerModeSelectEventArgs)
    Public Delegate Sub RefMarkerSelectHandler(ByVal sender As Object, ByVal e As RefMarkerSelectEventArgs)
    Public Delegate Sub ScrollEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub TraceNumberSelectHandler(ByVal sender As Object, ByVal e As TraceNumberSelectEventArgs)

    Public Event MarkerModeSelect As MarkerModeSelectHandler
    Public Event DataSourceChanged As DataSourceChangedHandler
    Public Event RefMarkerSelect As RefMarkerSelectHandler
    Public Event TraceNumberSelect As TraceNumberSelectHandler
    Public Event Scrolling As ScrollEventHandler
    Public Event SelectRow(ByVal sender As Object, ByVal e As RowSelectionEventArgs)
    Public Event RowEdit(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' MarkerReference value meaning the marker has no reference. It is shown as "-".
    ''' </summary>
    Const RefMarkerNone As Integer = -1
    ''' <summary>
    ''' One entry per row, and both arrays start as all True. DrawData and the mouse handlers index
    ''' them by row, so the table supports at most 12 rows. rowState greys a row out and blocks its
    ''' pickers; rowValid is False for rows whose mode is Off.
    ''' </summary>
    Dim rowState() As Boolean = Linq.Enumerable.ToArray(Enumerable.Repeat(True, 12))
    Dim rowValid() As Boolean = Linq.Enumerable.ToArray(Enumerable.Repeat(True, 12))

    ''' <summary>
    ''' DrawData fills entries 0 to 6 with the right edge of each column in buffer X coordinates.
    ''' </summary>
    Dim columnOffsets(16) As Integer

    Public Property ClipRegion As Rectangle = New Rectangle(0, 0, 100, 100)
    Public Property MultiTraceMode As Boolean = True

    Public Property ZeroSpan As Boolean
        Get
            Return _boolZeroSpan
        End Get
        Set(value As Boolean)
            _boolZeroSpan = value
        End Set
    End Property

    Public Property InstrumentModel As InstrumentModelClass
        Get
            Return _instrumentModel
        End Get
        Set(value As InstrumentModelClass)
            _instrumentModel = value
        End Set
    End Property

    Public Property DataSource As List(Of IXREMEX.MarkerInfo)
        Get
            Return _dataSource
        End Get
        Set(value As List(Of IXREMEX.MarkerInfo))
            ' Changing the list resizes the back buffer, because its height depends on the row
            ' count.
            _dataSource = value
            PrepareOffscreenBuffers()
        End Set
    End Property

    Public Property Header As New List(Of IXREMEX.HeaderField)

    Public Sub New()
        _gBackBuffer = Nothing
    End Sub

    ''' <summary>
    ''' Returns the offset that DrawData recorded during the last paint, so the result is stale or 0
    ''' until Draw has run.
    ''' </summary>
    Public Function GetColumnOffset(colIndex As Integer) As Integer
        Return columnOffsets(colIndex)
    End Function

    ''' <summary>
    ''' Converts a zero-based row index to a screen Y coordinate. With Y = 0, row 2 and a scroll
    ''' offset of 10, the result is 0 + 18 + 40 - 10 = 48.
    ''' </summary>
    Public Function GetRowTop(rowIndex As Integer) As Integer
        Return Y + _headerHeight + rowIndex * _rowHeight - _scrollOffset
    End Function

    ''' <summary>
    ''' Rebuilds the back buffer and its Graphics to fit the current row count. Draw, the Width,
    ''' Height and DataSource setters, and Invalidate all go through here.
    ''' </summary>
    Private Sub PrepareOffscreenBuffers()
        Dim rowCount As Integer

        ' A Nothing list is treated as zero rows, which still leaves a 2-pixel-high buffer made of
        ' the margins alone.
        If _dataSource Is Nothing Then
            rowCount = 0
        Else
            rowCount = _dataSource.Count
        End If

        'Create the offscreen buffer for rendering
        If Not (_width = 0 Or _height = 0) Then
            'adjust the height to fit an integral number of rows, plus the margins
            _height = _rowHeight * rowCount + _margin * 2
            ' The old Graphics is disposed before the bitmap it draws on, then both are replaced.
            If _gBackBuffer IsNot Nothing Then
                _gOffscreenRenderer.Dispose()
                _gBackBuffer.Dispose()
                _gBackBuffer = Nothing
            End If
            _gBackBuffer = New Bitmap(_width, _height)
            _gOffscreenRenderer = Graphics.FromImage(_gBackBuffer)
        End If
    End Sub

    ''' <summary>
    ''' Only rebuilds the buffer; the caller still has to call Draw to repaint.
    ''' </summary>
    Public Sub Invalidate()
        PrepareOffscreenBuffers()
    End Sub

    Public Property X As Integer
        Get
            Return _x
        End Get
        Set(value As Integer)
            _x = value
        End Set
    End Property

    Public Property Y As Integer
        Get
            Return _y
        End Get
        Set(value As Integer)
            _y = value
        End Set
    End Property

    Public Property Width As Integer
        Get
            Return _width
        End Get
        Set(value As Integer)
            _width = value
            PrepareOffscreenBuffers()
        End Set
    End Property

    ''' <summary>
    ''' Reports and sets the visible data height (_clipHeight), not the full buffer height.
    ''' </summary>
    Public Property Height As Integer
        Get
            Return _clipHeight
        End Get
        Set(value As Integer)
            _clipHeight = value
            PrepareOffscreenBuffers()
        End Set
    End Property

    ''' <summary>
    ''' The hit area runs from _y down through the header plus the visible rows. The left edge is
    ''' excluded, while the top edge is included.
    ''' </summary>
    Public Function Contains(x As Integer, y As Integer) As Boolean
        If (x > _x And y >= _y And
            x < _x + _width And
            y < _y + _clipHeight + _headerHeight) Then

            Contains = True
        Else
            Contains = False
        End If
    End Function

    Public Sub Draw(g As Graphics)
        Dim b As New Rectangle(0, _scrollOffset, _width, _clipHeight)
        Dim t As New Rectangle(_x, _y + _headerHeight, _width, _clipHeight)

        'Make sure the back buffer is there
        If _gBackBuffer Is Nothing Then
            PrepareOffscreenBuffers()
        End If

        Dim gDrawBuffer As Graphics
        ' A separate Graphics is created for each paint and disposed at the end, apart from
        ' _gOffscreenRenderer, which the mouse handlers use for text measurement.
        gDrawBuffer = Graphics.FromImage(_gBackBuffer)

        ' The header goes straight onto the target, so it stays fixed while rows scroll beneath
        ' it.
        DrawHeaders(g)
        gDrawBuffer.FillRectangle(_brushBackground, 0, 0, _width - 1, _height - 1)
        DrawData(gDrawBuffer)

        g.DrawImage(_gBackBuffer, t, b, GraphicsUnit.Pixel)
        gDrawBuffer.Dispose()
    End Sub

    ''' <summary>
    ''' Centres each caption in its cell. A WidthPercent of 0.1 on a 700-pixel table gives a
    ''' 70-pixel cell, and a 40-pixel caption starts 15 pixels in, plus _leftMargin.
    ''' </summary>
    Private Sub DrawHeaders(g As Graphics)
        Dim cellOffset As Integer = 0

        g.FillRectangle(_brushBackground, _x, _y, _width, _headerHeight)
        Dim rowOffset As Integer = 0
        For i As Integer = 0 To Header.Count - 1
            Dim h As IXREMEX.HeaderField = Header(i)
            Dim cellWidth As Single = h.WidthPercent * _width
            Dim offset = (cellWidth - g.MeasureString(h.Caption, headerFont).Width) / 2
            g.DrawString(h.Caption, headerFont, Brushes.Black, _x + offset + _leftMargin + cellOffset, _y + rowOffset + _topMargin)
            ' cellOffset is an Integer, so each Single cell width is rounded as it is added.
            cellOffset += cellWidth
        Next

    End Sub

    ''' <summary>
    ''' rowIndex is zero-based and must be below 12. DrawData only ever clears these flags, so a row
    ''' that was disabled stays disabled until this method sets it True again.
    ''' </summary>
    Public Sub SetRowState(rowIndex As Integer, enable As Boolean)
        rowState(rowIndex) = enable
    End Sub

    Public Function GetRowState(rowIndex As Integer) As Boolean
        GetRowState = rowState(rowIndex)
    End Function

    ''' <summary>
    ''' disp is in buffer pixels, and positive values move towards later rows. Example: with _height
    ''' 242, clip 50, offset 180 and disp 20, the sum 250 exceeds 242, so the offset becomes 192.
    ''' Clamping at the top resets to 0 without raising Scrolling.
    ''' </summary>
    Public Sub Scroll(disp As Integer)
        If _scrollOffset + disp < 0 Then
            'The scroll offset has gone negative, so set it to the top position
            _scrollOffset = 0
        ElseIf _scrollOffset + disp + _clipHeight > _height Then
            'The scroll offset has gone beyond the end of the total data table height,
            'so set it to the bottom position
            _scrollOffset = Math.Max(0, _height - _clipHeight)
            RaiseEvent Scrolling(Me, New EventArgs)
        Else
            _scrollOffset += disp
            RaiseEvent Scrolling(Me, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' x is the left edge of the column and row is the zero-based row, giving a text Y of 3 + row *
    ''' 20 in buffer coordinates. Disabled rows are grey. Enabled rows are bold red when selected,
    ''' otherwise regular black.
    ''' </summary>
    Private Sub DrawCenteredText(g As Graphics, text As String, x As Single, row As Integer, col As Integer, active As Boolean, enabled As Boolean)
        'Center the text in the cell of the given column
        Dim offset As Integer = GetTextStartPosition(g, text, x, col)

        If enabled Then
            If active Then
                g.DrawString(text, dataFontBold, IIf(active, Brushes.Red, Brushes.Black), offset + x, rowTextVOffset + row * _rowHeight)
            Else
                g.DrawString(text, dataFont, IIf(active, Brushes.Red, Brushes.Black), offset + x, rowTextVOffset + row * _rowHeight)
            End If
        Else
            g.DrawString(text, dataFont, Brushes.Gray, offset + x, rowTextVOffset + row * _rowHeight)
        End If
    End Sub

    ''' <summary>
    ''' Returns the left inset that centres the text in the width of column col. The inset is
    ''' negative when the text is wider than the cell.
    ''' </summary>
    Private Function GetTextStartPosition(g As Graphics, text As String, x As Single, col As Integer) As Integer
        'Offset that centers the text in the cell of the given column

        Dim valueWidth As Single = g.MeasureString(text, dataFont).Width
        Dim offset As Integer = (Header(col).WidthPercent * _width - valueWidth) / 2

        Return offset
    End Function

    ''' <summary>
    ''' Returns the right edge of the centred text. Example: a 140-pixel cell, 60-pixel text and x =
    ''' 100 give 100 + 40 + 60 = 200. DrawData uses this to place the drop-down arrows just after
    ''' the text.
    ''' </summary>
    Private Function GetTextEndPosition(g As Graphics, text As String, x As Single, col As Integer) As Integer
        'End position of the text when centered in the cell of the given column

        Dim valueWidth As Single = g.MeasureString(text, dataFont).Width
        Dim offset As Integer = (Header(col).WidthPercent * _width - valueWidth) / 2

        Return x + offset + valueWidth
    End Function

    ''' <summary>
    ''' Paints each row in buffer coordinates. labelOffset walks across the columns by adding each
    ''' header width, and the recorded column edges and hit rectangles are updated as it goes.
    ''' Header must have at least seven entries.
    ''' </summary>
    Private Sub DrawData(g As Graphics)
        Dim cellOffset As Integer = 0

        Dim selectionState, enableState As Boolean
        selectionState = False
        enableState = False
        For i As Integer = 0 To DataSource.Count - 1
            Dim m As IXREMEX.MarkerInfo = DataSource(i)

            Dim labelOffset As Integer = 0
            Dim modeVert As Integer = 15
            Dim fktext As String
            Dim mrktext As String

            ' Rows whose mode is Off stay drawn, but they show "--" in most data columns and their
            ' reference and trace pickers are blocked.
            If m.MarkerMode <> IXREMEX.MarkerMode.Off Then
                enableState = True
                rowValid(i) = True
            Else
                enableState = False
                rowValid(i) = False

            End If

            If i = selectedRowIndex Then
                selectionState = True
            Else
                selectionState = False
            End If

            'Function
            If m.MarkerFunction = IXREMEX.MarkerFunction.None Then
                fktext = "None"
            Else
                SetRowState(i, False)
                fktext = m.MarkerFunction.ToString()
            End If

            'Fixed State
            If m.MarkerMode = IXREMEX.MarkerMode.Fixed Then
                rowState(i) = False
            End If

            ' Delta markers are labelled with their reference, for example marker 3 referenced to
            ' 1 reads "3Δ1".
            If m.MarkerMode = IXREMEX.MarkerMode.Delta Then
                Dim rmktext As String = CStr(m.MarkerReference)
                mrktext = m.MarkerNumber.ToString + "Δ" + rmktext
            Else
                mrktext = m.MarkerNumber.ToString
            End If

            DrawCenteredText(g, mrktext, labelOffset, i, 0, selectionState, rowState(i))
            labelOffset += Header(0).WidthPercent * _width
            columnOffsets(0) = labelOffset

            'Marker Mode
            'Modification for 6xA marker mode 'Off'
            If InstrumentModel = InstrumentModelClass.MS276XA And m.MarkerState = 0 Then
                DrawCenteredText(g, "-", labelOffset, i, 1, selectionState, rowState(i))
            Else
                DrawCenteredText(g, m.MarkerModeText, labelOffset, i, 1, selectionState, rowState(i))
            End If

            'Mode selection
            modeSelBounds.X = GetTextEndPosition(g, "Position", labelOffset, 1) + 3
            modeSelBounds.Y = 0
            modeSelBounds.Width = modeVert + 3
            modeSelBounds.Height = _height

            Dim point1a = g.MeasureString("Position", dataFont).Width
            ' The arrow is a downward triangle. With modeVert = 15, its top edge sits 5 pixels and
            ' its tip 10 pixels below the row's text line.
            Dim modepath() As Point =
                {New Point(modeSelBounds.X + 5, rowTextVOffset + i * _rowHeight + modeVert / 3),
                New Point(modeSelBounds.X + 3 + modeVert - 2, rowTextVOffset + i * _rowHeight + modeVert / 3),
                New Point(modeSelBounds.X + 3 + modeVert / 2, rowTextVOffset + i * _rowHeight + modeVert / 1.5)}

            If rowState(i) Then
                g.FillPolygon(Brushes.Black, modepath)
            Else
                g.FillPolygon(Brushes.Gray, modepath)
            End If

            'Function data
            labelOffset += Header(1).WidthPercent * _width
            columnOffsets(1) = labelOffset
            ' The function column shows "--" for rows whose mode is Off.
            If enableState Then
                DrawCenteredText(g, fktext, labelOffset, i, 2,
                                 selectionState, rowState(i))
            Else
                DrawCenteredText(g, "--", labelOffset, i, 2,
                                 selectionState, rowState(i))

            End If


            'Input trace data
            labelOffset += Header(2).WidthPercent * _width
            columnOffsets(2) = labelOffset
            If enableState Then
                DrawCenteredText(g, m.TraceNumber.ToString, labelOffset, i, 3,
                        selectionState, rowState(i))
            Else
                DrawCenteredText(g, "--", labelOffset, i, 3,
                          selectionState, rowState(i))
            End If

            ' The trace arrow's X is measured with the mode column's width, starting from the left
            ' edge of the trace column.
            traceNumSelBounds.X = GetTextEndPosition(g, "8", labelOffset, 1)
            traceNumSelBounds.Y = 0
            traceNumSelBounds.Width = modeVert + 3
            traceNumSelBounds.Height = _height

            Dim tracenopath() As Point =
                   {New Point(traceNumSelBounds.X + 5, rowTextVOffset + i * _rowHeight + modeVert / 3),
                    New Point(traceNumSelBounds.X + 3 + modeVert - 2, rowTextVOffset + i * _rowHeight + modeVert / 3),
                    New Point(traceNumSelBounds.X + 3 + modeVert / 2, rowTextVOffset + i * _rowHeight + modeVert / 1.5)}

            'Trace number selection
            'Allow selection of trace for delta and position markers
            labelOffset += Header(3).WidthPercent * _width
            columnOffsets(3) = labelOffset

            'Modification for MultiTrace Mode
            'in Multi trace mode only for delta and position.
            If (enableState AndAlso _MultiTraceMode) Then

                If rowState(i) Then
                    g.FillPolygon(Brushes.Black, tracenopath)
                Else
                    g.FillPolygon(Brushes.Gray, tracenopath)
                End If
            End If


            'Reference Marker
            If m.MarkerReference = RefMarkerNone Then
                DrawCenteredText(g, "-", labelOffset, i, 4, selectionState, rowState(i))
            Else
                DrawCenteredText(g, m.MarkerReference.ToString(), labelOffset, i, 4, selectionState, rowState(i))
            End If

            ' The reference arrow is placed from the reference column's left edge using the
            ' "Position" width of the mode column, pulled 10 pixels left. It is drawn only for
            ' Delta rows.
            Dim xval1a = g.MeasureString("--", dataFont).Width
            refMkrSelBounds.X = GetTextEndPosition(g, "Position", labelOffset, 1) - 10
            refMkrSelBounds.Y = 0
            refMkrSelBounds.Width = modeVert + 3
            refMkrSelBounds.Height = _height

            Dim refmkrpath() As Point =
                {New Point(refMkrSelBounds.X + 5, rowTextVOffset + i * _rowHeight + modeVert / 3),
                 New Point(refMkrSelBounds.X + 3 + modeVert - 2, rowTextVOffset + i * _rowHeight + modeVert / 3),
                 New Point(refMkrSelBounds.X + 3 + modeVert / 2, rowTextVOffset + i * _rowHeight + modeVert / 1.5)}

            'Ref Marker number
            'Display reference marker number
            If (m.MarkerMode = IXREMEX.MarkerMode.Delta) Then g.FillPolygon(Brushes.Black, refmkrpath)

            'Marker X Axis Data
            labelOffset += Header(4).WidthPercent * _width
            columnOffsets(4) = labelOffset
            'delta state
            If CBool(m.MarkerMode) And
            ((InstrumentModel <> InstrumentModelClass.MS276XA) Or (InstrumentModel = InstrumentModelClass.MS276XA And
            ((m.MarkerState And MarkerStates.Enable) = MarkerStates.Enable))) Then

                Dim freqPrecision As NewFrequencyPrecision = NewFrequencyPrecision.Hz

                If m.MarkerMode = IXREMEX.MarkerMode.Delta Then
                    Dim reference = m.MarkerReference

                    ' Zero span formats X through ScaleFrequency with 4 digits; otherwise
                    ' NewScaleFrequency is used at Hz precision. Delta and other modes format X
                    ' identically.
                    If ZeroSpan Then
                        DrawCenteredText(g, ScaleFrequency(m.XValue, 4, ZeroSpan), labelOffset, i, 5, selectionState, rowState(i))
                    Else
                        DrawCenteredText(g, NewScaleFrequency(m.XValue, freqPrecision, False), labelOffset, i, 5, selectionState, rowState(i))
                    End If
                Else
                    If ZeroSpan Then
                        DrawCenteredText(g, ScaleFrequency(m.XValue, 4, ZeroSpan), labelOffset, i, 5, selectionState, rowState(i))
                    Else
                        DrawCenteredText(g, NewScaleFrequency(m.XValue, freqPrecision, False), labelOffset, i, 5, selectionState, rowState(i))
                    End If
                End If

                'X Reference number Position
                labelOffset += Header(5).WidthPercent * _width
                columnOffsets(5) = labelOffset

                'y value display
                If m.MarkerMode = IXREMEX.MarkerMode.Delta Then

                    ' Delta Y values are shown as a ratio "X" when the amplitude unit number is 4,
                    ' 5 or 7, and as "dB" otherwise. For example, 3.456 becomes "3.46 dB".
                    If GetUnitNumber(sUnits) = 4 Or GetUnitNumber(sUnits) = 5 Or
                        GetUnitNumber(sUnits) = 7 Then
                        sDeltaUnits = "X"
                    Else
                        sDeltaUnits = "dB"
                    End If


                    DrawCenteredText(g, Format(m.YValue, "#0.00 ") & sDeltaUnits, labelOffset, i, 6, selectionState, rowState(i))
                Else
                    ' Non-delta Y values are divided by YScale before being formatted in the
                    ' current amplitude units with 2 decimals.
                    DrawCenteredText(g, ScaleAmplitude(m.YValue / YScale, GetUnitNumber(sUnits), 2), labelOffset, i, 6, selectionState, rowState(i))

                End If
                labelOffset += Header(6).WidthPercent * _width
                columnOffsets(6) = labelOffset

                ' Delta rows also get the reference marker number, drawn from the next column edge
                ' and centred using column 5's width.
                If (m.MarkerMode = IXREMEX.MarkerMode.Delta) Then
                    'X delta reference value
                    DrawCenteredText(g, m.MarkerReference, labelOffset, i, 5, selectionState, rowState(i))
                    labelOffset += Header(5).WidthPercent * _width
                    columnOffsets(5) = labelOffset
                End If
            Else
                DrawCenteredText(g, "--", labelOffset, i, 5, selectionState, rowState(i))
                labelOffset += Header(5).WidthPercent * _width
                DrawCenteredText(g, "--", labelOffset, i, 6, selectionState, rowState(i))
                labelOffset += Header(6).WidthPercent * _width
                columnOffsets(6) = labelOffset
            End If

            'Add an underline
            g.DrawLine(_rowLinePen,
                       0, i * _rowHeight, _width, i * _rowHeight)

        Next

        DrawScrollbar(g)

    End Sub

    Public Property AmplitudeUnits As String
        Get
            Return sUnits
        End Get
        Set(value As String)
            sUnits = value
        End Set
    End Property

    Dim _yScale As Double = 1
    Public Property YScale As Double
        Get
            Return _yScale
        End Get
        Set(value As Double)
            _yScale = value
        End Set
    End Property


    ''' <summary>
    ''' The thumb is half the visible height and is drawn in buffer coordinates. Its buffer Y minus
    ''' the scroll offset equals travel * ratio. Example: clip 50 (so travel 25), height 242 and
    ''' offset 96 give a ratio of 0.5, a buffer Y of 108.5 and an on-screen Y of 12.5.
    ''' </summary>
    Private Sub DrawScrollbar(g As Graphics)
        Dim scrollbarWidth = 10
        Dim thumbHeight As Single = _clipHeight * 0.5
        Dim availableScrollbarTravel As Single = _clipHeight - thumbHeight
        Dim thumbOffset As Single = _scrollOffset / (_height - _clipHeight)
        g.FillRectangle(_scrollbarBrush, New Rectangle(_width - scrollbarWidth, (_height - _clipHeight + availableScrollbarTravel) * thumbOffset, scrollbarWidth, thumbHeight))
    End Sub

    ''' <summary>
    ''' RowEdit carries no row number; handlers get only the sender.
    ''' </summary>
    Public Sub HandleDoubleClick(e As MouseEventArgs)
        GetSelectedRow(e)
        RaiseEvent RowEdit(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Only Position-mode markers are offered as references for a delta marker.
    ''' </summary>
    Public ReadOnly Property AvailableRefMarkers() As List(Of IXREMEX.MarkerInfo)
        Get
            Dim refMarkerList As New List(Of IXREMEX.MarkerInfo)
            For i As Integer = 0 To _dataSource.Count - 1
                If (_dataSource(i).MarkerMode = IXREMEX.MarkerMode.Position) Then refMarkerList.Add(_dataSource(i))
            Next
            Return refMarkerList
        End Get
    End Property
    ''' <summary>
    ''' Zero-based row index, -1 for none. Setting it rebuilds the buffer, and the new highlight
    ''' shows on the next Draw.
    ''' </summary>
    Public Property ActiveMarker As Int16
        Get
            Return selectedRowIndex
        End Get
        Set(value As Int16)
            selectedRowIndex = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' mkrNum is 1-based. On MS276XA, switching a marker whose state is 0 to a non-zero mode first
    ''' sets its state to 1. Any mode other than Delta clears the reference to RefMarkerNone.
    ''' </summary>
    Public Sub UpdateMarkerMode(mkrNum As Integer, mkrMode As IXREMEX.MarkerMode)
        'Allowed markers, type, reference marker)
        'Validate change not allowed (delta with reference marker)
        If InstrumentModel = InstrumentModelClass.MS276XA And _dataSource(mkrNum - 1).MarkerState = 0 And CBool(mkrMode) Then
            _dataSource(mkrNum - 1).MarkerState = 1
        End If
        _dataSource(mkrNum - 1).MarkerMode = mkrMode
        If _dataSource(mkrNum - 1).MarkerMode <> IXREMEX.MarkerMode.Delta Then
            _dataSource(mkrNum - 1).MarkerReference = RefMarkerNone
        End If
        RaiseEvent DataSourceChanged(Me, New EventArgs)
    End Sub

    Public Sub NotifyDataSourceChanged()
        RaiseEvent DataSourceChanged(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' deltaMarkerNum is 1-based, and no check is made that the marker is in Delta mode.
    ''' </summary>
    Public Sub UpdateRefMarker(deltaMarkerNum As Integer, refMarkerNum As Integer)
        _dataSource(deltaMarkerNum - 1).MarkerReference = refMarkerNum
        RaiseEvent DataSourceChanged(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' Both stored Y values start at the press point. HandleMouseMove advances only _mouseDownY.
    ''' </summary>
    Public Sub HandleMouseDown(e As MouseEventArgs)
        _mouseDownY = e.Y
        _mouseDragStartY = e.Y
    End Sub

    ''' <summary>
    ''' Converts a click to a 1-based row number. With Y = 0, no scroll and e.Y = 60: 60 - 18 = 42,
    ''' Floor(2.1) = 2, plus 1 gives row 3. Clicks in the header give 0 or less.
    ''' </summary>
    Private Function GetSelectedRow(e As MouseEventArgs) As Integer
        Dim xPos = e.X - _x
        Dim yPos = e.Y + _scrollOffset - _y - _headerHeight

        'ypos is now 0-based, translate to a row number (where _rowheight is the row height + 1)
        Return CInt(Math.Floor(yPos / _rowHeight)) + 1  'Match the DataSource selection index
    End Function

    Public Sub HandleMouseUp(e As MouseEventArgs)

        ' Total vertical travel since the press; less than 2 pixels counts as a click that changes
        ' the selection.
        vDragDelta = Math.Abs(_mouseDragStartY - e.Y)

        Dim xPos = e.X - _x
        Dim yPos = e.Y + _scrollOffset - _y - _headerHeight

        'ypos is now 0-based, translate to a row number (where _rowheight is the row height + 1)
        Dim rowNum As Integer = CInt(Math.Floor(yPos / _rowHeight)) + 1  'Match the DataSource selection index

        If vDragDelta < 2 Then
            selectedRowIndex = rowNum - 1

            'If the selected row index is a valid (non-header row), then raise the
            'row selection
            If selectedRowIndex >= 0 And selectedRowIndex <= 11 And selectedRowIndex < DataSource.Count Then
                RaiseEvent SelectRow(Me,
                    New RowSelectionEventArgs(rowNum, DataSource(selectedRowIndex).MarkerMode))
            End If
        End If

        ' The mouse point is moved into back-buffer coordinates, the same space the hit rectangles
        ' were recorded in, by removing the table origin and header and adding the scroll offset.
        Dim markerModeSelPos = modeSelBounds.Contains(New Point((e.X - _x), e.Y - _y + _scrollOffset - _headerHeight))
        'Check for mouse down in mode settings area of valid data row
        If markerModeSelPos = True AndAlso selectedRowIndex <> -1 AndAlso rowState(selectedRowIndex) = True Then
            If rowNum > 0 And rowNum < 13 Then
                'Determine position values
                Dim modeSelSize = _gOffscreenRenderer.MeasureString("Position", dataFont)
                ' The picker anchor is placed left of the arrow by the width of "Position" plus 2.
                ' Its Y is computed in screen coordinates from the 1-based row number, the text
                ' height and the scroll offset.
                Dim modeSelAnchor = New Point(_x + modeSelBounds.X - modeSelSize.Width - 2,
                                              _y + rowNum * _rowHeight + modeSelSize.Height + 3 - _scrollOffset)
                Dim modeSelWidth As Integer = modeSelSize.Width + 2
                RaiseEvent MarkerModeSelect(Me, New MarkerModeSelectEventArgs(rowNum, modeSelAnchor, modeSelWidth))
            End If
        End If

        Dim refMarkerSelPos = refMkrSelBounds.Contains(New Point((e.X - _x), e.Y - _y + _scrollOffset - _headerHeight))
        ' The reference picker also requires the row not to be Off, and inside the branch the row
        ' must be in Delta mode.
        If refMarkerSelPos = True AndAlso selectedRowIndex <> -1 AndAlso rowState(selectedRowIndex) = True AndAlso rowValid(selectedRowIndex) = True Then
            If rowNum > 0 And rowNum < 13 Then
                If _dataSource(rowNum - 1).MarkerMode = IXREMEX.MarkerMode.Delta Then
                    Dim inrefcellWidth As Single = 5
                    Dim inoffset As Integer = (Header(3).WidthPercent * _width - inrefcellWidth) / 2
                    Dim refmarkerSize = _gOffscreenRenderer.MeasureString("--", dataFont)
                    Dim refSelAnchor = New Point(_x + refMkrSelBounds.X - refmarkerSize.Width - 7,
                                                  _y + rowNum * _rowHeight + refmarkerSize.Height + 3 - _scrollOffset)
                    Dim refSelWidth As Integer = refmarkerSize.Width + 25
                    RaiseEvent RefMarkerSelect(Me, New RefMarkerSelectEventArgs(rowNum, refSelAnchor, refSelWidth))
                End If
            End If
        End If

        ' The trace picker requires multi-trace mode and an enabled row that is not Off, matching
        ' the rows on which DrawData draws the trace arrow.
        If traceNumSelBounds.Contains(New Point((e.X - _x), e.Y - _y + _scrollOffset - _headerHeight)) = True AndAlso _MultiTraceMode = True AndAlso selectedRowIndex <> -1 AndAlso rowState(selectedRowIndex) = True AndAlso rowValid(selectedRowIndex) = True Then
            If rowNum > 0 And rowNum < 13 Then
                Dim intracecellWidth As Single = 5
                Dim intraceoffset As Integer = (Header(3).WidthPercent * _width - intracecellWidth) / 2
                Dim traceNoSize = _gOffscreenRenderer.MeasureString("--", dataFont)
                Dim traceNoAnchor = New Point(_x + traceNumSelBounds.X - traceNoSize.Width - 20,
                                              _y + rowNum * _rowHeight + traceNoSize.Height + 3 - _scrollOffset)
                Dim traceNoWidth As Integer = traceNoSize.Width + 30
                RaiseEvent TraceNumberSelect(Me, New TraceNumberSelectEventArgs(rowNum, traceNoAnchor, traceNoWidth))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Drag scrolling works only with the left button inside the table's horizontal span, between
    ''' _y and _y + _clipHeight. Dragging upward gives a positive disp, which scrolls towards later
    ''' rows.
    ''' </summary>
    Public Sub HandleMouseMove(e As MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            If e.X >= _x And e.X < _x + _width And
                e.Y >= _y And e.Y < _y + _clipHeight Then
                ' Scroll takes an Integer, so the Single distance is rounded before use.
                Dim disp As Single = (_mouseDownY - e.Y)
                Me.Scroll(disp)
                _mouseDownY = e.Y
            End If
        End If
    End Sub

    ''' <summary>
    ''' mkrIdx is 1-based, like the marker numbers used by the Update methods.
    ''' </summary>
    Public Function GetMarkerMode(mkrIdx As Integer) As IXREMEX.MarkerMode
        GetMarkerMode = _dataSource(mkrIdx - 1).MarkerMode
    End Function

    Public Function GetMarkerRef(mkrIdx As Integer) As IXREMEX.MarkerMode
        GetMarkerRef = _dataSource(mkrIdx - 1).MarkerReference
    End Function

    ''' <summary>
    ''' markerNum is 1-based. The new trace appears only after the caller redraws.
    ''' </summary>
    Public Sub UpdateTrace(markerNum As Integer, trace As Integer)
        _dataSource(markerNum - 1).TraceNumber = trace
        RaiseEvent DataSourceChanged(Me, New EventArgs)

    End Sub
End Class
