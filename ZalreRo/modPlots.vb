' Shared helpers for a plotting and trace-file program. The module defines the plot mode codes,
' the marker and limit bit flags and the overlay record, and provides helpers for file names and
' paths. It renders "label=value" text as an HTML table or draws it on a bitmap, reads and edits
' trace text made of NAME=value lines split into sections that start with "#", checks whether a
' file matches the current mode and span, and converts amplitudes between unit systems through
' dBm. Several module-level fields act as state for the whole program: BMPTable draws in
' TableColor, TestKey compares keys against CultureDot, and TestKey sets bAutoScaleOff on every
' call.
Imports System
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Numerics
Imports Checksum

Public Module modPlots
    Public Enum MarkerTypes
        Line = 0
        Triangle = 1
        InvertedTriangle = 2
        Cirlce = 3
        Box = 4
    End Enum
    ''' <summary>
    ''' Numeric plot modes. The codes run from 0 to 25, then jump to 30, 40 and 41, and these codes
    ''' are the indices into DrawModesString and ModeString.
    ''' </summary>
    Public Enum DrawModes
        Unknown = 0
        Smith = 1
        Real = 2
        Imaginary = 3
        ReturnLoss = 4
        VSWR = 5
        CableLoss = 6
        Phase = 7
        Rho = 8
        Time = 9
        GroupDelay = 10
        DistRL = 11
        DistSWR = 12
        TwoPortGain = 13
        TwoPortPhase = 14
        TwoPortRho = 15
        TwoPortDual = 16
        milliRho = 17
        TwoPortGroupDelay = 18
        LogMag = 19
        RealImp = 20
        ImaginaryImp = 21
        ZMagnitude = 22
        LinearMag = 23
        InvSmith = 24
        LogMag2 = 25
        PowerMonitor = 30
        VVM = 40
        VVMTable = 41
    End Enum
    Public Enum DistanceUnits
        Meters = 0
        Feet = 1
        Time = 2
    End Enum
    Public Enum ConversionTypes
        VNACALPARAM = 3
    End Enum
    ''' <summary>
    ''' Screen rectangle given as a corner plus a size. InBox and BMPTable use this form rather than
    ''' two corners.
    ''' </summary>
    Public Structure MyBox
        Dim Left, Top, Width, Height As Integer
    End Structure
    ''' <summary>
    ''' Size of the fixed-length string buffers that TestCheckSum fills through the Win32 temp-file
    ''' calls.
    ''' </summary>
    Public Const MAX_PATH = 260
    ''' <summary>
    ''' Virtual-key code of the Ctrl key, for use with GetKeyState.
    ''' </summary>
    Public Const VK_CONTROL = &H11

    'Marker flags
    Public Const MKR_FLAG_ON_OFF As Integer = 1
    Public Const MKR_FLAG_NOISE As Integer = 2
    Public Const MKR_FLAG_PHASE_NOISE As Integer = 4
    Public Const MKR_FLAG_AMP_TRACK As Integer = 8
    Public Const MKR_FLAG_PEAK_TRACK As Integer = 16
    Public Const MKR_FLAG_DELTA_MKR As Integer = 32
    Public Const MKR_FLAG_DATA_INVALID As Integer = 64
    Public Const MKR_FLAG_DATA_STALE As Integer = 128
    Public Const MKR_FLAG_SELECTED As Integer = 256
    Public Const MKR_FLAG_COUNTER As Integer = 512
    Public Const MKR_FLAG_AMP_UPDATE As Integer = 1024
    Public Const MKR_FLAG_DELT_DISPL_PER_HZ As Integer = 2048
    Public Const MKR_FLAG_TRACE_A As Integer = 4096
    Public Const MKR_FLAG_TRACE_B As Integer = 8192
    Public Const MKR_FLAG_TRACE_C As Integer = 16384
    ''' <summary>
    ''' Sum of the three trace bits 4096 + 8192 + 16384. ANDing a flag word with this mask leaves
    ''' only the trace assignment.
    ''' </summary>
    Public Const MKR_FLAG_TRACE_MASK As Integer = 28672
    ''' <summary>
    ''' All fifteen marker bits from 1 to 16384 set. ANDing with this mask drops any higher bits.
    ''' </summary>
    Public Const MKR_FLAG_MASK As Integer = 32767

    'Limit point flags
    Public Const LIMIT_POINT_FLAG_SEGMENT_TO_RIGHT_ON As Integer = 1
    ''' <summary>
    ''' 0xF0, which covers the four bits 16, 32, 64 and 128, so SKIP and INTERP both lie inside it.
    ''' </summary>
    Public Const LIMIT_POINT_FLAG_SPAME_MASK As Integer = 240
    Public Const LIMIT_POINT_FLAG_SKIP As Integer = 16
    Public Const LIMIT_POINT_FLAG_INTERP As Integer = 32
    ''' <summary>
    ''' SPAME mask (240) plus the segment bit (1): every limit-point bit the code defines.
    ''' </summary>
    Public Const LIMIT_POINT_FLAG_MASK As Integer = 241

    'Limit types
    Public Const UPPER_LIMIT As Integer = 0
    Public Const LOWER_LIMIT As Integer = 1
    Public Const NEITHER_LIMIT As Integer = 2
    Public Const PREVIOUS_LIMIT As Integer = 3
    ''' <summary>
    ''' Shares the value 0 with UPPER_LIMIT, so read these constants only in the context they belong
    ''' to and never compare across the two groups.
    ''' </summary>
    Public Const LIMIT_OFF As Integer = 0
    Public Const LIMIT_ON As Integer = 1

    'Limit flags
    Public Const LIMIT_FLAG_UPPER As Integer = 1
    ''' <summary>
    ''' The limit flags are single bits, but they are not listed in numeric order: ALARM_ON is 2 and
    ''' ON is 4.
    ''' </summary>
    Public Const LIMIT_FLAG_ON As Integer = 4
    Public Const LIMIT_FLAG_ALARM_ON As Integer = 2
    Public Const LIMIT_FLAG_UPDATE As Integer = 8
    Public Const LIMIT_FLAG_SELECTED As Integer = 16
    Public Const LIMIT_FLAG_SEGMENTED As Integer = 32
    Public Const LIMIT_FLAG_ALARM_EVENT As Integer = 64
    Public Const LIMIT_FLAG_LEFT_OF_START_FREQ As Integer = 128
    Public Const LIMIT_FLAG_RIGHT_OF_STOP_FREQ As Integer = 256
    Public Const LIMIT_FLAG_PREVIOUSLY_SELECTED As Integer = 512
    Public Const LIMIT_FLAG_CLEARED As Integer = 1024
    ''' <summary>
    ''' OR of the eleven limit bits from 1 to 1024.
    ''' </summary>
    Public Const LIMIT_FLAG_MASK As Integer = 2047

    ''' <summary>
    ''' ANSI Win32 declarations. Each string passed ByVal acts as a caller-allocated buffer that the
    ''' call writes into, so it must be padded to full size, as TestCheckSum does with MAX_PATH
    ''' spaces.
    ''' </summary>
    Private Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal lpszPath As String, ByVal lpPrefixString As String, _
        ByVal wUnique As Integer, ByVal lpTempFileName As String) As Integer
    Private Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, _
        ByVal lpBuffer As String) As Integer

    Public Declare Function GetKeyboardState Lib "user32" (ByVal pbKeyState As Byte) As Integer
    ''' <summary>
    ''' A negative result means the high bit is set, which means the key is currently down. Example:
    ''' GetKeyState(VK_CONTROL) &lt; 0 while Ctrl is held.
    ''' </summary>
    Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Short

    ''' <summary>
    ''' Pen and brush color used by BMPTable for lines and text.
    ''' </summary>
    Public TableColor As System.Drawing.Color = Color.White
    'Draw Modes and string names.
    Public DrawModesString() As String = {"Unknown", "Smith Chart", "Real", "Imaginary", "Return Loss", _
    "VSWR", "Cable Loss", "1-Port Phase", "Rho", "Time", _
    "Group Delay", "DTF Return Loss", "DTF VSWR", "Two Port Gain", "Two Port Phase", _
    "Two Port Rho", "Two Port Dual", "mRho", "Two Port Group Delay", "Log Mag", _
    "Real Imp", "Imginary Imp", "Z Magnitude", "Linear Mag", "Inv Smith", "Log Mag/2", _
    "", "", "", "", "Power Monitor","","","","","","","","","","VVM","VVM Table"}
    ''' <summary>
    ''' Two rows indexed by DrawModes value: row 0 holds short names and row 1 holds S-parameter
    ''' names. Both rows have 26 entries, so only codes 0 to 25 are valid indices here.
    ''' </summary>
    Public ModeString(,) As String = {{"", "Smith Chart", "Real", "Imaginary", "Return Loss", _
    "VSWR", "Cable Loss", "1-Port Phase", "1-Port Magnitude", "Time", _
    "Group Delay S11", "DTF - Return Loss", "DTF - VSWR", "2-Port Gain", "2-Port Phase", _
    "2-Port Magnitude", "Group Delay S21", _
    "milliRho", "Two Port Group Delay", "Log Mag", _
    "Real Imp", "Imaginary Imp", "Z Magnitude", "Linear Mag", "Inv Smith", "Log Mag/2"}, _
    {"S11 Reflection", "S11 Smith Chart", "S11 Real", "S11 Imaginary", "S11 Log Magnitude", _
    "S11 VSWR", "S11 Cable Loss", "S11 Phase", "S11 Magnitude", "S11 Time", "Group Delay S11", _
    "Log Mag Fault Location", "VSWR Fault Location", "S21 Log Magnitude", "S21 Phase", "S21 Magnitude", _
    "Group Delay S21", "milliRho", "Two Port Group Delay", "Log Mag", _
    "Real Imp", "Imaginary Imp", "Z Magnitude", "Linear Mag", "Inv Smith", "Log Mag/2"}}

    Public Const LimitUbound As Integer = 39
    Public Const OverlayUBound As Integer = 4
    Public ActiveTabPage As Integer = 0
    'If don't need to change.
    Public bAutoScaleOff As Boolean = True
    ''' <summary>
    ''' Holds one stored trace for overlay display. S11Valid and S21Valid tell which of the S11 and
    ''' S21 arrays hold data.
    ''' </summary>
    Public Structure OverlayStructure
        Dim Name As String
        Dim HaveData As Boolean
        'which data to draw.
        Dim S11Valid As Boolean
        Dim S21Valid As Boolean
        Dim S11Real() As Double
        Dim S11Img() As Double
        Dim S21Real() As Double
        Dim S21Img() As Double
        Dim S11iRhoMag() As Double
        Dim Distance() As Double
        Dim YData() As Double
        Dim ZData() As Double
        Dim Freq() As Double
        Dim cColor As System.Drawing.Color
        Dim bShowOverlay As Boolean
        Dim LogMag As Boolean
        Dim DistanceStart As Double
        Dim DistanceStop As Double
        Dim DistanceStep As Double
        Dim StartFreq As Double
        Dim StopFreq As Double
        Dim ZeroSpan As Boolean
        Dim AppVersion As Single
        'spectrum overlays (IXREMEXView): frequency in MHz and level per point.
        Dim X() As Double
        Dim Y() As Double
    End Structure
    'Make a custom type so that GetClientRect works properly
    Public Structure RECT
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
    End Structure
    Public XPortDeviceInfo As Boolean = True
    Public XPortSetup As Boolean = True
    Public XPortLimits As Boolean = True
    Public XPortMarkers As Boolean = True
    Public XPortData As Boolean = True
    Public XPortS11RI As Boolean = True
    Public XPortS11MP As Boolean = True
    Public XPortS21RI As Boolean = True
    Public XPortS21MP As Boolean = True
    Public s2pMode As Integer = 0
    Public s2pImpedence As String = "50"

    ''' <summary>
    ''' Read once, when the module is first used, from the thread's culture at that moment. TestKey
    ''' compares typed characters with it.
    ''' </summary>
    Public CultureDot As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
    'Not sure if we need to look at it.
    Public nfi As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat

    ''' <summary>
    ''' Keeps the text after the last backslash. When there is none, InStrRev returns 0 and the
    ''' whole string is kept. DropExtension cuts at the first dot, so "C:\t\run.v1.vna" gives "run".
    ''' Forward slashes are not treated as separators here.
    ''' </summary>
    Public Function StripBasefile(ByVal Filename As String, Optional ByVal DropExtension As Boolean = False) As String
        Dim p1 As Integer
        StripBasefile = Mid(Filename, InStrRev(Filename, "\") + 1)
        If DropExtension Then
            p1 = InStr(StripBasefile, ".")
            If p1 > 0 Then StripBasefile = Left(StripBasefile, p1 - 1)
        End If
    End Function

    Public Sub Swap(ByRef a As Integer, ByRef b As Integer)
        Dim dummy As Integer
        dummy = a : a = b : b = dummy
    End Sub

    'returns true if X,Y is inside a box
    Public Function InBox(ByVal X As Integer, ByVal Y As Integer, ByVal ABox As MyBox) As Boolean
        InBox = False
        ' The comparisons are strict, so points on the edges count as outside. Example: Left=10
        ' and Width=20 accept X from 11 to 29 only.
        If X > ABox.Left And X < ABox.Left + ABox.Width Then
            If Y > ABox.Top And Y < ABox.Top + ABox.Height Then
                InBox = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Same result as StripBasefile(..., True), except that going through NoPath also handles "/"
    ''' separators.
    ''' </summary>
    Public Function BaseFilename(Filename As String) As String
        Dim p1 As Integer
        BaseFilename = NoPath(Filename)
        p1 = InStr(BaseFilename, ".")
        If p1 > 0 Then BaseFilename = Left(BaseFilename, p1 - 1)
    End Function

    'strips the path of a file
    Public Function NoPath(ByVal Filename As String) As String
        ' Filename is ByVal, so this normalization does not change the caller's string.
        Filename = Replace(Filename, "/", "\")
        NoPath = Mid(Filename, InStrRev(Filename, "\") + 1)
    End Function
    'returns the path without the file name
    Public Function Path(ByVal Filename As String) As String
        Try
            ' "C:\a\b.vna" gives "C:\a". With no backslash the length becomes -1, Left throws, and
            ' the Catch returns "".
            Path = Left(Filename, InStrRev(Filename, "\") - 1)
        Catch
            Path = ""
        End Try
    End Function
    'Get extension of file name
    Public Function FileExtension(ByVal Filename As String) As String
        If InStr(Filename, ".") > 0 Then
            ' GetExtension looks only after the last dot in the final path segment, so
            ' "dir.x\file" passes the InStr test yet returns "". Example: "trace.vna" gives "vna".
            FileExtension = System.IO.Path.GetExtension(Filename)
            FileExtension = FileExtension.Replace(".", "")
        Else
            FileExtension = ""
        End If
    End Function

    'Sub to convert a table into HTML
    'Create the table
    Public Function HTMLTable(ByVal Title As String, ByVal Columns As Short, ByVal tText As String) As String
        Dim TableColumns As Short
        ' Each data column takes a label cell and a value cell, and a blank spacer cell separates
        ' neighbouring columns, so there is no spacer after the last one. Example: Columns=2 gives
        ' 5 cells.
        TableColumns = 3 * Columns - 1
        HTMLTable = "<TABLE border=3 width=640 cols=" & TableColumns & ">" & vbCrLf
        HTMLTable += "<tr><td colspan=" & TableColumns & " align=center><b>" & Title & "</b></td></tr>" & vbCrLf
        Dim StartRow, StartCol As Short
        Dim ss() As String
        Dim tData() As String = Split(tText, vbCrLf)
        Dim ubnd As Short = UBound(tData)
        ' Lines are laid out row by row: row k holds lines k*Columns through k*Columns+Columns-1.
        ' A short last row simply ends early, with no padding cells.
        For StartRow = 0 To ubnd Step Columns
            'Make a new row
            HTMLTable += "<tr>"
            For StartCol = 1 To Columns
                ' Lines without exactly one "=" still use up their slot, but they render as two
                ' empty cells.
                If StartRow + StartCol - 1 <= UBound(tData) Then
                    ss = Split(tData(StartRow + StartCol - 1), "=")
                    'make sure we have label and data
                    If UBound(ss) = 1 Then
                        HTMLTable += "<td>" & ss(0) & "</td>"
                        HTMLTable += "<td>" & ss(1) & "</td>"
                    Else
                        HTMLTable += "<td></td><td></td>"
                    End If
                    If StartCol < Columns Then HTMLTable += "<td></td>"
                End If
            Next StartCol
            HTMLTable += "</tr>" & vbCrLf
        Next StartRow
        HTMLTable += "</TABLE>" & vbCrLf
    End Function

    'Draw the table on the bitmap at the specified bBox
    Public Sub BMPTable(ByVal Target As Graphics, ByVal MyFont As Font, _
                        ByVal bBox As MyBox, ByVal tText As String)
        Dim tx As Short, ty As Short, tp As Short, i As Short
        Dim br As New SolidBrush(TableColor)
        Dim tPen As New Pen(TableColor, 1)
        ' Row height comes from the font's rendered height, measured with a sample that has both
        ' an ascender and a descender.
        Dim RowHeight As Integer = Target.MeasureString("Hy", MyFont).Height
        Dim RowTop As Integer = bBox.Top
        ' Blank lines are collapsed and the final CRLF is removed so that Split yields no empty
        ' entries. The text must be at least 2 characters long, or the Substring call throws.
        tText = Replace(tText, vbCrLf & vbCrLf, vbCrLf)
        If tText.Substring(tText.Length - 2) = vbCrLf Then
            tText = tText.Substring(0, tText.Length - 2)
        End If
        Dim tData() As String = Split(tText, vbCrLf)
        'first entry is the title
        'draw the title centered at the top of the table
        Target.DrawString(tData(0), MyFont, br, bBox.Left + (bBox.Width - Target.MeasureString(tData(0), MyFont).Width) / 2, RowTop)
        Dim half As Integer = Int(UBound(tData) / 2 + 0.5)
        For tp = 1 To half
            RowTop += RowHeight
            Target.DrawLine(tPen, bBox.Left, RowTop, bBox.Left + bBox.Width, RowTop)
            'draw the first column on the left
            If tp <= UBound(tData) Then
                Dim ss() As String
                ss = Split(tData(tp), "=")
                If UBound(ss) = 1 Then
                    Target.DrawString(ss(0), MyFont, br, bBox.Left + 6, RowTop)
                    ' Labels sit 6 px inside the left edge of their half, and values are
                    ' right-aligned 6 px inside its right edge.
                    tx = (bBox.Left + bBox.Width / 2 - 6 - Target.MeasureString(ss(1), MyFont).Width)
                    Target.DrawString(ss(1), MyFont, br, tx, RowTop)
                End If
            End If
            'draw the second column on the right
            ty = tp + half
            ' Row tp of the right column shows line tp+half. On the last row this can run past the
            ' data and is skipped.
            If ty <= UBound(tData) Then
                Dim ss() As String
                ss = Split(tData(ty), "=")
                If UBound(ss) = 1 Then
                    Target.DrawString(ss(0), MyFont, br, bBox.Left + 6 + bBox.Width / 2, RowTop)
                    tx = (bBox.Left + 2 * bBox.Width / 2 - 6 - Target.MeasureString(ss(1), MyFont).Width)
                    Target.DrawString(ss(1), MyFont, br, tx, RowTop)
                End If
            End If
        Next tp
        RowTop += RowHeight
        Target.DrawLine(tPen, bBox.Left, RowTop, bBox.Left + bBox.Width, RowTop)

        ' Draws the vertical lines at 0, W/4, W/2 and 3W/4 of the box width, then the right edge
        ' below. This splits each half into a label part and a value part.
        For i = 0 To 1
            tx = (bBox.Left + i * bBox.Width / 2)
            Target.DrawLine(tPen, tx, bBox.Top + RowHeight, tx, RowTop)
            tx = (bBox.Left + (i + 0.5) * bBox.Width / 2)
            Target.DrawLine(tPen, tx, bBox.Top + RowHeight, tx, RowTop)
        Next i
        tx = bBox.Left + bBox.Width
        Target.DrawLine(tPen, tx, bBox.Top + RowHeight, tx, RowTop)
        ' The pen and brush are created per call and released here.
        tPen.Dispose()
        br.Dispose()
    End Sub

    Public Sub ChangeSmoothingPercent(ByRef SPercent As Single, ByVal Increment As Integer)
        ' Only the sign of Increment matters. A positive sign lowers the percent and a negative
        ' sign raises it. The step is 0.5 below 4 and 1 above, but the boundaries differ: lowering
        ' from 4 gives 3.5, while raising from 4 gives 5.
        If System.Math.Sign(Increment) > 0 Then
            If SPercent <= 4 Then
                SPercent -= 0.5
            Else
                SPercent -= 1.0
            End If
        ElseIf System.Math.Sign(Increment) < 0 Then
            If SPercent < 4 Then
                SPercent += 0.5
            Else
                SPercent += 1
            End If
        End If
        ' The result is clamped to the range 0 to 100.
        If SPercent < 0.0 Then SPercent = 0.0
        If SPercent > 100.0 Then SPercent = 100
    End Sub

    ''' <summary>
    ''' Increment is scaled by 1/1000 and subtracted. Example: Increment 5 lowers Aperture by 0.005.
    ''' The result is clamped to the range 0.02 to 0.2.
    ''' </summary>
    Public Sub ChangeApertureValue(ByRef Aperture As Single, ByVal Increment As Integer)
        'Changes the aperture in 1 mHz increments
        Aperture -= Math.Round(Increment / 1000, 3)
        If Aperture < 0.02 Then Aperture = 0.02
        If Aperture > 0.2 Then Aperture = 0.2
    End Sub

    'The key the files' checksums are computed with, as SetCheckSum gives it.
    Public Function GetChcksumPrivateKey() As String
        Return ChecksumCalculator.PrivateKey
    End Function

    'Compute and write ini file checksum at end.
    Public Function SetCheckSum(ByVal Filename As String) As Boolean
        Try
            ' Hands the file and a fixed key string to the Checksum library. If that throws, the
            ' user sees a message box and the function returns its default of False.
            SetCheckSum = Checksum.Tools.ResetChecksum(Filename, "CHECKSUM_KEY_PLACEHOLDER")
        Catch ex As Exception
            MsgBox("Error writing Check Sum." & vbCrLf & ex.Message, MsgBoxStyle.Critical, "File Save Error")
        End Try
    End Function
    'For check sum testing
    Public Function TestCheckSum(ByVal TraceString As String) As Boolean
        Dim p As Integer
        ' GetTempPath writes a terminated path into this padded buffer. GetTempFileName then reads
        ' it up to the terminator.
        Dim Buffer As String = Space(MAX_PATH)
        GetTempPath(Buffer.Length - 1, Buffer)
        Dim tempFileName As String = Space(MAX_PATH)
        ' With a wUnique of 0, Windows creates a uniquely named empty file in that folder and
        ' writes its full name into tempFileName.
        GetTempFileName(Buffer, "XSUM", 0, tempFileName)
        ' The returned name is cut at its null terminator before File.Exists and File.Delete use
        ' it.
        p = InStr(tempFileName, vbNullChar)
        If p > 0 Then tempFileName = Left(tempFileName, p - 1)
        If File.Exists(tempFileName) Then File.Delete(tempFileName)
        TestCheckSum = True
    End Function
    Private Function ExtractChecksum(ByVal TraceString As String) As String
        'Find "CHECKSUM="
        Dim p As Integer
        ExtractChecksum = ""
        ' Locates "CHECKSUM=". The next InStr finds that key's own "=" (at p+8), so p+9 is the
        ' first character of the value.
        p = InStr(TraceString, "CHECKSUM=")
        If p > 0 Then
            p = InStr(p + 1, TraceString, "=") + 1
            If p > 0 Then
                Dim Sum As String = Mid(TraceString, p, 10)
                ' Exactly 10 characters are required. A shorter tail yields "".
                If Len(Sum) = 10 Then ExtractChecksum = Sum
            End If
        End If
    End Function

    Public Function ExtractParameter(ByVal TraceData As String, ByVal sPName As String, Optional ByVal Resolution As Integer = -1, _
            Optional ByVal Multiplier As Double = 1, Optional ByVal Units As String = "") As String
        Dim p As Long, p1 As Long, strValue As String, dValue As Double
        ExtractParameter = ""
        strValue = ""
        Try
            ' The search is case-insensitive. When the match is not at the very start, it is
            ' accepted only if the preceding character sorts below a space, such as the LF that
            ' ends the previous line. Example: for "START", a hit inside "FREQ_START=" is preceded
            ' by "_" and is skipped.
            p = InStr(1, TraceData, sPName & "=", vbTextCompare)
            'while not at beginning of string make sure preceeding character is a space and not letter
            While p > 1
                'Get preceeding character
                If Mid(TraceData, p - 1, 1) < " " Then Exit While
                ' Retries from one character past the rejected hit, until an accepted hit is found
                ' or InStr returns 0.
                p = InStr(p + 1, TraceData, sPName & "=", vbTextCompare)
            End While

            If p > 0 Then
                ' Moves to the first character after the "=".
                p = InStr(p + 1, TraceData, "=", vbTextCompare) + 1
                p1 = InStr(CInt(p), TraceData, vbCr)
                ' The value runs up to the next CR. With no CR after it, or with an empty value,
                ' strValue stays "" and the result is just the trimmed Units.
                If p1 > p Then
                    strValue = Mid(TraceData, p, p1 - p)
                    If IsNumeric(strValue) Then
                        dValue = Multiplier * Val(strValue)
                        strValue = Format(dValue)
                        If (Resolution >= 0) And (Resolution < 15) Then
                            ' The format is "#0." followed by Resolution zeros. Example:
                            ' FREQ_START=1500000 with Multiplier 0.000001, Resolution 3 and Units
                            ' "MHz" gives Format(1.5, "#0.000") = "1.500 MHz". Text that is not
                            ' numeric is passed through unchanged.
                            strValue = Format(dValue, Left("#0.000000000000000", Resolution + 3))
                            If Resolution = 9 Then 'time parameters please.
                                ' Groups the last nine digits in threes. Example: "1.234567890"
                                ' becomes "1.234 567890", then "1.234 567 890".
                                strValue = Left(strValue, Len(strValue) - 6) & " " & Right(strValue, 6)
                                strValue = Left(strValue, Len(strValue) - 3) & " " & Right(strValue, 3)
                            End If
                        End If
                    End If
                End If
                ExtractParameter = Trim(strValue & " " & Units)
                Exit Function
            Else
                'Param is not in the trace data or value could not be extracted
                ExtractParameter = "- -"
            End If

        Catch ex As Exception
            ' The same "- -" marker as a missing parameter, so callers cannot tell a parse failure
            ' from an absent name.
            ExtractParameter = "- -"
        End Try
    End Function
    ''' <summary>
    ''' Applies the same multiply, format and units rules as ExtractParameter to a number that is
    ''' already parsed.
    ''' </summary>
    Public Function FormatParameter(ByVal param As Double, Optional ByVal Resolution As Integer = -1, _
            Optional ByVal Multiplier As Double = 1, Optional ByVal Units As String = "") As String
        Dim strValue As String = ""
        Dim dValue As Double
        dValue = Multiplier * param
        strValue = Format(dValue)
        If (Resolution >= 0) And (Resolution < 15) Then
            strValue = Format(dValue, Left("#0.000000000000000", Resolution + 3))
            If Resolution = 9 Then 'time parameters please.
                strValue = Left(strValue, Len(strValue) - 6) & " " & Right(strValue, 6)
                strValue = Left(strValue, Len(strValue) - 3) & " " & Right(strValue, 3)
            End If
        End If
        FormatParameter = Trim(strValue & " " & Units)
        Exit Function

    End Function

    'inserts parameter name and value into trace data
    Public Function InsertParameter(ByRef TraceData As String, ByVal sPName As String, ByVal sValue As String, Optional ByVal AppendIfMissing As Boolean = False) As Boolean
        Dim p As Long, p1 As Long
        ' Uses the same name search and line-start rule as ExtractParameter.
        p = InStr(1, TraceData, sPName & "=", vbTextCompare)
        'while not at beginning of string make sure preceeding character is a space and not letter
        While p > 1
            'Get preceeding character
            If Mid(TraceData, p - 1, 1) < " " Then Exit While
            p = InStr(p + 1, TraceData, sPName & "=", vbTextCompare)
        End While
        If p > 0 Then
            ' Here p stays on the "=" itself, so Left(TraceData, p) keeps "NAME=" and Mid from p1
            ' keeps the CR onward.
            p = InStr(p + 1, TraceData, "=", vbTextCompare)
            p1 = InStr(CInt(p), TraceData, vbCr)
            If p1 > p Then
                'Left is from beginning of TraceData up to and including the =
                'Then replace the imbedded value with sValue
                'Then append the rest of the trace data starting with the CR
                TraceData = Left(TraceData, p) & sValue & Mid(TraceData, p1)
            End If
            ' Returns True whenever the name was found, even when no CR follows and the text is
            ' therefore left unchanged.
            InsertParameter = True
        Else
            'Append to end of track
            If AppendIfMissing Then
                ' The new line goes at the very end. The function result is not assigned on this
                ' path, so it stays False.
                TraceData = TraceData & sPName & "=" & sValue & vbCrLf
            Else
                InsertParameter = False
            End If
        End If
    End Function
    'Replaces section of TraceData with sSectionText
    Public Sub ReplaceSection(ByRef TraceData As String, ByVal sSectionName As String, ByVal sSectionText As String)
        Dim p As Integer, Part1 As String, Part2 As String
        Part2 = ""
        ' Uses the first case-insensitive occurrence of the name anywhere in the text.
        p = InStr(1, TraceData, sSectionName, vbTextCompare)
        If p > 0 Then
            'Get whatever part of trace is before section first
            Part1 = Left(TraceData, p - 1)
            'Now get whatever is after the section
            p = InStr(p + 1, TraceData, "#", vbTextCompare)
            ' The section ends at the first "#" after its name's first character. If there is
            ' none, everything after the name is replaced. Example: "A=1\r\n#M\r\nm\r\n#L\r\nl"
            ' with "#M" and text "x" gives "A=1\r\n#M\r\nx\r\n#L\r\nl".
            If p > 1 Then Part2 = Mid(TraceData, p)
            'Now combine all this into TraceData
            TraceData = Part1 & sSectionName & vbCrLf & sSectionText & vbCrLf & Part2
        Else
            'Section not in TraceData so add it
            'There are no other sections after LIMITS so only add before the EOT
            TraceData += vbCrLf & sSectionName & vbCrLf & sSectionText
        End If
    End Sub

    'Removes section of TraceData either one line if sEnd is CR or all between section name
    ' and next section name
    Public Sub RemoveSection(ByRef TraceData As String, Optional ByVal sSectionName As String = "", Optional ByVal sEnd As String = "#")
        Dim p As Integer, Part1 As String, Part2 As String
        Part1 = ""
        Part2 = ""
        ' An empty name means the removal starts at position 1, so Part1 is empty.
        If sSectionName = "" Then p = 1 Else p = InStr(1, TraceData, sSectionName, vbTextCompare)
        If p > 0 Then
            'At least part of trace is before section, get it first
            Part1 = Left(TraceData, p - 1)
            'Now get whatever is after the section
            If sEnd.Length > 0 Then
                ' Removal stops at the first sEnd found after the start, and the rest is kept from
                ' sEnd onward. If sEnd is not found, everything from the start to the end is
                ' dropped. If sEnd is empty, the text is cut at the start.
                p = InStr(p + 1, TraceData, sEnd, vbTextCompare)
                If p > 1 Then Part2 = Mid(TraceData, p)
            End If
            'Now combine all this into TraceData
            TraceData = Part1
            ' A CRLF is inserted only when both pieces are non-empty.
            If Part2.Length > 0 Then
                If Part1.Length > 0 Then TraceData += vbCrLf
                TraceData += Part2
            End If
        End If
    End Sub

    ''' <summary>
    ''' True means the key has been handled or rejected, and False lets it through. Digits and
    ''' Backspace give False. The sign keys are applied here and give True. Every call also sets
    ''' bAutoScaleOff.
    ''' </summary>
    Public Function TestKey(ByVal FocusBox As System.Windows.Forms.TextBox, ByVal k As Char) As Boolean
        Dim tVal As Single
        'test for valid numerical input.
        If CStr(k) = CultureDot Then
            ' A second decimal separator is rejected, unless the whole text is selected and is
            ' about to be replaced.
            TestKey = (FocusBox.Text.IndexOf(CultureDot) > -1) And (Not (FocusBox.SelectedText.Length = FocusBox.Text.Length))
        ElseIf (CStr(k) = "-") Or (CStr(k) = "+") Then
            'We're changing the sign.
            If FocusBox.SelectionLength = FocusBox.Text.Length Then
                'changing all of it.
                FocusBox.Text = CStr(k)
                FocusBox.SelectionStart = 1
            Else
                ' Val always parses with ".". Both "+" and "-" negate the current value. A zero
                ' value leaves only the typed sign, with the caret after it.
                tVal = -Val(FocusBox.Text)
                If tVal = 0 Then
                    FocusBox.Text = CStr(k)
                    FocusBox.SelectionStart = 1
                Else
                    If InStrRev(FocusBox.Text, CultureDot) > 0 Then
                        'convert the text to a resonable number of decimal places
                        Dim decimals As Integer = FocusBox.Text.Length - InStrRev(FocusBox.Text, CultureDot)
                        ' Keeps the same count of decimals. Example: "12.50" has length 5 and its
                        ' separator at position 3, so there are 2 decimals and the result is
                        ' -12.50 formatted with "#0.00".
                        FocusBox.Text = tVal.ToString("#0." & Left("0000000000", decimals))
                    Else
                        FocusBox.Text = tVal.ToString
                    End If
                End If
            End If
            TestKey = True
        Else
            ' Any other non-digit key is rejected.
            TestKey = (Not (IsNumeric(k))) And (Not (k = ChrW(Keys.Back)))
        End If
        bAutoScaleOff = True
    End Function

    Public Function OnOff(ByVal v As Single) As String
        ' False converts to 0 here, so only exactly 0 gives "Off".
        If v = False Then OnOff = "Off" Else OnOff = "On"
    End Function
    Public Function HighLow(ByVal v As Single) As String
        ' Only exactly 1 gives "High". Every other value gives "Low".
        If v = 1 Then HighLow = "High" Else HighLow = "Low"
    End Function


    Public Function GetVersion(ByRef theTraceData As String) As Single
        Try
            ' Data that marks PLATFORM as "D" is treated as version 3.0 without reading APP_VER.
            If ExtractParameter(theTraceData, "PLATFORM") = "D" Then
                Return 3.0
            End If
            Dim StartPos As Int32 = theTraceData.IndexOf("APP_VER=")
            ' Takes the text from "APP_VER=" up to the next newline. If either search fails,
            ' Substring throws and the function returns 0.
            Dim VerString As String = theTraceData.Substring(StartPos, theTraceData.IndexOf(Environment.NewLine, StartPos) - StartPos)
            Try
                ' The split consumes the "=", any spaces, and the first non-digit after them.
                ' Example: "APP_VER=v5.21" splits into "APP_VER" and "5.21", giving 5.21. When a
                ' digit follows "=" directly, there is no split, index 1 throws, and 0 is
                ' returned.
                Dim sVer As Single = Val(System.Text.RegularExpressions.Regex.Split(VerString, "\s*[=]\s*\D")(1))
                Return sVer
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try

        ' 0 is returned whenever the version cannot be read.
        Return 0

    End Function

    ''' <summary>
    ''' Loads the other file into its own adapter and compares it with the current one. The current
    ''' adapter's graph type decides whether distances or frequencies are compared, and the equality
    ''' is exact.
    ''' </summary>
    Public Function FileTypeMatchRaptor(adapter As Raptor.RaptorDataAdapter, Filename As String) As Boolean
        FileTypeMatchRaptor = False
        Dim adp As Raptor.RaptorDataAdapter = Raptor.RaptorDataAdapter.CreateFromFile(Filename)
        Dim tstart, tstop, zstart, zstop As Double
        If adapter.ActiveGraphType = Raptor.GraphType.DTFReturnLoss Or
            adapter.ActiveGraphType = Raptor.GraphType.DistSWR Then
            tstart = adapter.StartDistance
            tstop = adapter.StopDistance
            zstart = adp.StartDistance
            zstop = adp.StopDistance
        Else
            tstart = adapter.StartFrequency
            tstop = adapter.StopFrequency
            zstart = adp.StartFrequency
            zstop = adp.StopFrequency
        End If
        If (adp.ActiveGraphType = adapter.ActiveGraphType) AndAlso
            tstart = zstart AndAlso tstop = zstop Then
            FileTypeMatchRaptor = True
        End If
    End Function

    Public Function FileTypeMatch(ByVal iMode As Integer, ByVal TraceData As String, ByVal Filename As String) As Boolean
        ' Only files with a "vna" extension, in any letter case, can match.
        If FileExtension(Filename).ToUpper <> "VNA" Then Return False
        Dim startparamname As String
        Dim stoptparamname As String
        If iMode = DrawModes.DistRL Or iMode = DrawModes.DistSWR Then
            startparamname = "DIST_START"
            stoptparamname = "DIST_STOP"
        Else
            startparamname = "FREQ_START"
            stoptparamname = "FREQ_STOP"
        End If
        Dim s2vFile As Integer = FreeFile()
        FileOpen(s2vFile, Filename, OpenMode.Binary)
        ' The whole file is read as one string. FileGet fills exactly the length of the pre-sized
        ' string, which here is LOF.
        Dim fileText As String = Space(LOF(s2vFile))
        FileGet(s2vFile, fileText)
        FileClose(s2vFile)

        Dim iFileMode As Integer
        ' Files from version 5 onward store their mode as ACTIVE_MEASUREMENT, and older files
        ' store it as DISPLAY_CHANNELS. Both codes go through GetTraceMode.
        If GetVersion(fileText) >= 5 Then
            Dim activeMeasurement As Integer = Val(ExtractParameter(fileText, "ACTIVE_MEASUREMENT"))
            iFileMode = GetTraceMode(activeMeasurement)
        Else
            Dim DisplayChannels As Integer = Val(ExtractParameter(fileText, "DISPLAY_CHANNELS"))
            iFileMode = GetTraceMode(DisplayChannels)
        End If
        ' After the modes match, the start and stop values parsed from the current trace and from
        ' the file must be exactly equal.
        If iMode = iFileMode Then
            Dim startparam1 As Double = Val(ExtractParameter(TraceData, startparamname))
            Dim startparam2 As Double = Val(ExtractParameter(fileText, startparamname))
            Dim stopparam1 As Double = Val(ExtractParameter(TraceData, stoptparamname))
            Dim stopparam2 As Double = Val(ExtractParameter(fileText, stoptparamname))
            If (startparam1 = startparam2) AndAlso (stopparam1 = stopparam2) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Display codes do not equal DrawModes values everywhere. Example: code 8 maps to Time (9) and
    ''' code 1280 maps to TwoPortPhase (14).
    ''' </summary>
    Public Function GetTraceMode(ByVal dc As Integer) As Integer
        'Convert trace data DisplayChannel code to DrawModes value
        Select Case dc
            Case 0
                Return DrawModes.Unknown
            Case 1
                Return DrawModes.Smith
            Case 2
                Return DrawModes.Real
            Case 3
                Return DrawModes.Imaginary
            Case 4
                Return DrawModes.ReturnLoss
            Case 5
                Return DrawModes.VSWR
            Case 6
                Return DrawModes.CableLoss
            Case 7
                Return DrawModes.Phase
            Case 8
                Return DrawModes.Time
            Case 9
                Return DrawModes.DistRL
            Case 10
                Return DrawModes.DistSWR
            Case 64, 1024  'S21 Log Mag or S21 Linear Mag
                Return DrawModes.TwoPortGain
            Case 80, 1280    'S21 Phase
                Return DrawModes.TwoPortPhase
            Case 4096        'Group delay
                Return DrawModes.GroupDelay
            Case 8192        'Two-Port Group Delay
                Return DrawModes.TwoPortGroupDelay
            ' Any unlisted code gives ReturnLoss, so an unknown code looks the same as a genuine
            ' return-loss code.
            Case Else
                Return DrawModes.ReturnLoss       'Error default
        End Select
    End Function
    ''' <summary>
    ''' Both bounds count as inside. A NaN value fails both comparisons, so it is reported as in
    ''' range.
    ''' </summary>
    Public Function OutOfRange(ByVal v As Double, ByVal Min As Double, ByVal Max As Double) As Boolean
        'Sub to return TRUE if the value passed is outside of the visible graph
        Return (v < Min) Or (v > Max)
    End Function

    'Graphics functions
    Public Function GetEncoderInfo(ByVal MYmimeType As String) As ImageCodecInfo
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        ' The MIME type, such as "image/png", must match the encoder's string exactly. If nothing
        ' matches, the first installed encoder is returned instead of Nothing.
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = MYmimeType Then
                Return encoders(j)
            End If
        Next j
        Return encoders(0)
    End Function


    Public Function rVal(ByVal s As String) As Double
        rVal = 0
        Try
            ' Non-numeric text and conversion failures both give 0, so 0 cannot be told apart from
            ' bad input.
            If IsNumeric(s) Then rVal = CDbl(s)
        Catch ex As Exception
            rVal = 0
        End Try
    End Function

    ''' <summary>
    ''' Converts a dBm value into units, e.g. 0 dBm gives about 106.99 dBuV or 0.2236 V at 50 ohms.
    ''' Unit codes are those of the spectrum view's ApplyAmplitudeUnitsChange: 0 dBm, 1 dBV, 2 dBmV,
    ''' 3 dBuV, 4 V, 5 W, 6 dBW, 7 A, 8 dBA; any other code is taken as dBm.
    ''' </summary>
    Public Function ConvertUnits(ByVal dBm As Double, ByVal units As Integer, Optional ByVal impedance As Double = 50) As Double
        ' All the conversions work from power in watts, P = 10^(dBm/10)/1000. Voltage is sqrt(P*R)
        ' and current is sqrt(P/R), and the dB forms take 10*log10 of P*R or P/R with the matching
        ' offset. Example: 30 dBm with code 5 gives 1 W.
        Select Case units
            Case 1 : Return dBm - 30 + 10.0 * Math.Log10(impedance)
            Case 2 : Return dBm + 30 + 10.0 * Math.Log10(impedance)
            Case 3 : Return dBm + 90 + 10.0 * Math.Log10(impedance)
            Case 4 : Return Math.Sqrt(Math.Pow(10.0, dBm / 10) / 1000.0 * impedance)
            Case 5 : Return Math.Pow(10.0, dBm / 10) / 1000.0
            Case 6 : Return dBm - 30
            Case 7 : Return Math.Sqrt(Math.Pow(10.0, dBm / 10) / 1000.0 / impedance)
            Case 8 : Return dBm - 30 - 10.0 * Math.Log10(impedance)
            Case Else : Return dBm
        End Select
    End Function

    ' The inverse of ConvertUnits.
    Private Function ConvertToDbm(ByVal value As Double, ByVal units As Integer, ByVal impedance As Double) As Double
        ' Each case solves the matching ConvertUnits formula for dBm. Example: 1 W with code 5
        ' gives 10*log10(1000) = 30 dBm. A zero input for V, A or W gives negative infinity.
        Select Case units
            Case 1 : Return value + 30 - 10.0 * Math.Log10(impedance)
            Case 2 : Return value - 30 - 10.0 * Math.Log10(impedance)
            Case 3 : Return value - 90 - 10.0 * Math.Log10(impedance)
            Case 4 : Return 10.0 * Math.Log10(value * value / impedance * 1000.0)
            Case 5 : Return 10.0 * Math.Log10(value * 1000.0)
            Case 6 : Return value + 30
            Case 7 : Return 10.0 * Math.Log10(value * value * impedance * 1000.0)
            Case 8 : Return value + 30 + 10.0 * Math.Log10(impedance)
            Case Else : Return value
        End Select
    End Function

    ''' <summary>
    ''' Converts value from fromUnits to toUnits, e.g. (1, 4, 0, 50) turns 1 V into 13.01 dBm.
    ''' </summary>
    Public Function Convert2Units(ByVal value As Double, ByVal fromUnits As Integer, ByVal toUnits As Integer, Optional ByVal impedance As Double = 50) As Double
        ' When both codes are the same, the value is returned untouched, skipping the dBm round
        ' trip and its logarithm.
        If fromUnits = toUnits Then Return value
        Return ConvertUnits(ConvertToDbm(value, fromUnits, impedance), toUnits, impedance)
    End Function

    ''' <summary>
    ''' Convert2Units at 50 ohms, for data already held in the old display units.
    ''' </summary>
    Public Function Convert2DataUnits(ByVal value As Double, ByVal fromUnits As Integer, ByVal toUnits As Integer) As Double
        ' Fixes the impedance at 50 ohms.
        Return Convert2Units(value, fromUnits, toUnits, 50)
    End Function

End Module
